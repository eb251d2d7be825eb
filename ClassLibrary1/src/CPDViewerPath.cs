/*
 * Picks a folder for the viewer in order: the configured path if it exists, then the culture's
 * Examples folder, then the user profile, logging each candidate. The profile is returned without
 * an existence check, and SetValue writes the config only on a real change.
 */
using System;
using System.IO;

namespace ClassLibrary1
{

    public class CPDViewerPath
    {
        static string candidate = "";

        public static string GetValue()
        {
            Su.ClearAppDataOneTime();

            candidate = CConfig.Config.PDViewerPath;
            LogWriter.WriteLog(@"candidate1 = " + candidate);
            if (NoSuchDirectory(candidate))
            {
                candidate = GetPaths.Examples();
                LogWriter.WriteLog(@"candidate2 = " + candidate);
                if (NoSuchDirectory(candidate))
                {
                    candidate = System.Environment.GetFolderPath(System.Environment.SpecialFolder.UserProfile);
                    LogWriter.WriteLog(@"candidate3 = " + candidate);
                }
            }
            return candidate;
        }

        /// <summary>
        /// Null, empty and non-existent paths all count as missing, so a blank setting falls
        /// through to the next candidate.
        /// </summary>
        static bool NoSuchDirectory(string candidate)
        {
            return string.IsNullOrEmpty(candidate) || !Directory.Exists(candidate);
        }

        /// <summary>
        /// Returns false and leaves the config untouched when the new value equals the stored one
        /// ignoring case; true means the value was written.
        /// </summary>
        public static bool SetValue(string newValue)
        {
            if (string.Equals(newValue, CConfig.Config.PDViewerPath, StringComparison.OrdinalIgnoreCase))
            {
                return false;
            }
            else
            {
                CConfig.Config.PDViewerPath = newValue;
                return true;
            }
        }
    }
}
