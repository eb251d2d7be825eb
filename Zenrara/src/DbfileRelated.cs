/*
 * Manages the data file settings of each graphics group in CPublicVariables.dbGraphics, where
 * groups are indexed from 1 to ngroups. Setting a working data file derives a connection string
 * from the file's extension. Groups that use the default file are then pointed at it and rescanned
 * for data dimensions. Each group's settings are written and read as pairs: a marker line "!@!"
 * plus a key, followed by a value line. DbfileBeforeShow and DbfileAfterHide bracket the data
 * files dialog, taking a backup of groups and list rows before it opens and restoring them on
 * cancel. DbCallEngineWithPathDiagram turns the drawn path diagram objects into engine calls.
 */
using System;
using System.Collections.Specialized;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.IO;

using System.Windows;
using System.Windows.Forms;


using ClassLibrary1;
using Zenrara;


using LD;

using MiscZenraraTypes;





namespace Zenrara
{
    internal static class DbFileRelated
    {
        #region Dbfile dialog related items

        /// <summary>
        /// Set by SetWorkingDataFile from the working file's extension. SetDbciToWorkingFile copies
        /// it into groups that use the default data file.
        /// </summary>
        private static string dbWorkingConnect;
        /// <summary>
        /// Filled by DbfileBeforeShow and read by DbfileAfterHide. Slot 0 is unused, so that group
        /// numbers can index the array directly.
        /// </summary>
        private static CAg[] ag_backup;
        private static CListboxBackup[] listboxBackup;
        private static bool CheckDataScalingOptionsBackup;
        private static bool CheckAllowClusteringBackup;
        /// <summary>
        /// Read by DbfileAfterHide, which restores the backups when it is true and then resets it
        /// to false.
        /// </summary>
        public static bool dbfileCancel;

        /// <summary>
        /// The number of groups that already have a row in the dialog list. DbfileBeforeShow adds
        /// rows only for groups numbered above this value.
        /// </summary>
        private static int previousNgroups;

        /// <summary>
        /// DbDeleteFiles deletes every path in this collection.
        /// </summary>
        public static StringCollection FilesToDeleteWhenQuitting = new StringCollection();

        public static int GetpreviousNgroups()
        {
            return previousNgroups;
        }

        public static void SetPreviousNgroups(int ngroups)
        {
            previousNgroups = ngroups;
        }


        public static void SetWorkingDataFile(string FullPath, bool DeleteAfter)
        {
            CommandLineParser.dbDeleteDataFileFlag = DeleteAfter;
            // string.Equals against null is true only for a null name. Turning it into "" lets the
            // comparison and blank check below work.
            if (string.Equals(CPublicVariables.dbGraphics.dbWorkingFileName, null, StringComparison.OrdinalIgnoreCase))
            {
                CPublicVariables.dbGraphics.dbWorkingFileName = "";
            }

            CPathDivide pathDivide = new CPathDivide(FullPath);
            dbWorkingConnect = CDbfile.GetConnectionStringFromExtension(pathDivide.Extension);

            // A rescan happens only when the path really changes, ignoring case. The notice is
            // shown only when a non-blank file was set before, so the first assignment is silent.
            if (!string.Equals(CPublicVariables.dbGraphics.dbWorkingFileName, FullPath, StringComparison.OrdinalIgnoreCase))
            {
                if (!string.IsNullOrWhiteSpace(CPublicVariables.dbGraphics.dbWorkingFileName))
                {
                    // 315_“The working data file has been changed.
                    Rr.XrWinformsMessageBox("315_The working data file has been changed.");
                }

                // This must be assigned before the scan, because SetDbciToWorkingFile reads
                // dbWorkingFileName.
                CPublicVariables.dbGraphics.dbWorkingFileName = FullPath;
                ScanDataSetsUnconditionally();
                MformCode.UpdateOpenWindows();
            }

            // Runs even when the path did not change.
            ReportAnyNondefaultFileNameInAMW();

            if (DeleteAfter)
            {
                FilesToDeleteWhenQuitting.Add(CPublicVariables.dbGraphics.dbWorkingFileName);
            }
        }

        public static void SetWorkingSPSSDataFile(string FullPath, bool DeleteAfter)
        {
            // The flag is set before delegating so that ReportAnyNondefaultFileNameInAMW0, called
            // inside SetWorkingDataFile, shows the SPSS-specific message.
            CommandLineParser.dbSpssFlag = true;
            SetWorkingDataFile(FullPath, DeleteAfter);
        }

        /// <summary>
        /// Removes one pair of enclosing double quotes, so "\"a b\"" becomes "a b". A lone quote
        /// character has length 1 and is returned unchanged.
        /// </summary>
        public static string StripQuotes(string aString)
        {
            if (aString.Length >= 2 && aString.StartsWith("\"") && aString.EndsWith("\""))
            {
                return aString.Substring(1, aString.Length - 2);
            }
            else
            {
                return aString;
            }
        }

        /// <summary>
        /// Warns only when all three hold: a working file is set, the group names a data file, and
        /// that file is not the "...." default. The wording depends on dbSpssFlag.
        /// </summary>
        public static void ReportAnyNondefaultFileNameInAMW0(CAg G)
        {
            if (!string.IsNullOrWhiteSpace(CPublicVariables.dbGraphics.dbWorkingFileName))
            {
                if (G.Dbci.DataFileSpecified)
                {
                    if (!G.Dbci.UseDefaultDataFile)
                    {
                        if (CommandLineParser.dbSpssFlag)
                        {
                            string fmt1 = "146_The file, %1, specifies a data file (%2).";
                            string fmt2 = "147_To use Zenrara to analyze the data in the IBM SPSS Statistics data editor, please click File on the Zenrara Graphics menu, and then Data Files. In the Data Files window click the Working File button.";
                            Su.WinformsStandardMessageBox(Rr.XrMacro2(fmt1, CDbfile.TheAmwFileName, G.Dbci.FileName) + "\r\n\r\n" + Rr.Xr(fmt2));
                        }
                        else
                        {
                            System.Windows.Forms.MessageBox.Show(Rr.XrMacro3("150_The file,  %1,  specifies a data file (%2) that is not the same as the file named on the command line,  %3.",
                                 CDbfile.TheAmwFileName, G.Dbci.FileName, CommandLineParser.valueIndata), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        }
                    }
                }
            }
        }

        public static void ReportAnyNondefaultFileNameInAMW()
        {

            for (int i = 1; i <= CPublicVariables.dbGraphics.ngroups; ++i)
            {
                ReportAnyNondefaultFileNameInAMW0(CPublicVariables.dbGraphics.ag[i]);
            }

        }


        /// <summary>
        /// Reads ADRAW.qq objects 1 through NObjects in four passes: long labels, paths and
        /// covariances, variances, and then intercepts when means are estimated. The arrays are
        /// sized NObjects + 1 for this 1-based indexing.
        /// </summary>
        public static int DbCallEngineWithPathDiagram(SyleLia.ZenraraEngine ae)
        {
            bool[] ae_objsarefinished = new bool[ADRAW.NObjects + 1];
            bool[] objisomitted = new bool[ADRAW.NObjects + 1];
            for (int i = 1; i <= ADRAW.NObjects; ++i)
            {
                // Only rectangles and ellipses with a non-blank LongLabel add a label entry.
                if (ADRAW.qq[i].o_type == Pd.PDElementType.o_type_rect || ADRAW.qq[i].o_type == Pd.PDElementType.o_type_ellipse)
                {
                    if (!string.IsNullOrWhiteSpace(ADRAW.qq[i].LongLabel))
                    {
                        ae.AppendToLabelDictionary(Convert.ToString(Module1d.Label_to_zenrara(ADRAW.qq[i].NameOrCaption)), ADRAW.qq[i].LongLabel);
                    }

                }
            }
            for (int i = 1; i <= ADRAW.NObjects; ++i)
            {
                ae_objsarefinished[i] = false;
                objisomitted[i] = false;
            }
            // Marks every object that is the Obj2 end of a path, so the variance pass skips it.
            for (int i = 1; i <= ADRAW.NObjects; ++i)
            {
                if (ADRAW.qq[i].o_type == Pd.PDElementType.o_type_path)
                {
                    int k = ADRAW.qq[i].Obj2;
                    ae_objsarefinished[k] = true;
                }
            }
            // Loop over line segments and circles, generating the model.
            for (int i = 1; i <= ADRAW.NObjects; ++i)
            {
                Pd.PDElementType objecttype = ADRAW.qq[i].o_type;
                // Both ends are marked as connected, and the Obj2 name is passed first. A numeric
                // Value1 gives a fixed number, so "1" becomes Path(b, a, 1.0). Non-numeric text is
                // passed as a string, and a blank value passes no value at all.
                if (objecttype == Pd.PDElementType.o_type_path || objecttype == Pd.PDElementType.o_type_covar)
                {
                    objisomitted[ADRAW.qq[i].Obj1] = true;
                    objisomitted[ADRAW.qq[i].Obj2] = true;
                    string rightsidename = Module1d.Label_to_zenrara(ADRAW.qq[ADRAW.qq[i].Obj2].NameOrCaption);
                    string leftsidename = Module1d.Label_to_zenrara(ADRAW.qq[ADRAW.qq[i].Obj1].NameOrCaption);
                    if (objecttype == Pd.PDElementType.o_type_path)
                    {
                        if (!string.IsNullOrWhiteSpace(ADRAW.qq[i].Value1))
                        {
                            if (NumericHelper.IsNumeric(ADRAW.qq[i].Value1))
                            {
                                ae.Path(rightsidename, leftsidename, Convert.ToDouble(ADRAW.qq[i].Value1));
                            }
                            else
                            {
                                ae.Path(rightsidename, leftsidename, ADRAW.qq[i].Value1);
                            }
                        }
                        else
                        {
                            ae.Path(rightsidename, leftsidename);
                        }

                    }
                    else
                    {
                        if (!string.IsNullOrWhiteSpace(ADRAW.qq[i].Value1))
                        {
                            if (NumericHelper.IsNumeric(ADRAW.qq[i].Value1))
                            {
                                ae.Cov(rightsidename, leftsidename, Convert.ToDouble(ADRAW.qq[i].Value1));
                            }
                            else
                            {
                                ae.Cov(rightsidename, leftsidename, ADRAW.qq[i].Value1);
                            }
                        }
                        else
                        {
                            ae.Cov(rightsidename, leftsidename);
                        }
                    }
                }
            }
            // Loop over starting values in circles and squares.
            for (int i = 1; i <= ADRAW.NObjects; ++i)
            {
                // A variance is emitted only for a rectangle or ellipse that is not a path target.
                // It also needs a Value1, or no path or covariance touching it. An isolated box
                // with a blank value still gets Var(name).
                if (ADRAW.qq[i].o_type == Pd.PDElementType.o_type_rect || ADRAW.qq[i].o_type == Pd.PDElementType.o_type_ellipse)
                {
                    if (!ae_objsarefinished[i])
                    {
                        if (!string.IsNullOrWhiteSpace(ADRAW.qq[i].Value1) || !objisomitted[i])
                        {
                            string varname = Module1d.Label_to_zenrara(ADRAW.qq[i].NameOrCaption);
                            if (!string.IsNullOrWhiteSpace(ADRAW.qq[i].Value1))
                            {
                                if (NumericHelper.IsNumeric(ADRAW.qq[i].Value1))
                                {
                                    ae.Var(varname, Convert.ToDouble(ADRAW.qq[i].Value1));
                                }
                                else
                                {
                                    ae.Var(varname, ADRAW.qq[i].Value1);
                                }
                            }
                            else
                            {
                                ae.Var(varname);
                            }
                        }
                    }
                }
            }
            // Objects whose Value2 has Valuetype 2 get no intercept. The others get a double when
            // Value2 is numeric, and the raw string otherwise.
            if (ADRAW.AnalysisPropertiesForm.IsEstimatingMeans())
            {
                for (int i = 1; i <= ADRAW.NObjects; ++i)
                {
                    Pd.PDElementType otype = ADRAW.qq[i].o_type;
                    if (otype == Pd.PDElementType.o_type_rect || otype == Pd.PDElementType.o_type_ellipse)
                    {
                        if (!(MODULE1.Valuetype(ADRAW.qq[i].Value2) == 2))
                        {
                            if (NumericHelper.IsNumeric(ADRAW.qq[i].Value2))
                            {
                                ae.Intercept(Module1d.Label_to_zenrara(ADRAW.qq[i].NameOrCaption), Convert.ToDouble(ADRAW.qq[i].Value2));
                            }
                            else
                            {
                                ae.Intercept(Module1d.Label_to_zenrara(ADRAW.qq[i].NameOrCaption), ADRAW.qq[i].Value2);
                            }
                        }
                    }
                }
            }
            // Returns -1 whenever it completes.
            return -1;
        }

        /// <summary>
        /// Reads key and value pairs into group GroupNumber until the line "!@!" + target appears,
        /// ignoring case, or an unknown key appears. Returns true only for the unknown key. Connect
        /// and Connectstringnumber are cleared first, so a section without dbconnect leaves them
        /// empty.
        /// </summary>
        public static bool ExpectWithOption(CZenraraStreamReader zenraraReader, string target, int GroupNumber)
        {
            string s = null;
            // The first 3 characters are cut without checking that they are the marker. For
            // example, "!@!dbtype" becomes "dbtype". Lines of 3 or fewer characters become "" and
            // end the loop through the default case.
            int num = "!@!".Length;
            CAg tempRefParam = CPublicVariables.dbGraphics.ag[GroupNumber];
            CDbci dbci = tempRefParam.Dbci;
            dbci.Connect = "";
            dbci.Connectstringnumber = (CDatabaseFormat)(-1);
            CDatabaseFormat filetype = CDatabaseFormat.FT_NONE;
            bool isTextFile = false;
            bool diagnose = false;

            while (true)
            {
                s = zenraraReader.DoLineInput(); 
                if (string.Equals(s, "!@!" + target, StringComparison.OrdinalIgnoreCase))
                {
                    diagnose = false;
                    break;
                }
                if (s.Length > num)
                {
                    s = s.Substring(num);
                }
                else
                {
                    s = "";
                }
                int typei;
                double dblValue;
                switch (s)
                {
                    // isTextFile depends on dbname arriving before dbtype and dbtable, which is
                    // the order DbWriteAmw writes them in. When data scaling is on,
                    // SubstituteForAmyFile may replace the name through its ref argument before it
                    // is stored.
                    case "dbname":
                        s = zenraraReader.DoLineInput();
                        isTextFile = s.ToLower().EndsWith(".txt") || s.ToLower().EndsWith(".csv");
                        if (DbfileModuleCommon.global_UseDataScalingOptions)
                        {
                            CAmyFile.SubstituteForAmyFile(ref CPublicVariables.dbGraphics.dbDefaultConnect, dbci, ref filetype, ref s, GroupNumber);
                        }
                        dbci.FileName = s;
                        dbci.DataFileSpecified = true;
                        // "...." is the placeholder DbWriteAmw writes for the default data file.
                        if (string.Equals(dbci.FileName, "....", StringComparison.OrdinalIgnoreCase))
                        {
                            dbci.UseDefaultDataFile = true;
                        }
                        break;
                    case "dbtype":
                        typei = zenraraReader.InputInteger();
                        dbci.DbaseType = typei;
                        // A .txt or .csv file forces DbaseType 4, whatever value was read.
                        if (isTextFile)
                        {
                            dbci.DbaseType = 4;
                        }
                        break;
                    case "dbconnect":
                        s = zenraraReader.DoLineInput();
                        dbci.Connect = s;
                        dbci.Connectstringnumber = CDbfile.ConnectStringNumberFromConnectString(s);
                        break;
                    case "dbtable":
                        s = zenraraReader.DoLineInput();
                        dbci.TableName = s;
                        // Cuts the 4-character suffix, so "data#csv" becomes "data".
                        if (isTextFile && (dbci.TableName.ToLower().EndsWith("#txt") || dbci.TableName.ToLower().EndsWith("#csv")))
                        {
                            dbci.TableName = dbci.TableName.Substring(0, dbci.TableName.Length - 4);
                        }
                        break;
                    case "dbgvarname":
                        s = zenraraReader.DoLineInput();
                        tempRefParam.GroupingVariableName = s;
                        break;
                    case "dbgvartype":
                        typei = zenraraReader.InputInteger();
                        tempRefParam.GroupingVariableType = typei;
                        break;
                    case "dbgvaluedex":
                        typei = zenraraReader.InputInteger();
                        tempRefParam.GroupingValueIndex = typei;
                        break;
                    case "dbgvaluen":
                        dblValue = zenraraReader.InputDouble();
                        tempRefParam.GroupingValueNumeric = dblValue;
                        break;
                    case "dbgvaluec":
                        s = zenraraReader.DoLineInput();
                        tempRefParam.GroupingValueChar = s;
                        break;
                    default:
                        diagnose = true;
                        break;
                }
                if (diagnose)
                {
                    break;
                }
            }
            // Runs on both exits, including after an unknown key.
            dbci.FillIn(dbci.TableName);
            return diagnose;
        }

        /// <summary>
        /// Writes the pairs in the order ExpectWithOption expects, with dbname first. Templates and
        /// groups that use the default file get "....", which reads back as UseDefaultDataFile.
        /// Otherwise AmyFileName is preferred over FileName, written relative to ADRAW.data_path.
        /// </summary>
        public static void DbWriteAmw(CZenraraStreamWriter zenraraWriter, int GroupNumber, bool Template)
        {
            CAg localCAg = CPublicVariables.dbGraphics.ag[GroupNumber];
            CDbci localCDbci = localCAg.Dbci;
            zenraraWriter.DoPrintLine("!@!dbname");
            if (Template || localCDbci.UseDefaultDataFile)
            {
                zenraraWriter.DoPrintLine("....");
            }
            else
            {
                if (!string.IsNullOrWhiteSpace(localCDbci.AmyFileName))
                {
                    zenraraWriter.DoPrintLine(Su.RelativePath(localCDbci.AmyFileName, ADRAW.data_path));
                }
                else
                {
                    zenraraWriter.DoPrintLine(Su.RelativePath(localCDbci.FileName, ADRAW.data_path));
                }
            }
            zenraraWriter.DoPrintLine("!@!dbtype");
            zenraraWriter.DoPrintLine(localCDbci.DbaseType.ToString());
            zenraraWriter.DoPrintLine("!@!dbconnect");
            zenraraWriter.DoPrintLine(localCDbci.Connect);
            zenraraWriter.DoPrintLine("!@!dbtable");
            zenraraWriter.DoPrintLine(localCDbci.TableName);
            zenraraWriter.DoPrintLine("!@!dbgvarname");
            zenraraWriter.DoPrintLine(localCAg.GroupingVariableName);
            zenraraWriter.DoPrintLine("!@!dbgvartype");
            zenraraWriter.DoPrintLine(localCAg.GroupingVariableType.ToString());
            zenraraWriter.DoPrintLine("!@!dbgvaluedex");
            zenraraWriter.DoPrintLine(localCAg.GroupingValueIndex.ToString());
            zenraraWriter.DoPrintLine("!@!dbgvaluen");
            zenraraWriter.DoPrintLine(localCAg.GroupingValueNumeric.ToString());
            zenraraWriter.DoPrintLine("!@!dbgvaluec");
            zenraraWriter.DoPrintLine(localCAg.GroupingValueChar);
        }

        public static string TitleFromFileAndTable(string fileName, string tableName)
        {
            // Compared in lower case, so ".XLSX" matches. Other files, such as "data.csv", give a
            // title of the file name alone.
            string ext = Path.GetExtension(fileName).ToLower();
            if (ext == ".xls" || ext == ".xlsx" || ext == ".rdata" || ext == ".accdb" || ext == ".mdb")
            {
                return fileName + " : " + Su.RemoveAnyTrailingDollars(tableName);
            }
            else
            {
                return fileName;
            }
        }

        public static string TitleFromDbci()
        {
            // Uses the group ADRAW.gCurrentGroup.
            return TitleFromFileAndTable(CPublicVariables.dbGraphics.ag[ADRAW.gCurrentGroup].Dbci.FileName, CPublicVariables.dbGraphics.ag[ADRAW.gCurrentGroup].Dbci.TableName);
        }

        /// <summary>
        /// Does nothing when no working file is set. The main window title changes only when the
        /// data-focus option is checked. FillIn receives an empty table name.
        /// </summary>
        public static void SetDbciToWorkingFile(CAg G )
        {
            if (!String.IsNullOrWhiteSpace(CPublicVariables.dbGraphics.dbWorkingFileName))
            {
                G.Dbci.Connect = dbWorkingConnect;
                G.Dbci.FileName = CPublicVariables.dbGraphics.dbWorkingFileName;
                if (ADRAW.InterfacePropertiesForm.CheckDataFocus.Checked)
                {
                    ADRAW.mf_wpf.Title = TitleFromFileAndTable(G.Dbci.FileName, G.Dbci.TableName);
                }

                G.Dbci.FillIn("");

            }
        }

        /// <summary>
        /// Scans only groups that have no observed variables yet. It stops at the first error and
        /// returns it through DisplayOnceOnly, and returns "" when every scan succeeds.
        /// </summary>
        public static string ScanDataSetsIfNotAlreadyDone()
        {
            string s = "";

            for (int i = 1; i <= CPublicVariables.dbGraphics.ngroups; ++i)
            {
                if (CPublicVariables.dbGraphics.ag[i].ObservedVariablesB1.Count == 0)
                {
                    if (CPublicVariables.dbGraphics.ag[i].Dbci.UseDefaultDataFile)
                    {
                        SetDbciToWorkingFile(CPublicVariables.dbGraphics.ag[i]);
                    }
                    s = GetDataDimensionsOrInitialize(CPublicVariables.dbGraphics.ag[i], true);
                    if (!string.IsNullOrEmpty(s))
                    {
                        return Su.DisplayOnceOnly(s);
                    }
                }
            }
            return s;
        }

        /// <summary>
        /// Scans every group with needWorkingDataFile false, and discards each returned message.
        /// </summary>
        public static void ScanDataSetsUnconditionally()
        {
            for (int i = 1; i <= CPublicVariables.dbGraphics.ngroups; ++i)
            {
                if (CPublicVariables.dbGraphics.ag[i].Dbci.UseDefaultDataFile)
                {
                    SetDbciToWorkingFile(CPublicVariables.dbGraphics.ag[i]);
                }
                GetDataDimensionsOrInitialize(CPublicVariables.dbGraphics.ag[i], false);
            }
        }

        public static string GetDataDimensionsOrInitialize(CAg G, bool needWorkingDataFile)
        {
            string message = "";

            // For DbaseType 3, the R engine is checked first. Without one, the dimensions are
            // cleared and an error is returned before any scan.
            if (G.Dbci.DbaseType == 3)
            {
                if (RReader.GetREngine(false, G.Dbci.FileName) == null)
                {
                    CPublicVariables.dbGraphics.DbClearDataDimensions(G);
                    return Su.DisplayOnceOnly(CDbfile.GetErrorMessageCannotReadRFile(G.Dbci.FileName));
                }
            }

            message = CPublicVariables.dbGraphics.GetDataDimensions(G, true, needWorkingDataFile);


            // Errors that mention the Jet OLE DB provider get an install hint appended.
            if (message.ToLower().Contains("microsoft.jet.oledb"))
            {
                message = message + "\n\n" + Su.GetMessageYouMayNeedToInstall();
            }


            // Any error clears the group's dimensions. needWorkingDataFile chooses between
            // displaying the message once and only marking it as already displayed.
            if (!string.IsNullOrEmpty(message))
            {
                CPublicVariables.dbGraphics.DbClearDataDimensions(G);
                if (needWorkingDataFile)
                {
                    message = Su.DisplayOnceOnly(message);
                }
                else
                {
                    message = Su.MarkAlreadyDisplayed(message);
                }
            }
            return message;
        }

        /// <summary>
        /// Prepares the data files dialog. Rows are added only for groups created since the last
        /// call. For example, with previousNgroups at 2 and ngroups at 3, only group 3 gets a row.
        /// </summary>
        public static void DbfileBeforeShow()
        {
            ag_backup = new CAg[CPublicVariables.dbGraphics.ngroups + 1];
            listboxBackup = new CListboxBackup[CPublicVariables.dbGraphics.ngroups + 1];

            for (int gg = GetpreviousNgroups() + 1, loopTo1 = CPublicVariables.dbGraphics.ngroups; gg <= loopTo1; gg++)
            {
                ag_backup[gg] = new CAg();
                if (CPublicVariables.dbGraphics.ag[gg].Dbci.UseDefaultDataFile)
                {
                    SetDbciToWorkingFile(CPublicVariables.dbGraphics.ag[gg]);
                }
                GetDataDimensionsOrInitialize(CPublicVariables.dbGraphics.ag[gg], false);

                ADRAW.Dbfile.ListView1.Items.Add(new Formclass_Dbfile.DbfileListItem());
                MakeString(gg);
            }
            // Selects the first group's row.
            ADRAW.Dbfile.ListView1.SelectedIndex = 0;
            SetPreviousNgroups(CPublicVariables.dbGraphics.ngroups);
            CheckDataScalingOptionsBackup = ADRAW.Dbfile.CheckDataScalingOptions.IsChecked.GetValueOrDefault();
            CheckAllowClusteringBackup = ADRAW.Dbfile.CheckAllowClustering.IsChecked.GetValueOrDefault();
            // Copies every group and its list row, so a cancel can restore both. listboxBackup
            // holds structs, so each element's fields can be assigned in place.
            for (int gg = 1; gg <= CPublicVariables.dbGraphics.ngroups; ++gg)
            {
                ag_backup[gg] = new CAg();
                ag_backup[gg].OpEquals(CPublicVariables.dbGraphics.ag[gg]);
                Formclass_Dbfile.DbfileListItem item = ((Formclass_Dbfile.DbfileListItem)ADRAW.Dbfile.ListView1.Items[(gg - 1)]);
                listboxBackup[gg].s0 = item.GroupName;
                listboxBackup[gg].s1 = item.File;
                listboxBackup[gg].s2 = item.Variable;
                listboxBackup[gg].S3 = item.Value;
                listboxBackup[gg].S4 = item.N;
            }

            if (CLocalDataViewEditor.TheDataViewEditorFormNeedsCreating())
            {
                // It was closed and disposed, or it was never created.
            }
            else
            {
                // The editor form is closed and nulled, so the next use re-creates it from the
                // settings chosen in the dialog.
                CLocalDataViewEditor.theDataViewEditorForm.Close();
                CLocalDataViewEditor.theDataViewEditorForm = null;
            }


            ADRAW.Dbfile.MakeSureOnScreen();
        }

        /// <summary>
        /// Holds the five displayed columns of one list row.
        /// </summary>
        private struct CListboxBackup
        {
            public string s0;
            public string s1;
            public string s2;
            public string S3;
            public string S4;
        }

        /// <summary>
        /// On cancel, restores the two check boxes, each group through OpEquals, and each list row.
        /// Otherwise, any group that differs from its backup, or any changed global option, marks
        /// the document dirty.
        /// </summary>
        public static void DbfileAfterHide()
        {
            if (dbfileCancel)
            {
                ADRAW.Dbfile.CheckDataScalingOptions.IsChecked = CheckDataScalingOptionsBackup;
                ADRAW.Dbfile.CheckAllowClustering.IsChecked = CheckAllowClusteringBackup;
                for (int gg = 1; gg <= CPublicVariables.dbGraphics.ngroups; ++gg)
                {
                    CPublicVariables.dbGraphics.ag[gg].OpEquals(ag_backup[gg]);
                    Formclass_Dbfile.DbfileListItem item = ((Formclass_Dbfile.DbfileListItem)ADRAW.Dbfile.ListView1.Items[(gg - 1)]);
                    item.GroupName = listboxBackup[gg].s0;
                    item.File = listboxBackup[gg].s1;
                    item.Variable = listboxBackup[gg].s2;
                    item.Value = listboxBackup[gg].S3;
                    item.N = listboxBackup[gg].S4;
                }
                dbfileCancel = false;
            }
            else
            {
                // Redraws output controls for each changed group.
                for (int gg = 1; gg <= CPublicVariables.dbGraphics.ngroups; ++gg)
                {
                    if (ag_backup[gg].Different(CPublicVariables.dbGraphics.ag[gg]))
                    {
                        Module1d.Make_dirty(3);
                        GRAPHOUT.InvalidateAllOutputControls();
                    }
                }


                if (DbfileModuleCommon.global_UseDataScalingOptions != ADRAW.Dbfile.CheckDataScalingOptions.IsChecked.GetValueOrDefault())
                {
                    DbfileModuleCommon.global_UseDataScalingOptions = ADRAW.Dbfile.CheckDataScalingOptions.IsChecked.GetValueOrDefault();
                    Module1d.Make_dirty(3);
                }
                if (DbfileModuleCommon.global_AllowClustering != ADRAW.Dbfile.CheckAllowClustering.IsChecked.GetValueOrDefault())
                {
                    DbfileModuleCommon.global_AllowClustering = ADRAW.Dbfile.CheckAllowClustering.IsChecked.GetValueOrDefault();
                    Module1d.Make_dirty(3);
                }

                // Runs after any accept, whether or not anything changed.
                MODULE2.EnableBasedOnDataScalingUse();

            }

        }

        public static void DbProblems()
        {
            DbfileBeforeShow();
        }

        /// <summary>
        /// A non-blank keepscr environment variable skips all deletion. Otherwise each listed file,
        /// plus the program's data file, is deleted, and then the temp folder is removed with its
        /// contents. Each failure is ignored, so one locked file does not stop the rest.
        /// </summary>
        public static void DbDeleteFiles()
        {
            if (!String.IsNullOrWhiteSpace(Environment.GetEnvironmentVariable("keepscr")))
            {
                return;
            }

            FilesToDeleteWhenQuitting.Add(CDbfile.GetZenraraDataFileName());
            // The 1-based counter maps to the collection's 0-based index.
            for (int gg = 1; gg <= FilesToDeleteWhenQuitting.Count; ++gg)
            {
                try
                {
                    System.IO.File.Delete(FilesToDeleteWhenQuitting[gg - 1]);
                }
                catch (Exception)
                {
                }
            }
            try
            {
                System.IO.Directory.Delete(GetPaths.ZenraraTemp(), true);
            }
            catch (Exception)
            {

            }
        }

        /// <summary>
        /// Fills list row GroupNumber - 1. It also copies the name from the main form's group list
        /// back into the group.
        /// </summary>
        public static void MakeString(int GroupNumber)
        {
            Formclass_Dbfile.DbfileListItem item = ((Formclass_Dbfile.DbfileListItem)ADRAW.Dbfile.ListView1.Items[GroupNumber - 1]);
            CPublicVariables.dbGraphics.ag[GroupNumber].Name = ADRAW.cmf.MFGroupList.ItemString(GroupNumber - 1);
            item.GroupName = CPublicVariables.dbGraphics.ag[GroupNumber].Name;

            item.File = CPublicVariables.dbGraphics.Adbtablenamefordisplay(CPublicVariables.dbGraphics.ag[GroupNumber]);


            // A GroupingVariableIndex of 0 leaves the variable column blank.
            string aValue = CPublicVariables.dbGraphics.ag[GroupNumber].GroupingVariableIndex == 0 ? "" : CPublicVariables.dbGraphics.ag[GroupNumber].GroupingVariableName;
            item.Variable = aValue;

            // The value column is blank when either the variable index or the value index is 0.
            if (CPublicVariables.dbGraphics.ag[GroupNumber].GroupingVariableIndex == 0 || CPublicVariables.dbGraphics.ag[GroupNumber].GroupingValueIndex == 0)
            {
                aValue = "";
            }
            else
            {
                // For type 0, the numeric value is shown, or "missing" when it equals the
                // missing-value sentinel. Other types show the character value with trailing
                // spaces trimmed, or "<missing>" when it is empty.
                if (CPublicVariables.dbGraphics.ag[GroupNumber].GroupingVariableType == 0)
                {
                    if (CPublicVariables.dbGraphics.ag[GroupNumber].GroupingValueNumeric == LD.CDbfile.GetZenraraMissingValue())
                    {
                        aValue = Rr.Xr("151_missing");
                    }
                    else
                    {
                        aValue = Convert.ToString(CPublicVariables.dbGraphics.ag[GroupNumber].GroupingValueNumeric.ToString()).TrimStart(' ');
                    }
                }
                else
                {
                    aValue = CPublicVariables.dbGraphics.ag[GroupNumber].GroupingValueChar.TrimEnd(' ');
                    if (string.IsNullOrEmpty(aValue))
                    {
                        aValue = Rr.Xr("152_<missing>");
                    }
                }
            }
            item.Value = aValue;

            item.N = CPublicVariables.dbGraphics.GroupNRatio(CPublicVariables.dbGraphics.ag[GroupNumber]);

            ADRAW.Dbfile.ListView1.Items.Refresh();
        }



        /// <summary>
        /// Always throws ExceptionOldVB with the source "pd" and the untranslated description.
        /// </summary>
        public static void TranslateRaise(string untranslatedDescription, object HelpFile = null, object HelpContext = null)
        {
            throw new Su.ExceptionOldVB("pd", untranslatedDescription);
        }

        /// <summary>
        /// Always throws, tagging the exception with the given number and this method's name as its
        /// source.
        /// </summary>
        public static void Raise99(int ErrorNumber, string translatedErrorMessage)
        {
            throw new Su.ExceptionOldVB(ErrorNumber, "DbFileRelated.Raise99", translatedErrorMessage);
        }

        #endregion
    }
}
