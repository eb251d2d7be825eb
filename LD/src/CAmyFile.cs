/*
 * Swaps a recoding-description data file for a generated moments file, written for one group, so
 * that later code reads pseudodata as plain text. SubstituteForAmyFile checks the extension and
 * deserializes the data view. When asked, it gets the group's sample size from
 * SampleSizeFromDataView and has the writer methods produce a tab-separated file of counts,
 * covariances and means. On success it rewrites the caller's file name, connection and format
 * through ref parameters. The passed CDbci keeps the original file name, or has it cleared when
 * the extension does not match.
 */
using ClassLibrary1;
using MiscZenraraTypes;
using PImputerMC;
using System;
using System.Data.OleDb;
using System.IO;
using System.Text;
using System.Windows.Forms;
using Microsoft.VisualBasic;

namespace LD
{
    public class CAmyFile
    {
        // This routine is called when we are creating pseudodata. We want to create pseudodata by group
        // when grouping has been assigned. The parameters GroupNumber, groupingVariable and groupingValue
        // are added to implement this. If writePseudoMoments is true, a moments file is written to the
        // pseudodata file name for the group.
        public static bool SubstituteForAmyFile(ref string DbDefaultConnect, CDbci d, ref CDatabaseFormat DbFormat, ref string DataFileName,
            int GroupNumber, bool writePseudoMoments = true, string groupingVariable = "", object groupingValue = null)
        {
            // Returns false if the recoding info is not to be saved.
            if (string.IsNullOrEmpty(DataFileName))
            {
                // An empty name returns before d is touched, so d.AmyFileName keeps whatever value
                // it had.
                return false;
            }

            // The only file ext we handle now is ".ZenraraRecode".
            if (!DataFileName.ToLower().EndsWith("." + "ZenraraRecode".ToLower()))
            {
                // Both sides are lowercased, so the extension test ignores case:
                // "Data.zenrararecode" passes.
                d.AmyFileName = "";

                return false;
            }
            // The directory must exist before the StreamWriter creates the moments file inside it.
            Su.MakeDirectory(GetPaths.PseudoData());
            // The name depends on GroupNumber, so each group gets its own pseudodata file.
            string NewFileName = GetPaths.GetPseudoDataFileName(GroupNumber);
            d.AmyFileName = DataFileName;

            CDataView dataView = CDataView.DoDeserialize(d.AmyFileName);

            // On this path d.AmyFileName already holds the original name, while the ref parameters
            // are still unchanged.
            if (dataView == null)
            {
                return false;
            }
            if (writePseudoMoments)
            {
                // The sample size, which reads the whole data file, is computed only when the
                // moments file is written.
                NewWriteDummyMomentsFile(NewFileName, SampleSizeFromDataView(dataView, groupingVariable, groupingValue), dataView.GetNumberOfMeasuredVariables(), dataView.GetMeasuredVariableNames());
            }

            // The caller is redirected to NewFileName even when writePseudoMoments is false and
            // this call wrote nothing there.
            DataFileName = NewFileName;
            DbDefaultConnect = "Text";
            DbFormat = CDatabaseFormat.Ascii;

            return true;
        }

        // Will set samplesize and create a dat file based on the number of measured variables and the variable names.
        private static void NewWriteDummyMomentsFile(string FileName, int sampleSize, int nVariables, string[] variableNames)
        {
            double[] EstimatedCov_B0 = null;
            double[] EstimatedMeans_B0 = null;

            // The covariance array is later read as a packed lower triangle, so it must hold at
            // least nVariables*(nVariables+1)/2 entries.
            CGibbsGroup.InitializeMoments_B0(ref EstimatedMeans_B0, ref EstimatedCov_B0, nVariables);

            NewWriteMomentsFile(FileName, nVariables, variableNames, EstimatedCov_B0, EstimatedMeans_B0, sampleSize);
        }

        private static void NewWriteMomentsFile(string FileName, int nVariables, string[] variableNames,
            double[] EstimatedCov_B0, double[] EstimatedMeans_B0, int sampleSize)
        {
            string Tab = Strings.Chr((int)Keys.Tab).ToString();
            // Passing false overwrites any earlier file for this group, and the text is written as
            // UTF-16.
            StreamWriter StreamMomentsFile = new StreamWriter(FileName, false, Encoding.Unicode);
            // The header has two label columns, rowtype_ and varname_, followed by one column per
            // variable name.
            StreamMomentsFile.Write("rowtype_" + Tab + "varname_" + Tab);

            for (int i = 0; i <= nVariables - 1; i++)
            {
                if (i != 0)
                {
                    StreamMomentsFile.Write(Tab);
                }
                StreamMomentsFile.Write(variableNames[i]);
            }

            StreamMomentsFile.WriteLine();
            // The "n" row leaves the varname column empty and repeats the same sample size under
            // every variable.
            StreamMomentsFile.Write("n" + Tab + Tab);
            // Sample size to receive normal priors for the variances.
            for (int i = 0; i <= nVariables - 1; i++)
            {
                if (i != 0)
                {
                    StreamMomentsFile.Write(Tab);
                }
                StreamMomentsFile.Write(Su.StreamWriterStr(sampleSize));
            }
            StreamMomentsFile.WriteLine();

            // covIndex walks the packed triangle row by row. With 3 variables, row 0 reads entry
            // 0, row 1 reads 1–2 and row 2 reads 3–5.
            var covIndex = 0;
            for (int i = 0; i <= nVariables - 1; i++)
            {
                StreamMomentsFile.Write("cov" + Tab + variableNames[i] + Tab);
                for (int j = 0; j <= i; j++)
                {
                    if (j != 0)
                    {
                        StreamMomentsFile.Write(Tab);
                    }
                    // The value is narrowed to float before it is formatted, so fewer digits reach
                    // the file.
                    StreamMomentsFile.Write(WriteMomentsStr((float)EstimatedCov_B0[covIndex]));
                    covIndex += 1;
                }
                StreamMomentsFile.WriteLine();
            }

            StreamMomentsFile.Write("mean" + Tab + Tab);
            for (int i = 0; i <= nVariables - 1; i++)
            {
                if (i != 0)
                {
                    StreamMomentsFile.Write(Tab);
                }
                StreamMomentsFile.Write(WriteMomentsStr((float)EstimatedMeans_B0[i]));
            }

            StreamMomentsFile.WriteLine();
            StreamMomentsFile.Close();
        }

        private static int SampleSizeFromDataView(CDataView dataView, string groupingVariableName, object groupingValue)
        {
            string DatabaseConnectionString;
            string datafilename;
            string tableName;
            Rr.Init("ImputerMC");
            CDbfile dbRaw = new CDbfile(null, "dbRaw in SampleSizeFromDataView");
            CAg ag = new CAg();
            DatabaseConnectionString = dataView.ConnectionString;
            datafilename = dataView.FileName;
            tableName = dataView.TableName;
            // Fills ag with the table's connection details, which the following calls use to size
            // and open the data.
            dbRaw.X99_GetTableConnectInfoNoPrompt(DatabaseConnectionString, datafilename, tableName, ag);
            ag.GroupingVariableName = groupingVariableName;
            if (!string.IsNullOrEmpty(groupingVariableName))
            {
                // A string grouping value sets GroupingVariableType to its length ("East" gives
                // 4), while a numeric value sets it to 0.
                ag.GroupingValueIndex = 1;
                if (Information.VarType(groupingValue) == VariantType.String)
                {
                    ag.GroupingVariableType = groupingValue.ToString().Length;
                    ag.GroupingValueChar = Convert.ToString(groupingValue);
                }
                else
                {
                    ag.GroupingVariableType = 0;
                    ag.GroupingValueNumeric = Convert.ToDouble(groupingValue);
                }
            }
            dbRaw.GetDataDimensions(ag, false, true);
            dbRaw.AdbOpenReopen(ag);
            double samplesize = 0.0;
            if (string.IsNullOrEmpty(dataView.GetFrequencyVariableName()))
            {
                // With no frequency variable, the sample size is the number of cases in the group.
                samplesize = ag.DataFileGroupNCases;
            }
            else
            {
                // Find the index of the frequency variable.
                int frequencyIndex = 0;
                // Variable indexes start at 1, so a frequencyIndex of 0 means no name matched.
                for (int VarVindex = 1; VarVindex <= ag.DataFileNVariables; VarVindex++)
                {
                    // The names are compared without regard to case.
                    if (string.Equals(ag.ObservedVariablesB1[VarVindex].Name.ToLower(), dataView.GetFrequencyVariableName().ToLower(), StringComparison.OrdinalIgnoreCase))
                    {
                        frequencyIndex = VarVindex;

                        break;
                    }
                }
                if (frequencyIndex == 0)
                {
                    throw new Exception(Rr.XrMacro2("12017_The frequency variable %1 was not found in the data file %2", dataView.GetFrequencyVariableName(), dataView.FileName));
                }
                if (dbRaw.AdbGetVariableType(frequencyIndex) != VarType.VDouble)
                {
                    throw new Exception(Rr.XrMacro("12018_The frequency variable %1 is not numeric.", dataView.GetFrequencyVariableName()));
                }
                double frequencyValue = 0.0;
                // Every case is read in order, and only cases in the group add their frequency:
                // in-group weights of 3 and 5 give 8.
                for (int CaseCindex = 1; CaseCindex <= ag.DataFileNCases; CaseCindex++)
                {
                    dbRaw.AdbReadCaseRecord();
                    if (dbRaw.CaseRecordIsInGroup(ag))
                    {
                        // A nonzero return from the read means the value could not be obtained.
                        if (dbRaw.AdbGetValueNumericByIndexM(frequencyIndex, ref frequencyValue) != 0)
                        {
                            throw new Exception(Rr.XrMacro2("12019_An error occurred while attempting to read the frequency variable %1 in the data file %2", dataView.GetFrequencyVariableName(), dataView.FileName));
                        }
                        samplesize += frequencyValue;
                    }
                }
            }
            dbRaw.Dispose();
            // When clustering is allowed, a sample size of 0 or 1 is raised to 2.
            if (DbfileModuleCommon.global_AllowClustering && samplesize < 1.1)
            {
                samplesize = 2;
            }
            // Convert.ToInt32 rounds halves to even, so 7.5 becomes 8 and 6.5 becomes 6.
            return Convert.ToInt32(samplesize);
        }

        private static string WriteMomentsStr(double x)
        {
            // The value is formatted with the current culture's default number format.
            return x.ToString();
        }
    }
}
