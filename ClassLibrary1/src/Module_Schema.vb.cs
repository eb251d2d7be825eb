/*
 * Guesses a text line's field delimiter by testing tab, then comma, then semicolon, and falls back
 * to tab when none appears.
 */
using System;
using System.Runtime.InteropServices;

namespace ClassLibrary1
{
    public static class ModuleSchema
    {
        [DllImport("kernel32", EntryPoint = "GetLocaleInfoA", CharSet = CharSet.Ansi, SetLastError = true, ExactSpelling = true)]
        private static extern int GetLocaleInfo(int Locale, int lctype, string lpLCData, int cchData);
        public static string Schema_DelimiterFromFirstLine(string FirstLine)
        {
            // IndexOf gives -1 when absent, so +1 > 0 means found; for "a,b;c" the comma wins.
            if (FirstLine.IndexOf("\t") + 1 > 0)
                return "\t";
            else if (FirstLine.IndexOf(",") + 1 > 0)
                return ",";
            else if (FirstLine.IndexOf(";") + 1 > 0)
                return ";";
            else
                return "\t";
        }
    }
}
