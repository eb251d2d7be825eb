/*
 * Draws random samples from a fitted model and writes them to files, either one file per sample or
 * a single file. The caller sets options through the Set methods and then calls RunModel. The
 * constructor has subscribed to the engine's PreFitOptions and PostFitResults events: the first
 * requests the needed estimates before fitting, and the second writes the samples after a
 * successful fit. Each group's estimated covariance and mean vector define the population the
 * random generator draws from. Dispose must be called to detach the handlers.
 */
using System;
using System.Diagnostics;
using System.Windows.Forms; 
using Zenrara;
using SyleLia;
using ZenvoNix;
using ClassLibrary1;
using Microsoft.VisualBasic;
using PZenraraSeedManager3;

namespace Zenrara.NSSimulation

{
    internal class CDataSimulator : IDisposable
    {
        private string BaseFileName;
        private int NFiles;
        private int numberOfGroups;
        /// <summary>
        /// One sample size per group, in group order.
        /// </summary>
        private int [] sampleSizes;
        ZenvoNix.CZenraraRanGen rang;
        private PZenraraSeedManager3.CZenraraSeedManager3 aseed;
        private int m_NumberOfModels;
        private string ListSeparator;
        private CDataSimulationDataFileWriter DataFileWriter;
        /// <summary>
        /// True simulates observed variables only, from the Gamma and Alpha estimates; false
        /// simulates all variables, from Sigma and Nu.
        /// </summary>
        private bool m_bObservedVariablesOnly;

        public void SetObservedVariablesonly(bool TF)
        {
            m_bObservedVariablesOnly = TF;
        }

        public void SetBaseFileName(string S)
        {
            BaseFileName = S;
        }

        public void SetNFiles(int N)
        {
            NFiles = N;
        }

        /// <summary>
        /// The sizes are copied, so later changes to the caller's array have no effect.
        /// </summary>
        public void SetSampleSizes(int[] xSampleSizes )
        {
            numberOfGroups = xSampleSizes.Length;
            sampleSizes = new int[numberOfGroups];
            for (int i = 0; i < numberOfGroups; i++)
            {
                sampleSizes[i] = xSampleSizes[i];
            }
        }


        public void PDInit()
        {
            
        }

        /// <summary>
        /// A checked DistinctCheck means the groups have separate path diagrams, which this
        /// simulator refuses.
        /// </summary>
        public bool IsModelOK()
        {
            if (Pd.GetCheckBox("InterfacePropertiesForm", "DistinctCheck").Checked)
            {
                Interaction.MsgBox("Data simulation for multiple-group models can only be performed when all groups have the same path diagram.", MsgBoxStyle.SystemModal);
                return false;
            }
            return true;
        }

        /// <summary>
        /// The model count is taken before estimation, so PostFitResults can decide whether file
        /// names include the model name.
        /// </summary>
        public void RunModel()
        {
            m_NumberOfModels = CountModels();
            Pd.AnalyzeCalculateEstimates();
        }

        private int CountModels()
        {
            string [] a=null, b=null;
            Pd.GetModels(ref a, ref b);
            // The upper bound of the first array is used as the model count.
            return a.GetUpperBound(0);
        }

        private void Class_Initialize_Renamed()
        {
            int seed;
            try {
                rang = new ZenvoNix.CZenraraRanGen();
            } catch (Exception e) {
                GEHandlerModule.ShowError(e);
            }
            aseed = new  PZenraraSeedManager3.CZenraraSeedManager3(false);
            // The seed comes from the seed manager under the DataSimulation key.
            seed = aseed.NextSeed("DataSimulation");
            rang.Initialize(seed);
            ListSeparator = ModDataSimulate.LocaleListSeparator();
            
            // Pd's events are static, so this instance stays attached until Dispose removes the
            // handlers.
            Pd.PreFitOptions += new Pd.PreFitOptionsEventHandler(PreFitOptions);
            Pd.PostFitResults += new Pd.PostFitResultsEventHandler(PostFitResults);
        }

        private bool Dispose_FDisposed = false;
        public CDataSimulator()
        {

            Class_Initialize_Renamed();
        }

        /// <summary>
        /// Runs once per fitted model, and a nonzero status skips writing. Each model gets a new
        /// writer, which is disposed right after its samples are written.
        /// </summary>
        private void PostFitResults(SyleLia.ZenraraEngine Sem,  string ModelName,  int status)
        {
            if (status == 0)
            {
                DataFileWriter = new CDataSimulationDataFileWriter();
                WriteSamples(Sem, ModelName);
                DataFileWriter.Dispose();
                DataFileWriter = null;
            }
        }

        private void PreFitOptions(SyleLia.ZenraraEngine Sem)
        {
            //Get left triangle of estimated covariance matrix of groups
            //and of estimated mean vector of groups
            Sem.PackSymmetricEstimates(true);
            if (m_bObservedVariablesOnly)
            {
                Sem.NeedEstimates(SyleLia.ZenraraEngine.TMatrixID.EGamma);
                Sem.NeedEstimates(SyleLia.ZenraraEngine.TMatrixID.EAlpha);
            }
            else
            {
                Sem.NeedEstimates(SyleLia.ZenraraEngine.TMatrixID.ESigma);
                Sem.NeedEstimates(SyleLia.ZenraraEngine.TMatrixID.ENu);
            }

        }


        /// <summary>
        /// Builds each file name from the base name. With base C:\d\sim.txt, NFiles 12, several
        /// models and many files, file 3 of model M2 is C:\d\sim_M2_03.txt; the number is
        /// zero-padded to the width of NFiles. For each group it loads the estimates, sets the
        /// population, then writes a header and that group's sample under the same name.
        /// </summary>
        private void WriteSamples(SyleLia.ZenraraEngine Sem, string ModelName)
        {
            CPathDivide divide;
            int iFile, iGroup;
            int FileNoWidth;
            string Zero;
            string NumString;
            string FileName;
            string GroupName;
            double[] mu0b = null, sig0b = null;
            string[] varNames0b = null;
            divide = new CPathDivide(BaseFileName);
            FileNoWidth = NFiles.ToString().Length;
            Zero = new string('0', FileNoWidth);

            for (iFile = 1; iFile <= NFiles; iFile++)
            {
                FileName = divide.Directory + '\\' + divide.NameOnly; 
                if (m_NumberOfModels > 1)
                {
                    FileName = FileName + "_" + ModelName; 
                }
                if (FrmDataSimulationMain.DefInstance.OptionNumberOfFiles_Many.Checked)
                {
                    FileName = FileName + "_" + Strings.Format(iFile,Zero); 
                         //Convert int to string of correct width
                }
                FileName = FileName + "." + divide.Extension;
                for(iGroup=1;iGroup <= Sem.NumberOfGroups() ;iGroup++)
                {
                    GroupName = SPSSStringValueFromGroupName(Sem.GetGroupName(iGroup));
                    if (m_bObservedVariablesOnly)
                    {
                        // mu0b receives the packed covariance estimates and sig0b, filled by
                        // GetMeanVector, the means; both are passed to SpecifyPopulation in that
                        // order.
                        Sem.GetEstimates(SyleLia.ZenraraEngine.TMatrixID.EGamma, ref mu0b, iGroup);
                        Sem.RowNames(SyleLia.ZenraraEngine.TMatrixID.EGamma, ref varNames0b, iGroup);
                    }
                    else
                    {
                        Sem.GetEstimates(SyleLia.ZenraraEngine.TMatrixID.ESigma, ref mu0b, iGroup);
                        Sem.RowNames(SyleLia.ZenraraEngine.TMatrixID.ESigma, ref varNames0b, iGroup);
                    }
                    // The variable count comes from the covariance matrix's row names and sizes
                    // both X0b and the mean vector.
                    int NVariables = varNames0b.GetUpperBound(0) - varNames0b.GetLowerBound(0) + 1;
                    double[] X0b = new double[NVariables];

                    GetMeanVector(iGroup, NVariables , ref sig0b, Sem);
                    rang.SpecifyPopulation(mu0b, sig0b);
                    string AMOSstr = "GroupName";
                    DataFileWriter.WriteHeader(FileName, varNames0b, AMOSstr, false, FrmDataSimulationMain.DefInstance.SampleNumberVariable());
                    // sampleSizes is indexed by group, so it needs an entry for every group.
                    WriteOneFile(iFile, NVariables, X0b, GroupName, sampleSizes[iGroup-1]);
                    FrmDataSimulationMain.DefInstance.Flood(iFile, NFiles);
                }
            }
        }


        /// <summary>
        /// Example: Group number 1 becomes Group_number_1, and only its last 8 characters,
        /// number_1, are kept.
        /// </summary>
        private string SPSSStringValueFromGroupName(string groupName)
        {
            string sz = groupName.Replace(" ", "_");
            return sz.Length > 8 ? sz.Substring(sz.Length - 8) : sz;
        }

        /// <summary>
        /// Takes row 0 of the Alpha or Nu matrix as the means; when means are not modeled, every
        /// mean is 0.
        /// </summary>
        private void GetMeanVector(int GroupNumber, int NVariables, ref double[] MeanVector, SyleLia.ZenraraEngine Sem)
        {
            MeanVector = new double[NVariables];
            double[,] d2 = null;
            if (Sem.IsModelingMeansAndIntercepts())
            {
                if (m_bObservedVariablesOnly)
                {
                    Sem.GetEstimates(SyleLia.ZenraraEngine.TMatrixID.EAlpha, ref d2, GroupNumber);
                }
                else
                {
                    Sem.GetEstimates(SyleLia.ZenraraEngine.TMatrixID.ENu, ref d2, GroupNumber);
                }

                for (int i = 0; i < NVariables; i++)
                {
                    MeanVector[i] = d2[0, i];
                }
            }
            else
            {
                for (int i = 0; i < NVariables; i++)
                {
                    MeanVector[i] = 0;
                }
            }
        }

        
        private void WriteOneFile(int SampleNo, int NVariables, double[] X0b, string groupName, int aSampleSize)
        {
            Int32 CaseNo;

            // X0b is refilled for every case and written at once, so one buffer serves the whole
            // sample.
            for (CaseNo = 1; CaseNo <= aSampleSize; CaseNo++)
            {
                rang.RandomVector(X0b, NVariables);
                DataFileWriter.WriteModelRecord(SampleNo, X0b, groupName);

            }

        }

        public void Dispose()
        {
            if (!Dispose_FDisposed)
            {
                Dispose_FDisposed = true;
                // Removing a new delegate works because delegates compare equal by target and
                // method.
                Pd.PreFitOptions -= new Pd.PreFitOptionsEventHandler(PreFitOptions);
                Pd.PostFitResults -= new Pd.PostFitResultsEventHandler(PostFitResults);
                GC.SuppressFinalize(this);
            }
        }
        ~CDataSimulator()
        {
            // Reaching the finalizer means Dispose was never called; the assertion reports it, and
            // the handlers are still detached.
            Trace.Assert(false, "Finalizer has been called for " + this.GetType().Name + ".");
            Dispose();
        }
    }
}
