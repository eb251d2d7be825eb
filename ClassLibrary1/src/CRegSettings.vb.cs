/*
 * Wraps native logging and string calls from the UnmanagedProject library, and stores typed
 * settings as registry strings under a per-version key. Each read or write works out its root hive
 * from the selected hive at call time, so SetHKey affects every later call. Reads fall back to the
 * caller's default when the key or value is missing or any exception is thrown. Writes log their
 * failures instead of throwing.
 */
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace ClassLibrary1
{

    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public class CRegSettings
    {
        /// <summary>
        /// Every entry point binds to the native UnmanagedProject library, which loads on first
        /// call. If it cannot be found, that call throws DllNotFoundException. Strings are
        /// marshalled as UTF-16.
        /// </summary>
        [DllImport("UnmanagedProject", CharSet = CharSet.Unicode)]
        public static extern int concat(string a, string b);

        [DllImport("UnmanagedProject", CharSet = CharSet.Unicode)]
        public static extern void TryIt();

        [DllImport("UnmanagedProject", CharSet = CharSet.Unicode)]
        public static extern void LogOpen(string fileName);

        // Appends to the log file of the app-data Logs folder, which it makes on a new user profile.
        public static void LogWrite(string message)
        {
            Su.MakeDirectory(GetPaths.Logs());
            // AppendAllText creates the file if it is absent and adds a CRLF after each message.
            System.IO.File.AppendAllText(System.IO.Path.Combine(GetPaths.Logs(), "Zenrara.log"), message + "\r\n");
        }

        [DllImport("UnmanagedProject", CharSet = CharSet.Unicode)]
        public static extern void LogWriteFlush(string message);

        [DllImport("UnmanagedProject", CharSet = CharSet.Unicode)]
        public static extern void LogWriteStamp(string message);

        [DllImport("UnmanagedProject", CharSet = CharSet.Unicode)]
        public static extern void LogWriteFlushStamp(string message);

        public enum RegSettingsHKey
        {
            HKEY_CURRENT_USER,
            HKEY_LOCAL_MACHINE
        }

        /// <summary>
        /// Defaults to the current user, so settings are per user until SetHKey selects the local
        /// machine.
        /// </summary>
        private RegSettingsHKey hKey = RegSettingsHKey.HKEY_CURRENT_USER;

        public void SetHKey(RegSettingsHKey key)
        {
            hKey = key;
        }

        /// <summary>The settings key of this major version, ending in a backslash.</summary>
        public string RegistryPathForthisZenraraVersion()
        {
            // For section "Window" the full key becomes Software\Zenrara\<folder>\Window, because
            // the trailing backslash here joins the two parts.
            return @"Software\Zenrara\" + ModBuildNumber.GetFolderNameFromVersion() + @"\";
        }

        private Microsoft.Win32.RegistryKey Root()
        {
            return hKey == RegSettingsHKey.HKEY_LOCAL_MACHINE ? Microsoft.Win32.Registry.LocalMachine : Microsoft.Win32.Registry.CurrentUser;
        }

        public string GetSetting_Renamed(string section, string key, string defaultValue)
        {
            try
            {
                // OpenSubKey opens the key read-only and returns null when it is missing, so the
                // null-conditional below yields null and the default is returned.
                using (Microsoft.Win32.RegistryKey k = Root().OpenSubKey(RegistryPathForthisZenraraVersion() + section))
                {
                    object value = k?.GetValue(key);
                    // Non-string registry values are turned into text with Convert.ToString, so
                    // the typed getters still parse them.
                    return value == null ? defaultValue : System.Convert.ToString(value);
                }
            }
            catch (System.Exception)
            {
                return defaultValue;
            }
        }

        public void SaveSetting_Renamed(string section, string key, string value)
        {
            try
            {
                // CreateSubKey makes any missing keys along the path; writing under the local
                // machine without rights throws and is caught below.
                using (Microsoft.Win32.RegistryKey k = Root().CreateSubKey(RegistryPathForthisZenraraVersion() + section))
                {
                    // A null value is stored as an empty string, which the typed getters fail to
                    // parse, so they fall back to their defaults.
                    k.SetValue(key, value ?? "");
                }
            }
            catch (System.Exception ex)
            {
                LogWriter.WriteLog("Cannot save setting " + section + "\\" + key + ": " + ex.Message);
            }
        }

        public double GetSettingD(string section, string key, double defaultValue)
        {
            double d;
            // The invariant culture here matches the format used by SaveSettingD, so 0.1 saved as
            // "0.1" reads back the same in any locale.
            return double.TryParse(GetSetting_Renamed(section, key, ""), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out d) ? d : defaultValue;
        }

        public void SaveSettingD(string section, string key, double value)
        {
            SaveSetting_Renamed(section, key, value.ToString("R", System.Globalization.CultureInfo.InvariantCulture));
        }

        public int GetSettingI(string section, string key, int defaultValue)
        {
            int i;
            // Unlike GetSettingD, this parse uses the current culture.
            return int.TryParse(GetSetting_Renamed(section, key, ""), out i) ? i : defaultValue;
        }

        public bool GetSettingB(string section, string key, bool defaultValue)
        {
            bool b;
            // bool.TryParse ignores case, so the "True" or "False" text written by SaveSettingB
            // parses back.
            return bool.TryParse(GetSetting_Renamed(section, key, ""), out b) ? b : defaultValue;
        }

        public void SaveSettingB(string section, string key, bool value)
        {
            SaveSetting_Renamed(section, key, value.ToString());
        }
    }
}
