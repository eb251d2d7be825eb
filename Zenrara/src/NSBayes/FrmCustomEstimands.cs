/*
 * Runs user-scripted estimands over each stored parameter snapshot after burn-in and shows their
 * posterior summaries in two grids. CustomEstimandClick2 has the script object declare its
 * estimands, loads each snapshot's parameters into Module1.gSem, has the script compute values,
 * and stores them in derivedSeries. It then computes statistics per column and sends each column
 * to GridNumeric or GridBool, depending on whether all its values are 0 or -1. The hidden column 2
 * of each grid holds the 1-based estimand number, which links a grid row back to a derivedSeries
 * column for the selection, mouse and menu handlers that drive the shared posterior plotter.
 * Toolbar clicks are dispatched by tool key, and window bounds go to CConfig on closing and come
 * back on load.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using CyveTia;
using Bayes2;
using SyleLia;
using C1.Win.C1FlexGrid;
using ClassLibrary1;
using Infragistics.Win.UltraWinToolbars;
using System.Diagnostics;


namespace Zenrara.NSBayes
{
    /// <summary>
    /// Window listing posterior summaries of script-defined estimands, numeric ones in GridNumeric
    /// and those coded only as 0 or -1 in GridBool. derivedSeries holds one row per retained
    /// snapshot and one column per estimand, and is what the posterior plots draw from.
    /// </summary>
    class FrmCustomEstimands: Form
	{
        /// <summary>
        /// Set only in FormClosing and read through IsClosed, so callers can tell whether this
        /// instance is still usable.
        /// </summary>
        private bool mIsClosed = false;
        /// <summary>
        /// Column indexes in GridNumeric. Columns 0 to 2 are the hidden fixed column, the name and
        /// the hidden estimand number. Count is the total column count, so a new column must come
        /// before Count and change it.
        /// </summary>
        public enum GridNumericColumn
		{
            /// <summary>
            /// Holds the posterior mean (En from UnivariateStatistics), not a point estimate from
            /// elsewhere.
            /// </summary>
            ParameterValue = 3,
            StandardError = 4,
            StandardDeviation = 5,
            ConvergenceStatistic = 6,
            Median = 7,
            LowerBound = 8,
            UpperBound = 9,
            Skewness = 10,
            Kurtosis = 11,
            Min = 12,
            Max = 13,
			/// <summary>
			/// Also used in MoreInitialization as the value for GridNumeric.Cols.Count, so 14
			/// columns exist, indexes 0 to 13.
			/// </summary>
			Count = 14
		}

        /// <summary>
        /// Column indexes in GridBool, with the same layout rule as GridNumeric.
        /// </summary>
        public enum GridDichotomousColumn
		{
			P=3,     // P(theta>0)
			P1=4,    // P(theta<-1)
			P2=5,    // P(-1<theta<0)
			P3=6,    // P(theta>1)
			/// <summary>
			/// Sets GridBool.Cols.Count to 7, so the last probability column is index 6.
			/// </summary>
			Count = 7
		}

        //   Definitions
        //     P  =P(p>=1)        = the probability that theta >= 0
        //     P1 =P(p>=2)        = the probability that theta <= -1
        //     P2 =P(p=2)         = the probability that -1<=theta<=0
        //     P3 =P(p>=2)-P(p=2) = the probability that theta >=1

        internal C1.Win.C1FlexGrid.C1FlexGrid GridNumeric;
        /// <summary>
        /// Sits between the two grids so the user can trade height between the numeric and
        /// dichotomous lists.
        /// </summary>
        internal Splitter Splitter1;
        internal C1.Win.C1FlexGrid.C1FlexGrid GridBool;
        /// <summary>
        /// Shown from GridX_BeforeMouseDown on a right-click over a row with an estimand number.
        /// Its single item is mnuShowPosterior.
        /// </summary>
        internal ContextMenu ContextMenu1;
        internal MenuItem mnuShowPosterior;
        /// <summary>
        /// Both grids use the same column index for the name and for the hidden estimand number, so
        /// one pair of constants serves both.
        /// </summary>
        private const int gridColumnEstimandName = 1;
        /// <summary>
        /// The B1 suffix matches the 1-based numbers stored there: snapshot + 1 in
        /// CustomEstimandClick2.
        /// </summary>
        private const int gridColumnEstimandNumberB1 = 2;
        /// <summary>
        /// Wrappers bound to the grids in MoreInitialization. They are used after filling to set
        /// decimal places, fit columns and size rows.
        /// </summary>
        public CVSGridSuper vssNumeric;
        public CVSGridSuper vssBoolean;
        /// <summary>
        /// Row i is snapshot nBurnIn + i, and column j is estimand j (0-based). It is reallocated
        /// on every CustomEstimandClick2 run. Boolean columns are recoded in place to 0/1 after
        /// their statistics are taken, so plots see the recoded values.
        /// </summary>
        private float[,] derivedSeries;
        /// <summary>
        /// Row count of derivedSeries. The plot methods pass it as the last row to PlotIt, so it
        /// must match the array from the same run.
        /// </summary>
        private int mLN;



        /// <summary>
        /// Owns the toolbar manager (UBar1 is created with it), so disposing it also disposes the
        /// toolbars.
        /// </summary>
        private IContainer components;

        /// <summary>
        /// MoreInitialization uses the grids and toolbar that InitializeComponent creates, so the
        /// two calls must stay in this order.
        /// </summary>
        public FrmCustomEstimands()
        {
            InitializeComponent();
            MoreInitialization();
        }

        // Form overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing)
        {
            // Managed components are released only on an explicit Dispose, not from a finalizer
            // pass.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        // Required by the Windows Form Designer
        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.


        internal UltraToolbarsManager UBar1;
        /// <summary>
        /// The four toolbar dock areas are bound to UBar1, and only the top one has a non-zero
        /// height at design size.
        /// </summary>
        internal UltraToolbarsDockArea _frmMain_Toolbars_Dock_Area_Top;
        internal UltraToolbarsDockArea _frmMain_Toolbars_Dock_Area_Bottom;
        internal UltraToolbarsDockArea _frmMain_Toolbars_Dock_Area_Left;
        internal UltraToolbarsDockArea _frmMain_Toolbars_Dock_Area_Right;

        /// <summary>
        /// True once FormClosing has run.
        /// </summary>
        public bool IsClosed()
        {
            // Stays false until FormClosing has run, even while the form is hidden.
            return mIsClosed;
        }


        /// <summary>
        /// The debugger steps over this method. Each tool key appears as a toolbar instance, a menu
        /// instance and a root entry in UBar1.Tools, and captions and images are set on the root
        /// entry's SharedProps. Events are attached at the end, after ResumeLayout. UBar1_ToolClick
        /// then switches on these same key strings, so renaming a key here requires the same change
        /// there and in LocalizeToolbar.
        /// </summary>
        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmCustomEstimands));
            Infragistics.Win.UltraWinToolbars.UltraToolbar UltraToolbar1 = new Infragistics.Win.UltraWinToolbars.UltraToolbar("toolMain");
            Infragistics.Win.UltraWinToolbars.StateButtonTool print1 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("print", "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool printpreview2 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("printpreview", "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool printsetup2 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("printsetup", "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool EditCopy5 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("EditCopy", "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool refresh1 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("refresh", "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool Posterior2 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Posterior", "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool More_Precision2 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("MorePrecision", "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool Decrease_Precision2 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("LessPrecision", "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool About2 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("HelpAbout", "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool Contents2 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("HelpContents", "");
            Infragistics.Win.UltraWinToolbars.UltraToolbar MenuToolbar = new Infragistics.Win.UltraWinToolbars.UltraToolbar("menuMain");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool mnuFile = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("menuFile");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool mnuEdit = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("menuEdit");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool mnuView = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("menuView");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool mnuHelp = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("menuHelp");
            Infragistics.Win.UltraWinToolbars.StateButtonTool print3 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("print", "");
            Infragistics.Win.Appearance Appearance1 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance Appearance2 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool printpreview3 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("printpreview", "");
            Infragistics.Win.Appearance Appearance3 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance Appearance4 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool printsetup3 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("printsetup", "");
            Infragistics.Win.Appearance Appearance5 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance Appearance6 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool EditCopy3 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("EditCopy", "");
            Infragistics.Win.Appearance Appearance7 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance Appearance8 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool More_Precision3 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("MorePrecision", "");
            Infragistics.Win.Appearance Appearance9 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance Appearance10 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool Decrease_Precision3 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("LessPrecision", "");
            Infragistics.Win.Appearance Appearance11 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance Appearance12 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool About3 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("HelpAbout", "");
            Infragistics.Win.Appearance Appearance13 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance Appearance14 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool Contents3 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("HelpContents", "");
            Infragistics.Win.Appearance Appearance15 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance Appearance16 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.PopupMenuTool menuFile2 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("menuFile");
            Infragistics.Win.UltraWinToolbars.StateButtonTool printsetup5 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("printsetup", "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool printpreview5 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("printpreview", "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool print5 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("print", "");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool menuHelp2 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("menuHelp");
            Infragistics.Win.UltraWinToolbars.StateButtonTool Contents5 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("HelpContents", "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool About5 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("HelpAbout", "");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool menuEdit2 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("menuEdit");
            Infragistics.Win.UltraWinToolbars.StateButtonTool EditCopy6 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("EditCopy", "");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool menuView2 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("menuView");
            Infragistics.Win.UltraWinToolbars.StateButtonTool Posterior5 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Posterior", "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool Decrease_Precision5 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("LessPrecision", "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool More_Precision5 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("MorePrecision", "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool refresh3 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("refresh", "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool refresh5 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("refresh", "");
            Infragistics.Win.Appearance Appearance17 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance Appearance18 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool Posterior6 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Posterior", "");
            Infragistics.Win.Appearance Appearance19 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance Appearance20 = new Infragistics.Win.Appearance();
            this.GridNumeric = new C1.Win.C1FlexGrid.C1FlexGrid();
            this.Splitter1 = new System.Windows.Forms.Splitter();
            this.GridBool = new C1.Win.C1FlexGrid.C1FlexGrid();
            this.ContextMenu1 = new System.Windows.Forms.ContextMenu();
            this.mnuShowPosterior = new System.Windows.Forms.MenuItem();
            this._frmMain_Toolbars_Dock_Area_Top = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this._frmMain_Toolbars_Dock_Area_Bottom = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this._frmMain_Toolbars_Dock_Area_Left = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this._frmMain_Toolbars_Dock_Area_Right = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this.UBar1 = new Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.GridNumeric)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.GridBool)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.UBar1)).BeginInit();
            this.SuspendLayout();
            // 
            // GridNumeric
            // 
            this.GridNumeric.ColumnInfo = "10,1,0,0,0,85,Columns:";
            this.GridNumeric.Dock = System.Windows.Forms.DockStyle.Top;
            this.GridNumeric.Location = new System.Drawing.Point(0, 54);
            this.GridNumeric.Name = "GridNumeric";
            this.GridNumeric.Rows.DefaultSize = 17;
            this.GridNumeric.Size = new System.Drawing.Size(456, 232);
            this.GridNumeric.StyleInfo = resources.GetString("GridNumeric.StyleInfo");
            this.GridNumeric.TabIndex = 0;
            // 
            // Splitter1
            // 
            this.Splitter1.Dock = System.Windows.Forms.DockStyle.Top;
            this.Splitter1.Location = new System.Drawing.Point(0, 48);
            this.Splitter1.Name = "Splitter1";
            this.Splitter1.Size = new System.Drawing.Size(456, 6);
            this.Splitter1.TabIndex = 1;
            this.Splitter1.TabStop = false;
            // 
            // GridBool
            // 
            this.GridBool.ColumnInfo = "10,1,0,0,0,85,Columns:";
            this.GridBool.Dock = System.Windows.Forms.DockStyle.Fill;
            this.GridBool.Location = new System.Drawing.Point(0, 286);
            this.GridBool.Name = "GridBool";
            this.GridBool.Rows.DefaultSize = 17;
            this.GridBool.Size = new System.Drawing.Size(456, 103);
            this.GridBool.StyleInfo = resources.GetString("GridBool.StyleInfo");
            this.GridBool.TabIndex = 2;
            // 
            // ContextMenu1
            // 
            this.ContextMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.mnuShowPosterior});
            // 
            // mnuShowPosterior
            // 
            this.mnuShowPosterior.Index = 0;
            this.mnuShowPosterior.Text = "ShowPosterior";
            // 
            // _frmMain_Toolbars_Dock_Area_Top
            // 
            this._frmMain_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._frmMain_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control;
            this._frmMain_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top;
            this._frmMain_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText;
            this._frmMain_Toolbars_Dock_Area_Top.Location = new System.Drawing.Point(0, 0);
            this._frmMain_Toolbars_Dock_Area_Top.Name = "_frmMain_Toolbars_Dock_Area_Top";
            this._frmMain_Toolbars_Dock_Area_Top.Size = new System.Drawing.Size(456, 48);
            this._frmMain_Toolbars_Dock_Area_Top.ToolbarsManager = this.UBar1;
            // 
            // _frmMain_Toolbars_Dock_Area_Bottom
            // 
            this._frmMain_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._frmMain_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control;
            this._frmMain_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom;
            this._frmMain_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText;
            this._frmMain_Toolbars_Dock_Area_Bottom.Location = new System.Drawing.Point(0, 389);
            this._frmMain_Toolbars_Dock_Area_Bottom.Name = "_frmMain_Toolbars_Dock_Area_Bottom";
            this._frmMain_Toolbars_Dock_Area_Bottom.Size = new System.Drawing.Size(456, 0);
            this._frmMain_Toolbars_Dock_Area_Bottom.ToolbarsManager = this.UBar1;
            // 
            // _frmMain_Toolbars_Dock_Area_Left
            // 
            this._frmMain_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._frmMain_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control;
            this._frmMain_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left;
            this._frmMain_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText;
            this._frmMain_Toolbars_Dock_Area_Left.Location = new System.Drawing.Point(0, 48);
            this._frmMain_Toolbars_Dock_Area_Left.Name = "_frmMain_Toolbars_Dock_Area_Left";
            this._frmMain_Toolbars_Dock_Area_Left.Size = new System.Drawing.Size(0, 341);
            this._frmMain_Toolbars_Dock_Area_Left.ToolbarsManager = this.UBar1;
            // 
            // _frmMain_Toolbars_Dock_Area_Right
            // 
            this._frmMain_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._frmMain_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control;
            this._frmMain_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right;
            this._frmMain_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText;
            this._frmMain_Toolbars_Dock_Area_Right.Location = new System.Drawing.Point(456, 48);
            this._frmMain_Toolbars_Dock_Area_Right.Name = "_frmMain_Toolbars_Dock_Area_Right";
            this._frmMain_Toolbars_Dock_Area_Right.Size = new System.Drawing.Size(0, 341);
            this._frmMain_Toolbars_Dock_Area_Right.ToolbarsManager = this.UBar1;
            // 
            // UBar1
            // 
            this.UBar1.DesignerFlags = 1;
            this.UBar1.DockWithinContainer = this;
            this.UBar1.DockWithinContainerBaseType = typeof(System.Windows.Forms.Form);
            this.UBar1.ImageTransparentColor = System.Drawing.Color.Silver;
            this.UBar1.ShowFullMenusDelay = 500;
            this.UBar1.ShowShortcutsInToolTips = true;
            UltraToolbar1.DockedColumn = 0;
            UltraToolbar1.DockedRow = 1;
            UltraToolbar1.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            print1,
            printpreview2,
            printsetup2,
            EditCopy5,
            refresh1,
            Posterior2,
            More_Precision2,
            Decrease_Precision2,
            About2,
            Contents2});
            UltraToolbar1.Text = "Bayesian Estimation";
            MenuToolbar.DockedColumn = 0;
            MenuToolbar.DockedRow = 0;
            MenuToolbar.FloatingSize = new System.Drawing.Size(132, 40);
            MenuToolbar.IsMainMenuBar = true;
            MenuToolbar.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            mnuFile,
            mnuEdit,
            mnuView,
            mnuHelp});
            MenuToolbar.Text = "Main menu";
            this.UBar1.Toolbars.AddRange(new Infragistics.Win.UltraWinToolbars.UltraToolbar[] {
            UltraToolbar1,
            MenuToolbar});
            Appearance1.Image = ((object)(resources.GetObject("Appearance1.Image")));
            print3.SharedProps.AppearancesLarge.Appearance = Appearance1;
            Appearance2.Image = ((object)(resources.GetObject("Appearance2.Image")));
            print3.SharedProps.AppearancesSmall.Appearance = Appearance2;
            print3.SharedProps.Caption = "&Print...";
            print3.SharedProps.Category = "General";
            print3.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlP;
            print3.SharedProps.Tag = "3018";
            Appearance3.Image = ((object)(resources.GetObject("Appearance3.Image")));
            printpreview3.SharedProps.AppearancesLarge.Appearance = Appearance3;
            Appearance4.Image = ((object)(resources.GetObject("Appearance4.Image")));
            printpreview3.SharedProps.AppearancesSmall.Appearance = Appearance4;
            printpreview3.SharedProps.Caption = "Print Pre&view";
            printpreview3.SharedProps.Category = "General";
            printpreview3.SharedProps.Tag = "3019";
            Appearance5.Image = ((object)(resources.GetObject("Appearance5.Image")));
            printsetup3.SharedProps.AppearancesLarge.Appearance = Appearance5;
            Appearance6.Image = ((object)(resources.GetObject("Appearance6.Image")));
            printsetup3.SharedProps.AppearancesSmall.Appearance = Appearance6;
            printsetup3.SharedProps.Caption = "Print Set&up...";
            printsetup3.SharedProps.Category = "General";
            printsetup3.SharedProps.Tag = "3020";
            Appearance7.Image = ((object)(resources.GetObject("Appearance7.Image")));
            EditCopy3.SharedProps.AppearancesLarge.Appearance = Appearance7;
            Appearance8.Image = ((object)(resources.GetObject("Appearance8.Image")));
            EditCopy3.SharedProps.AppearancesSmall.Appearance = Appearance8;
            EditCopy3.SharedProps.Caption = "&Copy";
            EditCopy3.SharedProps.Category = "General";
            EditCopy3.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlC;
            Appearance9.Image = ((object)(resources.GetObject("Appearance9.Image")));
            More_Precision3.SharedProps.AppearancesLarge.Appearance = Appearance9;
            Appearance10.Image = ((object)(resources.GetObject("Appearance10.Image")));
            More_Precision3.SharedProps.AppearancesSmall.Appearance = Appearance10;
            More_Precision3.SharedProps.Caption = "&Increase Decimal Places";
            More_Precision3.SharedProps.Category = "General";
            Appearance11.Image = ((object)(resources.GetObject("Appearance11.Image")));
            Decrease_Precision3.SharedProps.AppearancesLarge.Appearance = Appearance11;
            Appearance12.Image = ((object)(resources.GetObject("Appearance12.Image")));
            Decrease_Precision3.SharedProps.AppearancesSmall.Appearance = Appearance12;
            Decrease_Precision3.SharedProps.Caption = "&Decrease Decimal Places";
            Decrease_Precision3.SharedProps.Category = "General";
            Appearance13.Image = ((object)(resources.GetObject("Appearance13.Image")));
            About3.SharedProps.AppearancesLarge.Appearance = Appearance13;
            Appearance14.Image = ((object)(resources.GetObject("Appearance14.Image")));
            About3.SharedProps.AppearancesSmall.Appearance = Appearance14;
            About3.SharedProps.Caption = "&About";
            About3.SharedProps.Category = "General";
            Appearance15.Image = ((object)(resources.GetObject("Appearance15.Image")));
            Contents3.SharedProps.AppearancesLarge.Appearance = Appearance15;
            Appearance16.Image = ((object)(resources.GetObject("Appearance16.Image")));
            Contents3.SharedProps.AppearancesSmall.Appearance = Appearance16;
            Contents3.SharedProps.Caption = "&Contents";
            Contents3.SharedProps.Category = "General";
            menuFile2.SharedProps.Caption = "&File";
            menuFile2.SharedProps.Category = "General";
            menuFile2.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            printsetup5,
            printpreview5,
            print5});
            menuHelp2.SharedProps.Caption = "&Help";
            menuHelp2.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            Contents5,
            About5});
            menuEdit2.SharedProps.Caption = "&Edit";
            menuEdit2.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            EditCopy6});
            menuView2.SharedProps.Caption = "&View";
            menuView2.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            Posterior5,
            Decrease_Precision5,
            More_Precision5,
            refresh3});
            Appearance17.Image = ((object)(resources.GetObject("Appearance17.Image")));
            refresh5.SharedProps.AppearancesLarge.Appearance = Appearance17;
            Appearance18.Image = ((object)(resources.GetObject("Appearance18.Image")));
            refresh5.SharedProps.AppearancesSmall.Appearance = Appearance18;
            refresh5.SharedProps.Caption = "&Refresh";
            refresh5.SharedProps.Category = "General";
            Appearance19.Image = ((object)(resources.GetObject("Appearance19.Image")));
            Posterior6.SharedProps.AppearancesLarge.Appearance = Appearance19;
            Appearance20.Image = ((object)(resources.GetObject("Appearance20.Image")));
            Posterior6.SharedProps.AppearancesSmall.Appearance = Appearance20;
            Posterior6.SharedProps.Caption = "&Posterior";
            Posterior6.SharedProps.Category = "General";
            this.UBar1.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            print3,
            printpreview3,
            printsetup3,
            EditCopy3,
            More_Precision3,
            Decrease_Precision3,
            About3,
            Contents3,
            menuFile2,
            menuHelp2,
            menuEdit2,
            menuView2,
            refresh5,
            Posterior6});
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(456, 389);
            this.Controls.Add(this.GridBool);
            this.Controls.Add(this.GridNumeric);
            this.Controls.Add(this.Splitter1);
            this.Controls.Add(this._frmMain_Toolbars_Dock_Area_Right);
            this.Controls.Add(this._frmMain_Toolbars_Dock_Area_Left);
            this.Controls.Add(this._frmMain_Toolbars_Dock_Area_Top);
            this.Controls.Add(this._frmMain_Toolbars_Dock_Area_Bottom);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.Name = "frmCustomEstimands";
            this.Text = "Custom Estimands";
            ((System.ComponentModel.ISupportInitialize)(this.GridNumeric)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.GridBool)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.UBar1)).EndInit();
            this.ResumeLayout(false);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FrmCustomEstimands_FormClosing);
            this.Closed += new System.EventHandler(this.FrmCustomEstimands_Closed);
            this.GridBool.AfterSelChange += new C1.Win.C1FlexGrid.RangeEventHandler(this.GridX_AfterSelChange);
            this.GridNumeric.AfterSelChange += new C1.Win.C1FlexGrid.RangeEventHandler(this.GridX_AfterSelChange);
            this.GridBool.BeforeMouseDown += new C1.Win.C1FlexGrid.BeforeMouseDownEventHandler(this.GridX_BeforeMouseDown);
            this.GridNumeric.BeforeMouseDown += new C1.Win.C1FlexGrid.BeforeMouseDownEventHandler(this.GridX_BeforeMouseDown);
            this.mnuShowPosterior.Click += new System.EventHandler(this.MnuShowPosterior_Click);
            this.UBar1.ToolClick += new Infragistics.Win.UltraWinToolbars.ToolClickEventHandler(this.UBar1_ToolClick);
            this.KeyUp += new System.Windows.Forms.KeyEventHandler(this.FrmCustomEstimands_KeyUp);
            this.Load += new System.EventHandler(this.FrmCustomEstimands_Load);
        }

        /// <summary>
        /// Saves the window bounds for the next session. Any failure goes to the general handler so
        /// the close is not blocked, and mIsClosed is set either way.
        /// </summary>
        private void FrmCustomEstimands_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
        {
            // The whole save is guarded, so a configuration write error cannot cancel or break the
            // close.
            try
            {
                // The stored rectangle is the one FrmCustomEstimands_Load passes to
                // Su.RestoreFormLocationSize on the next open.
                CConfig.BayesConfiguration.CustomEstimatesRectangle = new Rectangle(Left, Top, Width, Height);
                CConfig.WriteConfiguration();
            }
            catch (Exception exception1)
            {
                GEHandlerModule.GEHandler(exception1);
            }
            // Set after the save attempt, whether or not it succeeded.
            mIsClosed = true;
        }

        private void FrmCustomEstimands_Closed(object sender, System.EventArgs e)
        {
        }

        /// <summary>
        /// Grid setup that runs after the designer code. Column counts must be set before any
        /// header cell is written by enum index.
        /// </summary>
        private void MoreInitialization()
        {
            // Each wrapper is bound to its grid before any column or row setting below.
            vssNumeric = new CVSGridSuper();
            vssNumeric.Init(GridNumeric);
            vssBoolean = new CVSGridSuper();
            vssBoolean.Init(GridBool);
            // ListBox mode selects whole rows. GridX_ASC relies on this when it collapses a
            // selection to one row.
            GridNumeric.SelectionMode = SelectionModeEnum.ListBox;
            GridBool.SelectionMode = SelectionModeEnum.ListBox;
            GridNumeric.FocusRect = FocusRectEnum.None;
            GridBool.FocusRect = FocusRectEnum.None;
            GridNumeric.DragMode = DragModeEnum.AutomaticMove;
            GridBool.DragMode = DragModeEnum.AutomaticMove;
            // Setting the counts first makes every enum index valid before the header writes that
            // follow.
            GridNumeric.Cols.Count = (int)GridNumericColumn.Count;
            GridBool.Cols.Count = (int)GridDichotomousColumn.Count;

            // hide reserved fixed rows/cols
            GridNumeric.Rows[0].Visible = false;
            // Row 0 and column 0 are the grid's fixed row and column and stay hidden. The freeze
            // keeps header row 1 and name column 1 in view while scrolling.
            GridNumeric.Cols[0].Visible = false;
            GridNumeric.Rows.Frozen = 1;
            GridNumeric.Cols.Frozen = 1;
            // Cell [1,1] is the header of the name column and doubles as the grid title.
            GridNumeric[1, 1] = Rr.Xr("11752_Numeric Estimands");

            // hide reserved fixed rows/cols
            GridBool.Rows[0].Visible = false;
            GridBool.Cols[0].Visible = false;
            GridBool.Rows.Frozen = 1;
            GridBool.Cols.Frozen = 1;
            GridBool[1, 1] = Rr.Xr("11753_Dichotomous Estimands");
            // Header labels come from shared Module1 strings, so they match the labels used for
            // other result windows.
            GridNumeric[1, Convert.ToInt32(GridNumericColumn.ParameterValue)] = Module1.STR_MEAN();
            GridNumeric[1, Convert.ToInt32(GridNumericColumn.StandardError)] = Module1.STR_SE();
            GridNumeric[1, Convert.ToInt32(GridNumericColumn.StandardDeviation)] = Module1.STR_SD();
            GridNumeric[1, Convert.ToInt32(GridNumericColumn.Median)] = Module1.STR_MEDIAN();
            // The confidence level is passed into the bound label, and spaces become line breaks.
            // The header can then span several lines, which the AutoSizeRows call after filling
            // accounts for.
            GridNumeric[1, Convert.ToInt32(GridNumericColumn.LowerBound)] = Module1.ReplaceSpaceWithCrLf(Su.Macro(Module1.STR_LOWERBOUND(), Convert.ToString(CConfig.BayesConfiguration.ConfidenceLevel)));
            GridNumeric[1, Convert.ToInt32(GridNumericColumn.UpperBound)] = Module1.ReplaceSpaceWithCrLf(Su.Macro(Module1.STR_UPPERBOUND(), Convert.ToString(CConfig.BayesConfiguration.ConfidenceLevel)));
            // Written after StandardDeviation but into column 6, since cells are placed by enum
            // index, not by order of the statements.
            GridNumeric[1, Convert.ToInt32(GridNumericColumn.ConvergenceStatistic)] = Module1.STR_CS();
            GridNumeric[1, Convert.ToInt32(GridNumericColumn.Skewness)] = Module1.STR_SKEWNESS();
            GridNumeric[1, Convert.ToInt32(GridNumericColumn.Kurtosis)] = Module1.STR_KURTOSIS();
            GridNumeric[1, Convert.ToInt32(GridNumericColumn.Min)] = Module1.STR_MIN();
            GridNumeric[1, Convert.ToInt32(GridNumericColumn.Max)] = Module1.STR_MAX();
            // The estimand-number column is hidden but still read by the plot and mouse handlers.
            GridNumeric.Cols[2].Visible = false;
            // Runs only during initialization, so option changes reach the visible columns only on
            // a form built afterwards.
            SelectivelyShowColumns();
            // The dichotomous headers are the literal enum letters, not localized strings.
            GridBool[1, Convert.ToInt32(GridDichotomousColumn.P)] = "P";
            GridBool[1, Convert.ToInt32(GridDichotomousColumn.P1)] = "P1";
            GridBool[1, Convert.ToInt32(GridDichotomousColumn.P2)] = "P2";
            GridBool[1, Convert.ToInt32(GridDichotomousColumn.P3)] = "P3";
            // Hidden like GridNumeric's column 2. The mouse and plot handlers still read the
            // estimand number from it.
            GridBool.Cols[2].Visible = false;
            // Applied to UBar1 once, after all the tools exist.
            Module1.ToolBarNoCustomize(UBar1);
        }

        /// <summary>
        /// Column visibility follows the Bayes options. Both credible bounds share one flag, and
        /// Min and Max share another.
        /// </summary>
        private void SelectivelyShowColumns()
        {
            // Each visibility flag is read from CConfig at call time. Columns 0 to 2 are not
            // touched here.
            GridNumeric.Cols[Convert.ToInt32(GridNumericColumn.ParameterValue)].Visible = CConfig.BayesConfiguration.CheckMean;
            GridNumeric.Cols[Convert.ToInt32(GridNumericColumn.StandardError)].Visible = CConfig.BayesConfiguration.CheckSE;
            GridNumeric.Cols[Convert.ToInt32(GridNumericColumn.StandardDeviation)].Visible = CConfig.BayesConfiguration.CheckSD;
            GridNumeric.Cols[Convert.ToInt32(GridNumericColumn.ConvergenceStatistic)].Visible = CConfig.BayesConfiguration.CheckCS;
            GridNumeric.Cols[Convert.ToInt32(GridNumericColumn.Median)].Visible = CConfig.BayesConfiguration.CheckMedian;
            GridNumeric.Cols[Convert.ToInt32(GridNumericColumn.LowerBound)].Visible = CConfig.BayesConfiguration.CheckCredibleInterval;
            GridNumeric.Cols[Convert.ToInt32(GridNumericColumn.UpperBound)].Visible = CConfig.BayesConfiguration.CheckCredibleInterval;
            // Hiding a column does not stop its values from being computed and written during
            // filling.
            GridNumeric.Cols[Convert.ToInt32(GridNumericColumn.Skewness)].Visible = CConfig.BayesConfiguration.CheckSkewness;
            GridNumeric.Cols[Convert.ToInt32(GridNumericColumn.Kurtosis)].Visible = CConfig.BayesConfiguration.CheckKurtosis;
            GridNumeric.Cols[Convert.ToInt32(GridNumericColumn.Min)].Visible = CConfig.BayesConfiguration.CheckMinMax;
            GridNumeric.Cols[Convert.ToInt32(GridNumericColumn.Max)].Visible = CConfig.BayesConfiguration.CheckMinMax;
        }

        /// <summary>
        /// True when every value in the first LN rows of column k is 0 or -1. Where LN is 0 it
        /// returns true.
        /// </summary>
        private bool IsBooleanEstimand(int k, float[,] derivedSeries, int LN)
        {
            // Uses exact float comparison. The values {0, -1, 0} pass, but {0, 1} fails at the 1,
            // so an estimand coded 0/1 is shown as numeric rather than dichotomous.
            int i;
            for (i = 0; i < LN; i++)
            {
                // Stops at the first value that is neither 0 nor -1, so a long series fails
                // quickly.
                if (derivedSeries[i, k] != -1 && derivedSeries[i, k] != 0)
                    return false;
            }

            return true;
        }

        /// <summary>
        /// Changes -1 to 1 in place for the first LN rows of column k.
        /// </summary>
        private void RecodeBooleanEstimand(int k, float[,] derivedSeries, int LN)
        {
            // After this runs the column holds 0 and 1, and IsBooleanEstimand would then return
            // false for it, so the test has to come before the recode.
            int i;
            for (i = 0; i < LN; i++)
            {
                // Zeros are left alone, so {0, -1, -1} becomes {0, 1, 1}.
                if (derivedSeries[i, k] == -1)
                    derivedSeries[i, k] = 1;
            }
        }




        /// <summary>
        /// Runs the script's estimands over every snapshot from BurnIn+1 through gNSnapshot, fills
        /// both grids and shows the form. Returns 0 on success or when the run is cancelled, and 1
        /// when declaring or evaluating the estimands fails, after a message box has been shown.
        /// </summary>
        public int CustomEstimandClick2(CyveTia.FrmScript formScript, FrmProgress theFrmProgress, SyleLia.IEstimand scriptobject)
        {
            // Outputs of UnivariateStatistics, overwritten for each estimand: En is the mean, E1n
            // the SD, E2n and E3n feed skewness and kurtosis, E4n and E5n are the minimum and
            // maximum, and E6n to E8n feed P1 to P3.
            double En = 0, E1n = 0, E2n = 0, E3n = 0, E4n = 0, E5n = 0, E6n = 0, E7n = 0, E8n = 0;
            // k and l are the last filled row in each grid. Row 1 is the header, so both start at
            // 1 and are incremented before each write.
            int k = 1, l = 1;
            // First retained snapshot number, 1-based. BurnIn snapshots are skipped.
            int nBurnIn = CConfig.BayesConfiguration.BurnIn + 1; 
            int nSnapshot = Module1.gNSnapshot;
            // Receive the status outputs of EvaluateEx0 for each snapshot.
            int errorStat = 0;
            double errorVar = 0;
            // Number of retained snapshots: with BurnIn 100 and 1000 snapshots, nBurnIn is 101 and
            // mLN is 1000 - 101 + 1 = 900. It is also the row count of derivedSeries and the
            // length passed to the statistics and plot calls.
            mLN = nSnapshot - nBurnIn + 1; 
            // A double copy of mLN for the skewness and kurtosis calls.
            double nDenominator = mLN;

            bool isBoolean;
            int sizeEstimandsArray;
            // The estimand collection is reset before the script declares into it, so
            // NumberOfEstimands counts only this run's declarations.
            CyveTia.CustomEstimand.InitializeCollection();
            try
            {
                // Errors while declaring are reported with the exception message, and the grids
                // are left as they were.
                scriptobject.DeclareEstimands();
            }
            catch (Exception exception1)
            {
                System.Windows.Forms.MessageBox.Show(exception1.Message);
                return 1;
            }
            // Read only after DeclareEstimands succeeds, so it reflects exactly the estimands
            // declared in this run.
            sizeEstimandsArray = CyveTia.CustomEstimand.NumberOfEstimands();
            // When BurnIn equals gNSnapshot, mLN is 0, the array has no rows and the snapshot loop
            // below runs no times.
            derivedSeries = new float[mLN, sizeEstimandsArray];

            // Snapshots run in increasing order, so derivedSeries rows fill from 0 upward without
            // gaps.
            for (int snapshot = nBurnIn; snapshot <= nSnapshot; snapshot++)
            {
                // Lets the progress form repaint and take a cancel click while the loop runs on
                // the UI thread.
                if (Module1.GetInputState() != 0)
                    Application.DoEvents();
                // A true result from Flood ends the run early, without computing or showing
                // statistics, since the rows of derivedSeries for snapshots not reached are empty.
                if (theFrmProgress.Flood(snapshot - nBurnIn, nSnapshot - nBurnIn + 1))
                {
                    // On cancel, any open frmDerived window is also closed before returning.
                    if (Module1.gMainForm.FormFromName("frmDerived") != null) FrmDerived.DefInstance.Close();
                    return 0;
                }
                // Loads this snapshot's archived parameters into the model (archive rows are
                // 0-based, parameters 1-based) and evaluates it before the script reads values
                // from it.
                for (int j = 1; j <= Module1.gNParam; j++)
                    Module1.gSem.PutParameterValue(j, Module1.XArchiveTpose0[snapshot - 1, j - 1]);
                // All gNParam values are written before this single evaluation, so the model is
                // never evaluated with a mix of two snapshots.
                Module1.gSem.EvaluateEx0(ref errorStat, ref errorVar);
                string resultOfEvaluation;
                try
                {
                    // A non-empty returned string is treated as an evaluation error, and the run
                    // stops at that snapshot with a message.
                    resultOfEvaluation = scriptobject.CalculateEstimands(Module1.gSem);
                    if (!string.IsNullOrEmpty(resultOfEvaluation))
                    {
                        System.Windows.Forms.MessageBox.Show(Rr.Xr("11754_An error occurred while evaluating a custom estimand.") + "\r\n\r\n" + resultOfEvaluation);
                        return 1;
                    }
                }
                catch (Exception exception2)
                {
                    System.Windows.Forms.MessageBox.Show(exception2.Message);
                    return 1;
                }
                // Values are read back from the CustomEstimand collection that the script filled,
                // not from the returned string, and narrowed to float for storage.
                for (int j = 0; j < sizeEstimandsArray; j++)
                {
                    // Snapshot nBurnIn lands in row 0 of derivedSeries.
                    derivedSeries[snapshot - nBurnIn, j] = (float)CyveTia.CustomEstimand.Estimand(j).Value;
                }
            }

            // Provisional row count: a header plus up to sizeEstimandsArray estimands fits in
            // either grid. The counts are cut to k+1 and l+1 once filling is done.
            GridNumeric.Rows.Count = sizeEstimandsArray + 50;
            GridBool.Rows.Count = sizeEstimandsArray + 50;

            // Reused for every numeric estimand. CredibleInterval overwrites all three on each
            // call.
            double lowerBound = 0;
            double upperBound = 0;
            double derivedSeriesMedian = 0;

            // Here "snapshot" is the estimand (column) index, not a snapshot number.
            for (int snapshot = 0; snapshot < sizeEstimandsArray; snapshot++)
            {
                // Column snapshot is extracted 0-based from row 0 for all mLN rows. The returned
                // status is held in tempVar3.
                long tempVar3 = Bayes2.Bayes2Class.UnivariateStatistics(mLN, Su.ExtractVector(derivedSeries, 0, snapshot), ref En, ref E1n, ref E2n, ref E3n, ref E4n, ref E5n, ref E6n, ref E7n, ref E8n);
                // The boolean test runs after UnivariateStatistics, so En and E6n..E8n were
                // computed on the raw 0/-1 values. That is why they are negated below. A mean of
                // -0.3 over 0/-1 data becomes P = 0.3.
                isBoolean = IsBooleanEstimand(snapshot, derivedSeries, mLN);
                if (isBoolean)
                {
                    // l advances only for dichotomous estimands and k only for numeric ones, so
                    // each grid gets consecutive rows with no gaps.
                    l++;
                    // Turns -1 into 1 in derivedSeries, so later posterior plots of this estimand
                    // show 0/1 values while the grid figures came from the 0/-1 coding.
                    RecodeBooleanEstimand(snapshot, derivedSeries, mLN);
                    // Column 2 keeps the 1-based estimand number. It is hidden, and the plot and
                    // mouse handlers read it back to find the estimand.
                    GridBool[l, gridColumnEstimandNumberB1] = snapshot + 1;
                    GridBool[l, gridColumnEstimandName] = CyveTia.CustomEstimand.Estimand(snapshot).Name;
                    // With the 0/-1 coding the mean is minus the share of -1 values: a column of
                    // 10 values with 3 at -1 has mean -0.3 and P shows 0.3.
                    GridBool[l, Convert.ToInt32(GridDichotomousColumn.P)] = -En;
                    GridBool[l, Convert.ToInt32(GridDichotomousColumn.P1)] = -E6n;
                    GridBool[l, Convert.ToInt32(GridDichotomousColumn.P2)] = -E7n;
                    GridBool[l, Convert.ToInt32(GridDichotomousColumn.P3)] = -E8n;
                }
                else
                {
                    // First numeric estimand goes to row 2, right below the header.
                    k++;
                    GridNumeric[k, gridColumnEstimandNumberB1] = snapshot + 1;
                    GridNumeric[k, gridColumnEstimandName] = CyveTia.CustomEstimand.Estimand(snapshot).Name;
                    GridNumeric[k, Convert.ToInt32(GridNumericColumn.ParameterValue)] = En;
                    // Standard error by batch means over BayesNBatches batches, rather than
                    // SD/sqrt(n).
                    double batchMeansE = Bayes2.Bayes2Class.BatchMeans(mLN, Su.ExtractVector(derivedSeries, 0, snapshot), CConfig.BayesConfiguration.BayesNBatches);
                    // Both the batch-means error and the SD are needed below for the convergence
                    // statistic.
                    GridNumeric[k, Convert.ToInt32(GridNumericColumn.StandardError)] = batchMeansE;
                    GridNumeric[k, Convert.ToInt32(GridNumericColumn.StandardDeviation)] = E1n;

                    // A zero standard deviation (a constant series) leaves the convergence
                    // statistic blank instead of computing it.
                    if (E1n > 0)
                        GridNumeric[k, Convert.ToInt32(GridNumericColumn.ConvergenceStatistic)] = Module1.GetConvergenceStatistic(batchMeansE, E1n);
                    else
                        GridNumeric[k, Convert.ToInt32(GridNumericColumn.ConvergenceStatistic)] = "";

                    // A NaN result (for example from a zero SD) is shown as an empty cell rather
                    // than the text NaN.
                    double tempSkewness = Module1.GetSkewness(E2n, E1n, nDenominator);
                    if (double.IsNaN(tempSkewness))
                        GridNumeric[k, Convert.ToInt32(GridNumericColumn.Skewness)] = "";
                    else
                        GridNumeric[k, Convert.ToInt32(GridNumericColumn.Skewness)] = tempSkewness;


                    // The same local variable is reused for kurtosis, with the same NaN rule.
                    tempSkewness = Module1.GetKurtosis(E3n, E1n, nDenominator);
                    if (double.IsNaN(tempSkewness))
                        GridNumeric[k, Convert.ToInt32(GridNumericColumn.Kurtosis)] = "";
                    else
                        GridNumeric[k, Convert.ToInt32(GridNumericColumn.Kurtosis)] = tempSkewness;
                    // Min and max come straight from UnivariateStatistics with no further
                    // computation.
                    GridNumeric[k, Convert.ToInt32(GridNumericColumn.Min)] = E4n;
                    GridNumeric[k, Convert.ToInt32(GridNumericColumn.Max)] = E5n;

                    // The median and credible bounds are computed only when either is shown.
                    // Otherwise the cells hold "x", which are hidden by SelectivelyShowColumns
                    // when both options are off. ConfidenceLevel is a percent: 95 gives 0.95.
                    if (CConfig.BayesConfiguration.CheckMedian || CConfig.BayesConfiguration.CheckCredibleInterval)
                    {
                        // The column is passed 1-based (snapshot + 1), unlike the 0-based
                        // ExtractVector calls above.
                        ModBayesDLL.CredibleInterval(snapshot + 1, 0, mLN - 1, derivedSeries, CConfig.BayesConfiguration.ConfidenceLevel * 0.01, ref lowerBound, ref upperBound, ref derivedSeriesMedian);
                        GridNumeric[k, Convert.ToInt32(GridNumericColumn.Median)] = derivedSeriesMedian;
                        GridNumeric[k, Convert.ToInt32(GridNumericColumn.LowerBound)] = lowerBound;
                        GridNumeric[k, Convert.ToInt32(GridNumericColumn.UpperBound)] = upperBound;
                    }
                    else
                    {
                        GridNumeric[k, Convert.ToInt32(GridNumericColumn.Median)] = "x";
                        GridNumeric[k, Convert.ToInt32(GridNumericColumn.LowerBound)] = "x";
                        GridNumeric[k, Convert.ToInt32(GridNumericColumn.UpperBound)] = "x";
                    }
                }
            }

            // Trims to the filled rows. With 3 estimands, 2 numeric and 1 dichotomous, k is 3 and
            // l is 2, so GridNumeric keeps 4 rows and GridBool 3, the extras being hidden row 0
            // and header row 1.
            GridNumeric.Rows.Count = k + 1;
            GridBool.Rows.Count = l + 1;

            // The grids are filled on this instance, but the form shown and formatted is
            // Module1.gCustomEstimandsForm.
            Module1.gCustomEstimandsForm.Owner = formScript;
            // Owner is set before Show, so the window is owned by the script form from the moment
            // it appears.
            Module1.gCustomEstimandsForm.Show();
            // Decimal places are applied before columns are fitted, so widths match the formatted
            // text.
            Module1.gCustomEstimandsForm.vssBoolean.UpdateDecimalPlaces();
            Module1.gCustomEstimandsForm.vssNumeric.UpdateDecimalPlaces();
            Module1.gCustomEstimandsForm.vssBoolean.FitAllColumns();
            Module1.gCustomEstimandsForm.vssNumeric.FitAllColumns();
            // Only the numeric grid has multi-line headers (the bound labels), so only its rows
            // are auto-sized.
            Module1.gCustomEstimandsForm.vssNumeric.AutoSizeRows();

            // Reached only after both grids are filled and formatted.
            return 0;

        }

        /// <summary>
        /// Shared by both grids, so a selection change in one grid cannot run the handler while the
        /// other grid's handler is running.
        /// </summary>
        private bool GridX_AfterSelChange_busy;
        /// <summary>
        /// Remembered across calls. Ctrl/Shift selection uses them to pair the previous row with
        /// the new one in a bivariate plot.
        /// </summary>
        private C1.Win.C1FlexGrid.C1FlexGrid GridX_ASC_previousGrid;
        private int GridX_ASC_previousRow;

        /// <summary>
        /// The busy flag stops re-entry, because GridX_ASC calls Select, which raises
        /// AfterSelChange again. Any exception from the handler is dropped.
        /// </summary>
        private void GridX_AfterSelChange(object sender, C1.Win.C1FlexGrid.RangeEventArgs e)
        {
            // A nested AfterSelChange raised by the Select calls in GridX_ASC returns here without
            // doing anything.
            if (GridX_AfterSelChange_busy) return;
            GridX_AfterSelChange_busy = true;
            try
            {
                try
                { 
                // Errors from plotting or selecting are swallowed, so a failed plot leaves the
                // selection change in place without a message.
                GridX_ASC(sender, e);
                }
                catch (Exception)
                {

                }
            }
            finally
            {
                // Cleared in finally, so an exception cannot leave the handler blocked for later
                // selections.
                GridX_AfterSelChange_busy = false;
            }
        }

        /// <summary>
        /// The grid that last had a selection change. The EditCopy tool copies from it.
        /// </summary>
        C1.Win.C1FlexGrid.C1FlexGrid currentGrid = null;
        private void GridX_ASC(object sender, C1.Win.C1FlexGrid.RangeEventArgs e)
        {
            // Both grids share this handler, so the sender decides which grid is active.
            C1.Win.C1FlexGrid.C1FlexGrid grid = (C1.Win.C1FlexGrid.C1FlexGrid)sender;
            currentGrid = grid;
            // Clears the other grid so only one grid has a selection at a time.
            if (grid == GridNumeric)
            { GridBool.Select(new C1.Win.C1FlexGrid.CellRange()); }
            else
            { GridNumeric.Select(new C1.Win.C1FlexGrid.CellRange()); }
            // Collapses the selection to column 1 of the last selected row.
            grid.Select(e.NewRange.r2, 1);


            // Without an open posterior window only the selection and the remembered grid and row
            // change, and nothing is plotted.
            if (Module1.gMainForm.FormFromName("frmPosterior") != null)
            {
                // With Ctrl or Shift held, the row from the previous call stays selected and the
                // two rows are plotted together. The same row clicked twice gives a univariate
                // plot. GridX_ASC_previousGrid is null until the first selection change.
                if (System.Windows.Forms.Control.ModifierKeys == System.Windows.Forms.Keys.Control ||
                    System.Windows.Forms.Control.ModifierKeys == System.Windows.Forms.Keys.Shift)
                {
                    // Reselects the earlier row, which the Select on the new row cleared, so both
                    // rows show as selected.
                    GridX_ASC_previousGrid.Rows[GridX_ASC_previousRow].Selected = true;
                    if (grid == GridX_ASC_previousGrid && e.NewRange.r2 == GridX_ASC_previousRow)
                    {
                        PlotPosteriorUnivariate(grid, e.NewRange.r2);
                    }
                    else
                    {
                        PlotPosteriorBivariate(GridX_ASC_previousGrid, GridX_ASC_previousRow, grid, e.NewRange.r2);
                    }
                }
                else
                {
                    // Without a modifier the selection stays one row, and the plot shows that
                    // estimand alone.
                    grid.Select(e.NewRange.r2, 1);
                    PlotPosteriorUnivariate(grid, e.NewRange.r2);
                }
            }
            // Remembered for the next Ctrl/Shift selection.
            GridX_ASC_previousGrid = grid;
            // Always updated at the end, so a third Ctrl-click pairs with the second row, not the
            // first.
            GridX_ASC_previousRow = e.NewRange.r2;
        }

        /// <summary>
        /// Group name passed to the plotter for every plot from this window.
        /// </summary>
        private readonly string MSG_CUSTOMESTIMAND = Rr.Xr("11751_Custom Estimand");
        private void PlotPosteriorUnivariate(C1.Win.C1FlexGrid.C1FlexGrid grid, int row)
        {
            // Makes sure theParameterPlotter exists before any call on it below.
            Module1.gMainForm.ObtainAPlotter();
            Module1.gMainForm.theParameterPlotter.SetGroupName(MSG_CUSTOMESTIMAND);
            Module1.gMainForm.theParameterPlotter.GetPlotForm().Show();
            // Owner is cleared before being set, so the plot form is re-parented to this window
            // even when another form owned it.
            Module1.gMainForm.theParameterPlotter.GetPlotForm().Owner = null;
            Module1.gMainForm.theParameterPlotter.GetPlotForm().Owner = this;
            // Reads the hidden column-2 value of the row, so the plot targets the estimand's own
            // column regardless of which grid or row it sits in.
            int estimandNumber = Module1.EstimandNumberFromGridRow(grid, row, gridColumnEstimandNumberB1);
            // A row without an estimand number, such as the header, plots nothing.
            if (estimandNumber > 0)
            {
                Module1.gMainForm.theParameterPlotter.SetParameter1Number(estimandNumber);
                // A null name cell is passed on as null rather than converted to an empty string.
                Module1.gMainForm.theParameterPlotter.InitUnivariate(grid[row, gridColumnEstimandName] == null ? null : Convert.ToString(grid[row, gridColumnEstimandName]), false);
                // The plotter gets the whole derivedSeries with rows 1 to mLN, and the estimand
                // number picks the column.
                Module1.gMainForm.theParameterPlotter.PlotIt(derivedSeries, 1, mLN);
            }
        }

        /// <summary>
        /// Each row may come from either grid, so a numeric estimand can be plotted against a
        /// dichotomous one.
        /// </summary>
        private void PlotPosteriorBivariate(C1.Win.C1FlexGrid.C1FlexGrid grid1, int row1, C1.Win.C1FlexGrid.C1FlexGrid grid2, int row2)
        {
            Module1.gMainForm.ObtainAPlotter();
            Module1.gMainForm.theParameterPlotter.SetGroupName(MSG_CUSTOMESTIMAND);
            Module1.gMainForm.theParameterPlotter.GetPlotForm().Show();
            Module1.gMainForm.theParameterPlotter.GetPlotForm().Owner = this;
            int estimandNumber1 = Module1.EstimandNumberFromGridRow(grid1, row1, gridColumnEstimandNumberB1);
            int estimandNumber2 = Module1.EstimandNumberFromGridRow(grid2, row2, gridColumnEstimandNumberB1);
            // Both rows must carry an estimand number, so a header row in either position cancels
            // the plot.
            if (estimandNumber1 > 0 && estimandNumber2 > 0)
            {
                Module1.gMainForm.theParameterPlotter.SetParameter1Number(estimandNumber1);
                Module1.gMainForm.theParameterPlotter.SetParameter2Number(estimandNumber2);
                // Parameter 1 is the earlier row and parameter 2 the new one, in the order the
                // user picked them.
                Module1.gMainForm.theParameterPlotter.InitBivariate(grid1[row1, gridColumnEstimandName] == null ? null : Convert.ToString(grid1[row1, gridColumnEstimandName]), grid2[row2, gridColumnEstimandName] == null ? null : Convert.ToString(grid2[row2, gridColumnEstimandName]), false);
                Module1.gMainForm.theParameterPlotter.PlotIt(derivedSeries, 1, mLN);
            }
        }

        /// <summary>
        /// Runs before the grid handles the click, so cancelling here blocks the selection change
        /// entirely.
        /// </summary>
        private void GridX_BeforeMouseDown(object sender, C1.Win.C1FlexGrid.BeforeMouseDownEventArgs e)
        {
            C1.Win.C1FlexGrid.C1FlexGrid grid = (C1.Win.C1FlexGrid.C1FlexGrid)sender;

            int estimandNumber;
            try
            {
                // An empty or non-numeric number cell gives 0, and the mouse-down is then
                // cancelled so header and blank rows cannot be selected.
                estimandNumber = Convert.ToInt32(grid.GetData(grid.MouseRow, gridColumnEstimandNumberB1));
            }
            catch (Exception)
            {
                // A MouseRow with no readable number, including a failed conversion, is treated
                // like a header row.
                estimandNumber = 0;
            }

            try
            {
                if (estimandNumber == 0)
                {
                    // Both buttons are blocked on rows without an estimand number, so neither
                    // selection nor the context menu happens there.
                    e.Cancel = true;
                }
                else
                {
                    // Left clicks on estimand rows fall through to normal selection and reach
                    // GridX_AfterSelChange.
                    if (e.Button == System.Windows.Forms.MouseButtons.Right)
                    {
                        // Selecting the row first lets MnuShowPosterior_Click read it back through
                        // grid.Selection.r2.
                        grid.Select(grid.MouseRow, 1);
                        mnuShowPosterior.Text = Rr.Xr("11750_Show P&osterior");
                        // The menu item is enabled only when no posterior window is open, since
                        // its click is the one that opens one.
                        mnuShowPosterior.Enabled = Module1.gMainForm.FormFromName("frmPosterior") == null;
                        // The menu is placed at the mouse position converted to the grid's client
                        // coordinates.
                        ContextMenu1.Show(grid, grid.PointToClient(System.Windows.Forms.Control.MousePosition));
                    }
                }
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// Reached only through ContextMenu1, which is shown only from GridX_BeforeMouseDown on a
        /// right-click.
        /// </summary>
        private void MnuShowPosterior_Click(object sender, System.EventArgs e)
        {
            try
            {
                // The grid comes from the control the context menu was shown on, and its selection
                // row was set on right-click.
                C1.Win.C1FlexGrid.C1FlexGrid grid = (C1.Win.C1FlexGrid.C1FlexGrid)ContextMenu1.SourceControl;
                // Opens the posterior window before the plot, so the plot has a window to go to.
                Module1.gMainForm.DoShowPosterior();
                PlotPosteriorUnivariate(grid, grid.Selection.r2);
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// Guards UBar1_ToolClick as the busy flag guards the grid handler, and is cleared in the
        /// finally block below.
        /// </summary>
        private bool UBar1_ToolClick_Busy;
        private void UBar1_ToolClick(object sender, Infragistics.Win.UltraWinToolbars.ToolClickEventArgs e)
        {
            // Both captions are looked up on every click because the print cases pass them as page
            // headings.
            string gridNumericCaption = Rr.Xr("11755_Posterior summary for numeric estimands");
            string gridDichotomousCaption = Rr.Xr("11756_Posterior summary for dichotomous estimands");
            // Guards against re-entry while a tool action is still running. Each case clears the
            // state button's checked state so the tool acts like a plain button.
            if (UBar1_ToolClick_Busy) return;
            UBar1_ToolClick_Busy = true;
            try
            {
                try
                {
                    // Popup menu tools are not StateButtonTool, so clicks on the File, Edit, View
                    // or Help menus are ignored.
                    Infragistics.Win.UltraWinToolbars.StateButtonTool SrcControl = e.Tool as Infragistics.Win.UltraWinToolbars.StateButtonTool;
                    if (SrcControl != null)
                    {
                        // The case labels must match the tool keys set up in InitializeComponent.
                        switch (SrcControl.Key)
                        {
                            case "print":
                                // Each grid is printed as its own document with its own heading.
                                PreviewOrPrint(gridNumericCaption, GridNumeric, PrintGridFlags.None);
                                PreviewOrPrint(gridDichotomousCaption, GridBool, PrintGridFlags.None);
                                Module1.SetCheckedState(SrcControl, false);
                                break;

                            case "printpreview":
                                PreviewOrPrint(gridNumericCaption, GridNumeric, PrintGridFlags.ShowPreviewDialog);
                                PreviewOrPrint(gridDichotomousCaption, GridBool, PrintGridFlags.ShowPreviewDialog);
                                Module1.SetCheckedState(SrcControl, false);
                                break;

                            case "printsetup":
                                // The printer chosen here also takes effect for GridBool through
                                // the copy on the next line.
                                Module1.GridPrintSetup(GridNumeric);
                                // One print setup serves both grids: the printer settings chosen
                                // for GridNumeric are copied to GridBool.
                                GridBool.PrintParameters.PrintDocument.PrinterSettings = GridNumeric.PrintParameters.PrintDocument.PrinterSettings;
                                Module1.SetCheckedState(SrcControl, false);
                                break;

                            case "EditCopy":
                                // Copy does nothing until a row has been selected in either grid.
                                if (currentGrid != null)
                                {
                                    Module1.GridEditCopy(currentGrid);
                                }
                                Module1.SetCheckedState(SrcControl, false);
                                break;

                            case "refresh":
                                // Refresh goes through the main form, which reruns the whole
                                // evaluation.
                                Module1.gMainForm.CustomEstimandClick();
                                Module1.SetCheckedState(SrcControl, false);
                                break;

                            case "Posterior":
                                Module1.gMainForm.DoShowPosterior();
                                // Clears both grids' cursors after the posterior window opens.
                                ShowNoPosterior();
                                Module1.SetCheckedState(SrcControl, false);
                                break;
                            case "MorePrecision":
                                // Precision is changed on the main form, not on this window's grid
                                // wrappers.
                                Module1.gMainForm.AddToDecimalPlaces(1);
                                Module1.SetCheckedState(SrcControl, false);
                                break;
                            case "LessPrecision":
                                Module1.gMainForm.AddToDecimalPlaces(-1);
                                Module1.SetCheckedState(SrcControl, false);
                                break;
                            case "HelpContents":
                            // Both keys open the same help topic for this window.
                            case "Help":
                                HelpHelper.ShowByControl(this, "ba-ce-");
                                Module1.SetCheckedState(SrcControl, false);
                                break;

                            case "HelpAbout":
                                // The About box is shared with the rest of the program through
                                // Module1.
                                Module1.ShowAboutBox();
                                Module1.SetCheckedState(SrcControl, false);
                                break;
                        }
                    }
                }
                catch (Exception exception1)
                {
                    GEHandlerModule.GEHandler(exception1);
                }
            }
            finally
            {
                // Always cleared, even when a handler throws, so the toolbar is usable again.
                UBar1_ToolClick_Busy = false; 
            }
        }

        /// <summary>
        /// Setting Row and Col to -1 removes the cursor cell from both grids, so no row stays
        /// marked after the posterior window opens.
        /// </summary>
        private void ShowNoPosterior()
        {
            GridBool.Row = -1;
            GridBool.Col = -1;
            GridNumeric.Row = -1;
            GridNumeric.Col = -1;
        }


        /// <summary>
        /// The flags pick direct printing or the preview dialog. The heading is the page header and
        /// the footer is empty.
        /// </summary>
        private void PreviewOrPrint(string heading, C1.Win.C1FlexGrid.C1FlexGrid g, PrintGridFlags flags)
        {
            g.PrintGrid("document name", flags, heading, "");
        }

        /// <summary>
        /// KeyPreview is set in InitializeComponent, so this handler sees keys even while a grid
        /// has focus.
        /// </summary>
        private void FrmCustomEstimands_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            try
            {
                // F1 and Shift+F1 first try what's-this help on the toolbar and fall back to the
                // form's help topic.
                if (e.KeyData == (Keys.F1 | Keys.Shift) || e.KeyData == Keys.F1)
                {
                    // The "ba-ce-tb-" prefix is for toolbar help and "ba-ce-" for the form,
                    // matching the Help tool's topic.
                    if (Module1.UltraToolbarShowWhatsThis(this, UBar1, "ba-ce-tb-"))
                        e.Handled = true;
                    else
                        HelpHelper.KeyUpHelpGEHandler(this, "ba-ce-", e);
                }
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// An empty caption key keeps the designer caption.
        /// </summary>
        private void LocalizeTool(string key, string UntranslatedCaption)
        {
            // localize tool captions
            if (!string.IsNullOrEmpty(UntranslatedCaption))
                UBar1.Tools[key].SharedProps.Caption = Rr.Xr(UntranslatedCaption);
        }

        /// <summary>
        /// Every key here exists in UBar1.Tools, and setting the shared caption updates both the
        /// toolbar and the menu copy of each tool.
        /// </summary>
        private void LocalizeToolbar()
        {
            // Caption strings start with a numeric resource id used by Rr.Xr, and keep the &
            // accelerators shown in the designer captions.
            LocalizeTool("menuFile", "3917_&File");
            LocalizeTool("printsetup", "4724_P&rint Setup...");
            LocalizeTool("printpreview", "11782_Print Pre&view");
            LocalizeTool("print", "11781_&Print...");
            LocalizeTool("menuEdit", "3423_&Edit");
            LocalizeTool("EditCopy", "4726_&Copy");
            LocalizeTool("menuView", "3919_&View");
            LocalizeTool("Posterior", "11790_&Posterior");
            LocalizeTool("LessPrecision", "11865_&Decrease decimal places");
            LocalizeTool("MorePrecision", "11866_&Increase decimal places");
            LocalizeTool("refresh", "11789_&Refresh");
            LocalizeTool("menuHelp", "3109_&Help");
            LocalizeTool("HelpContents", "3607_&Contents");
            LocalizeTool("HelpAbout", "3608_&About");
        }

        /// <summary>
        /// The saved bounds are restored before localization, and any error goes to the general
        /// handler instead of stopping the load.
        /// </summary>
        private void FrmCustomEstimands_Load(object sender, System.EventArgs e) 
        {
            try
            {
                // Restores the rectangle that FormClosing saved. If it throws, localization below
                // is skipped, since both share one try block.
                Su.RestoreFormLocationSize(this, CConfig.BayesConfiguration.CustomEstimatesRectangle);
                LocalizeToolbar();

                // Localizes the rest of the form's controls after the toolbar captions are set.
                Rr.LocalizeControls(this);
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

    }
}
