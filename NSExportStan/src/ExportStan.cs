using Zenrara;
using ClassLibrary1;
using LD;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Text;
using static System.Diagnostics.Trace;

namespace NS_ExportStan
{
    /*
     An array of CLocalObject instances (one for each element in the diagram) is used to determine whether the
     diagram is a recursive diagram. Each CLocalObject has a numberOutgoing field and a numberIncoming field. These
     fields are used to "discard" variables that lie at the ends of the diagram. The discard step is applied until no
     more variables can be discarded. If all variables are discarded, the model is recursive. If not all variables
     are discarded, the model is nonrecursive. The discard step is applied by computing the number of 
     outgoing and incoming arrows. An incoming arrow is one that points to a variable from an undiscarded variable.
     An outgoing arrow is similarly defined.

     (One could prove that the end result of discarding is independent of the order in which variables are discarded
     by using the Church-Rosser property.)

     Example: a -> b -> c -> d -> e
     Starting with e, there would be one incoming arrow and zero outgoing arrows, so e could be discarded.
     When e is discarded, there would be zero outgoing arrows for d, and therefore d could be discarded.
     Similarly, when d is discarded, there would be zero outgoing arrows for c, and c could be discarded.
     Similarly, when c is discarded, b could be discarded, and when b is discarded, a could be discarded.
     --------------
     Example: a -> b -> c -> d -> e --> a
     There would be an incoming and an outgoing arrow for every element, so none of the elements could be discarded.
    */








    /// <summary>
    /// ExportStan is an ZenraraPlus built-in function that exports the model as a Stan program, 
    /// a data file in R dump format, an R script and a batch file.
    /// </summary>
    public class ExportStan : IBuiltIn
    {
        /// <summary>
        /// The four spaces used as an output indentation string. 
        /// </summary>
        const string indent1 = "    ";

        /// <summary>
        /// The eight spaces used as an output indentation string
        /// </summary>
        const string indent2 = "        ";

        private class CLocalObject
        {
            public int numberIncoming { get; set; }
            public int numberOutgoing { get; set; }
            public bool discarded { get; set; }

            internal CLocalObject()
            {
                numberIncoming = 0;
                numberOutgoing = 0;
                discarded = false;
            }
        }//end of CLocalObject



        enum StateEnum
        {
            PreMake, MakeInProgress, MakeJustCompletedNoErrors, MakeJustCompletedWithErrors, ExeInProgress,
            ExeJustCompletedNoErrors, ExeJustcompletedWithErrors, SummaryInProgress, SummaryJustCompletedNoErrors,
            SummaryJustCompletedWithErrors
        }//end of State Enum





        /// <summary>
        /// These flags select between the two data layouts; only the by-variable writer is called.
        /// </summary>
        const bool DataMatrix = false;
        const bool DataByVariable = true;
        
        public string FFF(string s)
        {
            return "";
        }



        private CModelInfo ModelInfo;

        /// <summary>
        /// Export a model to Stan.
        /// </summary>
        /// <param name="directoryName">Directory to store files</param>
        /// <param name="programFileName">Stan programs file</param>
        /// <param name="dataFileName">Stan data file as a R string</param>
        /// <returns>non zero string on error</returns>
        /// <param name="rFileName">r program filename</param>
        public string FFF(string directoryName, string programFileName, 
            string dataFileName, string rFileName)
        {

            if (!OkToExportToStan())
                return "*";

            // ModelInfo must be rebuilt before the subsets are read; the data writer then fills
            // its case map, which the program writer depends on.
            Init();

            // Correlated residuals are rejected because residuals are written as scalar variances
            // that enter through their paths, and the cov matrices built below apply only to
            // non-unique exogenous variables.
            foreach (var subsetB in ModelInfo.CorrelatedVariableSubsets)
            {
                if (DoesVariableSubsetContainAnyUniqueVariables(subsetB))
                {
                    // Only the first two members of the subset are named in the message.
                    var strB = Rr.XrMacro2("12159_The model can't be exported because the residual (error) variables %1 and %2 are correlated.",
                        subsetB[0].NameOrCaption, subsetB[1].NameOrCaption);
                    Su.StandardMessageBox(Pd.GetWindow(), strB);
                    return "*";
                }
            }

            // Data is written before the program because the program uses the original-case names
            // recorded while the data is written.
            if (!WriteData(directoryName + "\\" + dataFileName))
                return "*";

            if (!WriteProgram(directoryName + "\\" + programFileName))
                return "*";

            if (!WriteR(directoryName, programFileName, dataFileName, rFileName))
                return "*";

            // The batch file is named after the program's base name, and it expects the executable
            // and the data file to share that base name.
            if (!WriteBatchFile(directoryName, Path.GetFileNameWithoutExtension(programFileName)))
                return "*";

            return "";

        }






        /// <summary>
        /// Write to file: a batch file to build and run the Stan application
        /// </summary>
        /// <param name="directoryName"></param>
        /// <param name="baseName"></param>
        /// <returns></returns>
        private bool WriteBatchFile(string directoryName, string baseName)
        {
            var destinationFileName = directoryName + "\\" + baseName + ".cmd";

            try
            {
                using (StreamWriter sw = new StreamWriter(destinationFileName))
                {
                    var directoryNameForwardSlashes = Su.Replace_every_string(directoryName, "\\", "/");

                    sw.WriteLine("color 1E");
                    sw.WriteLine(":: The Stan program file is called xxxx.stan.".Replace("xxxx", baseName));
                    sw.WriteLine(":: The Stan executable is called xxxx.exe. (This batch file creates xxxx.exe.)".Replace("xxxx", baseName));
                    sw.WriteLine(":: The data file is called xxxx.Data.R. The data file is in Stan's R dump format.".Replace("xxxx", baseName));
                    sw.WriteLine(":: The above files are saved in " + directoryName);
                    sw.WriteLine("@echo Location of CmdStan [" + GetCmdStanDirectoryFromConfigurationFile() + "]");
                    sw.WriteLine("@echo Location of files [" + directoryName + "]");
                    sw.WriteLine("@echo Stan program file name [" + baseName + ".stan]");
                    sw.WriteLine("@echo Stan executable name [" + baseName + ".exe]");
                    sw.WriteLine("@echo Data file name [" + baseName + ".Data.R] (in Stan's R dump format)");
                    sw.WriteLine("@echo.");
                    sw.WriteLine("@path");
                    sw.WriteLine("");
                    sw.WriteLine("cd /d \"" + GetCmdStanDirectoryFromConfigurationFile() + "\"");
                    // make is run from the CmdStan directory with a forward-slash target path, and
                    // it builds the executable beside the .stan file.
                    sw.WriteLine("mingw32-make \"" + directoryNameForwardSlashes + "/" + baseName + ".exe\"");
                    sw.WriteLine("");
                    sw.WriteLine("cd /d \"" + directoryName + "\"");
                    // The sampler writes output.csv into the current directory, which is the
                    // export directory, and stansummary then reads it from there.
                    sw.WriteLine("\"" + baseName + ".exe\" " + "method=sample num_samples=1000 data file=\"" + baseName + ".Data.R\"");
                    sw.WriteLine("\"" + GetCmdStanDirectoryFromConfigurationFile() + "\\bin\\stansummary.exe\" " + "--sig_figs=3 " + "output.csv");
                    sw.WriteLine("");
                    // The loop accepts only "ok" or "OK", and it keeps the console window open so
                    // the summary can be read.
                    sw.WriteLine(":repeat");
                    sw.WriteLine("@set /p TheResponse=\"Type ok followed by the ENTER key when ready to continue: \"");
                    sw.WriteLine("@if \"%TheResponse%\" == \"ok\" goto :Done");
                    sw.WriteLine("@if \"%TheResponse%\" == \"OK\" goto :Done");
                    sw.WriteLine("@goto :repeat");
                    sw.WriteLine(":Done");
                }//using

            }//try             
            catch (Exception E)
            {
                Su.ErrorMessageBox(Pd.GetWindow(), E.Message);
                return false;
            }

            return true;

        }//end of WriteBatchFile




        private string GetCmdStanDirectoryFromConfigurationFile()
        {
            return CConfigReadOnlyZenrara.ConfigReadOnlyZenrara.CmdStanLocation;
        }//end of GetCmdStanDirectoryFromConfigurationFile





        public string FFF(string s1, string s2)
        {
            
            return "";
        }


        public string FFF(string s1, string s2, string s3)
        {
            return "";
        }




        public string FFF(string[] sa)
        {


            return "";
        }



        private string Q(string s)
        {
            return "\"" + s + "\"";
        }



        private bool WriteR(string directoryName, string programFileName, string dataFileName, string rFileName)
        {
            // R accepts forward slashes on Windows, whereas a backslash in an R string would be
            // read as an escape.
            string directoryName2 = directoryName.Replace("\\", "/");
            try
            {
                using (StreamWriter sw = new StreamWriter(directoryName + "\\" + rFileName, false))
                {
                    sw.WriteLine("# Specify The location of the files created by Zenrara");
                    sw.WriteLine("setwd(" + Q(directoryName2) + ")");
                    sw.WriteLine();
                    sw.WriteLine("library(rstan)    # Declare that you are going to use rstan");
                    sw.WriteLine();
                    sw.WriteLine("data_list <- read_rdump(" + Q(dataFileName) + ")  # Read the data file that was created by Zenrara");
                    sw.WriteLine("fit <- stan(" + Q(programFileName) + ", data = data_list)   # Fit the model"); 
                    sw.WriteLine("print(fit, digits = 2)");
                }//using

                return true;

            }//try

            catch (Exception)
            {
                return false;
            }
        }//end of WriteR




        /// <summary>
        /// Write the Stan data file in R dump format.
        /// </summary>
        /// <param name="destinationFileName"></param>
        /// <returns>false if there's an error</returns>
        private bool WriteData(string destinationFileName)
        {
            
            var errorIsDetected = false;
            // An empty path falls back to a default file inside a ".stan" folder next to the model
            // file.
            var myDestinationFileName = destinationFileName == null || String.IsNullOrWhiteSpace(destinationFileName)
                ? StanDataFileName() : destinationFileName;

            using (StreamWriter sw = new StreamWriter(myDestinationFileName, false))
            {

                
                // The data section starts at group 1 because groups are numbered from 1;
                // OkToExportToStan allows only one group, so N and K are written once.
                for (int ig = 1; ig <= CPublicVariables.dbGraphics.ngroups; ++ig)   // for each group
                {
                    Console.WriteLine("Group number " + ig);
                    var theGroup = CPublicVariables.dbGraphics.ag[ig];

                    CPublicVariables.dbGraphics.AdbOpenReopen(theGroup);

                    WriteNandK(theGroup, sw);

                    if (!WriteDataForOneGroupByVariable(theGroup, sw))
                    {
                        errorIsDetected = true;
                    }

                }//for each group
            }//using

            if (errorIsDetected)
                Su.StandardMessageBox(Zenrara.Pd.GetWindow(), Rr.Xr("12160_Export to Stan cannot be performed because the observed variables in the model contain missing values."));

            return (!errorIsDetected);
        }//end of WriteData







        /// <summary>
        /// It is conceivable that the data file might contain more variables than are in the model. So, 
        /// we loop over all the variables in the file to select those that are in the model.
        /// </summary>
        /// <param name="iii">The number, starting with 1, of the variable in the data file</param>
        /// <returns></returns>
        private bool UseDataVariableB1(int iii)
        {

            // Names are compared in lower case because ObservedVariableNamesInModel holds them
            // that way.
            return ModelInfo.ObservedVariableNamesInModel.Contains(CPublicVariables.dbGraphics.AdbGetVariableName(iii).ToLower());
            
        }//end of UseDataVariableB1





        /// <summary>
        /// Write the data of one group as a single matrix.
        /// </summary>
        /// <param name="gg"></param>
        /// <param name="theStreamWriter"></param>
        /// <returns>false if there's a missing value</returns>
        private bool WriteDataForOneGroupAsMatrix(CAg gg, StreamWriter theStreamWriter)
        {
            var errorIsDetected = false;

            try
            {
                var firstVariableWritten = false;
                
                var iMax = CPublicVariables.dbGraphics.AdbGetNumberOfVariables();
                for (int iii = 1; iii <= iMax; ++iii)   // for each variable
                {
                    if (UseDataVariableB1(iii))
                    {
                        if (firstVariableWritten)
                        {
                            theStreamWriter.WriteLine(",");
                            theStreamWriter.WriteLine();
                        }
                        else
                        {
                            theStreamWriter.WriteLine("A <- structure(c(");
                            firstVariableWritten = true;
                        }
                        CPublicVariables.dbGraphics.AdbOpenReopen(gg);    // fortran_adbOpenReopen
                        var caseCount = 0;
                        for (int i = 1; i <= gg.DataFileNCases; ++i)   // for each case
                        {

                            CPublicVariables.dbGraphics.AdbReadCaseRecord();
                            if (CPublicVariables.dbGraphics.CaseRecordIsInGroup(gg))  // fortran_adbCaseRecordIsInGroup
                            {

                                if (caseCount > 0)
                                {
                                    theStreamWriter.Write(",");
                                    if ((caseCount % 4) == 0)
                                        theStreamWriter.WriteLine();
                                }

                                if (!WriteValueFromCurrentCase(iii, gg.ObservedVariablesB1[iii].VType != CAg.VtypeEnum.Numeric, theStreamWriter))
                                {
                                    errorIsDetected = true;
                                }

                                ++caseCount;
                            }//if (CPublicVariables.dbGraphics.CaseRecordIsInGroup(gg))
                        }//for each case

                        
                    }//if (UseDataVariable...)
                }//for each variable

                theStreamWriter.WriteLine();   // complete the last line of values
                theStreamWriter.WriteLine("), .Dim = c(" + gg.DataFileGroupNCases.ToString() + "," + ModelInfo.NObservedVariablesInModel.ToString() + "))");
            }//try
            catch (Exception E) 
            {
                throw new Exception(E.Message, E);
            }
            finally
            {

            }

            return (!errorIsDetected);
        }//end of WriteDataForOneGroupAsMatrix







        /// <summary>
        /// Write the data of one group as one vector for each variable.
        /// </summary>
        /// <param name="gg"></param>
        /// <param name="theStreamWriter"></param>
        /// <returns>false if there's a missing value</returns>
        private bool WriteDataForOneGroupByVariable(CAg gg, StreamWriter theStreamWriter)
        {
            var errorIsDetected = false;

            try
            {

                // The map is rebuilt for each group, so it holds only the names written for the
                // last group.
                ModelInfo.OriginalCaseVariableNames = new Dictionary<string, string>();
                var iMax = CPublicVariables.dbGraphics.AdbGetNumberOfVariables();
                for (int iii = 1; iii <= iMax; ++iii)   // for each variable
                {
                    if (UseDataVariableB1(iii))
                    {
                        string s = CPublicVariables.dbGraphics.AdbGetVariableName(iii);
                        // Keys are lower case, so two data variables that differ only in case
                        // throw here, and that exception is rethrown to the caller.
                        ModelInfo.OriginalCaseVariableNames.Add(s.ToLower(), s);
                        theStreamWriter.WriteLine();
                        // Each selected variable becomes one R vector, and the data block declares
                        // each observed variable as real name[N] to match.
                        theStreamWriter.WriteLine(s + " <- c(");

                        // The database is reopened for each variable because every variable is
                        // written as a full pass over the cases.
                        CPublicVariables.dbGraphics.AdbOpenReopen(gg);    // fortran_adbOpenReopen
                        var caseCount = 0;
                        for (int i = 1; i <= gg.DataFileNCases; ++i)   // for each case
                        {
                            CPublicVariables.dbGraphics.AdbReadCaseRecord();
                            if (CPublicVariables.dbGraphics.CaseRecordIsInGroup(gg))  // fortran_adbCaseRecordIsInGroup
                            {

                                // Values are separated by commas, with a line break after every
                                // fourth separator; with six cases the values are split as 4 and
                                // 2.
                                if (caseCount > 0)
                                {
                                    theStreamWriter.Write(",");
                                    if ((caseCount % 4) == 0)
                                        theStreamWriter.WriteLine();
                                }

                                // A missing value does not stop the pass; writing goes on so that
                                // the file stays well formed, and the error is only reported at
                                // the end.
                                if (!WriteValueFromCurrentCase(iii, gg.ObservedVariablesB1[iii].VType != CAg.VtypeEnum.Numeric, theStreamWriter))
                                {
                                    errorIsDetected = true;
                                }

                                ++caseCount;
                            }//if (CPublicVariables.dbGraphics.CaseRecordIsInGroup(gg))
                        }//for each case

                        theStreamWriter.WriteLine(")");   // complete the last line


                    }//if (UseDataVariable...)

                }//for each variable

                

            }//try
            catch (Exception E)
            {
                throw new Exception(E.Message, E);
            }
            finally
            {

            }

            return (!errorIsDetected);

        }//end of WriteDataForOneGroupByVariable





        /// <summary>
        /// Write the "N <- ##" and "K <- ##" statements, where ## are integers.
        /// </summary>
        /// <param name="gg"></param>
        /// <param name="theStreamWriter"></param>
        private void WriteNandK(CAg gg, StreamWriter theStreamWriter)
        {
            var iMax = CPublicVariables.dbGraphics.AdbGetNumberOfVariables();
            var countOfSelectedVariables = 0;
            for (int iii = 1; iii <= iMax; ++iii)   // for each variable
            {
                if (UseDataVariableB1(iii))
                {
                    countOfSelectedVariables++;
                }
            }

            // N is the count of cases that are in the group, the length of each data vector.
            theStreamWriter.WriteLine("N <- " + gg.DataFileGroupNCases.ToString());
            theStreamWriter.WriteLine("K <- " + countOfSelectedVariables.ToString());

        }//end of WriteNandK



        /// <summary>
        /// The Zenrara missing value as a string, computed on first use.
        /// </summary>
        private string strZenraraMissingValue = "";

        /// <summary>
        /// Write the value of one variable for the current case. Stan cannot handle missing values,
        /// so a missing value is written as * and reported to the caller. Non-numeric values are
        /// written in single quotation marks.
        /// </summary>
        /// <param name="theStreamWriter">The Stan data file being created</param>
        /// <param name="iVariable">The number, starting with 1, in the data file</param>
        /// <param name="isNonNumeric">If true, assume characters; otherwise, numbers</param>
        /// <returns>False if there's a missing value</returns>
        private bool WriteValueFromCurrentCase(int iVariable, bool isNonNumeric, StreamWriter theStreamWriter)
        {
            var missingValueIsDetected = false;
            if (String.IsNullOrEmpty(strZenraraMissingValue))
                strZenraraMissingValue = Su.StringFromDouble(CDbfile.GetZenraraMissingValue());

            var writeValueFromCurrentCase_st = "";
            var writeValueFromCurrentCase_temp = 0.0;
            if (isNonNumeric)
            {
                CPublicVariables.dbGraphics.AdbGetValuecharByIndex(iVariable, ref writeValueFromCurrentCase_st); // fortran_adbGetValuecharByIndex
            }
            else
            {
                CPublicVariables.dbGraphics.AdbGetValueNumericByIndexM(iVariable, ref writeValueFromCurrentCase_temp);    // fortran_adbGetValueNumericByIndex
                // The value is converted with the invariant culture, so the R file always has a
                // decimal point.
                writeValueFromCurrentCase_st = Convert.ToString(writeValueFromCurrentCase_temp.ToString(CultureInfo.InvariantCulture)).Trim(' ');
            }

            // The comparison is against the missing-value text, and the value is lower-cased
            // first; it is cached once per instance.
            if (writeValueFromCurrentCase_st.ToLower() == strZenraraMissingValue)
            {
                // The asterisk is not valid R, so a file containing it is unusable, and the caller
                // reports failure.
                writeValueFromCurrentCase_st = "*";
                missingValueIsDetected = true;
            }

            theStreamWriter.Write(" ");
            if (isNonNumeric)
                writeValueFromCurrentCase_st = "'" + writeValueFromCurrentCase_st + "'";

            theStreamWriter.Write(writeValueFromCurrentCase_st);
            return (!missingValueIsDetected);
        }//end of WriteValueFromCurrentCase




        /// <summary>
        /// Check that the model can be exported to Stan, and tell the user if it can't.
        /// </summary>
        /// <returns>true if the model can be exported</returns>
        private bool OkToExportToStan()
        {
            if (!IsRecursive())
            {
                Su.StandardMessageBox(Pd.GetWindow(), Rr.Xr("12161_Nonrecursive models cannot be exported to Stan."));
                return false;
            }

            if (!M.View.AnalysisProperties.Estimation.EstimateMeansAndIntercepts)
            {
                Su.StandardMessageBox(Pd.GetWindow(), Rr.Xr("12162_Exporting to Stan requires that means and intercepts be explicit model parameters. In other words, you need a check mark next to View > Analysis Properties > Estimation > Estimate means and intercepts."));
                return false;
            }

            // Raw data is checked for every group before the group count, so a multi-group moments
            // file reports the raw-data message first.
            for (int ig = 1; ig <= Pd.GetNGroups(); ++ig)   // for each group
            {
                if (!CPublicVariables.dbGraphics.ag[ig].FileHasRawData)
                {
                    Su.StandardMessageBox(Pd.GetWindow(), Rr.Xr("12163_Exporting to Stan requires raw data, not sample moments."));
                    return false;
                }
            }//for each group

            if (Pd.GetNGroups() != 1)
            {
                Su.StandardMessageBox(Pd.GetWindow(), Rr.Xr("12164_Multiple-group models cannot be exported to Stan."));
                return false;
            }

            return true;
        }//end of OkToExportToStan




        /// <summary>
        /// Discard variables at the ends of the diagram until none can be discarded.
        /// The model is recursive if every variable gets discarded.
        /// </summary>
        private bool IsRecursive()
        {
            var elementCount = Pd.PDElements.Count;
            // Slot 0 is unused so that element indices, which start at 1, can index the array
            // directly, as E.Obj1 and E.Obj2 do in Count.
            var localObjectsB1 = new CLocalObject[elementCount + 1];
            for (int i = 1; i <= elementCount; ++i)
            {
                localObjectsB1[i] = new CLocalObject();
            }

            Count(localObjectsB1);
            // Counts are recomputed after each sweep because discarding a variable removes its
            // paths from its neighbours' counts.
            while (TryTodiscard(localObjectsB1))
            {
                Trace.WriteLine("Discarded some");
                Count(localObjectsB1);
            }
            Trace.WriteLine("Discarded none");

            for (int i = 1; i <= Pd.PDElements.Count; ++i)
            {
                // Only variables must be discarded; paths and other elements never are, so they
                // are skipped in this test.
                if (Pd.PDElements[i].IsVariable() && !localObjectsB1[i].discarded)
                    return false;
            }

            return true;
        }//end of IsRecursive




        /// <summary>
        /// Count the incoming and outgoing paths of each element, ignoring paths that touch a discarded element.
        /// </summary>
        private void Count(CLocalObject[] localObjectsB1)
        {
            var elementCount = Pd.PDElements.Count;
            for (int i = 1; i <= elementCount; ++i)
            {
                localObjectsB1[i].numberIncoming = 0;
                localObjectsB1[i].numberOutgoing = 0;
            }

            for (int i = 1; i <= elementCount; ++i)
            {
                PDElement E = Pd.PDElements[i];
                if (E.IsPath())
                {
                    // The tail and head of a path are Obj1 and Obj2, and both must still be
                    // present for the path to count.
                    var tail = localObjectsB1[E.Obj1];
                    var head = localObjectsB1[E.Obj2];
                    if (!tail.discarded && !head.discarded)
                    {
                        tail.numberOutgoing++;
                        head.numberIncoming++;
                    }
                }//end of if E is a path
            }//for each element
        }//end of Count




        /// <summary>
        /// Discard every undiscarded variable that has no incoming or no outgoing paths.
        /// </summary>
        /// <returns>true if at least one variable was discarded</returns>
        private bool TryTodiscard(CLocalObject[] localObjectsB1)
        {
            var somethingDiscarded = false;
            for (int i = 1; i < localObjectsB1.Length; ++i)
            {
                if (Pd.PDElements[i].IsVariable() && !localObjectsB1[i].discarded)
                {
                    // A variable with no undiscarded path in or out cannot lie on a cycle, so
                    // removing it cannot change whether the model is recursive.
                    if ((localObjectsB1[i].numberOutgoing == 0) || (localObjectsB1[i].numberIncoming == 0))
                    {
                        localObjectsB1[i].discarded = true;
                        somethingDiscarded = true;
                    }
                }
            }//for each element

            return somethingDiscarded;
        }//end of TryTodiscard




        private void Show(CLocalObject[] localObjectsB1)
        {
            Trace.WriteLine("------------------------------");
            for (int i = 1; i < localObjectsB1.Length; ++i)
            {
                var localObject = localObjectsB1[i];
                PDElement E = Pd.PDElements[i];
                if (E.IsVariable())
                {
                    LogWriter.WriteLog(E.NameOrCaption + " " + localObject.numberIncoming.ToString() + " " + 
                        localObject.numberOutgoing.ToString() + " " + localObject.discarded.ToString());
                }
            }
        }//end of Show




        private void Init()
        {
            ModelInfo = new CModelInfo();
        }//end of Init




        /// <summary>
        /// The set of parameter names, with all lower case for comparison purposes.
        /// This is important because the model can have a default parameter name, like 
        /// v_e1 assigned to v_v_e1 (observed exogenous variable to residual path); 
        /// later, Stan encounters a mean; then it asks for v_e1 for the mean and 
        /// chokes on it. The problem is that the lower-case letters, e vs E got
        /// mixed up, and I assumed that these would be preserved. If you replace
        /// strings containing v_e1 with v_E1, you get good Stan code. This object
        /// is used to prevent duplicates being written
        /// </summary>
        private HashSet<string> DeclaredParameterNamesLower;

        /// <summary>
        /// Create the Stan program
        /// </summary>
        /// <param name="destinationFileName"></param>
        /// <returns></returns>
        private bool WriteProgram(string destinationFileName)
        {
            var myDestinationFileName = destinationFileName == null || String.IsNullOrWhiteSpace(destinationFileName) 
                ? StanProgramFileName() : destinationFileName;

            using (StreamWriter sw = new StreamWriter(myDestinationFileName, false))
            {

                for (int ig = 1; ig <= CPublicVariables.dbGraphics.ngroups; ++ig)   // for each group
                {
                    Console.WriteLine("Group number " + ig);
                    // Group 1 is always reopened, which matches the single-group rule checked
                    // earlier.
                    CPublicVariables.dbGraphics.AdbOpenReopen(CPublicVariables.dbGraphics.ag[1]);

                    StringBuilder sb = new StringBuilder();
                    WriteDataBlock(sb);
                    WriteParametersBlock(sb);
                    WriteTransformedParametersBlock(sb);
                    // A failed model block returns before anything is written, and the using
                    // statement still closes the file, leaving it empty or truncated.
                    if (!WriteModelBlock(sb))
                        return false;
                    WriteGeneratedQuantitiesBlock(sb);

                    sw.WriteLine(sb.ToString());
                }//for each group
            }//using

            return true;
        }//end of WriteProgram



        private void WriteDataBlock(StringBuilder sb)
        {
            sb.AppendLine("data {");
            sb.AppendLine("    int<lower=0> N;");
            sb.AppendLine("    int<lower=0> K;");

            foreach (var variableName in ModelInfo.ObservedVariableNamesInModel)
            {
                
                string eName = CaseCorrect(variableName);
                sb.AppendLine("    real " + eName + "[N];");
            }
            sb.AppendLine("}");
        }//end of WriteDataBlock



        private void WriteParametersBlock(StringBuilder sb)
        {
            DeclaredParameterNamesLower = new HashSet<string> { };
            var commenter = new CCommenter(sb);
            
            sb.AppendLine();
            sb.AppendLine("parameters {");

            commenter.Init(indent1 + "// latent variables");
            foreach (var E in ModelInfo.ExogenousLatentVariables)
            {
                commenter.Show();
                // Latent variables have no data, so they are declared as parameters with one value
                // per case and are sampled alongside the model parameters.
                AppendLineIfNonNumeric(CaseCorrect(E) + "[N]", false, sb);
            }
            
            
            foreach (var E in ModelInfo.EndogenousLatentVariables)
            {
                commenter.Show();
                AppendLineIfNonNumeric(CaseCorrect(E) + "[N]", false, sb);
            }//end of for each endogenous latent variable



            commenter.Init(indent1 + "// variances of uncorrelated, exogenous, observed variables");
            foreach (var E in ModelInfo.ExogenousObservedVariables)
            {
                // Exogenous variables in a correlated subset take their variance from the cov
                // matrix, so they get no separate scalar variance here.
                if (ModelInfo.MapElementsToSubsets[E.MyIndex - 1] == null)
                {
                    commenter.Show();
                    WriteOneVariance(E, sb);
                }
            }//end of for each exogenous observed variable


            
            commenter.Init(indent1 + "// covariance matrices for exogenous variables");
            for (int subsetIndex = 0; subsetIndex < ModelInfo.CorrelatedVariableSubsets.Count; subsetIndex++)
            {
                var subset = ModelInfo.CorrelatedVariableSubsets[subsetIndex];
                var length = subset.Count;
                commenter.Show();
                // One covariance matrix is declared per correlated subset, sized to the subset;
                // CovName is 1-based, so subset 0 becomes cov1.
                sb.Append(indent1 + "cov_matrix[" + length.ToString() + "] " + CovName(subsetIndex) + ";");
                sb.Append("   //Covariance matrix for ");
                for (int i = 0; i < length; i++)
                {
                    if (i > 0)
                        sb.Append(", ");
                    sb.Append(CaseCorrect(subset[i]));
                }
                sb.AppendLine();
            }



            commenter.Init(indent1 + "// variances of uncorrelated,exogenous, latent variables");
            foreach (var E in ModelInfo.ExogenousLatentVariables)
            {
                if (ModelInfo.MapElementsToSubsets[E.MyIndex - 1] == null)
                {
                    commenter.Show();
                    WriteOneVariance(E, sb);
                }
            }//end of for each exogenous latent variable



            commenter.Init(indent1 + "// (scalar) variances of unique (residual) variables");
            foreach (var E in ModelInfo.ExogenousUniqueVariables)
            {
                commenter.Show();
                WriteOneVariance(E, sb);
            }






            commenter.Init(indent1 + "// (scalar) means of exogenous variables");
            foreach (var E in ModelInfo.ExogenousVariables)
            {
                commenter.Show();
                WriteOneMean(E, sb);
            }//end of for each exogenous variable





            commenter.Init(indent1 + "// intercepts and regression weights");
            foreach (var eEndogenous in ModelInfo.EndogenousVariables)
            {
                WriteOneEndogenousVariable(eEndogenous, sb, commenter);
            }//for each endogenous variable

            sb.AppendLine("}");

        }//end of WriteParametersBlock



        private void WriteOneExogenousVariable(PDElement E, StringBuilder sb)
        {
            WriteOneMean(E, sb);
            WriteOneVariance(E, sb);
            
        }//end of WriteOneExogenousVariable




        private void WriteOneMean(PDElement E, StringBuilder sb)
        {
            
            string meanName;
            if (String.IsNullOrEmpty(E.Value2))
            {
                meanName = GetMeanName(E);
            }
            else
            {
                meanName = E.Value2;
            }//end of if E.Value2 is blank




            AppendLineIfNonNumeric(meanName, false, sb);
        }//end of WriteOneMean






        private void WriteOneVariance(PDElement E, StringBuilder sb)
        {
            
            string varianceName;
            if (String.IsNullOrEmpty(E.Value1) && E.IsExogenousVariable())
            {
                varianceName = GetVarianceName(E);
            }
            else
            {
                varianceName = E.Value1;
            }//end of if E.Value1 is blank


            AppendLineIfNonNumeric(varianceName, true, sb);
        }//end of WriteOneVariance






        private void WriteOneEndogenousVariable(PDElement eEndogenous, StringBuilder sb, CCommenter commenter)
        {

            string interceptName;

            foreach (PDElement E in Pd.PDElements)
            {
                if (E == eEndogenous)
                {
                    if (String.IsNullOrEmpty(E.Value2))
                    {
                        interceptName = GetInterceptName(E);
                    }//end of if no parameter name has already been assigned
                    else
                    {
                        interceptName = E.Value2;
                    }//end of if the parameter has already been named
                    commenter.Show();
                    AppendLineIfNonNumeric(interceptName, false, sb);
                }//end of if E is the endogenous variable
                else if (E.o_type == Pd.PDElementType.REGWGT && Pd.PDElements[E.Obj2] == eEndogenous)
                {
                    commenter.Show();
                    AppendLineIfNonNumeric(GetRegressionWeightName(E), false, sb);
                }//end of if E is on the edge from an observed exogenous to the endog variable
            }//for each element in the diagram



        }//end of WriteOneEndogenousVariable





        private string CaseCorrect(string variableName)
        {
            try
            {
                // The original-case map is filled only while the data file is written, so
                // WriteData must run before WriteProgram; until then, and for names not in the
                // data, the name is returned unchanged.
                if (ModelInfo.OriginalCaseVariableNames.ContainsKey(variableName.ToLower()))
                {
                    return ModelInfo.OriginalCaseVariableNames[variableName.ToLower()];
                }
                else
                {
                    return variableName;
                }
            }
            catch (Exception)
            {
                return variableName;
            }

        }//end of CaseCorrect






        private string CaseCorrect(PDElement e)
        {
            return CaseCorrect(e.NameOrCaption);
        }



        private void WriteTransformedParametersBlock(StringBuilder sb)
        {
            

        }//end of WriteTransformedParametersBlock




        private string CvName(int subsetIndex)
        {
            // Helper names are 1-based to match Stan's own indexing.
            return "vector_variable_" + (subsetIndex + 1).ToString();
        }




        private string MeanName(int subsetIndex)
        {
            return "means" + (subsetIndex + 1).ToString();
        }



        private string WorkspaceName(int subsetIndex)
        {
            return "work" + (subsetIndex + 1).ToString();
        }




        private string CovName(int subsetIndex)
        {
            return "cov" + (subsetIndex + 1).ToString();
        }



        /// <summary>
        /// Append the model block of the Stan program to sb
        /// </summary>
        /// <param name="sb"></param>
        /// <returns>false if there's an error</returns>
        private bool WriteModelBlock(StringBuilder sb)
        {
            CCommenter commenter = new CCommenter(sb);

            sb.AppendLine();
            sb.AppendLine("model {");



            // These declarations come before the case loop because Stan requires local
            // declarations at the top of a block.
            commenter.Init(indent1 + "// mean vectors for correlated exogenous variables");
            for (int subsetIndex = 0; subsetIndex < ModelInfo.CorrelatedVariableSubsets.Count; subsetIndex++)
            {
                List<PDElement> subset = ModelInfo.CorrelatedVariableSubsets[subsetIndex];
                int subsetLength = subset.Count;
                commenter.Show();
                // The mean vector holds the mean parameters of the subset members in subset order,
                // and that order must match the cov matrix rows.
                sb.Append(indent1 + "vector[" + subsetLength.ToString() + "] " + MeanName(subsetIndex) + " = [");
                for (int i = 0; i < subsetLength; i++)
                {
                    if (i > 0)
                    {
                        sb.Append(", ");
                    }
                    sb.Append(GetMeanName(subset[i]));
                }//for indexWithinSubset
                sb.AppendLine("]';");
                sb.AppendLine(indent1 + "vector[" + subsetLength.ToString() + "] " + WorkspaceName(subsetIndex) + ";");
            }//for subsetIndex

            



            sb.AppendLine(indent1 + "for (i in 1:N)");
            sb.AppendLine(indent1 + "{");


            commenter.Init(indent2 + "// uncorrelated exogenous non-unique variables");
            for (int i = 1; i <= Pd.PDElements.Count; ++i)
            {
                var e = Pd.PDElements[i];
                // Only variables outside every correlated subset get scalar normal statements;
                // subset members are covered by the multi_normal statements below, and unique
                // variables get no sampling statement of their own here.
                if (e.IsExogenousVariable() && !e.IsUniqueVariable() && ModelInfo.MapElementsToSubsets[i - 1] == null)
                {
                    
                    commenter.Show();
                    sb.AppendLine(indent2 + CaseCorrect(e) + "[i] ~ normal(" + 
                        GetMeanName(e) + ", " + "sqrt(" + GetVarianceName(e) + "));");
                }//end of if uncorrelated exogenous non-unique
            }//end of for each element in the model

            commenter.Init(indent2 + "// correlated exogenous non-unique variables");
            for (int subsetIndex = 0; subsetIndex < ModelInfo.CorrelatedVariableSubsets.Count; subsetIndex++)
            {

                List<PDElement> subset = ModelInfo.CorrelatedVariableSubsets[subsetIndex];
                var subsetLength = subset.Count;

                // Each case's values for a subset are copied into the workspace vector first,
                // because multi_normal needs a vector; the transpose mark turns the row literal
                // into a column vector.
                sb.Append(indent2 + WorkspaceName(subsetIndex) + " = [");                
                for (int indexWithinSubset = 0; indexWithinSubset < subsetLength; indexWithinSubset++)
                {
                    if (indexWithinSubset > 0)
                        sb.Append(", ");
                    sb.Append(CaseCorrect(subset[indexWithinSubset]) + "[i]");
                }//for indexWithinSubset
                sb.AppendLine("]';");

            }//for subsetIndex


            for (int subsetIndex = 0; subsetIndex < ModelInfo.CorrelatedVariableSubsets.Count; subsetIndex++)
            {
                List<PDElement> subset = ModelInfo.CorrelatedVariableSubsets[subsetIndex];
                commenter.Show();
                sb.AppendLine(indent2 + WorkspaceName(subsetIndex) + " ~ multi_normal(" + 
                    MeanName(subsetIndex) + ", " + CovName(subsetIndex) + ");      //workspace");
            }//for subsetIndex



            commenter.Init(indent1 + "// endogenous variables");
            for (int i = 1; i <= Pd.PDElements.Count; ++i)
            {
                var e = Pd.PDElements[i];
                if (e.IsEndogenousVariable())
                {
                    // The linear predictor begins with the intercept and gains one
                    // "weight*variable[i]" term per non-unique predictor, in diagram element
                    // order.
                    StringBuilder interceptColumn = new StringBuilder();
                    interceptColumn.Append(GetInterceptName(e));
                    PDElement residualPath = null;
                    PDElement residualVariable = null;
                    for (int j = 1; j <= Pd.PDElements.Count; ++j)
                    {
                        PDElement p = Pd.PDElements[j];
                        if (p.o_type == Pd.PDElementType.REGWGT)
                        {
                            var head = Pd.PDElements[p.Obj2];
                            if (head == e)
                            {
                                var tail = Pd.PDElements[p.Obj1];
                                // A unique-variable tail is held back as the residual instead of
                                // being added to the linear predictor.
                                if (tail.IsUniqueVariable())
                                {
                                    residualPath = p;
                                    residualVariable = tail;
                                }//end of if tail is a unique variable
                                else if (head == e)
                                {
                                    interceptColumn.Append(" + " + GetRegressionWeightName(p) + "*" + 
                                        CaseCorrect(tail) + "[i]");
                                }
                            }//end of if target is e
                        }//end of if p is a regression weight
                    }//for each element





                    // Every endogenous variable needs exactly one unique-variable predictor,
                    // because the normal statement below takes its scale from that residual; if
                    // several unique variables point at it, only the last one found is used.
                    if ((residualPath == null) || (residualVariable == null))
                    {
                        var s = Rr.XrMacro("12166_The model cannot be exported because the dependent variable %1 has no residual (error) variable.", e.NameOrCaption);
                        Su.ErrorMessageBox(Pd.GetWindow(), s);
                        return false;
                    }
                        

                    sb.Append(indent2 + CaseCorrect(e) + "[i]");
                    sb.Append(" ~ normal(");
                    // The residual enters the mean as its path weight times its mean, and the
                    // standard deviation as the same weight times the square root of its variance;
                    // for weight w, mean m and variance v this gives normal(intercept + ... + w*m,
                    // w*sqrt(v)).
                    sb.Append(interceptColumn + " + " + GetRegressionWeightName(residualPath) + "*" + GetMeanName(residualVariable));
                    sb.Append(", ");
                    sb.Append(GetRegressionWeightName(residualPath));
                    sb.Append("*");
                    sb.Append("sqrt(" + GetVarianceName(residualVariable) + ")");
                    sb.AppendLine(");");
                }//end of if e is endogenous
            }//end of for each element
            sb.AppendLine(indent1 + "}");


            
            






            sb.AppendLine("}");
            return true;
        }//end of WriteModel







        /// <summary>
        /// Append the generated quantities block of the Stan program to sb
        /// </summary>
        /// <param name="sb"></param>
        private void WriteGeneratedQuantitiesBlock(StringBuilder sb)
        {
            CCommenter commenter = new CCommenter(sb);

            sb.AppendLine();
            sb.AppendLine("generated quantities {");

            sb.AppendLine();
            sb.AppendLine(indent1 + "// Declarations");
            foreach (PDElement E in Pd.PDElements)
            {
                if (E.IsCovariance())
                {
                    // E.Obj1 is a 1-based element index while MapElementsToSubsets is 0-based,
                    // hence the minus one; a covariance is declared here only when its first
                    // endpoint belongs to a correlated subset.
                    var subset = ModelInfo.MapElementsToSubsets[E.Obj1 - 1];
                    if (subset != null)
                    {
                        commenter.Show();
                        var subsetIndex = ModelInfo.CorrelatedVariableSubsets.IndexOf(subset);
                        sb.AppendLine(indent1 + "real " + GetCovarianceName(E) + ";");
                    }//if covariance found to correspond to exog variable
                }//end of if E is a covariance
                else
                {
                    if (E.IsExogenousVariable() && (ModelInfo.MapElementsToSubsets[E.MyIndex - 1] != null))
                    {
                        commenter.Show();
                        sb.AppendLine(indent1 + "real " + GetVarianceName(E) + ";");
                    }
                }

            }//for each e

            


            commenter.Init(indent1 + "// mutually correlated exogenous variables as vectors");
            for (int subsetIndex = 0; subsetIndex < ModelInfo.CorrelatedVariableSubsets.Count; subsetIndex++)
            {
                List<PDElement> subset = ModelInfo.CorrelatedVariableSubsets[subsetIndex];
                int subsetLength = subset.Count;
                commenter.Show();
                sb.Append(indent1 + "// measured and imputed values for ");
                for (int i = 0; i < subsetLength; i++)
                {
                    if (i > 0)
                        sb.Append(", ");
                    sb.Append(CaseCorrect(subset[i]));
                }
                sb.AppendLine();
            }
            sb.AppendLine();







            sb.AppendLine(indent1 + "// Statements");
            commenter.Init("");

            foreach (PDElement E in Pd.PDElements)
            {

                if (E.IsCovariance())
                {
                    var subset = ModelInfo.MapElementsToSubsets[E.Obj1 - 1];
                    if (subset != null)
                    {
                        commenter.Show();
                        var subsetIndex = ModelInfo.CorrelatedVariableSubsets.IndexOf(subset);
                        PDElement pathHead = Pd.PDElements[E.Obj1];
                        PDElement pathTail = Pd.PDElements[E.Obj2];
                        // Both endpoints are looked up in the same subset to give 1-based Stan
                        // matrix indices; for example, a covariance between the second and third
                        // members of subset 0 becomes cov1[2, 3].
                        sb.Append(indent1 + GetCovarianceName(E) + " = " +
                            CovName(subsetIndex) + "[" + (subset.IndexOf(pathHead) + 1).ToString() + ", " + (subset.IndexOf(pathTail) +1).ToString() + "];");
                            sb.AppendLine("   // covariance between " + CaseCorrect(pathHead) + " and " + CaseCorrect(pathTail));
                    }//if covariance found to correspond to exog variable
                }//end of if E is a covariance
                else
                {
                    if (E.IsExogenousVariable())
                    {
                        var subset = ModelInfo.MapElementsToSubsets[E.MyIndex - 1];
                        if (subset != null)
                        {
                            commenter.Show();
                            var subsetIndex = ModelInfo.CorrelatedVariableSubsets.IndexOf(subset);
                            // The variance of a correlated exogenous variable is the diagonal
                            // entry of its subset's covariance matrix, so the first member of
                            // subset 1 reads cov2[1, 1].
                            sb.AppendLine(indent1 + GetVarianceName(E) + " = " + CovName(subsetIndex) + "[" + 
                                (subset.IndexOf(E) + 1).ToString() +", " + (subset.IndexOf(E) + 1).ToString() + "];");
                            
                        }
                    }
                }

            }//for each e







            sb.AppendLine("}");

        }//end of WriteGeneratedQuantitiesBlock




        private string GetCovarianceName(PDElement e)
        {
            if (String.IsNullOrEmpty(e.Value1))
            {
                // A default covariance name joins its two endpoints in element order, giving
                // c_a_b.
                return "c_" + CaseCorrect(Pd.PDElements[e.Obj1]) + "_" + CaseCorrect(Pd.PDElements[e.Obj2]);
            }
            else
            {
                return e.Value1;
            }
        }



        private string GetMeanName(PDElement e)
        {
            if (String.IsNullOrEmpty(e.Value2))
            {
                // Means and intercepts share Value2, so an element's custom name serves as both
                // its mean and its intercept.
                return "m_" + CaseCorrect(e);
            }
            else
            {
                return e.Value2;
            }
        }//end of GetMeanName


        private string GetInterceptName(PDElement e)
        {
            if (String.IsNullOrEmpty(e.Value2))
            {
                return "i_" + CaseCorrect(e);
            }
            else
            {
                return e.Value2;
            }
        }//end of GetInterceptName


        private string GetVarianceName(PDElement e)
        {
            if (String.IsNullOrEmpty(e.Value1))
            {
                return "v_" + CaseCorrect(e);
            }
            else
            {
                return e.Value1;
            }
        }//end of GetVarianceName



        private string GetRegressionWeightName(PDElement e)
        {
            if (String.IsNullOrEmpty(e.Value1))
            {
                // A default weight name puts the head before the tail; a path from x to y becomes
                // w_y_x.
                return "w_" + CaseCorrect(Pd.PDElements[e.Obj2]) + "_" + CaseCorrect(Pd.PDElements[e.Obj1]);
            }
            else
            {
                return e.Value1;
            }
        }//end of GetRegressionWeightName




        class CCommenter
        {
            StringBuilder sb;
            private string m_comment = "";
            private bool alreadyDisplayed;
            public CCommenter(StringBuilder p_sb)
            {
                sb = p_sb;
            }
            public void Init(string p_comment)
            {
                m_comment = p_comment;
                alreadyDisplayed = false;
            }
            /// <summary>
            /// The section heading is written only before the first item, so a section with no
            /// items leaves no heading behind.
            /// </summary>
            public void Show()
            {
                if (alreadyDisplayed == false)
                {
                    alreadyDisplayed = true;
                    sb.AppendLine();
                    if (String.IsNullOrWhiteSpace(m_comment) == false)
                    {
                        sb.AppendLine(m_comment);
                    }
                }
            }//end of Show
        }//end of CCommenter


        private void AppendLineIfNonNumeric(string parameterName, bool nonNegative, StringBuilder sb)
        {


            var strIndentation = indent1;
            if ((!String.IsNullOrEmpty(parameterName)) && !MyIsNumeric(parameterName)
                && !DeclaredParameterNamesLower.Contains(parameterName.ToLower()))
            {
                // Variance parameters get a lower bound of zero; names that parse as numbers are
                // fixed values and are never declared, and a name is declared only once, compared
                // without regard to case.
                sb.AppendLine(strIndentation + "real" + (nonNegative ? "<lower=0> " : " ") + parameterName + ";");
                DeclaredParameterNamesLower.Add(parameterName.ToLower());
            }
        }//end of AppendLineIfNonNumeric






        private bool MyIsNumeric(string s)
        {
            double dummy;
            // The invariant culture keeps a fixed value such as 0.5 numeric whatever the user's
            // locale, so it is not declared as a parameter.
            return double.TryParse(s, NumberStyles.Any, CultureInfo.InvariantCulture, out dummy);

        }//end of MyIsNumeric







        private string StanBaseName()
        {
            return "ZenraraModel";
        }//end of StanBaseName


        private string StanDataFileName()
        {
            return StanFolderWithBackslash() + StanBaseName() + ".data.R";
        }//end of StanDataFileName

        private string StanProgramsFolderWithoutBackslash()
        {
            return StanFolderWithBackslash() + "Programs";
        }

        private string StanFolderWithBackslash()
        {
            return StanFolderWithoutBackslash() + "\\";
        }


        private string StanFolderWithoutBackslash()
        {
            return Path.GetDirectoryName(Pd.AmwFileName()) + "\\" + Path.GetFileNameWithoutExtension(Pd.AmwFileName()) + ".stan";
        }//end of StanFolder


        private string StanModelFileName()
        {
            return StanFolderWithBackslash() + StanBaseName() + ".stan";
        }//end of StanModelFileName


        private string StanOutputFileName()
        {
            return StanFolderWithBackslash() + "output.csv";
        }//end of StanOutputFileName



        private string ExeFileNameBackSlashes()
        {
            return StanFolderWithBackslash() + StanBaseName() + ".exe";
        }//end of ExeFileName


        private string StanProgramFileName()
        {
            return StanFolderWithBackslash() + StanBaseName() + ".stan";
        }

        private string ExeFileNameForwardSlashes()
        {
            return Su.Replace_every_string(ExeFileNameBackSlashes(), "\\", "/");
        }




        private bool DoesVariableSubsetContainAnyUniqueVariables(List<PDElement> subset)
        {
            foreach (var E in subset)
            {
                if (E.IsUniqueVariable())
                    return true;
            }//end of for each element

            return false;
        }//end of DoesVariableSubsetContainAnyUniqueVariables
    }//end of ExportStan




}
