/*
 * Holds program-wide state in public static fields that any code can read or replace: the program
 * directory, a context helper, registry settings, two table-name suffix flags, and one reference
 * each to the about, logging, file manager and help monitor forms.
 */
namespace DorviRia
{
    internal static class Module1
    {
        public static string ThisDir;
        public static ClassLibrary1.CContextHelper gContextHelper;
        /// <summary>
        /// The program's registry settings (window size, list font and colour).
        /// </summary>
        public static ClassLibrary1.CRegSettings reg = new ClassLibrary1.CRegSettings();
        /// <summary>
        /// Both suffix flags start false until other code sets them.
        /// </summary>
        public static bool TableNamesHaveTrailingDollar;
        public static bool TableNamesHaveTrailingColon;
        public static ClassLibrary1.Formclass_frmAbout frmAbout;
        public static ClassLibrary1.Formclass_frmLogging frmLogging;
        public static Formclass_frmFileManager frmFileManager;
        public static ClassLibrary1.Formclass_frmHelpMonitor frmHelpMonitor;
    }
}
