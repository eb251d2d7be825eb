using System;
using System.Collections.Generic;
using System.IO;
using ClassLibrary1;
using PImputerMC;
using Zenrara.NSBayes;

namespace Zenrara.NSImputation
{
    /// <summary>
    /// Writes the completed data sets of a Bayesian imputation. The sampler imputes the missing
    /// values at every step; completed data set k is the imputed data at draw k times the
    /// imputation interval after burn-in. Each data set is written as the cases of the group's
    /// variables followed by the case number, the imputation number and the case weight.
    /// </summary>
    internal class CCompletedDataWriter : IDisposable
    {
        private readonly CZenraraBayes m_Bayes;
        private readonly int m_NDataSets;
        private readonly string m_FileName;
        private readonly CDataFileWriter m_Writer = new CDataFileWriter();
        private readonly Dictionary<int, int> m_LastWritten = new Dictionary<int, int>();

        /// <summary>"" or why a file could not be written.</summary>
        public string Failure = "";

        public CCompletedDataWriter(CZenraraBayes bayes, int nDataSets, string fileName)
        {
            CDataFileWriter.STR_CASENO = "CaseNo";
            CDataFileWriter.STR_IMPUTENO = "ImputeNo";
            CDataFileWriter.STR_CASEWT = "CaseWt";
            m_Bayes = bayes;
            m_NDataSets = nDataSets;
            m_FileName = fileName;
        }

        public void Handler_ImputationComplete(CGibbsGroup group, int sampleWithBurnIn)
        {
            int interval = m_Bayes.GetImputationInterval();
            int afterBurnIn = sampleWithBurnIn - Zenrara.NSBayes.CConfig.BayesConfiguration.BurnIn;
            if (interval < 1 || afterBurnIn < 1 || afterBurnIn % interval != 0)
            {
                return;
            }
            int imputeNo = afterBurnIn / interval;
            int last;
            m_LastWritten.TryGetValue(group.GetGroupNumber(), out last);
            if (imputeNo > m_NDataSets || imputeNo <= last || Failure != "")
            {
                return;
            }
            m_LastWritten[group.GetGroupNumber()] = imputeNo;
            Write(group, imputeNo);
        }

        /// <summary>With more than one group, each group's data sets go to their own file, named after the group's recode file.</summary>
        private string FileNameOf(CGibbsGroup group)
        {
            if (Module1.gNumberOfGroups < 2 || CGibbsGroup.FlagClustering)
            {
                return m_FileName;
            }
            return Path.Combine(Path.GetDirectoryName(m_FileName), Path.GetFileNameWithoutExtension(m_FileName) + "_" + group.AmyFileTitle() + Path.GetExtension(m_FileName));
        }

        private void Write(CGibbsGroup group, int imputeNo)
        {
            int p = group.GetNVariables();
            string[] names = new string[p];
            int[] types = new int[p];
            int[] map = new int[p + 1];
            for (int v = 1; v <= p; v++)
            {
                names[v - 1] = group.VariableName(v);
                map[v] = v;
            }
            string fileName = FileNameOf(group);
            if (m_Writer.WriteHeader(0, group.AmyFileTitle() + ".ZenraraRecode", fileName, names, types, true, true, true) != 0)
            {
                Failure = Rr.XrMacro("12025_The file, %1, could not be opened.", fileName);
                return;
            }
            double[] values = new double[p];
            for (int caseNo = 1; ; caseNo++)
            {
                for (int v = 1; v <= p; v++)
                {
                    if (ModGibbs.gib.DS_DataScalar(group.GetGroupNumber(), caseNo, v, ref values[v - 1]) != 0)
                    {
                        return;
                    }
                }
                m_Writer.WriteDataRecord(imputeNo, types, values, null, caseNo, values, map, ModGibbs.ZenraraMissingValue);
            }
        }

        public void Dispose()
        {
            m_Writer.Dispose();
        }
    }
}
