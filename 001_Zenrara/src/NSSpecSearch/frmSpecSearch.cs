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
            // Only the first constructed form can become the default; later instances leave it
            // unchanged.
            if (defaultInstance is null)
            {
                // First time in, set us up for singleton behavior
                if (initializingDefaultInstance)
                {
                    // While the default instance is being initialized, the form under construction
                    // is taken as the default.
                    defaultInstance = this;
                }
                else
                {
                    // The start-up form becomes the default instance
                    try
                    {
                        // EntryPoint can be null when the assembly has no entry point, such as a
                        // library; the resulting exception is swallowed and no default instance is
                        // set.
                        var mthod = Assembly.GetExecutingAssembly().EntryPoint;
                        // Only the type declaring the program's entry point claims the default
                        // slot, so other forms built first do not.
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
        /// Components are released only on an explicit dispose; finalizer calls skip them and go
        /// straight to the base.
        /// </summary>
        protected override void Dispose(bool Disposing)
        {
            if (Disposing)
            {
                // Components stays null when the designer added no container-owned parts.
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

        // Fields under hashed names, as the pieces name them.
        private static FrmSpecSearch c5d2b18d057af4ff5933a5ec0ecc17bab;
        private static bool cb5fdf2575d4c028cd83f87c3dcd132b8;
        private bool c3bbe1e27ef1a095aaaa230e4f30d0fff;
        private bool cc757e91b5a50362186eaecd085548fb1;
        private bool cbad3606285b85de3c3484b0f3e9d5f81;
        private int c1065a57fca2c6afea7191dfd91be95c6;
        private int c34e5f58cb202968373706386275d88c4;
        private int c80907cf10ae511764c4fa0bf3781ba85;
        private int c9aac8b66c388194033ad7b54f5f085c4;
        private int cf37d3a227aaaff58ffbc2395fd377ad9;
        private Shortcut[] ca6db496d383c5166852c09326671f88c;
        private string[] c5e590c0405a5204340fb5dd2920e9447;
        private double[] c89b8db0dc7dec0f65517a4c1945b0057;
        private ColorDialog c4bb8cd8b3806c51263849ce396e9fee8 = new ColorDialog();
        private FontDialog cd1aca882f885558628ca970e55aac06f = new FontDialog();

        /// <summary>How the window is being closed: by the user, or by the automation (M) with or without saving.</summary>
        public enum HowClosedEnum
        {
            PromptToSave,
            ProgrammaticallyWithSave,
            ProgramaticallyWithoutSave,
        }
        public HowClosedEnum HowClosed = HowClosedEnum.PromptToSave;
        /// <summary>The file that a close with saving writes the diagram to.</summary>
        public string FileNameForSaveAs = "";
        /// <summary>Whether the Print tool shows the print dialog; M.SpecificationSearch.Print clears it for one print.</summary>
        public bool PrintShowDialog = true;
    }
}
