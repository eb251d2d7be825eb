/*
 * Holds the viewer's shared state and entry point: static references to its forms, the highlighted
 * and clicked page elements, helper objects, display settings and Win32 imports. Main builds the
 * output stylesheet and template, then constructs a stand-alone viewer. It passes the full path of
 * the first command-line argument, or an empty string when none is given. InitializeOnce sets up
 * resources, the two element holders and the macro object, and only on its first call. Private
 * helpers walk the HTML DOM from an output cell to a row label, a column label or the nearest
 * ancestor carrying an attribute.
 */
using System;
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using mshtml;
using ClassLibrary1;
using System.Text.Json;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("PAAppViewer3.Tests")]

namespace PAAppViewer3
{
    static class Module1
    {
        internal static Formclass_frmMain frmMain = null;
        internal static formclass_frmPopup frmPopup = null;
        internal static ClassLibrary1.Formclass_frmAbout frmAbout = null;
        internal static Formclass_frmOptions frmOptions= null;
        internal static Formclass_frmXPath frmXPath = null;

		public const string HELPID_ATTRIBUTE = "h";

        public static ComClassMacro theComClassMacro;

        public static ClassLibrary1.CContextHelper ContextHelper;

        public static CHighlightedElement gHighlightedElement;
        public static CHighlightedElement gClickedElement; //the element that was last right or left clicked

        public static short ClassReferenceCount;
        public static bool DocumentCompleted;

        /// <summary>
        /// Win32 converts the point, which is passed by reference, from client coordinates of hWnd
        /// to screen coordinates in place.
        /// </summary>
        [DllImport("user32", EntryPoint = "ClientToScreen", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
		public static extern int ClientToScreen(int hWnd,ref POINTAPI  lppoint);


        /// <summary>
        /// In Win32, passing zero to LockWindowUpdate releases the current lock.
        /// </summary>
        [DllImport("user32", EntryPoint = "LockWindowUpdate", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern int LockWindowUpdate(int hwndLock);



		/// <summary>
		/// Two ints laid out in order, matching the Win32 POINT that ClientToScreen fills.
		/// </summary>
		public struct POINTAPI
		{
		    public int x;
            public int Y;
        }

		


		internal static bool bGlobalStandAlone;

        public static string InitialURL1;
        public static bool bAsAppViewer;


        [DllImport("user32", EntryPoint = "WinHelpA", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern int WinHelp(int hWnd, string lpHelpFile, int wCommand, int dwData);
        public const string sHelpSeeAbove = "-1";


        public static CNonpersist Nonpersist = new CNonpersist();
        public static String m_ApplicationHelpFile;

        
        public static String gFormatString;

        


        public const String NAMES_LABELS = "NamesLabels";
		public const int NL_NAME = 0;
		public const int NL_LABEL = 1;
		public const int NL_NAME_LABEL = 2;
		public const int NL_LABEL_NAME = 3;
        public static int gPersistNamesLabels;

        public static int gPersistCase;
        public const String STR_CASE = "Case";
		public const int CASE_ASIS = 0;
		public const int CASE_UPPER = 1;
		public const int CASE_LOWER = 2;
		public const int CASE_TITLE = 3;



		private static bool InitializeOnce_BeenHere = false;

        private static void ConditionalWrapAddVBClient()
        {
        }

        public static void InitializeOnce()
		{
            ConditionalWrapAddVBClient();
			// The flag is set before the setup calls run, so if one of them throws, later calls
			// skip setup instead of retrying it.
			if (InitializeOnce_BeenHere) return;
			InitializeOnce_BeenHere = true;

            ClassLibrary1.Rr.Init("AppViewer");
            gHighlightedElement = new CHighlightedElement();
            gClickedElement = new CHighlightedElement();

            theComClassMacro = new ComClassMacro();
            ClassLibrary1.MOutputViewer.CreateStylesheetAndTemplate();

        }
        [STAThread]
        public static void Main()
        {
            ConditionalWrapAddVBClient();
            ClassLibrary1.MOutputViewer.CreateStylesheetAndTemplate();
            // A file named on the command line opens in a stand-alone viewer.
            string[] args = Environment.GetCommandLineArgs();
            // args[0] is the program itself, so a length over one means a file was named;
            // GetFullPath resolves a relative name against the current directory.
            new CAAViewer3(true, args.Length > 1 ? System.IO.Path.GetFullPath(args[1]) : "");
        }

        private static string MacroRowLabel(mshtml.IHTMLElement OutputElement)
        {
            // Takes the first child of the cell's parent, the leading cell of its row, as the row
            // label.
            return ((dynamic)OutputElement.parentElement.children)(0).innerHTML;
        }


        private static string MacroColumnLabel(mshtml.IHTMLElement OutputElement)
        {
            mshtml.IHTMLElement ParentElement;
            mshtml.IHTMLElement GrandparentElement;
            ParentElement = OutputElement.parentElement;
            GrandparentElement = ParentElement.parentElement;
            int iCount = ((dynamic)ParentElement.children).length;
            int ix;
            // Finds the cell's position among its siblings; if it is absent, ix ends equal to
            // iCount.
            for (ix = 0; ix <= iCount-1; ix ++)
            {
                if (((dynamic)ParentElement.children)(ix) == OutputElement) break;
            }
            // Uses that position in the first child of the grandparent, so a cell third in its row
            // (ix = 2) returns the third cell of the first row.
            return ((dynamic)((mshtml.IHTMLElement)(((mshtml.IHTMLDOMNode)GrandparentElement).firstChild)).children)(ix).innerHTML;

		}

		/// <summary>
		/// Climbs from the element through its parents and returns the first non-empty value of the
		/// attribute, or "xxxx" once it passes the top without finding one.
		/// </summary>
		private static string MacroSeeAbove(mshtml.IHTMLElement OutputElement, string sAttribute)
		{
			mshtml.IHTMLElement oElement;
			oElement = OutputElement;
			while (true)
			{
                if (oElement == null)
                {
                    return "xxxx";
				}
                string s = ModUtilities.GetTheAttribute(oElement, sAttribute);
                if (!string.IsNullOrEmpty(s))
                {
                    return s;
                }
                oElement = oElement.parentElement;
			}
		}

		private static string AppPath_xAppPath;

		public static string AppPath()
		{
			
			// Computed on first use and cached; later calls return the stored path.
			if (String.IsNullOrEmpty(AppPath_xAppPath))
			{
				if (ClassLibrary1.Su.OnDevelopmentMachine())
				{
					AppPath_xAppPath = "d:\\amosapplications\\viewer\\";
				}
				else
				{
					// Appends a trailing backslash so callers can add a file name directly.
					AppPath_xAppPath = Lib_GetLongFileName.GetLongFilename(System.Windows.Forms.Application.StartupPath) + "\\";
				}
			}
			return AppPath_xAppPath;
		}

        public static string RGBReverse(String sColor)
        {
            // Left-pads with zeros and keeps the last six characters, then swaps the outer byte
            // pairs: "FF" becomes "0000FF" and returns "FF0000", while "1234567" keeps "234567"
            // and returns "674523".
            String sLeadString = ("000000" + sColor).Substring(("000000" + sColor).Length - 6);
            return sLeadString.Substring(4, 2)
               + sLeadString.Substring(2, 2)
               + sLeadString.Substring(0, 2);
        }
    }
}
