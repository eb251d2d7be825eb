/*
 * Builds the folder and file paths the library uses. Program paths come from this assembly's
 * folder. Data folders come from Su.GetAppDataPath() plus a Japanese or English subfolder chosen
 * by the current culture. Temporary folders come from the system temp path. The program folder and
 * both temp folders are computed once and kept in static fields, where an empty string means not
 * yet computed. Per-process names use InstanceID, so processes running at the same time get
 * separate temp folders and pseudo-data files.
 */
using System;
using System.Reflection;
using System.IO;
using System.Diagnostics;
using System.ComponentModel;

    namespace ClassLibrary1
    {
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public class GetPaths
        {
            /// <summary>
            /// Empty until the first ProgramPath call; the cache is a plain static field with no
            /// locking.
            /// </summary>
            static string localPgmPath = "";
        static string localClientPath = "";


        public static string ProgramPath()
            {
                if (string.IsNullOrEmpty(localPgmPath))
                {
                    // GetExecutingAssembly is the assembly that contains this class, so the path
                    // is this library's folder, which need not be the host executable's folder.
                    string name = Assembly.GetExecutingAssembly().Location;
                    Trace.WriteLine("Executing assembly: " + name);
                    localPgmPath = Su.Append_separator(Path.GetDirectoryName(name));
                }
                return localPgmPath;
            }

            public static string GetClientPath()
            {
                // Client, database and help paths all resolve to the program folder.
                return ProgramPath();
            }

            public static string Examples()
            {
                // The culture is read on every call, so a later culture change in the process
                // changes the folder returned.
                if (MRegional.CurrentCultureIsJapanese())
                {
                    return Su.GetAppDataPath() + @"Examples\Japanese\";
                }
                else
                {
                    return Su.GetAppDataPath() + @"Examples\English\";
                }
            }

            public static string Tutorial()
            {
                if (MRegional.CurrentCultureIsJapanese())
                {
                    return Su.GetAppDataPath() + @"Tutorial\Japanese\";
                }
                else
                {
                    return Su.GetAppDataPath() + @"Tutorial\English\";
                }
            }

            public static string Templates()
            {
                if (MRegional.CurrentCultureIsJapanese())
                {
                    return Su.GetAppDataPath() + @"Templates\Japanese\";
                }
                else
                {
                    return Su.GetAppDataPath() + @"Templates\English\";
                }
            }

            public static string Logs()
            {
                // Any exception while building the path yields an empty string instead of reaching
                // the caller.
                try
                {
                    return Su.GetAppDataPath() + @"Logs\";
                }
                catch (Exception)
                {
                    return "";
                }
            }

            public static string Plugins()
            {
                try
                {
                    // Unlike Logs, this also creates the folder on each call, and a failure there
                    // likewise returns an empty string.
                    string result = Su.GetAppDataPath() + @"Plugins\";
                    Su.MakeDirectory(result);
                    return result;
                }
                catch (Exception)
                {
                    return "";
                }
            }

            public static string StandardPluginsPath()
            {
                Su.OnDevelopmentMachine();
                string result = GetClientPath() + @"StandardPlugins\";
                Su.MakeDirectory(result);
                return result;
            }

            public static string DatabasePath()
            {
                return GetClientPath();
            }

            public static string GetHelpPath()
            {
                return ProgramPath();
            }

            public static string GetTerminologyFile()
            {
                // On a development machine a fixed absolute path is returned; otherwise the file
                // name is joined to ProgramPath().
                if (Su.OnDevelopmentMachine())
                {
                    return @"C:\a\ZenraraDistrib\terminology\terminology.xml";
                }
                else
                {
                    return ProgramPath() + "terminology.xml";
                }
            }

            public static string GetTerminologyTextFile()
            {
                if (Su.OnDevelopmentMachine())
                {
                    return @"C:\a\ZenraraDistrib\terminology\terminology.txt";
                }
                else
                {
                    return ProgramPath() + "terminology.txt";
                }
            }

            public static string Unused_Popups()
            {
                return ProgramPath() + @"Popups\";
            }

            public static string Unused_Locales()
            {
                return ProgramPath() + @"Locales\";
            }

            private const string RegSection = "Locale Manager";
            static string ZenraraTemp_mZenraraTempPath = "";

            /// <summary>
            /// One folder per process, e.g. %TEMP%\ZenraraTemp\process11072\. It is created before the
            /// trailing backslash is added and then cached, so creation happens once per process.
            /// </summary>
            public static string ZenraraTemp()
            {
                if (string.IsNullOrEmpty(ZenraraTemp_mZenraraTempPath))
                {
                    ZenraraTemp_mZenraraTempPath = Su.Append_separator(Path.GetTempPath()) + @"ZenraraTemp\" + InstanceID;
                    Su.MakeDirectory(ZenraraTemp_mZenraraTempPath);
                    ZenraraTemp_mZenraraTempPath += @"\";
                }
                return ZenraraTemp_mZenraraTempPath;
            }

            static string ZenraraGlobalTemp_mZenraraTempPath = "";

            public static string ZenraraGlobalTemp()
            {
                // Shared by every process: it is the parent of each per-process temp folder.
                if (string.IsNullOrEmpty(ZenraraGlobalTemp_mZenraraTempPath))
                {
                    ZenraraGlobalTemp_mZenraraTempPath = Su.Append_separator(Path.GetTempPath()) + @"ZenraraTemp";
                    Su.MakeDirectory(ZenraraGlobalTemp_mZenraraTempPath);
                    ZenraraGlobalTemp_mZenraraTempPath += @"\";
                }
                return ZenraraGlobalTemp_mZenraraTempPath;
            }

            public static string PseudoData()
            {
                // Sits under the per-process temp folder, so it is unique to each process; this
                // subfolder is not created here.
                return ZenraraTemp() + @"DataMCMC\";
            }

            /// <summary>
            /// This will return something like %TEMP%\ZenraraTemp\processM\DataMCMC\Pseudo_processM_N.csv
            /// where N is the group number. If multiple instances are running, they will each have a unique instance ID, so
            /// the pseudo data file in one instance will be different from the one in another instance.
            /// </summary>
            public static string GetPseudoDataFileName(int groupNumber)
            {
                return PseudoData() + "Pseudo_" + InstanceID + "_" + groupNumber.ToString() + ".csv";
            }

            public static string Docs()
            {
                try
                {
                    // Joins the user's documents folder, a fixed subfolder and the major version
                    // number, so major version 5 gives a path ending in a folder named 5; any
                    // failure returns an empty string.
                    string s = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal);
                    string s2 = @"\IxtaTia\Zenrara\";
                    int q0 = ModBuildNumber.GetMajorVersion();
                    return s + s2 + q0.ToString() + @"\";
                }
                catch (Exception)
                {
                    return "";
                }
            }

            /// <summary>
            /// If there are two ZenraraEngine.exe programs running, this will be enumerated, e.g., process11072 and process12672.
            /// This provides a different directory for each assembly that is running.
            /// </summary>
            public static string InstanceID
            {
                get
                {
                    // Each read creates and disposes a Process object and is not cached, but the
                    // process ID does not change, so the result stays the same within a process.
                    Process proc = Process.GetCurrentProcess();
                    string result = @"process" + proc.Id.ToString();
                    proc.Dispose();
                    return result;
                }
            }

            /// <summary>
            /// If s is something like "process11072_Foo", strip everything up to and including the first underbar.
            /// </summary>
            public static string StripInstanceID(string s)
            {
                // StartsWith here is culture-sensitive and case-sensitive, and only the prefix is
                // checked, so "processed_x" also becomes "x"; text with no underscore is returned
                // unchanged.
                if (s.StartsWith(@"process"))
                {
                    int j = s.IndexOf('_');
                    if (j != -1)
                    {
                        return s.Substring(j + 1);
                    }
                }
                return s;
            }
        }
    }
