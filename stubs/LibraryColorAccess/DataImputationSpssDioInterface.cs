// Stand-in for the native writer of statistics-package data files (.sav) used by imputation and
// simulation. The native library does not exist here: every call returns a nonzero status, which the
// callers report as an error writing the file.
public static class DataImputationSpssDioInterface
{
    public const int CannotWrite = 1;

    public static int spssOpenWrite(string fileName, ref int handle) { handle = 0; return CannotWrite; }
    public static int spssOpenWriteCopy(string fileName, string oldFileName, ref int handle) { handle = 0; return CannotWrite; }
    public static int spssOpenAppend(string fileName, ref int handle) { handle = 0; return CannotWrite; }
    public static int spssSetVarName(int handle, string name, int varType) { return CannotWrite; }
    public static int spssCommitHeader(int handle) { return CannotWrite; }
    public static int spssGetVarHandle(int handle, string name, ref double varHandle) { return CannotWrite; }
    public static int spssGetNumberofVariables(int handle, ref int numVars) { return CannotWrite; }
    public static int spssSetValueNumeric(int handle, double varHandle, double value) { return CannotWrite; }
    public static int spssSetValueChar(int handle, double varHandle, string value) { return CannotWrite; }
    public static int spssCommitCaseRecord(int handle) { return CannotWrite; }
    public static int spssCloseWrite(int handle) { return CannotWrite; }
}
