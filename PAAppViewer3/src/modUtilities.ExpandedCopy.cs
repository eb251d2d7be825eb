/*
 * Helpers for reading HTML element attributes as strings, setting focus without raising errors,
 * and breaking HTML markup into lines for display.
 */
using System;
using System.Windows.Forms;
using mshtml;
using ClassLibrary1;


namespace PAAppViewer3
{
	static class modUtilities
	{
		public static string GetTheAttribute(IHTMLElement e, string strAttributeName)
		{
			// A DBNull or null attribute comes back as an empty string, so callers only need
			// string.IsNullOrEmpty.
			if (Convert.IsDBNull(e.getAttribute(strAttributeName))) {
				return "";
			}
			if (e.getAttribute(strAttributeName) == null)
			{
				return "";
			}
			else
			{
				return e.getAttribute(strAttributeName).ToString();      //No trim: no trailing blanks for macros like get_amt or ins_deductible_amt
			}
		}
     
        public static void SafeSetFocus(object C)
        {
            // The call is bound at run time, so an object without SetFocus, or any failure inside
            // it, is ignored.
            try  {
               ((dynamic)C).SetFocus();
            }
            catch (Exception)
            {
            }
        }

        public static string PrettyPrint(string S)
        {
            string PrettyPrintReturn = null;

            PrettyPrintReturn = S;
            // Breaks go after ">" before the "</" step, so a closing tag that follows text starts
            // its own line.
            PrettyPrintReturn = Su.Replace_every_string(PrettyPrintReturn, ">", ">\r\n");
            PrettyPrintReturn = Su.Replace_every_string(PrettyPrintReturn, "<img", "\r\n<img");
            PrettyPrintReturn = Su.Replace_every_string(PrettyPrintReturn, "<EMBED", "\r\n<EMBED");
            PrettyPrintReturn = Su.Replace_every_string(PrettyPrintReturn, "</", "\r\n</");
            PrettyPrintReturn = Su.Replace_every_string(PrettyPrintReturn, "alt=", "\r\nalt=");
            return PrettyPrintReturn;
        }


	}
}
