/*
 * Passes log text to CRegSettings.LogWrite, with helpers that add a marker prefix or a timestamp
 * header.
 */
using System;
using Microsoft.VisualBasic;
using System.ComponentModel;

namespace ClassLibrary1
{
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public class LogWriter
    {
        public static Formclass_frmLogging frmLogging;

        public static void WriteLog(string s)
        {
            CRegSettings.LogWrite(s);
        }

        public static void ShouldNeverOccur(string s)
        {
            WriteLog("---> " + s);
        }

        public static void WriteLogStamped(string S)
        {
            try
            {
                string SS = "-----------------------------";
                // The entry is a separator line, a date-time line and the message joined by CRLF
                // and written in one call; any exception, including one from the write, is
                // swallowed.
                SS = SS + "\r\n" + "Date: " + DateAndTime.DateString + " " + DateAndTime.TimeString;
                SS = SS + "\r\n" + S;
                WriteLog(SS);
            }
            catch (Exception)
            {
            }
        }
    }
}
