/*
 * Helpers that read MSHTML element attributes as text, set focus on a late-bound control without
 * failing, and pass markup text through a sequence of substitutions that insert line breaks.
 */
using System;
using System.Windows.Forms;
using mshtml;


namespace PAAppViewer3
{
    static class modUtilities
    {
        public static string GetTheAttribute(IHTMLElement e, string strAttributeName)
        {
            // A null or DBNull attribute comes back as an empty string, so callers never need a
            // null check.
            return (e.getAttribute(strAttributeName) == null || Convert.IsDBNull(e.getAttribute(strAttributeName))) ? "" : e.getAttribute(strAttributeName) == null ? "" : e.getAttribute(strAttributeName).ToString();
        }

        public static void SafeSetFocus(dynamic C)
        {
            // Any exception is discarded, including a runtime binding failure when C has no
            // SetFocus member.
            try { C.SetFocus();  }
            catch (Exception) { }
        }


        public static string PrettyPrint(string S)
        {
            string temp = S;
            // Each substitution works on the previous step's output, so the order of these calls
            // matters.
            temp = ClassLibrary1.Su.Replace_every_string(temp, ">", ">\r\n");
            temp = ClassLibrary1.Su.Replace_every_string(temp, "<img", "\r\n<img");
            temp = ClassLibrary1.Su.Replace_every_string(temp, "<EMBED", "\r\n<EMBED");
            temp = ClassLibrary1.Su.Replace_every_string(temp, "</", "\r\n</");
            temp = ClassLibrary1.Su.Replace_every_string(temp, "alt=", "\r\nalt=");
            return temp;
        }
    }
}
