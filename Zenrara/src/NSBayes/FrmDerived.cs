/*
 * A window for viewing and printing summary statistics of derived estimands. Three checked lists
 * on the left choose a group, an estimand matrix and a statistic. ShowMe fills the lists from
 * Module1.gSem, Module1.gDerivedMatricesB1 and the statistics switched on in
 * CConfig.BayesConfiguration, then selects the first entry of each list. Each change of selection
 * calls MatrixToGrid on the matching derived-matrix entry. Clicking data cells marks one or two
 * cells (cell2, then cell1 on Ctrl-click); when a posterior form is open, the marks drive a
 * univariate or bivariate posterior plot. Printing loops over every checked combination, and the
 * window bounds are saved on closing and restored on load.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using SyleLia;
using CyveTia;
using Infragistics.Win.UltraWinToolbars;
using C1.Win.C1FlexGrid;
using ClassLibrary1;

namespace Zenrara.NSBayes
{
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class FrmDerived : System.Windows.Forms.Form
    {

        /// <summary>
        /// Stores the current bounds in the Bayes configuration. WriteConfiguration sits outside
        /// the try, so it runs even if storing the rectangle threw. FrmDerived_Load reads the same
        /// rectangle back.
        /// </summary>
        private void FrmDerived_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                CConfig.BayesConfiguration.DerivedEstimatesRectangle = new Rectangle(Left, Top, Width, Height);
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
            CConfig.WriteConfiguration();
        }

        // Form overrides dispose to clean up the component list.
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

        // Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;
        public System.Windows.Forms.ToolTip ToolTip1;
        /// <summary>
        /// In the three lists, the selected item drives what the grid shows, while the check marks
        /// choose what PrintMe prints.
        /// </summary>
        public System.Windows.Forms.CheckedListBox ListGroups;
        public System.Windows.Forms.CheckedListBox ListMatrices;
        public System.Windows.Forms.CheckedListBox ListProperties;
        public System.Windows.Forms.Label Label1;
        internal System.Windows.Forms.Panel Panel1;
        internal System.Windows.Forms.Splitter Splitter1;
        internal System.Windows.Forms.Splitter Splitter2;
        internal System.Windows.Forms.Splitter Splitter3;
        internal System.Windows.Forms.Panel Panel2;
        /// <summary>
        /// Set at the end of FrmDerived_Load, even when setup there threw. Until then the three
        /// list-selection handlers return at once, so selections made before the form loads render
        /// nothing.
        /// </summary>
        private bool MeIsLoaded = false;


        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
        public C1.Win.C1FlexGrid.C1FlexGrid GridDerived;
        /// <summary>
        /// Tool keys given here are the same strings that LocalizeToolbar and UBar1_ToolClick
        /// match, so a renamed key must change in all three places.
        /// </summary>
        internal Infragistics.Win.UltraWinToolbars.UltraToolbarsManager UBar1;
        internal Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _frmMain_Toolbars_Dock_Area_Top;
        internal Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _frmMain_Toolbars_Dock_Area_Bottom;
        internal Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _frmMain_Toolbars_Dock_Area_Left;
        internal Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _frmMain_Toolbars_Dock_Area_Right;

        /// <summary>
        /// Shown by GridDerived_BeforeMouseDown on a right-click over a data cell.
        /// </summary>
        internal System.Windows.Forms.ContextMenu ContextMenu1;
        internal System.Windows.Forms.MenuItem mnuShowPosterior;


        /// <summary>
        /// Builds the layout: the left panel stacks ListGroups and ListMatrices (docked top) above
        /// ListProperties (fill), with splitters between them, and the right panel puts Label1
        /// above GridDerived. Each toolbar and menu entry shares its key with a tool later added to
        /// UBar1.Tools, where captions, images and shortcuts are set. Event handlers are wired at
        /// the end.
        /// </summary>
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmDerived));

            ToolTip1 = new System.Windows.Forms.ToolTip(components);
            this.ListGroups = new CheckedListBox();
            this.ListMatrices = new CheckedListBox();
            this.ListProperties = new CheckedListBox();
            this.Label1 = new Label();
            this.Panel1 = new Panel();
            this.Splitter2 = new Splitter();
            this.Splitter1 = new Splitter();
            this.Splitter3 = new Splitter();
            this.Panel2 = new Panel();
            this.GridDerived = new C1.Win.C1FlexGrid.C1FlexGrid();
            this._frmMain_Toolbars_Dock_Area_Top = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this._frmMain_Toolbars_Dock_Area_Bottom = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this._frmMain_Toolbars_Dock_Area_Left = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this._frmMain_Toolbars_Dock_Area_Right = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this.ContextMenu1 = new ContextMenu();
            this.mnuShowPosterior = new MenuItem();
            this.UBar1 = new Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(components);
            Panel1.SuspendLayout();
            Panel2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)GridDerived).BeginInit();
            ((System.ComponentModel.ISupportInitialize)UBar1).BeginInit();
            this.SuspendLayout();
            // 
            // ListGroups
            // 
            ListGroups.BackColor = SystemColors.Window;
            ListGroups.Cursor = Cursors.Default;
            ListGroups.Dock = DockStyle.Top;
            ListGroups.Font = new Font("Arial", 8.0F, FontStyle.Regular, GraphicsUnit.Point, 0);
            ListGroups.ForeColor = SystemColors.WindowText;
            ListGroups.IntegralHeight = false;
            ListGroups.Location = new Point(0, 0);
            ListGroups.Name = "ListGroups";
            ListGroups.RightToLeft = RightToLeft.No;
            ListGroups.Size = new Size(136, 36);
            ListGroups.TabIndex = 3;
            ListGroups.Tag = "-/0/0/";
            // 
            // ListMatrices
            // 
            ListMatrices.BackColor = SystemColors.Window;
            ListMatrices.Cursor = Cursors.Default;
            ListMatrices.Dock = DockStyle.Top;
            ListMatrices.Font = new Font("Arial", 8.0F, FontStyle.Regular, GraphicsUnit.Point, 0);
            ListMatrices.ForeColor = SystemColors.WindowText;
            ListMatrices.IntegralHeight = false;
            ListMatrices.Location = new Point(0, 39);
            ListMatrices.Name = "ListMatrices";
            ListMatrices.RightToLeft = RightToLeft.No;
            ListMatrices.Size = new Size(136, 47);
            ListMatrices.TabIndex = 2;
            ListMatrices.Tag = "-/0/0/";
            // 
            // ListProperties
            // 
            ListProperties.BackColor = SystemColors.Window;
            ListProperties.Cursor = Cursors.Default;
            ListProperties.Dock = DockStyle.Fill;
            ListProperties.Font = new Font("Arial", 8.0F, FontStyle.Regular, GraphicsUnit.Point, 0);
            ListProperties.ForeColor = SystemColors.WindowText;
            ListProperties.IntegralHeight = false;
            ListProperties.Location = new Point(0, 89);
            ListProperties.Name = "ListProperties";
            ListProperties.RightToLeft = RightToLeft.No;
            ListProperties.Size = new Size(136, 436);
            ListProperties.TabIndex = 1;
            ListProperties.Tag = "-/0/0/";
            // 
            // Label1
            // 
            Label1.BackColor = SystemColors.Control;
            Label1.BorderStyle = BorderStyle.Fixed3D;
            Label1.Cursor = Cursors.Default;
            Label1.Dock = DockStyle.Top;
            Label1.Font = new Font("Arial", 8.0F, FontStyle.Regular, GraphicsUnit.Point, 0);
            Label1.ForeColor = SystemColors.ControlText;
            Label1.Location = new Point(0, 0);
            Label1.Name = "Label1";
            Label1.RightToLeft = RightToLeft.No;
            Label1.Size = new Size(537, 17);
            Label1.TabIndex = 4;
            Label1.Tag = "-//0/";
            Label1.TextAlign = ContentAlignment.TopCenter;
            // 
            // Panel1
            // 
            Panel1.Controls.Add(ListProperties);
            Panel1.Controls.Add(Splitter2);
            Panel1.Controls.Add(ListMatrices);
            Panel1.Controls.Add(Splitter1);
            Panel1.Controls.Add(ListGroups);
            Panel1.Dock = DockStyle.Left;
            Panel1.Location = new Point(0, 48);
            Panel1.Name = "Panel1";
            Panel1.Size = new Size(136, 525);
            Panel1.TabIndex = 6;
            // 
            // Splitter2
            // 
            Splitter2.Dock = DockStyle.Top;
            Splitter2.Location = new Point(0, 86);
            Splitter2.Name = "Splitter2";
            Splitter2.Size = new Size(136, 3);
            Splitter2.TabIndex = 5;
            Splitter2.TabStop = false;
            // 
            // Splitter1
            // 
            Splitter1.Dock = DockStyle.Top;
            Splitter1.Location = new Point(0, 36);
            Splitter1.Name = "Splitter1";
            Splitter1.Size = new Size(136, 3);
            Splitter1.TabIndex = 4;
            Splitter1.TabStop = false;
            // 
            // Splitter3
            // 
            Splitter3.Location = new Point(136, 48);
            Splitter3.Name = "Splitter3";
            Splitter3.Size = new Size(4, 525);
            Splitter3.TabIndex = 7;
            Splitter3.TabStop = false;
            // 
            // Panel2
            // 
            Panel2.Controls.Add(GridDerived);
            Panel2.Controls.Add(Label1);
            Panel2.Dock = DockStyle.Fill;
            Panel2.Location = new Point(140, 48);
            Panel2.Name = "Panel2";
            Panel2.Size = new Size(537, 525);
            Panel2.TabIndex = 8;
            // 
            // GridDerived
            // 
            GridDerived.ColumnInfo = "10,1,0,0,0,85,Columns:";
            GridDerived.Name = "GridDerived";
            GridDerived.Rows.DefaultSize = 17;
            GridDerived.StyleInfo = resources.GetString("GridDerived.StyleInfo");
            GridDerived.Dock = DockStyle.Fill;
            GridDerived.Location = new Point(0, 17);
            GridDerived.Size = new Size(537, 508);
            GridDerived.TabIndex = 5;
            // 
            // _frmMain_Toolbars_Dock_Area_Top
            // 
            this._frmMain_Toolbars_Dock_Area_Top.AccessibleRole = AccessibleRole.Grouping;
            this._frmMain_Toolbars_Dock_Area_Top.BackColor = SystemColors.Control;
            this._frmMain_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top;
            this._frmMain_Toolbars_Dock_Area_Top.ForeColor = SystemColors.ControlText;
            this._frmMain_Toolbars_Dock_Area_Top.Location = new Point(0, 0);
            this._frmMain_Toolbars_Dock_Area_Top.Name = "_frmMain_Toolbars_Dock_Area_Top";
            this._frmMain_Toolbars_Dock_Area_Top.Size = new Size(677, 48);
            this._frmMain_Toolbars_Dock_Area_Top.ToolbarsManager = this.UBar1;
            // 
            // _frmMain_Toolbars_Dock_Area_Bottom
            // 
            this._frmMain_Toolbars_Dock_Area_Bottom.AccessibleRole = AccessibleRole.Grouping;
            this._frmMain_Toolbars_Dock_Area_Bottom.BackColor = SystemColors.Control;
            this._frmMain_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom;
            this._frmMain_Toolbars_Dock_Area_Bottom.ForeColor = SystemColors.ControlText;
            this._frmMain_Toolbars_Dock_Area_Bottom.Location = new Point(0, 573);
            this._frmMain_Toolbars_Dock_Area_Bottom.Name = "_frmMain_Toolbars_Dock_Area_Bottom";
            this._frmMain_Toolbars_Dock_Area_Bottom.Size = new Size(677, 0);
            this._frmMain_Toolbars_Dock_Area_Bottom.ToolbarsManager = this.UBar1;
            // 
            // _frmMain_Toolbars_Dock_Area_Left
            // 
            this._frmMain_Toolbars_Dock_Area_Left.AccessibleRole = AccessibleRole.Grouping;
            this._frmMain_Toolbars_Dock_Area_Left.BackColor = SystemColors.Control;
            this._frmMain_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left;
            this._frmMain_Toolbars_Dock_Area_Left.ForeColor = SystemColors.ControlText;
            this._frmMain_Toolbars_Dock_Area_Left.Location = new Point(0, 48);
            this._frmMain_Toolbars_Dock_Area_Left.Name = "_frmMain_Toolbars_Dock_Area_Left";
            this._frmMain_Toolbars_Dock_Area_Left.Size = new Size(0, 525);
            this._frmMain_Toolbars_Dock_Area_Left.ToolbarsManager = this.UBar1;
            // 
            // _frmMain_Toolbars_Dock_Area_Right
            // 
            this._frmMain_Toolbars_Dock_Area_Right.AccessibleRole = AccessibleRole.Grouping;
            this._frmMain_Toolbars_Dock_Area_Right.BackColor = SystemColors.Control;
            this._frmMain_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right;
            this._frmMain_Toolbars_Dock_Area_Right.ForeColor = SystemColors.ControlText;
            this._frmMain_Toolbars_Dock_Area_Right.Location = new Point(677, 48);
            this._frmMain_Toolbars_Dock_Area_Right.Name = "_frmMain_Toolbars_Dock_Area_Right";
            this._frmMain_Toolbars_Dock_Area_Right.Size = new Size(0, 525);
            this._frmMain_Toolbars_Dock_Area_Right.ToolbarsManager = this.UBar1;
            // 
            // ContextMenu1
            // 
            this.ContextMenu1.MenuItems.AddRange(new MenuItem[] { this.mnuShowPosterior });
            // 
            // mnuShowPosterior
            // 
            this.mnuShowPosterior.Index = 0;
            this.mnuShowPosterior.Text = "ShowPosterior";
            // 
            // UBar1
            // 
            this.UBar1.DesignerFlags = 1;
            this.UBar1.DockWithinContainer = this;
            this.UBar1.DockWithinContainerBaseType = typeof(System.Windows.Forms.Form);
            this.UBar1.ImageTransparentColor = Color.Silver;
            this.UBar1.ShowFullMenusDelay = 500;
            this.UBar1.ShowShortcutsInToolTips = true;

            UltraToolbar mytoolBar = new UltraToolbar("toolMain");
            mytoolBar.DockedColumn = 0;
            mytoolBar.DockedRow = 1;
            mytoolBar.NonInheritedTools.AddRange(new ToolBase[] { new StateButtonTool("print", ""), new StateButtonTool("printpreview", ""), new StateButtonTool("printsetup", ""), new StateButtonTool("EditCopy", ""), new StateButtonTool("refresh", ""), new StateButtonTool("Posterior", ""), new StateButtonTool("MorePrecision", ""), new StateButtonTool("LessPrecision", ""), new StateButtonTool("HelpAbout", ""), new StateButtonTool("HelpContents", "") });
            mytoolBar.Text = "Bayesian Estimation";

            UltraToolbar mymenuBar = new UltraToolbar("menuMain");
            mymenuBar.DockedColumn = 0;
            mymenuBar.DockedRow = 0;
            mymenuBar.IsMainMenuBar = true;
            mymenuBar.NonInheritedTools.AddRange(new ToolBase[] { new PopupMenuTool("menuFile"), new PopupMenuTool("menuEdit"), new PopupMenuTool("menuView"), new PopupMenuTool("menuHelp") });
            mymenuBar.Text = "Main menu";

            this.UBar1.Toolbars.AddRange(new UltraToolbar[] { mytoolBar, mymenuBar });

            StateButtonTool toolPrint = new StateButtonTool("print", "");
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            appearance1.Image = ((System.Drawing.Image)(resources.GetObject("Appearance1.Image")));
            toolPrint.SharedProps.AppearancesLarge.Appearance = appearance1;
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            appearance2.Image = ((System.Drawing.Image)(resources.GetObject("Appearance2.Image")));
            toolPrint.SharedProps.AppearancesSmall.Appearance = appearance2;
            toolPrint.SharedProps.Caption = "&Print...";
            toolPrint.SharedProps.Category = "General";
            toolPrint.SharedProps.Shortcut = Shortcut.CtrlP;
            toolPrint.SharedProps.Tag = "3018";
            StateButtonTool toolPrintPreview = new StateButtonTool("printpreview", "");
            Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
            appearance3.Image = ((System.Drawing.Image)(resources.GetObject("Appearance3.Image")));
            toolPrintPreview.SharedProps.AppearancesLarge.Appearance = appearance3;
            Infragistics.Win.Appearance appearance4 = new Infragistics.Win.Appearance();
            appearance4.Image = ((System.Drawing.Image)(resources.GetObject("Appearance4.Image")));
            toolPrintPreview.SharedProps.AppearancesSmall.Appearance = appearance4;
            toolPrintPreview.SharedProps.Caption = "Print Pre&view";
            toolPrintPreview.SharedProps.Category = "General";
            toolPrintPreview.SharedProps.Tag = "3019";
            StateButtonTool toolPrintSetup = new StateButtonTool("printsetup", "");
            Infragistics.Win.Appearance appearance5 = new Infragistics.Win.Appearance();
            appearance5.Image = ((System.Drawing.Image)(resources.GetObject("Appearance5.Image")));
            toolPrintSetup.SharedProps.AppearancesLarge.Appearance = appearance5;
            Infragistics.Win.Appearance appearance6 = new Infragistics.Win.Appearance();
            appearance6.Image = ((System.Drawing.Image)(resources.GetObject("Appearance6.Image")));
            toolPrintSetup.SharedProps.AppearancesSmall.Appearance = appearance6;
            toolPrintSetup.SharedProps.Caption = "Print Set&up...";
            toolPrintSetup.SharedProps.Category = "General";
            toolPrintSetup.SharedProps.Tag = "3020";
            StateButtonTool toolEditCopy = new StateButtonTool("EditCopy", "");
            Infragistics.Win.Appearance appearance7 = new Infragistics.Win.Appearance();
            appearance7.Image = ((System.Drawing.Image)(resources.GetObject("Appearance7.Image")));
            toolEditCopy.SharedProps.AppearancesLarge.Appearance = appearance7;
            Infragistics.Win.Appearance appearance8 = new Infragistics.Win.Appearance();
            appearance8.Image = ((System.Drawing.Image)(resources.GetObject("Appearance8.Image")));
            toolEditCopy.SharedProps.AppearancesSmall.Appearance = appearance8;
            toolEditCopy.SharedProps.Caption = "&Copy";
            toolEditCopy.SharedProps.Category = "General";
            toolEditCopy.SharedProps.Shortcut = Shortcut.CtrlC;
            StateButtonTool toolMorePrecision = new StateButtonTool("MorePrecision", "");
            Infragistics.Win.Appearance appearance9 = new Infragistics.Win.Appearance();
            appearance9.Image = ((System.Drawing.Image)(resources.GetObject("Appearance9.Image")));
            toolMorePrecision.SharedProps.AppearancesLarge.Appearance = appearance9;
            Infragistics.Win.Appearance appearance10 = new Infragistics.Win.Appearance();
            appearance10.Image = ((System.Drawing.Image)(resources.GetObject("Appearance10.Image")));
            toolMorePrecision.SharedProps.AppearancesSmall.Appearance = appearance10;
            toolMorePrecision.SharedProps.Caption = "&Increase Decimal Places";
            toolMorePrecision.SharedProps.Category = "General";
            StateButtonTool toolLessPrecision = new StateButtonTool("LessPrecision", "");
            Infragistics.Win.Appearance appearance11 = new Infragistics.Win.Appearance();
            appearance11.Image = ((System.Drawing.Image)(resources.GetObject("Appearance11.Image")));
            toolLessPrecision.SharedProps.AppearancesLarge.Appearance = appearance11;
            Infragistics.Win.Appearance appearance12 = new Infragistics.Win.Appearance();
            appearance12.Image = ((System.Drawing.Image)(resources.GetObject("Appearance12.Image")));
            toolLessPrecision.SharedProps.AppearancesSmall.Appearance = appearance12;
            toolLessPrecision.SharedProps.Caption = "&Decrease Decimal Places";
            toolLessPrecision.SharedProps.Category = "General";
            StateButtonTool toolHelpAbout = new StateButtonTool("HelpAbout", "");
            Infragistics.Win.Appearance appearance13 = new Infragistics.Win.Appearance();
            appearance13.Image = ((System.Drawing.Image)(resources.GetObject("Appearance13.Image")));
            toolHelpAbout.SharedProps.AppearancesLarge.Appearance = appearance13;
            Infragistics.Win.Appearance appearance14 = new Infragistics.Win.Appearance();
            appearance14.Image = ((System.Drawing.Image)(resources.GetObject("Appearance14.Image")));
            toolHelpAbout.SharedProps.AppearancesSmall.Appearance = appearance14;
            toolHelpAbout.SharedProps.Caption = "&About";
            toolHelpAbout.SharedProps.Category = "General";
            StateButtonTool toolHelpContents = new StateButtonTool("HelpContents", "");
            Infragistics.Win.Appearance appearance15 = new Infragistics.Win.Appearance();
            appearance15.Image = ((System.Drawing.Image)(resources.GetObject("Appearance15.Image")));
            toolHelpContents.SharedProps.AppearancesLarge.Appearance = appearance15;
            Infragistics.Win.Appearance appearance16 = new Infragistics.Win.Appearance();
            appearance16.Image = ((System.Drawing.Image)(resources.GetObject("Appearance16.Image")));
            toolHelpContents.SharedProps.AppearancesSmall.Appearance = appearance16;
            toolHelpContents.SharedProps.Caption = "&Contents";
            toolHelpContents.SharedProps.Category = "General";
            PopupMenuTool menuFile = new PopupMenuTool("menuFile");
            menuFile.SharedProps.Caption = "&File";
            menuFile.Tools.AddRange(new ToolBase[] { new StateButtonTool("printsetup", ""), new StateButtonTool("printpreview", ""), new StateButtonTool("print", "") });
            PopupMenuTool menuHelp = new PopupMenuTool("menuHelp");
            menuHelp.SharedProps.Caption = "&Help";
            menuHelp.Tools.AddRange(new ToolBase[] { new StateButtonTool("HelpContents", ""), new StateButtonTool("HelpAbout", "") });
            PopupMenuTool menuEdit = new PopupMenuTool("menuEdit");
            menuEdit.SharedProps.Caption = "&Edit";
            menuEdit.Tools.AddRange(new ToolBase[] { new StateButtonTool("EditCopy", "") });
            PopupMenuTool menuView = new PopupMenuTool("menuView");
            menuView.SharedProps.Caption = "&View";
            menuView.Tools.AddRange(new ToolBase[] { new StateButtonTool("Posterior", ""), new StateButtonTool("LessPrecision", ""), new StateButtonTool("MorePrecision", ""), new StateButtonTool("refresh", "") });
            StateButtonTool toolRefresh = new StateButtonTool("refresh", "");
            Infragistics.Win.Appearance appearance17 = new Infragistics.Win.Appearance();
            appearance17.Image = ((System.Drawing.Image)(resources.GetObject("Appearance17.Image")));
            toolRefresh.SharedProps.AppearancesLarge.Appearance = appearance17;
            Infragistics.Win.Appearance appearance18 = new Infragistics.Win.Appearance();
            appearance18.Image = ((System.Drawing.Image)(resources.GetObject("Appearance18.Image")));
            toolRefresh.SharedProps.AppearancesSmall.Appearance = appearance18;
            toolRefresh.SharedProps.Caption = "&Refresh";
            toolRefresh.SharedProps.Category = "General";
            StateButtonTool toolPosterior = new StateButtonTool("Posterior", "");
            Infragistics.Win.Appearance appearance19 = new Infragistics.Win.Appearance();
            appearance19.Image = ((System.Drawing.Image)(resources.GetObject("Appearance19.Image")));
            toolPosterior.SharedProps.AppearancesLarge.Appearance = appearance19;
            Infragistics.Win.Appearance appearance20 = new Infragistics.Win.Appearance();
            appearance20.Image = ((System.Drawing.Image)(resources.GetObject("Appearance20.Image")));
            toolPosterior.SharedProps.AppearancesSmall.Appearance = appearance20;
            toolPosterior.SharedProps.Caption = "&Posterior";
            toolPosterior.SharedProps.Category = "General";
            this.UBar1.Tools.AddRange(new ToolBase[] { toolPrint, toolPrintPreview, toolPrintSetup, toolEditCopy, toolMorePrecision, toolLessPrecision, toolHelpAbout, toolHelpContents, menuFile, menuHelp, menuEdit, menuView, toolRefresh, toolPosterior });
            // 
            // FrmDerived
            // 
            Load += FrmDerived_Load;
            FormClosing += FrmDerived_FormClosing;
            Closed += FrmDerived_Closed;
            KeyUp += FrmDerived_KeyUp;
            ListGroups.SelectedIndexChanged += ListGroups_SelectedIndexChanged;
            ListMatrices.SelectedIndexChanged += ListMatrices_SelectedIndexChanged;
            ListProperties.SelectedIndexChanged += ListProperties_SelectedIndexChanged;
            GridDerived.BeforePageBreak += GridDerived_BeforePageBreak;
            GridDerived.StartDrag += GridDerived_StartDrag;
            UBar1.ToolClick += UBar1_ToolClick;
            GridDerived.BeforeMouseDown += GridDerived_BeforeMouseDown;
            mnuShowPosterior.Click += MnuShowPosterior_Click;
            GridDerived.AfterSelChange += GridDerived_AfterSelChange;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.BackColor = SystemColors.Control;
            this.ClientSize = new System.Drawing.Size(677, 573);
            this.Controls.Add(Panel2);
            this.Controls.Add(Splitter3);
            this.Controls.Add(Panel1);
            this.Controls.Add(_frmMain_Toolbars_Dock_Area_Right);
            this.Controls.Add(_frmMain_Toolbars_Dock_Area_Left);
            this.Controls.Add(_frmMain_Toolbars_Dock_Area_Top);
            this.Controls.Add(_frmMain_Toolbars_Dock_Area_Bottom);
            this.Cursor = System.Windows.Forms.Cursors.Default;
            this.Font = new System.Drawing.Font("Arial", 8.0F, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.Location = new System.Drawing.Point(3, 18);
            this.Name = "frmDerived";
            this.RightToLeft = RightToLeft.No;
            this.Text = "Additional Estimands";
            Panel1.ResumeLayout(false);
            Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)GridDerived).EndInit();
            ((System.ComponentModel.ISupportInitialize)UBar1).EndInit();
            this.ResumeLayout(false);

        }
        /// <summary>
        /// The shared form handed out by DefInstance.
        /// </summary>
        private static FrmDerived m_vb6FormDefInstance;

        /// <summary>
        /// True only while the DefInstance getter is constructing a form, so that the constructor
        /// adopts that new form as the default instance.
        /// </summary>
        private static bool m_InitializingDefInstance;
        /// <summary>
        /// Lazily creates a form when none exists or the stored one has been disposed, so a closed
        /// window is replaced by a fresh one on the next access. The setter can replace the
        /// instance or clear it.
        /// </summary>
        public static FrmDerived DefInstance
        {
            get
            {
                if (m_vb6FormDefInstance == null || m_vb6FormDefInstance.IsDisposed)
                {
                    m_InitializingDefInstance = true;
                    m_vb6FormDefInstance = new FrmDerived();
                    m_InitializingDefInstance = false;
                }
                return m_vb6FormDefInstance;
            }
            set
            {
                m_vb6FormDefInstance = value;
            }
        }

        /// <summary>
        /// A new form registers itself as the default instance only when none exists yet and either
        /// DefInstance is creating it or its type declares the assembly's entry point. Any
        /// exception from that check is swallowed; for example, when EntryPoint is null, the member
        /// access throws. In that case the form stays an ordinary instance.
        /// </summary>
        public FrmDerived()
        {
            if (m_vb6FormDefInstance == null)
            {
                if (m_InitializingDefInstance)
                {
                    m_vb6FormDefInstance = this;
                }
                else
                {
                    try
                    {
                        // For the start-up form, the first instance created is the default instance.
                        if (System.Reflection.Assembly.GetExecutingAssembly().EntryPoint.DeclaringType == this.GetType())
                        {
                            m_vb6FormDefInstance = this;
                        }
                    }
                    catch
                    {
                    }
                }
            }
            //This call is required by the Windows Form Designer.
            InitializeComponent();
        }

        /// <summary>
        /// Rebuilds all three lists from current data. Group and matrix positions map to 1-based
        /// indices elsewhere: list item p is index p+1.
        /// </summary>
        public void ShowMe()
        {
            int i;

            ListGroups.Items.Clear();
            // Runs from 1 to NumberOfGroups inclusive; zero groups leaves the list empty.
            for (i = 1; i <= Module1.gSem.NumberOfGroups(); i++)
            {
                ListGroups.Items.Add(Module1.gSem.GetGroupName(i));
            }

            ListMatrices.Items.Clear();
            // Matrix names come only from row 1 of gDerivedMatricesB1, starting at column 1. For
            // example, an upper bound of 3 adds columns 1, 2 and 3. The same list is then used
            // with every group's row, so each group is expected to hold the same matrices in the
            // same order.
            for (i = 1; i <= Module1.gDerivedMatricesB1.GetUpperBound(1); i++)
            {
                ListMatrices.Items.Add(Module1.gDerivedMatricesB1[1, i].Name);
            }

            ListProperties.Items.Clear();
            // The order of these blocks fixes the order of ListProperties, and a switched-off
            // statistic is simply absent. Each item is a CSummaryStatistic holding a key and a
            // display caption.
            if (CConfig.BayesConfiguration.CheckMean)
            {
                ListProperties.Items.Add(new CSummaryStatistic("mean", Module1.STR_MEAN()));
            }

            if (CConfig.BayesConfiguration.CheckSE)
            {
                ListProperties.Items.Add(new CSummaryStatistic("se", Rr.Xr("11744_Standard error")));
            }

            if (CConfig.BayesConfiguration.CheckSD)
            {
                ListProperties.Items.Add(new CSummaryStatistic("sd", Rr.Xr("11745_Standard deviation")));
            }

            if (CConfig.BayesConfiguration.CheckCS)
            {
                ListProperties.Items.Add(new CSummaryStatistic("cs", Rr.Xr("11746_Convergence statistic")));
            }

            if (CConfig.BayesConfiguration.CheckMedian)
            {
                ListProperties.Items.Add(new CSummaryStatistic("median", Module1.STR_MEDIAN()));
            }

            if (CConfig.BayesConfiguration.CheckCredibleInterval)
            {
                // The credible interval adds two items, lower and upper bound, and both captions
                // get the same ConfidenceLevel text through Su.Macro.
                ListProperties.Items.Add(new CSummaryStatistic("lowerbound", Su.Macro(Module1.STR_LOWERBOUND(), Convert.ToString(CConfig.BayesConfiguration.ConfidenceLevel))));
                ListProperties.Items.Add(new CSummaryStatistic("upperbound", Su.Macro(Module1.STR_UPPERBOUND(), Convert.ToString(CConfig.BayesConfiguration.ConfidenceLevel))));
            }

            if (CConfig.BayesConfiguration.CheckSkewness)
            {
                ListProperties.Items.Add(new CSummaryStatistic("skewness", Module1.STR_SKEWNESS()));
            }

            if (CConfig.BayesConfiguration.CheckKurtosis)
            {
                ListProperties.Items.Add(new CSummaryStatistic("kurtosis", Module1.STR_KURTOSIS()));
            }

            if (CConfig.BayesConfiguration.CheckMinMax)
            {
                ListProperties.Items.Add(new CSummaryStatistic("min", Module1.STR_MIN()));
                ListProperties.Items.Add(new CSummaryStatistic("max", Module1.STR_MAX()));
            }

            ShowMe0();
        }


        /// <summary>
        /// Selects the first item of each list. Setting SelectedIndex to 0 on an empty list throws,
        /// and the empty catch leaves that list with no selection. Each selection can fire a
        /// handler that renders the grid. While a list still has index -1, ShowMatrix_ijk receives
        /// 0 and does nothing. vss1 is null until Load, so FitAllColumns fails silently if this
        /// runs first.
        /// </summary>
        private void ShowMe0()
        {
            try { ListGroups.SelectedIndex = 0; }
            catch
            {
            }
            try { ListMatrices.SelectedIndex = 0; }
            catch
            {
            }
            try { ListProperties.SelectedIndex = 0; }
            catch
            {
            }
            try { vss1.FitAllColumns(); }
            catch
            {
            }
        }


        /// <summary>
        /// Replaces a tool's caption with the Rr.Xr result for the given text. An empty caption
        /// leaves the tool unchanged, and the key must already exist in UBar1.Tools.
        /// </summary>
        private void LocalizeTool(string key, string UntranslatedCaption)
        {
            if (!string.IsNullOrEmpty(UntranslatedCaption))
            {
                UBar1.Tools[key].SharedProps.Caption = Rr.Xr(UntranslatedCaption);
            }
        }
        private void LocalizeToolbar()
        {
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
        /// Restores the saved bounds, sets tooltips, and wraps GridDerived in a CVSGridSuper. It
        /// then configures the grid as a read-only, column-resizable view with copy and drag
        /// support, and localizes the toolbar and controls. Any failure is reported, yet MeIsLoaded
        /// is still set afterwards.
        /// </summary>
        private void FrmDerived_Load(object eventSender, EventArgs eventArgs)
        {

            try
            {
                //restore the form size
                Su.RestoreFormLocationSize(this, CConfig.BayesConfiguration.DerivedEstimatesRectangle);

                ToolTip1.SetToolTip(ListGroups, Rr.Xr("11747_Groups"));
                ToolTip1.SetToolTip(ListMatrices, Rr.Xr("11748_Available estimands"));
                ToolTip1.SetToolTip(ListProperties, Rr.Xr("11749_Available summary statistics"));

                vss1 = new CVSGridSuper();
                vss1.Init(GridDerived);

                GridDerived.AllowResizing = AllowResizingEnum.Columns;
                GridDerived.AllowMerging = AllowMergingEnum.Spill;
                GridDerived.AllowEditing = false;
                GridDerived.AutoClipboard = true;
                GridDerived.HighLight = HighLightEnum.Never;
                GridDerived.FocusRect = FocusRectEnum.None;

                // "plotted" starts as a copy of Normal with highlight colours.
                // GridDerived_BeforeMouseDown applies it to marked cells, and Normal restores
                // them.
                GridDerived.Styles.Add("plotted", GridDerived.Styles.Normal);
                GridDerived.Styles["plotted"].BackColor = SystemColors.Highlight;
                GridDerived.Styles["plotted"].ForeColor = SystemColors.HighlightText;
                GridDerived.Styles.Add("wordwrap", GridDerived.Styles.Normal);
                GridDerived.Styles["wordwrap"].WordWrap = true;
                GridDerived.Styles.Normal.Border.Style = BorderStyleEnum.None;
                // Automatic drag copy is paired with GridDerived_StartDrag, which replaces the
                // dragged data for single cells.
                GridDerived.DragMode = DragModeEnum.AutomaticCopy;
                Module1.ToolBarNoCustomize(UBar1); // should precede LocalizeToolbar()
                LocalizeToolbar();

                Rr.LocalizeControls(this);
                Text = Rr.Xr("11762_Additional Estimands");

            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }

            MeIsLoaded = true;
        }

        /// <summary>
        /// A new group changes the matrix being shown, so the old cell marks no longer apply.
        /// ShowNoPosterior clears them and resets the posterior chart.
        /// </summary>
        private void ListGroups_SelectedIndexChanged(object eventSender, EventArgs eventArgs)
        {
            if (!MeIsLoaded)
                return;

            try
            {
                ShowMatrix();
                ShowNoPosterior();
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }

        }

        private void ListMatrices_SelectedIndexChanged(object eventSender, EventArgs eventArgs)
        {
            if (!MeIsLoaded)
                return;

            try
            {
                ShowMatrix();
                ShowNoPosterior();
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }

        }

        /// <summary>
        /// Only the statistic changed; group and matrix stay the same, so cell marks and any
        /// posterior plot are kept.
        /// </summary>
        private void ListProperties_SelectedIndexChanged(object eventSender, EventArgs eventArgs)
        {
            if (!MeIsLoaded)
                return;

            try
            {
                ShowMatrix();
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }

        }

        /// <summary>
        /// Converts 0-based list selections to 1-based indices. A list with no selection gives -1 +
        /// 1 = 0, which ShowMatrix_ijk treats as "nothing to show".
        /// </summary>
        internal void ShowMatrix()
        {
            ShowMatrix_ijk(ListGroups.SelectedIndex + 1, ListMatrices.SelectedIndex + 1, ((CSummaryStatistic)ListProperties.SelectedItem));
        }
        /// <summary>
        /// Unmarks both cells and removes the grid cursor. GridX_ASC then sees no mark and clears
        /// the chart, but only if a posterior form is open.
        /// </summary>
        private void ShowNoPosterior()
        {
            DeselectACell(ref cell1);
            DeselectACell(ref cell2);
            GridDerived.Row = -1;
            GridDerived.Col = -1;
            GridX_ASC();
        }


        /// <summary>
        /// (0,0) is the "no cell" sentinel; real marks always have a row and column of at least 2.
        /// Errors from restyling are ignored, for example when the grid has shrunk. The mark passed
        /// by reference is always reset.
        /// </summary>
        private void DeselectACell(ref Point aCell)
        {
            if (!aCell.Equals(cellZero))
            {
                try
                {
                    GridDerived.SetCellStyle(aCell.X, aCell.Y, GridDerived.Styles.Normal);
                }
                catch (Exception ex)
                {
                }
                aCell = cellZero;
            }
        }

        /// <summary>
        /// Acts only when all three choices are present; `&amp;` evaluates every operand, which is
        /// harmless here. For example, iGroup 2 uses ListGroups.Items[1] in the caption "group --
        /// matrix -- statistic".
        /// </summary>
        private void ShowMatrix_ijk(int iGroup, int iMatrix, CSummaryStatistic summaryStatistic)
        {

            if (iGroup != 0 & iMatrix != 0 & summaryStatistic != null)
            {
                Module1.gDerivedMatricesB1[iGroup, iMatrix].MatrixToGrid(summaryStatistic);

                // icsforms1005: potential overflow
                Label1.Text = ListGroups.Items[iGroup - 1] + " -- " + ListMatrices.Items[iMatrix - 1] + " -- " + summaryStatistic.ToString();
            }

        }

        /// <summary>
        /// Prints one grid per checked group × matrix × statistic, nested in that order. For
        /// example, 2 groups, 1 matrix and 3 statistics checked give 6 PrintGrid calls; nothing
        /// checked prints nothing. Each call gets the same flags, so preview opens once per
        /// combination. Afterwards the grid shows the last printed combination, not the current
        /// selection. Window redraw stays locked throughout, and the finally block always releases
        /// the lock.
        /// </summary>
        internal void PrintMe(PrintGridFlags flags)
        {
            Module1.LockWindowUpdate(Handle.ToInt32());
            try
            {
            for (int i = 0; i < ListGroups.Items.Count; i++)
            {
                if (!ListGroups.GetItemChecked(i))

                    continue;
                for (int j = 0; j < ListMatrices.Items.Count; j++)
                {

                    if (!ListMatrices.GetItemChecked(j))
                        continue;
                    for (int k = 0; k < ListProperties.Items.Count; k++)
                    {

                        if (!ListProperties.GetItemChecked(k))
                            continue;
                        // icsforms1005: potential overflow
                        ShowMatrix_ijk(i + 1, j + 1, (CSummaryStatistic)ListProperties.Items[k]);
                        Label1.Refresh();
                        string strHeader = ListGroups.Items[i].ToString() + "\r\n" + ListMatrices.Items[j].ToString() + "\r\n" + ListProperties.Items[k].ToString();
                        // icsforms0183: Text property not translated for locale
                        GridDerived.PrintGrid("document name", flags, strHeader, "");
                    }

                }

            }
            }
            finally
            {
                Module1.LockWindowUpdate(0);
            }

        }

        /// <summary>
        /// Sets Cancel on every BeforePageBreak event the grid raises during printing.
        /// </summary>
        private void GridDerived_BeforePageBreak(object sender, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            try
            {
                e.Cancel = true;
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }
        private void FrmDerived_Closed(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// For a single-cell drag, replaces the dragged data with the text sem.GetEstimate(id,
        /// "row", "column"). The row name comes from column 1 of the cell's row, and the column
        /// name from row 1 of its column. A null header becomes empty quotes, and multi-cell drags
        /// keep the grid's own data.
        /// </summary>
        private void GridDerived_StartDrag(object sender, DragEventArgs e)
        {
            try
            {
                if (GridDerived.Selection.IsSingleCell)
                {
                    int i = GridDerived.Selection.r1;
                    int j = GridDerived.Selection.c1;
                    int iGroup = ListGroups.SelectedIndex;
                    int iMatrix = ListMatrices.SelectedIndex;
                    ZenraraEngine.TMatrixID matrixID = Module1.gDerivedMatricesB1[iGroup + 1, iMatrix + 1].MatrixID;
                    string strMatrixID = "";
                    var schanging1 = CyveTia.CustomCode.defaultLanguage;
                    // Languages before Python in the enum use the bare matrix ID, and Python
                    // prefixes "tm.". Any other value leaves the ID empty.
                    if (schanging1 >= 0 && schanging1 < CyveTia.CustomCode.Languages.Python)
                        strMatrixID = matrixID.ToString();
                    else if (schanging1 == CyveTia.CustomCode.Languages.Python)
                        strMatrixID = "tm." + matrixID.ToString();
                    string strRow = GridDerived[i, 1] == null ? null : Convert.ToString(GridDerived[i, 1]);
                    string strColumn = GridDerived[1, j] == null ? null : Convert.ToString(GridDerived[1, j]);
                    e.Data.SetData("sem.GetEstimate(" + strMatrixID + ", \"" + strRow + "\", \"" + strColumn + "\")");
                }
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// KeyPreview is on, so F1 or Shift+F1 reaches this handler from any child control. Toolbar
        /// what's-this help with prefix "ba-de-tb-" is tried first; if it does not handle the key,
        /// the general help with "ba-de-" is used.
        /// </summary>
        private void FrmDerived_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            try
            {
                if (e.KeyData == (Keys.F1 | Keys.Shift) | e.KeyData == Keys.F1)
                {
                    if (Module1.UltraToolbarShowWhatsThis(this, UBar1, "ba-de-tb-"))
                    {
                        e.Handled = true;
                    }
                    else
                    {
                        HelpHelper.KeyUpHelpGEHandler(this, "ba-de-", e);
                    }
                }
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }

        }

        /// <summary>
        /// Re-entrancy guard: a ToolClick raised while an earlier one is still running is ignored.
        /// The finally block clears the flag even after an error.
        /// </summary>
        private bool UBar1_ToolClick_Busy;
        private void UBar1_ToolClick(object sender, ToolClickEventArgs e)
        {
            if (UBar1_ToolClick_Busy)
                return;
            UBar1_ToolClick_Busy = true;
            try
            {
                {
                    // Only StateButtonTool clicks are handled, so popup menus fall through. Each
                    // branch resets the checked state, so the buttons behave as push buttons.
                    StateButtonTool withBlock = e.Tool as StateButtonTool;
                    if (withBlock != null)
                    {
                        switch (withBlock.Key)
                        {
                            case "print":
                                {
                                    PrintMe(PrintGridFlags.None);
                                    Module1.SetCheckedState(withBlock, false);
                                    break;
                                }

                            case "printpreview":
                                {
                                    PrintMe(PrintGridFlags.ShowPreviewDialog);
                                    Module1.SetCheckedState(withBlock, false);
                                    break;
                                }

                            case "printsetup":
                                {
                                    Module1.GridPrintSetup(GridDerived);
                                    Module1.SetCheckedState(withBlock, false);
                                    break;
                                }

                            case "EditCopy":
                                {
                                    Module1.GridEditCopy(GridDerived);
                                    Module1.SetCheckedState(withBlock, false);
                                    break;
                                }

                            case "refresh":
                                {
                                    Module1.gMainForm.DoEstimateDerived();
                                    Module1.SetCheckedState(withBlock, false);
                                    break;
                                }

                            // Opens the posterior view through the main form, then drops any cell
                            // marks so no stale plot remains.
                            case "Posterior":
                                {
                                    Module1.gMainForm.DoShowPosterior();
                                    ShowNoPosterior();
                                    Module1.SetCheckedState(withBlock, false);
                                    break;
                                }

                            // Changes the main form's decimal places by one. This handler does not
                            // redraw this grid itself.
                            case "MorePrecision":
                                {
                                    Module1.gMainForm.AddToDecimalPlaces(1);
                                    Module1.SetCheckedState(withBlock, false);
                                    break;
                                }

                            case "LessPrecision":
                                {
                                    Module1.gMainForm.AddToDecimalPlaces(-1);
                                    Module1.SetCheckedState(withBlock, false);
                                    break;
                                }

                            case "HelpContents":
                            // "Help" matches no registered tool key here, but it shares this
                            // branch with "HelpContents".
                            case "Help":
                                {
                                    HelpHelper.ShowByControl(this, "ba-de-");
                                    Module1.SetCheckedState(withBlock, false);
                                    break;
                                }

                            case "HelpAbout":
                                {
                                    Module1.ShowAboutBox();
                                    Module1.SetCheckedState(withBlock, false);
                                    break;
                                }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
            finally
            {
                UBar1_ToolClick_Busy = false;
            }
        }

        /// <summary>
        /// Only data cells (row ≥ 2, column ≥ 2) can be marked; presses on header rows and columns
        /// are cancelled. A plain click keeps only the new cell, in cell2. Ctrl-click moves the
        /// previous cell2 into cell1 and stores the new cell in cell2. For example, click (3,4)
        /// gives cell2 (3,4); Ctrl-click (5,2) then gives cell1 (3,4) and cell2 (5,2). Modifiers
        /// must be exactly Ctrl, so Ctrl+Shift counts as a plain click.
        /// </summary>
        private void GridDerived_BeforeMouseDown(object sender, C1.Win.C1FlexGrid.BeforeMouseDownEventArgs e)
        {
            try
            {
                int i = GridDerived.MouseRow;
                int j = GridDerived.MouseCol;
                if (i >= 2 & j >= 2 & i != -1 & j != -1)
                {
                    // The oldest mark drops out in both branches, so its highlight is removed
                    // first.
                    if (cell1.X != 0 | cell1.Y != 0)
                    {
                        GridDerived.SetCellStyle(cell1.X, cell1.Y, GridDerived.Styles.Normal);
                    }
                    if (ModifierKeys == Keys.Control)
                    {
                        cell1 = cell2;
                        cell2.X = i;
                        cell2.Y = j;
                    }
                    else
                    {
                        if (cell2.X != 0 | cell2.Y != 0)
                        {
                            GridDerived.SetCellStyle(cell2.X, cell2.Y, GridDerived.Styles.Normal);
                        }
                        cell1 = cellZero;
                        cell2.X = i;
                        cell2.Y = j;
                    }
                    // if cell is not set plotted
                    GridDerived.SetCellStyle(i, j, GridDerived.Styles["plotted"]);
                    // A right-click also selects the cell and shows the menu. "Show Posterior" is
                    // enabled only when no posterior form is open yet.
                    if (e.Button == MouseButtons.Right)
                    {
                        GridDerived.Select(i, j);
                        mnuShowPosterior.Text = Rr.Xr("11750_Show P&osterior");
                        mnuShowPosterior.Enabled = Module1.gMainForm.FormFromName("frmPosterior") == null;
                        ContextMenu1.Show(GridDerived, GridDerived.PointToClient(MousePosition));
                    }
                }
                else
                {
                    // prevent vsflex to do in-cell resizing
                    e.Cancel = true;
                }
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// Opens the posterior form, then plots cell2 on its own, even if cell1 is marked too.
        /// </summary>
        private void MnuShowPosterior_Click(object sender, EventArgs e)
        {
            try
            {
                Module1.gMainForm.DoShowPosterior();
                if (!cell2.Equals(cellZero))
                {
                    PlotPosteriorUnivariate();
                }
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }
        internal void PlotPosteriorUnivariate()
        {
            PlotPosteriorUnivariate_ijk(ListGroups.SelectedIndex + 1, ListMatrices.SelectedIndex + 1, ((CSummaryStatistic)ListProperties.SelectedItem));
        }

        /// <summary>
        /// Grid row 1 and column 1 hold headers, so cell coordinates are shifted down by one: cell
        /// (3,4) is passed as (2,3).
        /// </summary>
        private void PlotPosteriorUnivariate_ijk(int iGroup, int iMatrix, CSummaryStatistic summaryStatistic)
        {

            if (iGroup != 0 & iMatrix != 0 & summaryStatistic != null)
            {
                // icsforms1005: potential overflow
                Module1.gDerivedMatricesB1[iGroup, iMatrix].PlotPosteriorUnivariate(cell2.X - 1, cell2.Y - 1);
            }
        }
        internal void PlotPosteriorBivariate()
        {
            PlotPosteriorBivariate_ijk(ListGroups.SelectedIndex + 1, ListMatrices.SelectedIndex + 1, ((CSummaryStatistic)ListProperties.SelectedItem));
        }

        /// <summary>
        /// Passes the earlier Ctrl-marked cell1 first, then cell2, each shifted by one as in the
        /// univariate case.
        /// </summary>
        private void PlotPosteriorBivariate_ijk(int iGroup, int iMatrix, CSummaryStatistic summaryStatistic)
        {

            if (iGroup != 0 & iMatrix != 0 & summaryStatistic != null)
            {
                // icsforms1005: potential overflow
                Module1.gDerivedMatricesB1[iGroup, iMatrix].PlotPosteriorBivariate(cell1.X - 1, cell1.Y - 1, cell2.X - 1, cell2.Y - 1);
            }
        }

        /// <summary>
        /// Inverse of the plotting shift: index r reads grid row r+1 of column 1, so 2 reads row 3.
        /// A null cell gives null.
        /// </summary>
        internal string RowName(int rowB1)
        {
            // icsforms1005 potential overflow
            return GridDerived.GetData(rowB1 + 1, 1) == null ? null : Convert.ToString(GridDerived.GetData(rowB1 + 1, 1));
        }

        /// <summary>
        /// Same shift for columns: index c reads row 1 of grid column c+1.
        /// </summary>
        internal string ColumnName(int columnB1)
        {
            // icsforms1005 potential overflow
            return GridDerived.GetData(1, columnB1 + 1) == null ? null : Convert.ToString(GridDerived.GetData(1, columnB1 + 1));
        }
        /// <summary>
        /// Acts only while a posterior form is open. Two marks give a bivariate plot, one mark a
        /// univariate plot, and no mark clears the chart.
        /// </summary>
        private void GridX_ASC()
        {
            if (Module1.gMainForm.FormFromName("frmPosterior") != null)
            {
                if (!cell2.Equals(cellZero))
                {
                    if (cell1.Equals(cellZero))
                    {
                        PlotPosteriorUnivariate();
                    }
                    else
                    {
                        PlotPosteriorBivariate();
                    }
                }
                else
                {
                    CParameterPosterior.Instance.GetPlotForm().ClearChart();
                }
            }
        }
        /// <summary>
        /// Prevents nested handling if plotting changes the grid selection again. Errors in this
        /// handler are swallowed without being reported.
        /// </summary>
        private bool GridDerived_AfterSelChange_busy;
        private void GridDerived_AfterSelChange(object sender, C1.Win.C1FlexGrid.RangeEventArgs e)
        {
            if (GridDerived_AfterSelChange_busy)
                return;
            GridDerived_AfterSelChange_busy = true;
            try
            {
                GridX_ASC();
            }
            catch (Exception ex)
            {
            }
            finally
            {
                GridDerived_AfterSelChange_busy = false;
            }
        }
        /// <summary>
        /// Created in FrmDerived_Load and null before then.
        /// </summary>
        internal CVSGridSuper vss1;
        /// <summary>
        /// X holds the grid row and Y the column. cell2 is the latest mark, and cell1 the previous
        /// one, kept only after a Ctrl-click. cellZero is never changed and marks "no cell".
        /// </summary>
        Point cell1 = new Point(), cell2 = new Point(), cellZero = new Point();
    }
}
