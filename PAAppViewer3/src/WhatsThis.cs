/*
 * Declares a delegate for DHTML event handlers and a static holder of Windows Help command codes,
 * HTML Help codes and shared control and form references.
 */
using System.Windows.Forms;

namespace PAAppViewer3
{
	public delegate void DHTMLEvent(mshtml.IHTMLEventObj e);
    
    static class Lib_WhatsThis
	{
		public const int HELP_CONTEXT = 1;
		public const int HELP_QUIT = 2;
		/// <summary>
		/// HELP_INDEX and HELP_CONTENTS share one value, as do HELP_SETINDEX and HELP_SETCONTENTS.
		/// </summary>
		public const int HELP_INDEX = 3;
		public const int HELP_CONTENTS = 3;
		public const int HELP_HELPONHELP = 4;
		public const int HELP_SETINDEX = 5;
		public const int HELP_SETCONTENTS = 5;
		public const int HELP_CONTEXTPOPUP = 0x8;
		public const int HELP_FORCEFILE = 0x9;
		public const int HELP_KEY = 0x101;
		public const int HELP_COMMAND = 0x102;
		public const int HELP_PARTIALKEY = 0x105;
		public const int HELP_FINDER = 0xb;
		/// <summary>
		/// These static fields hold null until assigned, and one value is shared by all callers.
		/// </summary>
		public static System.Windows.Forms.Control WhatsThisControl;
		public static System.Windows.Forms.Form WhatsThisForm;
		public static System.Windows.Forms.Control HelpMonitorControl;

		// Constants used for HTML Help API - Make copies available to our app
		public const int HH_DISPLAY_TOPIC = 0x0;
		public const int HH_CLOSE_ALL = 0x12;
		public const int HH_HELP_CONTEXT = 0xF;
	}
}
