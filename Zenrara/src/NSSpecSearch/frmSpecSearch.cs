/*
 * Holds the controls and state of a spec search window as a Windows Forms form. The constructor
 * may record the first instance as a shared default, then builds the controls, and Dispose
 * releases the component container. The grid, toolbar, search, sort, menu and close-mode fields
 * are plain state with no logic of their own in this class.
 */
using System;
using System.ComponentModel;
using System.Reflection;
using System.Windows.Forms;
using Zenrara;
using C1.Win.C1FlexGrid;
using Infragistics.Win.UltraWinToolbars;
namespace Zenrara.NSSpecSearch
{

    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public partial class FrmSpecSearch : Form, ClassLibrary1.Rr.IZenraraForm
    {
        private IContainer components;
        public ToolTip ToolTip1;
        internal Panel Panel1;
        public PictureBox Picture1;
        internal UltraToolbarsDockArea toolbarsDockAreaLeft;
        internal UltraToolbarsDockArea toolbarsDockAreaRight;
        internal UltraToolbarsDockArea toolbarsDockAreaTop;
        internal UltraToolbarsDockArea toolbarsDockAreaBottom;
        internal ColorDialog ColorDialog1;
        internal FontDialog FontDialog1;
        public UltraToolbarsManager UBar1;
        public C1FlexGrid Grid1;

        /// <summary>
        /// Static, so one value is shared by every instance; the constructor sets it at most once
        /// because it checks for null first.
        /// </summary>
        private static FrmSpecSearch defaultInstance;
        private static bool initializingDefaultInstance;
        private bool formLoaded;
        private bool menusInitialized;
        private int menuItemCount;
        private Shortcut[] menuShortcuts;
        private const short MenuBaseId = 700;

        internal string searchText;
        internal bool searchPending;
        public bool DoingSearch;

        public FrmSpecSearch() : base()
        {
            // Only the first instance built can become the default. It is taken at once when
            // initializingDefaultInstance is set. Otherwise it is taken only if the assembly's
            // entry-point method is declared on this form type. Any exception from that reflection
            // lookup is swallowed and leaves the default unset. An example is a null EntryPoint,
            // which makes the DeclaringType access throw.
            if (defaultInstance is null)
            {
                // First time in, set us up for singleton behavior
                if (initializingDefaultInstance)
                {
                    defaultInstance = this;
                }
                else
                {
                    // The start-up form becomes the default instance
                    try
                    {
                        var mthod = Assembly.GetExecutingAssembly().EntryPoint;
                        if (mthod.DeclaringType == GetType())
                        {
                            defaultInstance = this;
                        }
                    }
                    catch (Exception)
                    {
                    }
                }
            }

            // This call is required by the designer.
            InitializeComponent();
            // Add any initialization after the InitializeComponent() call
        }

        /// <summary>
        /// The component container is released only on an explicit dispose, not from the finalizer
        /// path. The base form is disposed in both cases.
        /// </summary>
        protected override void Dispose(bool Disposing)
        {
            if (Disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(Disposing);
        }

        SyleLia.ZenraraEngine engine;
        int specCount;
        public int LatestSortCol;
        int firstSpecIndex;
        int lastSpecIndex;
        string[] specNames;
        float rowScale;
        int specPointer;
        const string openWithColorOption = "optionalcolor";
        public int colSorting;

        double[] fitValues;
        const string SpecKeyPrefix = @"ss-ss-";
        int searchCounter = 0;

        private static FrmSpecSearch m_vb6FormDefInstance;
        private static bool m_InitializingDefInstance;
        private bool inToolClick;
        private int lastRow;
        private int lastCol;
        private int shortListMode;
        private string[] optionalArrowValue1;
        private double[] bestAIC;
        private ColorDialog optionalColorDialog = new ColorDialog();
        private FontDialog gridFontDialog = new FontDialog();

        /// <summary>How the window is being closed: by the user, or by the automation (M) with or without saving.</summary>
        public enum HowClosedEnum
        {
            PromptToSave,
            ProgrammaticallyWithSave,
            ProgramaticallyWithoutSave,
        }
        /// <summary>
        /// Starts as PromptToSave, so a close counts as a user close unless this is changed first.
        /// </summary>
        public HowClosedEnum HowClosed = HowClosedEnum.PromptToSave;
        /// <summary>The file that a close with saving writes the diagram to.</summary>
        public string FileNameForSaveAs = "";
        /// <summary>Whether the Print tool shows the print dialog; M.SpecificationSearch.Print clears it for one print.</summary>
        public bool PrintShowDialog = true;
    }
}
