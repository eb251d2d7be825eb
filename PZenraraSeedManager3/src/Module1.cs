/*
 * Keeps a persistent integer seed and an append-only history log of the seeds handed out. Module1
 * holds the shared static state: the seed, option and logging flag in gs, which are loaded from
 * and saved to a "key = value" config file, plus the log path and the shared form instances. The
 * CZenraraSeedManager3 constructor sets all of this up first. It loads the seed file, sets the log
 * path and creates the main form, and in standalone mode it runs that form as the application.
 * NextSeed rereads the stored seed and appends it to the log as a four-line entry, dropping the
 * older half of the entries once the log reaches 32000 bytes. It then computes the next seed from
 * the option, saves it, and returns the old seed.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.IO;
using System.Runtime.InteropServices;
using ClassLibrary1;

namespace PZenraraSeedManager3
{
    static class Module1
    {
        /// <summary>
        /// One shared main form. Show and the constructor create it only if it is still null. Other
        /// members update it only while gFormIsVisible is true.
        /// </summary>
        internal static Formclass_frmMain frmMain = null;
        internal static Formclass_FileError2 frmFileError = null;
        internal static Formclass_frmChangeSeed frmChangeSeed = null;


        internal static bool boolGlobalStandAlone = false;

        public static ClassLibrary1.CContextHelper ContextHelper;


        public static string gPersistDirectory;
        public static string gPersistFile;
        public const string STR_KEEPLOG = "keeplog";

        /// <summary>
        /// Option codes are stored in gs.m_seedoption as their decimal text. NextSeed's switch
        /// compares the parsed number against the literals 0, 1 and 2.
        /// </summary>
        public const short OPT_IncrementByOne = 0;
        public const short OPT_UseClock = 1;
        public const short OPT_Constant = 2;


        internal static string GlobalSeedFileName = "";

        /// <summary>
        /// The in-memory copy of the seed file. The option and the logging flag are kept as the raw
        /// text read from the file.
        /// </summary>
        public class CGlobalSeed
        {
            public int m_seed { get; set; }
            public string m_seedoption { get; set; }
            public string m_keeplog { get; set; }
        }

        public static CGlobalSeed gs = new CGlobalSeed();


        internal static void InitializeGlobalSeed()
        {
            // The file name is appended directly to the folder string, without adding a separator.
            GlobalSeedFileName = Su.GetConfigFilesFolder() + "GlobalSeed.config2";

            DeserializeSeedAndOptions();
        }

        internal static void SerializeSeedAndOptions()
        {
            try
            {
                // Each line is written as "key = value". DeserializeSeedAndOptions splits on '='
                // and trims both sides, so the spaces are harmless.
                string[] lines = {
                    "seed = " + Convert.ToString(gs.m_seed),
                    "seedoption = " + gs.m_seedoption,
                    "keeplog = " + gs.m_keeplog
                };
                File.WriteAllLines(GlobalSeedFileName, lines);
            }
            catch (System.Exception xx)
            {
                // The error is reported but not rethrown, and gs keeps the new values.
                // GetSeedFromRegistry rereads the file, so the next NextSeed call would see the
                // previously saved seed.
                Su.WinformsErrorMessageBox(@"Writing the GlobalSeed configuration file failed.");
            }

        }

        private static void DeserializeSeedAndOptions()
        {
            // Defaults are set before reading, so a missing file or a missing key keeps them. For
            // example, a file containing only "seed = 5" yields seed 5, option "0" and keeplog
            // "1".
            gs.m_seed = FromClock();
            gs.m_seedoption = OPT_IncrementByOne.ToString();
            gs.m_keeplog = "1";

            if (File.Exists(GlobalSeedFileName))
            {
                string[] lines = File.ReadAllLines(GlobalSeedFileName);
                foreach (string xline in lines)
                {
                    // For "seed = -12", Split gives "seed " and " -12". Any parts after a second
                    // '=' are ignored, and lines with no '=' are skipped.
                    string[] setting = xline.Split('=');
                    if (setting.Length >= 2)
                    {
                        string key = setting[0].Trim();
                        // Lower-casing makes key matching case-insensitive, while values keep
                        // their original case.
                        key = key.ToLower();
                        string value = setting[1].Trim();
                        switch (key)
                        {
                            case "seed":
                                // Convert.ToInt32 throws on non-numeric or out-of-range text. That
                                // exception is not caught here, so it reaches the constructor or
                                // NextSeed.
                                gs.m_seed = Convert.ToInt32(value);
                                break;
                            case "seedoption":
                                gs.m_seedoption = value;
                                break;
                            case Module1.STR_KEEPLOG:
                                gs.m_keeplog = value;
                                break;
                            default:
                                // An unknown key is reported line by line, and reading continues
                                // with the next line.
                                Su.WinformsErrorMessageBox(@"The following unknown key was encountered when reading the GlobalSeed configuration file: [" + key + "]");
                                break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns the count of milliseconds since the system started. The count turns negative
        /// after about 24.8 days and later wraps.
        /// </summary>
        public static int FromClock()
        {
            // time since Windows started
            int X;
            // Retries until the tick count is nonzero, because SeedIsValid treats zero as invalid.
            while (true)
            {
                X = TimeGetTime();
                if (X != 0)
                {
                    break;
                }
            }

            return X;
        }

        /// <summary>
        /// Rereads the seed file on every call, overwriting all three fields of gs before the seed
        /// is returned.
        /// </summary>
        public static int GetSeedFromRegistry()
        {
            DeserializeSeedAndOptions();
            return gs.m_seed;
        }

        public static void SaveSeedToRegistry(int Seed)
        {
            gs.m_seed = Seed;
            SerializeSeedAndOptions();

            // The label is refreshed only when gFormIsVisible is true, so frmMain is not touched
            // otherwise.
            if (gFormIsVisible)
            {
                frmMain.LabelSeed.Text = Seed.ToString();
            }
        }

        public static int GetOptionFromRegistry()
        {
            // int.Parse throws if the file held non-numeric option text.
            return int.Parse(gs.m_seedoption);
        }

        public static void SaveOptionToRegistry(int OptionNumber)
        {
            gs.m_seedoption = OptionNumber.ToString();
            SerializeSeedAndOptions();
        }

        /// <summary>
        /// The round-trip comparison accepts only canonical integer text. " 5", "+5" and "007" all
        /// parse to 5, but 5.ToString() is "5", so they are rejected. Zero is rejected, and
        /// out-of-range text throws OverflowException, which is caught and treated as invalid.
        /// </summary>
        public static bool SeedIsValid(string S)
        {
            bool SeedIsValid_ = false;
            try
            {
                int I = int.Parse(S);
                if (string.Equals(I.ToString(), S, StringComparison.OrdinalIgnoreCase) & I != 0)
                {
                    SeedIsValid_ = true;
                }
            }
            catch (Exception xx)
            {
            }

            if (!SeedIsValid_)
            {
                // The message is shown for every rejected input before returning false.
                MessageBox.Show(Rr.Xr("242_Please enter a nonzero number between -2147483648 and 2147483647 inclusive."));
            }
            return SeedIsValid_;
        }

        public static void Set_Focus(Control C)
        {
            try
            {
                C.Focus();
            }
            catch (Exception xx)
            {

            }
        }

        /// <summary>
        /// Counts entries as groups of four lines, and a trailing partial group counts as a whole
        /// entry. A 9-line file reads 4, then 4, then 1 line (the remaining reads return null),
        /// giving 3. If the log cannot be opened, the result is 0.
        /// </summary>
        public static int NumberOfEntries()
        {
            int NumberOfEntries_ = 0;
            StreamReader f;
            try
            {
                // BOM detection is on, so a UTF-16 log written by ShortenLog or AddSeedToHistory
                // is read correctly, and files without a BOM fall back to Encoding.Default.
                f = new StreamReader(gPersistFile, Encoding.Default, true);
            }
            catch (Exception xx)
            {
                return NumberOfEntries_;
            }

            try
            {
                int N = 0;
                int I = 0;
                N = 0;
                while (!(f.EndOfStream))
                {
                    for (I = 1; I <= 4; I++)
                    {
                        string xs = f.ReadLine();
                    }
                    N++;
                }

                NumberOfEntries_ = N;
            }
            catch (Exception xx)
            {

            }
            finally
            {
                if (f != null)
                {
                    f.Close();
                    f = null;
                }
            }

            return NumberOfEntries_;
        }

        public static int TimeGetTime()
        {
            return Environment.TickCount;
        }

        public static bool gFormIsVisible;
        public static Control ThisControl;
        public static Control HelpMonitorControl;

    }


    public class CZenraraSeedManager3
    {
        public string PersistDirectory()
        {
            return Module1.gPersistDirectory;
        }


        public string PersistFile()
        {
            return Module1.gPersistFile;
        }


        public void Show()
        {
            if ((Module1.frmMain == null))
            {
                Module1.frmMain = new Formclass_frmMain();
            }

            // ShowDialog blocks until the form closes, and the same instance is reused on the next
            // call.
            Module1.frmMain.ShowDialog();
        }


        /// <summary>
        ///  Hide Form
        /// </summary>
        public void Hide()
        {
            Module1.frmMain.Hide();
        }


        /// <summary>
        /// Returns the seed in effect before the call; the newly computed seed is stored for the
        /// next caller. For example, with 41 stored and option 0, it logs 41, saves 42 and returns
        /// 41.
        /// </summary>
        public int NextSeed(string AppName)
        {
            int NextSeed_ = 0;
            int OldSeed = 0;
            int Opt = 0;

            OldSeed = Module1.GetSeedFromRegistry();

            AddSeedToHistory(OldSeed, AppName);

            if (Module1.gFormIsVisible)
                Module1.frmMain.FillGrid();


            Opt = Module1.GetOptionFromRegistry();
            switch (Opt)
            {
                case 0:
                    // Increment non-zero
                    NextSeed_ = IncrementNonZero(OldSeed);
                    break;
                case 1:
                    //Clock
                    NextSeed_ = Module1.FromClock();
                    break;
                case 2:
                    //No change
                    NextSeed_ = OldSeed;
                    break;
            }
            Module1.SaveSeedToRegistry(NextSeed_);

            return OldSeed;
        }

        private void ShortenLog()
        {
            // The loop only repeats after a failed read or rewrite that the user chooses to retry.
            // A successful rewrite breaks out even if the file is still at least 32000 bytes.
            while (new FileInfo(Module1.gPersistFile).Length >= 32000L)
            {
                int I = Module1.NumberOfEntries();

                if (I == 0)
                    break;

                // Convert.ToInt32 rounds half to even. With 5 entries, 2.5 becomes 2, so 2 are
                // erased and 3 are kept. With 7 entries, 3.5 becomes 4, so 4 are erased and 3 are
                // kept. With 1 entry, 0.5 becomes 0, so nothing is erased and the entry is
                // rewritten.
                int N2 = Convert.ToInt32(I / 2D);              // number of entries to be erased
                int N1 = I - N2;                // number of remaining Entries

                bool failed = false;
                StreamReader f = null;
                string[] s = null;
                StreamWriter f2 = null;

                try
                {
                    f = new StreamReader(Module1.gPersistFile, Encoding.Default, true);

                    // Entries are appended at the end, so the lines skipped here are the oldest
                    // ones.
                    for (int J = 1; J <= 4 * N2; J++)
                    {
                        string _ = f.ReadLine();
                    }

                    // The array is indexed from 1, so slot 0 is unused. If the file ends in a
                    // partial group, the missing lines read as null and are written back as empty
                    // lines.
                    s = new string[4 * N1 + 1];        // the remaining lines
                    for (int J = 1; J <= 4 * N1; J++)
                    {
                        s[J] = f.ReadLine();
                    }

                    f.Close();
                    f = null;
                }
                catch (Exception xx)
                {
                    if (f != null)
                    {
                        f.Close();
                        f = null;
                    }
                    failed = true;
                }

                if (!failed)
                {
                    try
                    {
                        // Rewrites the log as UTF-16 whatever its previous encoding was.
                        // AddSeedToHistory detects this and keeps appending in UTF-16.
                        f2 = new StreamWriter(Module1.gPersistFile, false, Encoding.Unicode);

                        for (int J = 1; J <= 4 * N1; J++)
                        {
                            f2.WriteLine(s[J]);
                        }
                        f2.Close();
                        f2 = null;

                        // Recount the number of nonblank items
                        if (Module1.gFormIsVisible)
                            Module1.frmMain.FillGrid();
                    }
                    catch (Exception xx2)
                    {
                        if (f2 != null)
                        {
                            f2.Close();
                            f2 = null;
                        }
                        failed = true;
                    }
                }

                if (!failed)
                    break;

                // After a failure, the error dialog decides: Cancel leaves the log as it is, and
                // anything else retries the whole halving.
                if (Module1.frmFileError == null)
                {
                    Module1.frmFileError = new Formclass_FileError2();
                }
                Module1.frmFileError.ShowDialog();
                bool boolCancel = Module1.frmFileError.Cancel;
                Module1.frmFileError.Close();
                if (boolCancel)
                    return;
            }
        }

        private void AddSeedToHistory(int Seed, string AppName)
        {
            // Only the exact text "0" turns logging off; any other value, including empty text,
            // keeps it on.
            if (Module1.gs.m_keeplog == @"0")
                return;

            while (true)
            {
                StreamWriter f;
                try
                {
                    // Appends in the log's existing encoding so that one file never mixes
                    // encodings. A new log is created as UTF-16.
                    if (!File.Exists(PersistFile()) || Su.GetFileEncoding(PersistFile()) == Encoding.Unicode)
                    {
                        f = new StreamWriter(PersistFile(), true, Encoding.Unicode);
                    }
                    else
                    {
                        f = new StreamWriter(PersistFile(), true, Encoding.Default);
                    }
                }
                catch (Exception xx)
                {
                    f = null;
                }

                if (f != null)
                {
                    try
                    {
                        f.WriteLine(Seed);
                        f.WriteLine(DateTime.Now.ToShortDateString());
                        f.WriteLine(DateTime.Now.ToShortTimeString());
                        f.WriteLine(AppName);
                        f.Close();
                        f = null;

                        // Shortening runs only after the new entry is written and the file is
                        // closed, so the size check includes that entry.
                        ShortenLog();
                        break;
                    }
                    catch (Exception xx)
                    {
                        if (f != null)
                        {
                            f.Close();
                            f = null;
                        }
                    }
                }

                // Reached when opening or writing failed. Cancel gives up, and NextSeed then
                // continues without logging this seed; otherwise the write is tried again.
                if (Module1.frmFileError == null)
                {
                    Module1.frmFileError = new Formclass_FileError2();
                }
                Module1.frmFileError.ShowDialog();
                bool boolCancel = Module1.frmFileError.Cancel;
                Module1.frmFileError.Close();
                if (boolCancel)
                    break;
            }
        }

        /// <summary>
        /// Successive results run 2147483646, 2147483647, -2147483648, and so on up to -1, then 1,
        /// so the value never becomes zero.
        /// </summary>
        private int IncrementNonZero(int OldSeed)
        {
            int IncrementNonZero_ = 0;
            // The largest positive integer wraps around to the most negative one,
            // and zero is skipped in incrementing, because zero is not a valid seed

            if (OldSeed == int.MaxValue)
            {
                IncrementNonZero_ = -2147483648;
            }
            else if (OldSeed == -1)
            {
                IncrementNonZero_ = 0x1;
            }
            else
            {
                IncrementNonZero_ = OldSeed + 1;
            }

            return IncrementNonZero_;
        }

        /// <summary>
        /// Loads the seed file and sets the log path before the main form exists, so later calls
        /// find gs and gPersistFile populated.
        /// </summary>
        public CZenraraSeedManager3(bool standAlone)
        {

            Module1.boolGlobalStandAlone = standAlone;

            ClassLibrary1.Rr.Init("DorviRia");


            Module1.InitializeGlobalSeed();

            MakePersistDirectory();


            if ((Module1.frmMain == null))
            {
                Module1.frmMain = new Formclass_frmMain();
            }

            // In embedded mode the form is created but not shown; the host shows it later through
            // Show.
            if (standAlone)
            {
                // Run will not return until frmMain exits.
                // For Embedded version, do not call Run.
                Application.Run(Module1.frmMain);
            }
        }

        #region Make Directory

        private void MakePersistDirectory()
        {
            Module1.gPersistDirectory = Su.GetAppDataPath();
            Su.MakeDirectory(Module1.gPersistDirectory);

            // The file name is concatenated directly onto the app-data path, without adding a
            // separator.
            Module1.gPersistFile = Module1.gPersistDirectory + @"SeedHistory.log";
        }

        #endregion
    }
}
