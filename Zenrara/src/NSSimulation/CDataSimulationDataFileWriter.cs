/*
 * Writes simulated data cases to an output file, either a tab-delimited text file through the
 * Visual Basic file functions or an SPSS .sav file through DataImputationSpssDioInterface,
 * choosing by the file's extension. WriteHeader must be called before WriteModelRecord: it closes
 * the previous file, builds the column list of value names plus optional group, CaseNo and
 * SampleNo columns, and opens the new file, or reopens one already written by this instance for
 * appending. WriteModelRecord then writes each row in that column order, dispatching on
 * OutFileFormat. Every SPSS call passes its status through Chk, and Dispose or the finalizer
 * closes whatever file is open.
 */
using System;
using Microsoft.VisualBasic;

namespace Zenrara.NSSimulation;

internal class CDataSimulationDataFileWriter : IDisposable {
    private const short LOCALE_SLIST = 12;
#pragma warning disable IDE0044 // Add readonly modifier
    string ListSeparator;

    int FileNumber;
    int NVariables;
    /// <summary>
    /// Column count: the value names plus one each for group, CaseNo and SampleNo when present;
    /// WriteHeader and the header writers loop up to it.
    /// </summary>
    int NVariablesPlus;
    /// <summary>
    /// Names of every file opened by this instance; a name found here is reopened for appending
    /// instead of being overwritten.
    /// </summary>
    VBCollection colFilesWrittenTo;
    /// <summary>
    /// Compared case-insensitively in WriteHeader, so a repeat of the same name leaves the open
    /// file as it is.
    /// </summary>
    string CurrentCompletedFileName;
    string STR_CASENO;
    string STR_SAMPLENO;

    private const int FMT_NONE = 0;
    private const int FMT_TEXT = 1;
    private const int FMT_SPSSNEW = 2;
    /// <summary>
    /// Holds one of the FMT_ constants; it decides how CloseFileIfOpen closes and how
    /// WriteModelRecord writes.
    /// </summary>
    int OutFileFormat;
    int spssOutHandle = 0;           /// handle assigned by SPSS DLL when file is open
    double[] spssOutVariableHandlesB0;
    bool bCaseNo;
    bool bSampleNo;

    /// <summary>
    /// Column names and SPSS types of the last new header, kept so an appended file can look its
    /// variable handles up again.
    /// </summary>
    string[] uNames;
    int[] uTypes;
#pragma warning restore IDE0044 // Add readonly modifier

    private void Class_Initialize_Renamed() {
        ListSeparator = LocaleListSeparator();           /// ,
        // Overrides the locale value just read, so text output is always tab delimited.
        ListSeparator = "\t";                             /// Tab Delimiter
        FileNumber = 0;
        STR_CASENO = "CaseNo";
        STR_SAMPLENO = "SampleNo";
        colFilesWrittenTo = new VBCollection();
        CurrentCompletedFileName = "";
        OutFileFormat = FMT_NONE;

    }
    private bool Dispose_FDisposed = false; // To detect redundant calls

    public CDataSimulationDataFileWriter() {
        Class_Initialize_Renamed();
    }

    private bool AlreadyWrittenTo(string fileName) {

        // Reads items 1 through Count and compares without regard to case.
        for (int i = 1; i <= colFilesWrittenTo.Count; i++) {
            if (string.Equals(Convert.ToString(colFilesWrittenTo[i]), fileName, StringComparison.OrdinalIgnoreCase)) {
                return true;
            }
        }

        // Records the name on its first check, so the next check for the same name returns true.
        colFilesWrittenTo.Add(fileName);
        return false;

    }

    public void CloseFileIfOpen() {
        switch (OutFileFormat) {
            case FMT_NONE:
                break;
            case FMT_TEXT:
                FileSystem.FileClose(FileNumber);
                FileNumber = 0;
                break;
            default:
                // Reached for FMT_SPSSNEW; spssOutHandle keeps its old value after the close.
                Chk(DataImputationSpssDioInterface.spssCloseWrite(spssOutHandle));
                break;
        }
        OutFileFormat = FMT_NONE;
    }
    private string LocaleListSeparator() {
        string ListSeparator = LocaleInfo(LOCALE_SLIST);
        return ListSeparator;

    }
    /// <summary>The user's list separator (12), from the current culture.</summary>
    private string LocaleInfo(int lctype) {
        return System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator;
    }


    private bool IsSpssFile(string fileName) {
        // Takes the last four characters, so a name shorter than four characters makes Substring
        // throw.
        return string.Equals(fileName.Substring(fileName.Length - 4), ".sav", StringComparison.OrdinalIgnoreCase);
    }

    public void WriteHeader(string CompletedFileName, string[] xNames, string groupName,
            bool xbCaseNo, bool xbSampleNo) {
        // An empty name on a fresh writer matches the initial empty CurrentCompletedFileName and
        // opens nothing.
        if (string.Equals(CompletedFileName,CurrentCompletedFileName,StringComparison.OrdinalIgnoreCase)) {
            return;
        }

        CurrentCompletedFileName = CompletedFileName;
        // The format of the file being opened is taken from its name, so a reopened file gets it
        // back after CloseFileIfOpen resets OutFileFormat to FMT_NONE.
        int tempFormat = IsSpssFile(CompletedFileName) ? FMT_SPSSNEW : FMT_TEXT;
        CloseFileIfOpen();
        // The check also records the name, so a later header for the same file takes this append
        // branch.
        if (AlreadyWrittenTo(CompletedFileName)) {
            if (IsSpssFile(CompletedFileName)) {
                // Here xNames, groupName and the two flags are ignored; handles are looked up from
                // uNames and NVariablesPlus as left by the most recent new header.
                Chk(DataImputationSpssDioInterface.spssOpenAppend(CompletedFileName, ref spssOutHandle));
                spssOutVariableHandlesB0 = new double[NVariablesPlus+1];
                for (int k = 0; k < NVariablesPlus; k++) {
                    Chk(DataImputationSpssDioInterface.spssGetVarHandle(spssOutHandle, uNames[k], ref spssOutVariableHandlesB0[k]));
                }
            } else {
                FileNumber = FileSystem.FreeFile();
                FileSystem.FileOpen(FileNumber, CompletedFileName, OpenMode.Append, OpenAccess.Default, OpenShare.Default, -1);
            }       
            OutFileFormat = tempFormat;
        } else {
            NVariables = xNames.GetUpperBound(0) - xNames.GetLowerBound(0) + 1;
            bCaseNo = xbCaseNo;
            bSampleNo = xbSampleNo;
            // This first pass only counts columns to size the arrays; NVariablesPlus is then reset
            // and counted again so each optional name lands in the next free slot. Example: three
            // names, group G1, CaseNo on and SampleNo off give 5 columns: x0, x1, x2, G1, CaseNo.
            NVariablesPlus = NVariables;
            if (!string.IsNullOrEmpty(groupName)) {
                NVariablesPlus+=1;
            }
            if (bCaseNo) {
                NVariablesPlus+=1;
            }

            if (bSampleNo) {
                NVariablesPlus+=1;
            }

            uNames = new string[NVariablesPlus];
            uTypes = new int[NVariablesPlus];

            for (int i = 0; i < NVariables; i++) {
                uNames[i] = xNames[i];
            }

            NVariablesPlus= NVariables;
            if (!string.IsNullOrEmpty(groupName)) {
                NVariablesPlus+=1;
                uNames[NVariablesPlus - 1] = groupName;
                uTypes[NVariablesPlus - 1] = groupName.Length; /// Length property
            }

            if (bCaseNo) {
                NVariablesPlus+=1;
                uNames[NVariablesPlus - 1] = STR_CASENO;
                // Numeric columns get type 0, while the group column's type is the length of the
                // group name passed to this header.
                uTypes[NVariablesPlus - 1] = 0;
            }

            if (bSampleNo) {
                NVariablesPlus+=1;
                uNames[NVariablesPlus - 1] = STR_SAMPLENO;
                uTypes[NVariablesPlus - 1] = 0;
            }

            if (IsSpssFile(CompletedFileName)) {
                OutFileFormat = FMT_SPSSNEW;
                WriteHeaderSPSS(CompletedFileName, uNames, uTypes);
            } else {
                OutFileFormat = FMT_TEXT;
                WriteHeaderText(CompletedFileName, uNames);
            }
        }

    }

    private void Chk(int k) {
        if (k == 0) {
            return;
        }

        // Zero counts as success; any other status is shown in a system-modal box and then raised
        // as an exception, which stops the caller.
        _ = Interaction.MsgBox("IBM SPSS Statistics error number = " + k.ToString(), MsgBoxStyle.SystemModal);
        throw new ClassLibrary1.Su.ExceptionOldVB(1, "IBM SPSS Statistics error number = " + k.ToString());
    }

    public void WriteHeaderText(string CompletedFileName, string[] Names) {
        FileNumber = FileSystem.FreeFile();
        // Output mode starts the file empty; the names go on one line with ListSeparator between
        // them.
        FileSystem.FileOpen(FileNumber, CompletedFileName, OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1);
        for (int i = 0; i < NVariablesPlus; i++) {
            if (i != 0) {
                FileSystem.Print(FileNumber, ListSeparator);  /// The old code does not use double quotes (write)
            }

            FileSystem.Print(FileNumber, Names[i]);
        }

        FileSystem.PrintLine(FileNumber);
    }

    public void GetSpssOutVariableHandles(string[] VNamesB0) {
        spssOutVariableHandlesB0 = new double[NVariablesPlus+1];
        // The header is committed before any handle is requested; the array keeps one spare slot
        // past the last column.
        Chk(DataImputationSpssDioInterface.spssCommitHeader(spssOutHandle));
        for (int k = 0; k < NVariablesPlus; k++) {
            Chk(DataImputationSpssDioInterface.spssGetVarHandle(spssOutHandle, VNamesB0[k], ref spssOutVariableHandlesB0[k]));
        }
    }

    public void WriteHeaderSPSS(string CompletedFileName, string[] NamesB0, int[] VTypesB0) {
        Chk(DataImputationSpssDioInterface.spssOpenWrite(CompletedFileName, ref spssOutHandle));
        // Every column is declared before GetSpssOutVariableHandles commits the header.
        for (int k = 0; k < NVariablesPlus; k++) {
            Chk(DataImputationSpssDioInterface.spssSetVarName(spssOutHandle, NamesB0[k], VTypesB0[k]));
        }
        GetSpssOutVariableHandles(NamesB0);
    }



    public void WriteModelRecord(int SampleNo, double[] X0b, string groupName) {
        // With FMT_NONE, before any header or after a close, the record is not written.
        switch (OutFileFormat) {
            case FMT_SPSSNEW:
                WriteModelRecordSpssNew(SampleNo, X0b, groupName);
                break;
            case FMT_TEXT:
                WriteModelRecordText(SampleNo, X0b, groupName);
                break;
        }

    }



    public void WriteModelRecordText(int SampleNo, double[] X, string groupName) {
        // Writes the values in X, the group and the sample number. The CaseNo column, when it is
        // in the header, is left empty.
        for (int i = X.GetLowerBound(0); i <= X.GetUpperBound(0); i++) {
            if (i != X.GetLowerBound(0)) {
                FileSystem.Print(FileNumber, ListSeparator);
            }

            // X must hold NVariables values for the row to line up with the header. Example with
            // group G1, both flags on and sample 7: x0, tab, x1, tab, G1, tab, tab, 7.
            FileSystem.Print(FileNumber, Microsoft.VisualBasic.Strings.Format(X[i], ""));
        }
        if (!string.IsNullOrEmpty(groupName)) {

            FileSystem.Print(FileNumber, ListSeparator + groupName);
        }

        if (bCaseNo) {
            FileSystem.Print(FileNumber, ListSeparator);
        }

        if (bSampleNo) {
            FileSystem.Print(FileNumber, ListSeparator + SampleNo.ToString());
        }

        FileSystem.PrintLine(FileNumber);


    }

    public void WriteModelRecordSpssNew(int SampleNo, double[] X0b, string groupName) {
        int k;

        // k ends one past the last value and goes on as the column index: with three values the
        // group uses handle 3, the CaseNo slot 4 is skipped and SampleNo uses handle 5. This holds
        // only when X0b has NVariables values and groupName is non-empty exactly when the header
        // had a group column.
        for (k = X0b.GetLowerBound(0); k <= X0b.GetUpperBound(0); k++) {
            Chk(DataImputationSpssDioInterface.spssSetValueNumeric(spssOutHandle, spssOutVariableHandlesB0[k], X0b[k]));
        }

        if (!string.IsNullOrEmpty(groupName)) {
            Chk(DataImputationSpssDioInterface.spssSetValueChar(spssOutHandle, spssOutVariableHandlesB0[k], groupName));
            k++;
        }

        if (bCaseNo) {
            k++;
        }

        if (bSampleNo) {
            Chk(DataImputationSpssDioInterface.spssSetValueNumeric(spssOutHandle, spssOutVariableHandlesB0[k], SampleNo));
        }
        // Commits the values set above as one case.
        Chk(DataImputationSpssDioInterface.spssCommitCaseRecord(spssOutHandle));

    }



    ~CDataSimulationDataFileWriter(){
        // Reaching the finalizer means Dispose was not called; the assertion reports that, then
        // the file is closed anyway.
        System.Diagnostics.Trace.Assert(false, "Finalizer has been called for " + GetType().Name + ".");
        Dispose();
    }

    public void Dispose() {
        if (Dispose_FDisposed) {
            return;
        }

        // Set before closing, so a repeated call returns at once.
        Dispose_FDisposed = true;  // To detect redundant calls

        CloseFileIfOpen();

        // The file is already closed here, so the finalizer has nothing left to do.
        GC.SuppressFinalize(this);
    }
}
