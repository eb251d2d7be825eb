/*
 * Holds the main window's state: four split containers, four tree views, a COM web browser, a
 * toolbar of buttons and combo boxes, and MSHTML document references, several of them public so
 * other code can read them. It also declares OLE command constants and P/Invoke entry points for
 * looking up file icons and file associations. Construction runs InitializeComponent before
 * MyInitialize. Dispose releases the designer's component container before the base form tears
 * down its controls. Fields named after methods keep their values between calls to those methods
 * for the life of the form.
 */
#pragma warning disable IDE0055
#pragma warning disable IDE1006

using System;
using System.Text.Json;
using System.Text;
using System.Windows.Forms;
using mshtml;

namespace PAAppViewer3
{
    internal partial class Formclass_frmMain : System.Windows.Forms.Form
    {
        /// <summary>
        /// Container for non-control components; Dispose releases it, and it may be null, which is
        /// why Dispose checks it first.
        /// </summary>
        private System.ComponentModel.IContainer components;
        public System.Windows.Forms.ToolTip ToolTip1;
        public System.Windows.Forms.Timer Timer1;
        public System.Windows.Forms.OpenFileDialog cmdlg1Open;
        public System.Windows.Forms.SaveFileDialog cmdlg1Save;
        public System.Windows.Forms.ColorDialog cmdlg1Color;
        internal System.Windows.Forms.SplitContainer SplitContainer1;
        internal System.Windows.Forms.SplitContainer SplitContainer2;
        internal System.Windows.Forms.SplitContainer SplitContainer3;
        internal System.Windows.Forms.SplitContainer SplitContainer4;
        public System.Windows.Forms.TreeView TreeModels;
        /// <summary>
        /// COM browser interface from SHDocVw, not the Windows Forms WebBrowser control, so it is
        /// driven through COM calls and interop types.
        /// </summary>
        public SHDocVw.WebBrowser wb1;
        public System.Windows.Forms.TreeView TreeMatrix;
        public System.Windows.Forms.TreeView TreeBoot;
        public System.Windows.Forms.TreeView TreeGroups;
        internal System.Windows.Forms.ToolStripContainer ToolStripContainer1;
        internal System.Windows.Forms.ToolStrip ToolStrip1;
        internal System.Windows.Forms.ToolStripButton ButtonCopy;
        internal System.Windows.Forms.ToolStripButton ButtonHelpAbout;
        internal System.Windows.Forms.ToolStripButton ButtonHelpContents;
        internal System.Windows.Forms.ToolStripButton ButtonOpen;
        internal System.Windows.Forms.ToolStripButton ButtonOptions;
        internal System.Windows.Forms.ToolStripButton ButtonPageSetup;
        internal System.Windows.Forms.ToolStripButton ButtonPrint;
        internal System.Windows.Forms.ToolStripButton ButtonPrintPreview;
        internal System.Windows.Forms.ToolStripButton ButtonTableBorder;
        internal System.Windows.Forms.ToolStripButton ButtonTableColor;
        internal System.Windows.Forms.ToolStripButton ButtonTableHeadingColor;
        internal System.Windows.Forms.ToolStripButton ButtonTableRules;
        internal System.Windows.Forms.ToolStripComboBox ComboBoxDecimals;
        internal System.Windows.Forms.ToolStripComboBox ComboBoxSpacing;
        internal System.Windows.Forms.ToolStripComboBox ComboBoxColumns;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator1;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator2;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator3;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator4;
        internal System.Windows.Forms.ContextMenuStrip ContextMenuStrip1;
        internal System.Windows.Forms.Panel Panel5;
        internal System.Windows.Forms.Panel Panel1;
        internal System.Windows.Forms.Panel Panel2;
        internal System.Windows.Forms.Panel Panel3;
        internal System.Windows.Forms.Panel Panel4;
        internal System.Windows.Forms.ToolStripButton ButtonOpenInWord;
        internal System.Windows.Forms.ToolStripButton ButtonOpenInExcel;
        internal System.Windows.Forms.ToolStripButton ButtonOpenInBrowser;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator5;
        /// <summary>
        /// MSHTML element references are COM objects tied to the loaded document, so they stop
        /// pointing at live content once the browser loads another page.
        /// </summary>
        private mshtml.IHTMLElement NewHtmlNode;
        private const string STR_VLABEL = "VLabel";
        private const string STR_VNAME = "VName";
        /// <summary>
        /// Bare file name with no directory part; AbsoluteInitialURL1 is a separate field meant to
        /// hold a full location.
        /// </summary>
        private const string InitialURLFileName1 = "ZenraraOutputTemplate.html";
        private string AbsoluteInitialURL1;
        private readonly int WhosOnTop;
        public mshtml.HTMLDocument hdoc;
        private mshtml.HTMLBody Hbody;
        public mshtml.HTMLHtmlElement TopElement;
        public mshtml.IHTMLElement gMostRecentlyClickedElement;
        public int gNModels;
        public int gNGroups;
        public bool gHaveBootstrapResults = false;
        public mshtml.HTMLHtmlElement ColoredHtmlObject;
        private bool bFinishedLoading;
        /// <summary>
        /// Values match the standard OLECMDID numbering. The list skips numbers it does not name,
        /// such as 31 and 34 to 48, so each constant must keep its listed value rather than be
        /// renumbered.
        /// </summary>
        private const int OLECMDID_OPEN = 1;
        private const int OLECMDID_NEW = 2;
        private const int OLECMDID_SAVE = 3;
        private const int OLECMDID_SAVEAS = 4;
        private const int OLECMDID_SAVECOPYAS = 5;
        private const int OLECMDID_PRINT = 6;
        private const int OLECMDID_PRINTPREVIEW = 7;
        private const int OLECMDID_PAGESETUP = 8;
        private const int OLECMDID_SPELL = 9;
        private const int OLECMDID_PROPERTIES = 10;
        private const int OLECMDID_CUT = 11;
        private const int OLECMDID_COPY = 12;
        private const int OLECMDID_PASTE = 13;
        private const int OLECMDID_PASTESPECIAL = 14;
        private const int OLECMDID_UNDO = 15;
        private const int OLECMDID_REDO = 16;
        private const int OLECMDID_SELECTALL = 17;
        private const int OLECMDID_CLEARSELECTION = 18;
        private const int OLECMDID_ZOOM = 19;
        private const int OLECMDID_GETZOOMRANGE = 20;
        private const int OLECMDID_UPDATECOMMANDS = 21;
        private const int OLECMDID_REFRESH = 22;
        private const int OLECMDID_STOP = 23;
        private const int OLECMDID_HIDETOOLBARS = 24;
        private const int OLECMDID_SETPROGRESSMAX = 25;
        private const int OLECMDID_SETPROGRESSPOS = 26;
        private const int OLECMDID_SETPROGRESSTEXT = 27;
        private const int OLECMDID_SETTITLE = 28;
        private const int OLECMDID_SETDOWNLOADSTATE = 29;
        private const int OLECMDID_STOPDOWNLOAD = 30;
        private const int OLECMDID_FIND = 32;
        private const int OLECMDID_DELETE = 33;
        private const int OLECMDID_PRINT2 = 49;
        private const int OLECMDID_PRINTPREVIEW2 = 50;
        private const int OLECMDID_PAGEACTIONBLOCKED = 55;
        private const int OLECMDID_PAGEACTIONUIQUERY = 56;
        private const int OLECMDID_FOCUSVIEWCONTROLS = 57;
        private const int OLECMDID_FOCUSVIEWCONTROLSQUERY = 58;
        private const int OLECMDID_SHOWPAGEACTIONMENU = 59;
        private const int OLECMDID_ADDTRAVELENTRY = 60;
        private const int OLECMDID_UPDATETRAVELENTRY = 61;
        private const int OLECMDID_UPDATEBACKFORWARDSTATE = 62;
        private const int OLECMDID_OPTICAL_ZOOM = 63;
        private const int OLECMDID_OPTICAL_GETZOOMRANGE = 64;
        private const int OLECMDID_WINDOWSTATECHANGED = 65;
        private const int OLECMDID_ACTIVEXINSTALLSCOPE = 66;
        private const int OLECMDID_UPDATETRAVELENTRY_DATARECOVERY = 67;
        /// <summary>
        /// Execution options: 0 lets the browser choose whether to prompt, 1 and 2 force or
        /// suppress the prompt, and 3 requests help instead of running the command.
        /// </summary>
        private const int OLECMDEXECOPT_DODEFAULT = 0;
        private const int OLECMDEXECOPT_PROMPTUSER = 1;
        private const int OLECMDEXECOPT_DONTPROMPTUSER = 2;
        private const int OLECMDEXECOPT_SHOWHELP = 3;
        /// <summary>
        /// Status bits are powers of two so they can be combined and tested with bitwise AND; for
        /// example, 3 means supported and enabled.
        /// </summary>
        private const int OLECMDF_SUPPORTED = 1;
        private const int OLECMDF_ENABLED = 2;
        private const int OLECMDF_LATCHED = 4;
        private const int OLECMDF_NINCHED = 8;
        private readonly System.Windows.Forms.TreeNode Tree2CurrentNode;
        private readonly bool ExplicitNavigate;
        /// <summary>
        /// Class-level counters keep their values across calls to the methods they are named for,
        /// and nothing shown here resets them between uses.
        /// </summary>
        private int NextKey_counter;
        private mshtml.IHTMLElement HighlightOneElement_eBottom;
        private int AddBranchToMatrixTree_NModelListsEncountered;
        private int AddBranchToMatrixTree_NGroupListsEncountered;
        private int AddBranchToMatrixTree_NModelsEncountered;
        private int AddBranchToMatrixTree_NGroupsEncountered;
        private const string HelpPrefix = "tv-tv-";
        private const int MAX_PATH = 260;
        /// <summary>
        /// With SHGFI_USEFILEATTRIBUTES, SHGetFileInfo does not touch the disk: it takes the icon
        /// from the path's extension and FILE_ATTRIBUTE_NORMAL, so the path need not exist. A
        /// combined flag value is 0x110.
        /// </summary>
        private const int SHGFI_ICON = 0x100;
        private const int SHGFI_USEFILEATTRIBUTES = 0x10;
        private const int FILE_ATTRIBUTE_NORMAL = 0x80;

        /// <summary>
        /// CharSet.Auto resolves to the Unicode entry point on current Windows. The SHFILEINFO
        /// passed by ref receives the results, and cbFileInfo must be that structure's size in
        /// bytes.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("shell32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto)]
        private static extern IntPtr SHGetFileInfo(string pszPath, int dwFileAttributes, ref SHFILEINFO psfi, int cbFileInfo, int uFlags);

        /// <summary>
        /// An icon handle from SHGetFileInfo with SHGFI_ICON is owned by the caller and has to be
        /// released here once copied, or GDI handles leak.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("user32.dll", SetLastError = true)]
        private static extern bool DestroyIcon(IntPtr hIcon);

        /// <summary>
        /// Returns an HRESULT as uint, where zero means success. pcchOut goes in as the
        /// StringBuilder's capacity in characters and comes back as the length written.
        /// SetLastError lets Marshal.GetLastWin32Error report the failure cause.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("Shlwapi.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
        private static extern uint AssocQueryString(uint flags, uint str, string pszAssoc, string pszExtra, StringBuilder pszOut, ref uint pcchOut);

        /// <summary>
        /// Program locations start as empty strings rather than null.
        /// </summary>
        private string WordProgramPath = "";
        private string ExcelProgramPath = "";
        private string BrowserProgramPath = "";

        private const short MaxDecimalPlaces = 18;

        private int NMouseMoves;
        private CVariableLabeler VariableLabeler;
        private readonly int ABarHelpID;

        public string gHtmlString;
        private const bool bUseBorder = false;
        private const bool bUseColor = false;

        /// <summary>
        /// Persists across calls to HighlightOneElement, so that method can tell a first call from
        /// later ones.
        /// </summary>
        private bool HighlightOneElement_BeenHere = false;

        private bool BrowserHasFocus = false;
        private long ButtonOpenGeneric_counter = 0L;

    /// <summary>
    /// DebuggerNonUserCode lets the debugger step over this constructor when Just My Code is on.
    /// </summary>
    [System.Diagnostics.DebuggerNonUserCode()]
    public Formclass_frmMain() : base()
    {

        // This call is required by the Windows Form Designer.
        InitializeComponent();

        // Add any initialization after the InitializeComponent() call.
        MyInitialize();
    }

    // Form overrides dispose to clean up the component list.
    [System.Diagnostics.DebuggerNonUserCode()]
    protected override void Dispose(bool Disposing)
    {
        // Disposing is true only for an explicit Dispose call. Managed components are released
        // only then, since during finalization they may already be collected.
        if (Disposing)
        {
            if (components is object)
            {
                components.Dispose();
            }
        }

        // Runs on both paths, so the form and its child controls are released even when this
        // object is finalized rather than disposed.
        base.Dispose(Disposing);
    }
    }
}
