using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;

namespace ClassLibrary1
{
    /// <summary>
    /// Help lookup: parses the ids that controls carry in their Tags ("/caption/help/...") and maps help
    /// context ids to the HTML pages of the help folder.
    /// </summary>
    public class CContextHelper
    {
        public enum IndexToUse
        {
            Index0 = 0,
            Index1 = 1,
            Index2 = 2
        }

        private readonly Dictionary<string, string> htmFileNames = new Dictionary<string, string>();
        private string helpFileName = "";
        private Form parentForm;
        private int parentWindow;

        public void SetParentWindow(int hwnd, Form theParentForm)
        {
            parentWindow = hwnd;
            parentForm = theParentForm;
        }

        /// <summary>
        /// Reads the id map "&lt;name&gt;.map" of the help folder: lines "id=page.html" (or "id page.html").
        /// A missing map leaves help empty.
        /// </summary>
        public void GetContextIDs(string helpFile)
        {
            helpFileName = helpFile;
            htmFileNames.Clear();
            string mapFile = GetPaths.GetHelpPath() + helpFile + ".map";
            if (!File.Exists(mapFile)) return;
            foreach (string line in File.ReadAllLines(mapFile))
            {
                string[] parts = line.Split(new[] { '=', ' ', '\t' }, 2, StringSplitOptions.RemoveEmptyEntries);
                if (parts.Length == 2) htmFileNames[parts[0].Trim()] = parts[1].Trim();
            }
        }

        public bool HaveHelpFile()
        {
            return htmFileNames.Count > 0;
        }

        public string HtmFileNameFromContextID(string contextID)
        {
            string name;
            return htmFileNames.TryGetValue(contextID ?? "", out name) ? name : "";
        }

        public string msitsNameFromContextID(string contextID)
        {
            string name = HtmFileNameFromContextID(contextID);
            if (string.IsNullOrEmpty(name)) return "";
            return "ms-its:" + GetPaths.GetHelpPath() + helpFileName + ".chm::/" + name;
        }

        public bool ShowByContextID(string contextID)
        {
            return HelpHelper.ShowByContextID(contextID);
        }

        public bool ShowByContextID(string contextID, string helpFile)
        {
            if (!string.Equals(helpFile, helpFileName, StringComparison.OrdinalIgnoreCase)) GetContextIDs(helpFile);
            return ShowByContextID(contextID);
        }

        /// <summary>Field i of a Tag split at "/", as an integer; 0 when absent or not a number.</summary>
        public static int SplitIntegerFromObject(object tag, IndexToUse index)
        {
            return SplitIntegerFromObject(tag, (int)index);
        }

        public static int SplitIntegerFromObject(object tag, int index)
        {
            if (tag == null) return 0;
            string[] fields = Convert.ToString(tag).Split('/');
            int result;
            if (index >= fields.Length || !int.TryParse(fields[index].Trim(), out result)) return 0;
            return result;
        }

        /// <summary>The caption id (Tag field 1).</summary>
        public static int GetOriginalTag(Control x)
        {
            return SplitIntegerFromObject(x.Tag, IndexToUse.Index1);
        }

        /// <summary>The help id (Tag field 2).</summary>
        public static int GetWhatsThisContextID(Control x)
        {
            return SplitIntegerFromObject(x.Tag, IndexToUse.Index2);
        }

        /// <summary>The id a Tag holds alone ("64894"), the form's help id.</summary>
        public static int GetHelpID(Control x)
        {
            return SplitIntegerFromObject(x.Tag, IndexToUse.Index0);
        }

        /// <summary>A Tag of the form "id/page.html/topic.html/": the last page named in it, or "".</summary>
        public static string BestHtmFileName(string tag)
        {
            string best = "";
            foreach (string field in (tag ?? "").Split('/'))
            {
                string f = field.Trim();
                if (f.EndsWith(".htm", StringComparison.OrdinalIgnoreCase) || f.EndsWith(".html", StringComparison.OrdinalIgnoreCase)) best = f;
            }
            return best;
        }

        public static ToolTip TooltipProviderFromForm(Form f)
        {
            return (f as Rr.IZenraraForm)?.GetTooltipProvider();
        }
    }
}
