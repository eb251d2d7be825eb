/*
 * Keeps a path list ordered by file name and runs plugins while the cursor and toolbar are in a
 * busy state. InitializeMacroCollection wraps plugin setup in a wait cursor on the macros form
 * when that form exists. Both RunPlugin overloads follow the same sequence: set the busy cursor,
 * reset the buttons, run the plugin, re-enable the buttons and menus, then restore the cursor. The
 * string overload first chooses how to look the plugin up.
 */
using ClassLibrary1;
using System;
using System.Collections.Specialized;
using System.Windows.Forms;

namespace Zenrara
{
	internal static class ModuleMacros
    {
        public const string CtrlPrefix = "Ctrl+F";
        public const string AltPrefix = "Alt+F";

#pragma warning disable CS0169, CS0414
        public const string SectionMacroHotKeys = "MacroHotKeys";


        /// <summary>
        /// Inserts before the first entry whose name part sorts after the new name, ignoring case,
        /// so a sorted collection stays sorted and an equal name lands after its matches. For names
        /// "a" and "c", adding "b" stops at i=1; adding "d" reaches i==n and appends.
        /// </summary>
        public static void AddAlphabetical(StringCollection C, string strFullPathname)
        {
            CPathDivide PD1 = new CPathDivide(strFullPathname);
            CPathDivide PD2 = new CPathDivide("");
            Int32 n = C.Count;
            Int32 i;
            for (i = 0; i < n; i++)
            {
                PD2.ReInitialize(C[i]);
                if (String.Compare(PD1.NameOnly, PD2.NameOnly, StringComparison.OrdinalIgnoreCase) < 0)
                    break;
            }
            if (i == n)
                C.Add(strFullPathname);
            else
                C.Insert(i, strFullPathname);
        }

        public static void InitializeMacroCollection()
        {
            Cursor defaultCursor = Cursors.Arrow;
            if (ADRAW.frmMacros != null)
            {
                defaultCursor = ADRAW.frmMacros.Cursor;
                ADRAW.frmMacros.Cursor = Cursors.WaitCursor;
            }
            // The finally block puts back the form's earlier cursor even if plugin setup throws.
            try
            {
                CPlugins.PluginsSetup();
            }
            finally
            {
                if (ADRAW.frmMacros != null)
                    ADRAW.frmMacros.Cursor = defaultCursor;
            }
        }
        public static void RunPlugin(string PluginName)
        {
            Module1e.Newcursor("macro");
            Module1e.Newcursor("\\DontRespond");
            TBox1Form.PopAllOtherButtons(0);
            // The name is lowercased first, so any casing of this file name runs the estimate
            // calculation and then exits instead of loading a plugin.
            if (PluginName.ToLower() == "calculateestimatesandexit.vb")
            {
                Pd.AnalyzeCalculateEstimates();
                Pd.FileExit();
            }
            else if (PluginNameIsDisplayName(PluginName))
            {
                CPlugins.RunPluginByDisplayName(PluginName);
            }
            else
                CPlugins.RunPluginByFileName(PluginName);

            TBox1Form.DisableAllButtonsAndMenus(false, false);
            Module1e.Newcursor("\\DoRespond");
            Module1e.Newcursor(ADRAW.curse_orig);
        }

        public static void RunPlugin(CPlugins.AvailablePlugin anAvailablePlugin)
        {
            Module1e.Newcursor("macro");
            Module1e.Newcursor("\\DontRespond");
            TBox1Form.PopAllOtherButtons(0);
            CPlugins.RunPlugin(anAvailablePlugin);
            TBox1Form.DisableAllButtonsAndMenus(false, false);
            Module1e.Newcursor("\\DoRespond");
            Module1e.Newcursor(ADRAW.curse_orig);
        }


        private static bool PluginNameIsDisplayName(string pluginName)
        {
            string lcPluginName = pluginName.ToLower();
            // b is true when the lowercased name ends in .vb, .cs or .dll, so "Report.vb" is
            // treated as a file name and "Report" as a display name.
            bool b = !(!lcPluginName.EndsWith(".vb") && !lcPluginName.EndsWith(".cs")) || lcPluginName.EndsWith(".dll");
            return !b;

        }
#pragma warning restore CS0169, CS0414

    }
}
