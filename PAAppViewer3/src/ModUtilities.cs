/*
 * Reads HTML element attributes as strings, calls SetFocus on any object while swallowing
 * failures, and splits markup onto separate lines for display.
 */
using mshtml;
using System;
using System.Windows.Forms;

namespace PAAppViewer3
{
	static class ModUtilities
	{
		
		/// <summary>
		/// Returns "" when the attribute comes back as DBNull or null, otherwise its string form;
		/// getAttribute is called again for each check and for the result.
		/// </summary>
		public static string GetTheAttribute(IHTMLElement e, string strAttributeName)
		{
			if (Convert.IsDBNull(e.getAttribute(strAttributeName, 0)))
			{
				return "";
			}
			else if (e.getAttribute(strAttributeName, 0) == null)
			{ return ""; }
			return e.getAttribute(strAttributeName, 0).ToString();
		}

		//Safe way of calling setFocus when the object may not support it
		public static void SafeSetFocus(dynamic C)
		{
			try
            {
				C.SetFocus();
            }
			catch (Exception)
			{
				
			}
		}

		
		public static string PrettyPrint(string S)
		{
			string returnS = S;
			returnS = ClassLibrary1.Su.Replace_every_string(returnS, ">", ">\r\n");
			returnS = ClassLibrary1.Su.Replace_every_string(returnS, "<img", "\r\n<img");
			returnS = ClassLibrary1.Su.Replace_every_string(returnS, "<EMBED", "\r\n<EMBED");
			// Runs after the ">" pass, so "<b>x</b>" ends up as "<b>", "x" and "</b>" on separate
			// lines.
			returnS = ClassLibrary1.Su.Replace_every_string(returnS, "</", "\r\n</");
			returnS = ClassLibrary1.Su.Replace_every_string(returnS, "alt=", "\r\nalt=");
			return returnS;
		}

	}
}
