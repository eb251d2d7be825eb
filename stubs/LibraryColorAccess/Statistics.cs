// Stand-in for LibraryColorAccess.Statistics, the reader of statistics-package data files (.sav).
// Reading that format is not rebuilt here: every file fails to open, with a message the caller shows.
namespace LibraryColorAccess
{
    public static class Statistics
    {
        /// <summary>Returns the reason the file cannot be opened (never empty).</summary>
        public static string OpenStatisticsDataFile(string fileName)
        {
            return "The statistics data file " + fileName + " cannot be opened: no reader for this file format is installed.";
        }

        public static int GetNumberOfVariables()
        {
            return 0;
        }

        public static int GetNumberOfCases()
        {
            return 0;
        }

        public static string GetVariableName(int variable1)
        {
            return "";
        }

        public static int GetVariableType(int variable1)
        {
            return 0;
        }

        public static object GetValue(int case1, int variable1)
        {
            return null;
        }

        public static void CloseDataFileIfOpen()
        {
        }

        /// <summary>No statistics file is ever open here, so there is no library error to report.</summary>
        public static void SpErrorcheck(int err)
        {
        }
    }
}
