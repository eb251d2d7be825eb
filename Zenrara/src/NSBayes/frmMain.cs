/*
 * Holds the controls and working state of a Windows Forms main window: a grid, tab control,
 * toolbars, pictures, dialogs and menus, plus fields for a Bayes analysis, its selected estimand
 * and editing flags. The constructor builds the controls through InitializeComponent, and Dispose
 * releases the components container before disposing the base form.
 */
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using A;
using SyleLia;
using CyveTia;
using C1.Win.C1FlexGrid;

namespace Zenrara.NSBayes
{
	[EditorBrowsable(EditorBrowsableState.Never)]
	public partial class frmMain : Form
	{
        /// <summary>
        /// Container whose contents are released in Dispose; it may be null, so Dispose checks it
        /// first.
        /// </summary>
        private IContainer components;
        public ToolTip ToolTip1;
        public PictureBox PictureSad;
        public PictureBox PictureHappy;
        public PictureBox PictureUndecided;
        internal Panel Panel1;
        internal Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea DockArea;
        internal Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _dockArea1;
        internal Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _dockArea3;
        internal Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _dockArea2;
        internal PrintDialog PrintDialog1;
        internal OpenFileDialog ModelFileOpen;
        internal ContextMenu ItemMenu;
        internal MenuItem MenuItemFind;
        internal MenuItem MenuItemMenu;
        internal Label Label3;
        internal Label Label4;
        public Infragistics.Win.UltraWinToolbars.UltraToolbarsManager UBar1;
        public C1.Win.C1FlexGrid.C1FlexGrid Grid1;
        public System.Windows.Forms.TabControl TabControl1;
        private MultiVarDialog theMultiVarTable;
        [AccessedThroughProperty("theBayesEstimandEditor")]
        private EditorForBayesEstimands _theBayesEstimandEditor;
        private EditorForSimulation theEditorForSimulation;
        public frmFitSummary theFrmFitSummary;
        private bool theGridModified = false;
        /// <summary>
        /// Jagged arrays that start as null, so any code reading them must handle the unset case.
        /// </summary>
        private double[][] theExpValues = null;
        private double[][] theSDValues = null;
        private int theLastActsRow = 0;
        private int theLastActsCol = 0;
        private bool theSimMan = false;
        private int theMenuItemNumber;
        private Shortcut[] theMenuItemShortCut;
        private bool theDmNaSP;
        private Infragistics.Win.UltraWinToolbars.UltraToolbar Toolbar0;
        private Infragistics.Win.UltraWinToolbars.UltraToolbar Toolbar1;
        private Infragistics.Win.UltraWinToolbars.LabelTool lblUnsupported;
        private Infragistics.Win.UltraWinToolbars.ButtonTool EnableUnsupportedEstimands;
        private Infragistics.Win.UltraWinToolbars.LabelTool LabelConvergence;
        internal Infragistics.Win.UltraWinToolbars.StateButtonTool ButtonCalcStop;
        /// <summary>
        /// A .NET custom numeric format that groups thousands with commas and drops decimals, e.g.
        /// 1234567.8 becomes "1,234,568"; zero formats as an empty string.
        /// </summary>
        private const string StrExc = "#,###";
        /// <summary>
        /// No analysis exists at startup, and the active flag stays false until one is set.
        /// </summary>
        internal BayesAnalysis theAnalysis = null;
        internal bool theAnalysisActive = false;
        private IEstimand theSelectedEstimand = null;
        /// <summary>
        /// Starts at 0 even though no estimand is selected yet.
        /// </summary>
        private int theSelectedEstimandIndex = 0;
        private bool theUnsupportedEnabled = false;

        public frmMain()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool Disposing)
        {
            // Managed components are released only when disposing is true, not on the finalizer
            // path.
            if (Disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            // Runs on both paths so the form's own resources are always released.
            base.Dispose(Disposing);
        }
	}
}
