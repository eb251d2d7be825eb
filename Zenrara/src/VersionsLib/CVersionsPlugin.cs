namespace VersionsLib
{
    using Zenrara;
    using ClassLibrary1;
    using System;
    using System.Collections.ObjectModel;
    using System.ComponentModel.Composition;
    using System.IO;
    using System.IO.Compression;
    using System.Windows;
    using System.Xml;
    using VersionsOptionsLib;
    using static Zenrara.Pd;

    // CVersionsPlugin class
    internal static class CVersionsPlugin
    {
        //
        // Class variables
        //
        static CVersionCommit theAddNewCommitClass = null;

        /// <summary>
        /// Holds the version list shown by the history window.
        /// </summary>
        internal static ObservableCollection<CSuperCommit> AllSuperCommits { get; set; }

        //
        // Methods
        // 

        #region MainSub
        // 
        // MainSub
        // 
        public static int MainSub() {

            // No versions can be shown until a path diagram file name is known.
            if (String.IsNullOrWhiteSpace(Pd.AmwFileName()))
            {
                Su.ErrorMessageBox(Pd.GetWindow(), Rr.Xr("40274_No model has been specified."));
                return 1;
            }

            // A true result from FileOpen stops here and returns 1 without showing the window.
            bool b = Pd.FileOpen(Pd.AmwFileName()); 
            if (b)
            {
                return 1;
            }

            // The working file is set before the window is created, so the window opens on the
            // current diagram.
            SetWorkingFile(Pd.AmwFileName());

            theZenraraVersionsWindow = new VersionsLib.ZenraraVersionsWindow(); 
            theZenraraVersionsWindow.ShowDialog(); 
            return 0;

        } // end of MainSub
        #endregion

        #region Path and file names etc.
        // 
        // ConvertToZipPath
        // 
        internal static string ConvertToZipPath(string filePath) {

            // The history archive sits beside the diagram under the same base name, with the
            // extension changed to "ZenraraHistory".
            return System.IO.Path.ChangeExtension(filePath, "ZenraraHistory"); 

        } // end of ConvertToZipPath
        #endregion

        #region Working File handling
        // 
        // GetWorkingFolder
        //
        internal static string GetWorkingFolder() {
            // Every derived path comes from WorkingFilePath; while it is still the initial "",
            // these calls do not yield a usable folder.
            return System.IO.Path.GetDirectoryName(WorkingFilePath);
        } // end of GetWorkingFolder

        // 
        // GetPathDotGit 
        // 
        internal static string GetPathDotGit() {
            string workingFolder = GetWorkingFolder(); 
            return System.IO.Path.Combine(workingFolder,@".git"); 
        } // end of GetPathDotGit

        // 
        // GetWorkingGitFolder
        //
        internal static string GetWorkingGitFolder() {
            return System.IO.Path.ChangeExtension(WorkingFilePath, "gitfolder");
        } // end of GetWorkingGitFolder

        // 
        // GetWorkingFileName
        //
        internal static string GetWorkingFileName() {
            return System.IO.Path.GetFileName(WorkingFilePath); 
        } // end of GetWorkingFileName

        // 
        // GetWorkingFilePath
        //
        internal static string GetWorkingFilePath() {
            return WorkingFilePath;
        } // end of GetWorkingFilePath
        #endregion

        #region Methods to intercept the standard ZENRARA calls to read and write files
        #region Reaction to saving a .amw path diagram
        internal static void Pd_AmwFileWritten(string filename, bool IsTemplate)
        {
            // Template saves never create a version.
            if (!IsTemplate)
            {
                AmwFileWritten(filename);
            }
        } // end of Pd_AmwFileWritten

        // 
        // AmwFileWritten 
        // 
        static void AmwFileWritten(string filePath)
        {

            // A new version is recorded for every record option except No.
            if (VersionsOptionsLib.CVersionsOptionsPlugin.RecordOption == VersionsOptionsLib.CVersionsOptionsPlugin.RecordOptions.No)
            {
                // Don't make a new commit. 
            }
            else
            {
                CommitTheSavedModel(filePath); // Make a new commit of the saved path diagram.
            }               

        } // end of AmwFileWritten
        #endregion

        #region Reaction to reading a .amw path diagram
        // 
        // Pd_AmwFileRead 
        // 
        internal static void Pd_AmwFileRead(string filePath)
        {
            string t = System.IO.Path.GetExtension(filePath);
            // The comparison is case-sensitive, so ".AMT" is treated as an ordinary diagram file.
            if (t      == @".amt") // We are looking at the initial example path diagram, not any model the user has opened
            {
                
                // Opening the example diagram must not replace the working file of the user's
                // model.
                return;
            }
            else if (filePath != GetWorkingFilePath())
            {
                SetWorkingFile(filePath);
            }
        } // end of Pd_AmwFileRead
        #endregion

        #region Message boxes
        /// <summary>
        /// Unused when events handling changed
        /// </summary>
        /// <param name="messageID"></param>
        /// <param name="prompt"></param>
        /// <param name="theMessageBoxResult"></param>
        internal static void Unused_Pd_AboutToShowMsgBox(int messageID, string prompt, ref System.Windows.MessageBoxResult theMessageBoxResult)
        {
            Su.StandardMessageBox(Rr.Xr("12199_You can't view previous versions of the model at this time because the current version of the model (the version that you are working on now) has unsaved changes. Save your changes and then you will be able to view previous versions."));
            theMessageBoxResult = MessageBoxResult.Cancel;

        } // end of Unused_Pd_AboutToShowMsgBox
        #endregion 
        #endregion

        #region Working file management 
        // 
        // SetWorkingFile 
        // 
        static void SetWorkingFile(string filePath) {

            WorkingFilePath = filePath; 
            return; 

        } // end of SetWorkingFile
        #endregion

        #region Commit the new version   
        // 
        // CommitTheSavedModel
        // 
        public static void CommitTheSavedModel(string filePath) {

            // Saving can change the diagram's path, so the working file is set again before the
            // results file name is derived from it.
            SetWorkingFile(filePath); 

            // 
            // Get the caption information in the correct order
            // 
            string[] anscaptions = new string[] { };

            string[] unusedTypedCaptions = new string[] { }; 

            GetModels(ref anscaptions, ref unusedTypedCaptions); 

            // 
            // Set ann comment 
            // 
            theAddNewCommitClass = new CVersionCommit(); 


            // The message begins with an empty string followed by a newline, so the committed text
            // always starts with a line break before the captions.
            string command = "";


            command = command + Environment.NewLine + GetCaptions();


            command = command + Environment.NewLine + DateTime.Now.ToString();

            // Add the AMP summary info. 
            string ampFilename = System.IO.Path.ChangeExtension(WorkingFilePath, "amp");

            string line;
            string model;
            string chi;
            string df;
            // The summary block is added only when the results file exists and IsDirtyAmp()
            // returns less than 2, so a version saved without matching results carries no
            // chi-square line at all.
            if (File.Exists(ampFilename) && IsDirtyAmp() < 2)
            {
                command += Environment.NewLine;

                using (StreamReader sampfile = new StreamReader(ampFilename))
                {
                    string first_model = "";
                    model = "";
                    chi = "";
                    df = "";

                    // The results file is read line by line until ReadLine returns null; lines
                    // that match none of the four prefixes are ignored.
                    for (; ; )
                    {
                        line = sampfile.ReadLine();

                        if (line == null) { break; };

                        // Each "$model=" line sets the current model, and the first one seen
                        // becomes first_model; later "$cmin=", "$df=" and "$npar=" lines are kept
                        // only while the current model equals it.
                        if (line.StartsWith("$model=")) {

                            model = line.Substring(7);

                            // If the first name read is empty, first_model stays empty and the
                            // next "$model=" line takes its place instead.
                            if (string.IsNullOrEmpty(first_model))
                            {
                                first_model = model;
                            }

                            continue;

                        } // end of if line.startswith 

                        if (line.StartsWith("$cmin="))
                        {
                            if (model == first_model)
                            { // Only process information about the first model in an .amw file
                                chi = line.Substring(6);
                            }

                            continue;

                        } // end of if line.startswith 

                        if (line.StartsWith("$df="))
                        {
                            if (model == first_model)
                            { // Only process information about the first model in an .amw file
                                df = line.Substring(4);
                            }

                            continue;

                        } // end of if line.startswith 

                        // "$npar=" is what writes the summary line, so chi and df must appear
                        // before it within a model's block. For model "Default" with "$cmin=12.3"
                        // and "$df=4", the line is "Default: Chi square = 12.3 df = 4". If two
                        // blocks share the first model's name, one line is written for each.
                        if (line.StartsWith("$npar="))
                        {
                            if (model == first_model)
                            { // Only process information about the first model in an .amw file
                                command = command + Environment.NewLine + model + ": Chi square = " + chi + " df = " + df;
                            }
                            continue;

                        } // end of if line.startswith 

                    } // end of for( ; ; ) 
                }

            } // end of if (File.Exists(ampFilename)) 


            // The count passed is one less than the number of entries GetModels returned, so three
            // entries are reported as "2 models".
            command = command + Environment.NewLine + NModels(anscaptions.Length - 1);


            command = command + ", " + NGroups(GetNGroups());

            //
            string userDescription = GetTextBox("AnalysisPropertiesForm", "DescribeText").Text.Trim();
            // The separator and the description are added only when the description is not empty
            // after trimming.
            if (userDescription != "")
            {
                command = command + Environment.NewLine + "------------------------------------------------------";
                command = command + Environment.NewLine + userDescription;
            }


            // The commit is made through a new CVersionCommit created on every save.
            theAddNewCommitClass.CommitTheWorkingModel(command);


            return; 
        } // end of CommitTheSavedModel

        #region Formatting of commit caption functions
        // 
        // GetCaptions
        // 
        private static string GetCaptions() {

            string s = "";

            foreach( PDElement pDElement in PDElements) {

                // Only captions whose text begins with "^" are included, and the "^" is removed.
                // For "^Run A" and "^Run B" the result is "Run A", a line of four dashes, then
                // "Run B".
                if (pDElement.IsCaption() && pDElement.NameOrCaption.StartsWith(@"^")) {

                    if (string.IsNullOrEmpty(s)) {
                        s = pDElement.NameOrCaption.Substring(1);
                    }
                    else {
                        s = s + Environment.NewLine + ShortDashes + Environment.NewLine + pDElement.NameOrCaption.Substring(1);
                    }

                } // end if IsCaption

            } // end foreach element

            // Trimming removes the surrounding whitespace, so a diagram with no "^" captions
            // contributes an empty line.
            return s.Trim();

        } // end of GetCaptions

        // 
        // NModels
        // 
        static string NModels(int n) {

            // Only 1 takes the singular wording; 0 and negative counts use the plural macro.
            if (n == 1) {
                return Rr.Xr("12200_1 model"); 
            }

            return Rr.XrMacro("12201_%1 models", n.ToString());

            } // end of NModels

        // 
        // NGroups
        // 
        static string NGroups(int n) {

            if (n == 1) {
                return Rr.Xr("12202_1 group"); 
            }

            return Rr.XrMacro("12203_%1 groups", n.ToString());

        } // end of NGroups 
        #endregion
        #endregion 

        #region Method to run stand alone inside a C# Windows project
        // 
        // Unused_StandAlone
        // 
        public static int Unused_StandAlone() { 

            ZenraraVersionsWindow versionsWindow = new VersionsLib.ZenraraVersionsWindow(); 
            versionsWindow.ShowDialog(); 
            return 0; 

        } // end of Unused_StandAlone
        #endregion 

        #region Local data
        static readonly string ShortDashes = @"----";

        internal static ZenraraVersionsWindow theZenraraVersionsWindow = null; 
        public static string WorkingFilePath = "";
        #endregion 

        /// <summary>
        /// The values mark the open and save stages for which some steps are skipped.
        /// </summary>
        enum SkipEnum
        { // Fine-tunes situations where you don't want all the methods to run. 
            None,                // All methods are processed
            AttemptFileOpen,     // We are opening the working file
            FileOpenOk,          // We want to skip one method in the normal case, where the current user asked to view 
                                 // the History window.
            FileOpenErrorOrCancel, // We are not exiting in a normal way, don't do these steps and show an error/message
                                 // instead in certain conditions -- but not in all cases (If we opened the 
                                 // working file this time, we want to do it), but that is what this enumeration is for. 
            AttemptFileSave,      // The working file was written, normally. 
            FileSaveOk,           // The working file has been written. 
            FileSaveErrorOrCancel, // We are not exiting in a normal way, don't do these steps? 
        }


    } // end of class CVersionsPlugin
} // end of namespace VersionsLib
