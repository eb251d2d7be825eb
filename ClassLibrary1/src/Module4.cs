using System;
using System.IO;
using System.Windows.Forms;
using Microsoft.VisualBasic;

namespace ClassLibrary1
{
    /// <summary>Saved key/value settings in the program's settings section.</summary>
    public static class Module4
    {
        private static readonly CRegSettings reg = new CRegSettings();

        public static string GetSet(string key, string defaultValue)
        {
            return reg.GetSetting_Renamed("Settings", key, defaultValue);
        }

        public static void SaveSet(string key, string value)
        {
            reg.SaveSetting_Renamed("Settings", key, value);
        }
    }

    /// <summary>The thickness (0 to 8) of the focus rectangle drawn around the selected object.</summary>
    public static class CFocusRectangle
    {
        public static int GetFocusRectangleThickness()
        {
            return Math.Max(0, Math.Min(8, Convert.ToInt32(Module4.GetSet("FocusRectangleThickness", "1"))));
        }

        public static void SetFocusRectangleThickness(int thickness)
        {
            Module4.SaveSet("FocusRectangleThickness", thickness.ToString());
        }
    }

    public static class ModUpgrade
    {
        /// <summary>Puts the help id into field 2 of the control's Tag, where help and translation look for it.</summary>
        public static void SetWhatsThis(Control c, int helpID)
        {
            string[] fields = (Convert.ToString(c.Tag) ?? "").Split('/');
            if (fields.Length < 4) Array.Resize(ref fields, 4);
            fields[2] = helpID.ToString();
            c.Tag = string.Join("/", fields);
        }
    }

    /// <summary>Keeps the description of the last error, to add to a later message.</summary>
    public static class Lib_ErrorMessages
    {
        private static string lastDescription = "";

        public static void SaveErrDescription()
        {
            SaveErrDescription(Information.Err().Description);
        }

        public static void SaveErrDescription(string description)
        {
            lastDescription = description ?? "";
        }

        public static string MakeAugmentedErrorMessage(string message)
        {
            if (string.IsNullOrEmpty(lastDescription)) return message;
            if (string.IsNullOrEmpty(message)) return lastDescription;
            return message + "\r\n\r\n" + lastDescription;
        }

        public static void ShowAugmentedErrorMessage(string message)
        {
            Su.WinformsErrorMessageBox(MakeAugmentedErrorMessage(message));
        }
    }

    public static class TestComplete
    {
        /// <summary>In the testing environment forms open centred on the screen, where test scripts expect them.</summary>
        public static void TestCompleteCenterForm(Form f)
        {
            if (Su.InTestingEnvironment()) Su.CenterForm(f);
        }
    }

    public static class Lib_ShortPathName
    {
        /// <summary>Windows' short (8.3) form of a path exists only there; elsewhere the path is kept.</summary>
        public static string ShortPathName(string path)
        {
            return path;
        }
    }

    public static class FileHelper
    {
        /// <summary>Copies a file to a new name; true when it failed.</summary>
        public static bool DuplicateAFileAndRename(string source, string destination)
        {
            try
            {
                File.Copy(source, destination, true);
                return false;
            }
            catch (Exception ex)
            {
                LogWriter.WriteLog(ex.Message);
                return true;
            }
        }
    }

    public static class Lib_Recycle
    {
        /// <summary>Deletes a file (to the recycle bin where there is one); true when it failed.</summary>
        public static bool DeleteAFile(string fileName, bool confirm)
        {
            try
            {
                if (Environment.OSVersion.Platform == PlatformID.Win32NT)
                {
                    Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile(fileName,
                        confirm ? Microsoft.VisualBasic.FileIO.UIOption.AllDialogs : Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs,
                        Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin);
                }
                else
                {
                    File.Delete(fileName);
                }
                return false;
            }
            catch (Exception ex)
            {
                LogWriter.WriteLog(ex.Message);
                return true;
            }
        }
    }
}
