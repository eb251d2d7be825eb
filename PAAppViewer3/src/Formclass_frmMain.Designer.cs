using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace PAAppViewer3
{

    internal partial class Formclass_frmMain : Form
    {

        // NOTE: The following procedure is required by the Windows Form Designer
        // It can be modified using the Windows Form Designer.  
        // Do not modify it using the code editor.
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Formclass_frmMain));
            ToolTip1 = new ToolTip(components);
            TreeModels = new TreeView();
            TreeGroups = new TreeView();
            TreeBoot = new TreeView();
            TreeMatrix = new TreeView();
            Timer1 = new Timer(components);
            cmdlg1Open = new OpenFileDialog();
            cmdlg1Save = new SaveFileDialog();
            cmdlg1Color = new ColorDialog();
            SplitContainer1 = new SplitContainer();
            SplitContainer2 = new SplitContainer();
            Panel1 = new Panel();
            SplitContainer3 = new SplitContainer();
            Panel2 = new Panel();
            SplitContainer4 = new SplitContainer();
            Panel3 = new Panel();
            Panel4 = new Panel();
            Panel5 = new Panel();
            wb1 = new SHDocVw.WebBrowser();
            ContextMenuStrip1 = new ContextMenuStrip(components);
            ToolStripContainer1 = new ToolStripContainer();
            ToolStrip1 = new ToolStrip();
            ButtonPrintPreview = new ToolStripButton();
            ButtonPrint = new ToolStripButton();
            ButtonPageSetup = new ToolStripButton();
            ButtonOpen = new ToolStripButton();
            ToolStripSeparator1 = new ToolStripSeparator();
            ButtonCopy = new ToolStripButton();
            ButtonOptions = new ToolStripButton();
            ToolStripSeparator2 = new ToolStripSeparator();
            ComboBoxDecimals = new ToolStripComboBox();
            ComboBoxSpacing = new ToolStripComboBox();
            ComboBoxColumns = new ToolStripComboBox();
            ToolStripSeparator3 = new ToolStripSeparator();
            ButtonTableRules = new ToolStripButton();
            ButtonTableBorder = new ToolStripButton();
            ButtonTableColor = new ToolStripButton();
            ButtonTableHeadingColor = new ToolStripButton();
            ToolStripSeparator4 = new ToolStripSeparator();
            ButtonOpenInWord = new ToolStripButton();
            ButtonOpenInExcel = new ToolStripButton();
            ButtonOpenInBrowser = new ToolStripButton();
            ToolStripSeparator5 = new ToolStripSeparator();
            ButtonHelpAbout = new ToolStripButton();
            ButtonHelpContents = new ToolStripButton();
            ((System.ComponentModel.ISupportInitialize)SplitContainer1).BeginInit();
            SplitContainer1.Panel1.SuspendLayout();
            SplitContainer1.Panel2.SuspendLayout();
            SplitContainer1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)SplitContainer2).BeginInit();
            SplitContainer2.Panel1.SuspendLayout();
            SplitContainer2.Panel2.SuspendLayout();
            SplitContainer2.SuspendLayout();
            Panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)SplitContainer3).BeginInit();
            SplitContainer3.Panel1.SuspendLayout();
            SplitContainer3.Panel2.SuspendLayout();
            SplitContainer3.SuspendLayout();
            Panel2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)SplitContainer4).BeginInit();
            SplitContainer4.Panel1.SuspendLayout();
            SplitContainer4.Panel2.SuspendLayout();
            SplitContainer4.SuspendLayout();
            Panel3.SuspendLayout();
            Panel4.SuspendLayout();
            Panel5.SuspendLayout();
            ToolStripContainer1.ContentPanel.SuspendLayout();
            ToolStripContainer1.TopToolStripPanel.SuspendLayout();
            ToolStripContainer1.SuspendLayout();
            ToolStrip1.SuspendLayout();
            SuspendLayout();
            // 
            // TreeModels
            // 
            TreeModels.BorderStyle = BorderStyle.None;
            TreeModels.Dock = DockStyle.Fill;
            TreeModels.Font = new System.Drawing.Font("Arial", 8.0f, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
            TreeModels.LabelEdit = true;
            TreeModels.Location = new System.Drawing.Point(4, 4);
            TreeModels.Name = "TreeModels";
            TreeModels.Size = new System.Drawing.Size(609, 128);
            TreeModels.TabIndex = 4;
            TreeModels.Tag = "/11200/11204/";
            ToolTip1.SetToolTip(TreeModels, "Models");
            TreeModels.AfterSelect += TreeModels_AfterSelect;
            TreeModels.GotFocus += TreeModels_GotFocus;
            TreeModels.KeyPress += TreeMatrix_KeyPress;
            TreeModels.LostFocus += TreeModels_LostFocus;
            // 
            // TreeGroups
            // 
            TreeGroups.BorderStyle = BorderStyle.None;
            TreeGroups.Dock = DockStyle.Fill;
            TreeGroups.Font = new System.Drawing.Font("Arial", 8.0f, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
            TreeGroups.LabelEdit = true;
            TreeGroups.Location = new System.Drawing.Point(4, 4);
            TreeGroups.Name = "TreeGroups";
            TreeGroups.Size = new System.Drawing.Size(609, 125);
            TreeGroups.TabIndex = 8;
            TreeGroups.Tag = "/11200/11203/";
            ToolTip1.SetToolTip(TreeGroups, "Groups");
            TreeGroups.AfterSelect += TreeGroups_AfterSelect;
            TreeGroups.GotFocus += TreeGroups_GotFocus;
            TreeGroups.KeyPress += TreeMatrix_KeyPress;
            TreeGroups.LostFocus += TreeGroups_LostFocus;
            // 
            // TreeBoot
            // 
            TreeBoot.BorderStyle = BorderStyle.None;
            TreeBoot.Dock = DockStyle.Fill;
            TreeBoot.Font = new System.Drawing.Font("Arial", 8.0f, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
            TreeBoot.LabelEdit = true;
            TreeBoot.Location = new System.Drawing.Point(4, 4);
            TreeBoot.Name = "TreeBoot";
            TreeBoot.Size = new System.Drawing.Size(609, 221);
            TreeBoot.TabIndex = 2;
            TreeBoot.Tag = "/11200/11202/";
            ToolTip1.SetToolTip(TreeBoot, "Estimates or bootstrap results");
            TreeBoot.AfterSelect += TreeBoot_AfterSelect;
            TreeBoot.GotFocus += TreeBoot_GotFocus;
            TreeBoot.KeyPress += TreeMatrix_KeyPress;
            TreeBoot.LostFocus += TreeBoot_LostFocus;
            // 
            // TreeMatrix
            // 
            TreeMatrix.BorderStyle = BorderStyle.None;
            TreeMatrix.Dock = DockStyle.Fill;
            TreeMatrix.Font = new System.Drawing.Font("Arial", 8.0f, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
            TreeMatrix.FullRowSelect = true;
            TreeMatrix.LabelEdit = true;
            TreeMatrix.Location = new System.Drawing.Point(4, 4);
            TreeMatrix.Name = "TreeMatrix";
            TreeMatrix.Size = new System.Drawing.Size(609, 420);
            TreeMatrix.TabIndex = 1;
            TreeMatrix.Tag = "/11200/11201/";
            ToolTip1.SetToolTip(TreeMatrix, "Navigation tree");
            TreeMatrix.AfterSelect += TreeMatrix_AfterSelect;
            TreeMatrix.GotFocus += TreeMatrix_GotFocus;
            TreeMatrix.KeyPress += TreeMatrix_KeyPress;
            TreeMatrix.LostFocus += TreeMatrix_LostFocus;
            TreeMatrix.MouseDown += TreeMatrix_MouseDown;
            TreeMatrix.MouseMove += TreeMatrix_MouseMove;
            // 
            // Timer1
            // 
            Timer1.Interval = 1;
            Timer1.Tick += Timer1_Tick;
            // 
            // SplitContainer1
            // 
            SplitContainer1.Dock = DockStyle.Fill;
            SplitContainer1.Location = new System.Drawing.Point(0, 0);
            SplitContainer1.Name = "SplitContainer1";
            // 
            // SplitContainer1.Panel1
            // 
            SplitContainer1.Panel1.Controls.Add(SplitContainer2);
            // 
            // SplitContainer1.Panel2
            // 
            SplitContainer1.Panel2.Controls.Add(Panel5);
            SplitContainer1.Size = new System.Drawing.Size(1384, 938);
            SplitContainer1.SplitterDistance = 617;
            SplitContainer1.TabIndex = 7;
            // 
            // SplitContainer2
            // 
            SplitContainer2.Dock = DockStyle.Fill;
            SplitContainer2.Location = new System.Drawing.Point(0, 0);
            SplitContainer2.Name = "SplitContainer2";
            SplitContainer2.Orientation = Orientation.Horizontal;
            // 
            // SplitContainer2.Panel1
            // 
            SplitContainer2.Panel1.Controls.Add(Panel1);
            // 
            // SplitContainer2.Panel2
            // 
            SplitContainer2.Panel2.Controls.Add(SplitContainer3);
            SplitContainer2.Size = new System.Drawing.Size(617, 938);
            SplitContainer2.SplitterDistance = 428;
            SplitContainer2.TabIndex = 7;
            // 
            // Panel1
            // 
            Panel1.Controls.Add(TreeMatrix);
            Panel1.Dock = DockStyle.Fill;
            Panel1.Location = new System.Drawing.Point(0, 0);
            Panel1.Name = "Panel1";
            Panel1.Padding = new System.Windows.Forms.Padding(4);
            Panel1.Size = new System.Drawing.Size(617, 428);
            Panel1.TabIndex = 2;
            // 
            // SplitContainer3
            // 
            SplitContainer3.Dock = DockStyle.Fill;
            SplitContainer3.Location = new System.Drawing.Point(0, 0);
            SplitContainer3.Name = "SplitContainer3";
            SplitContainer3.Orientation = Orientation.Horizontal;
            // 
            // SplitContainer3.Panel1
            // 
            SplitContainer3.Panel1.Controls.Add(Panel2);
            // 
            // SplitContainer3.Panel2
            // 
            SplitContainer3.Panel2.Controls.Add(SplitContainer4);
            SplitContainer3.Size = new System.Drawing.Size(617, 506);
            SplitContainer3.SplitterDistance = 229;
            SplitContainer3.TabIndex = 8;
            // 
            // Panel2
            // 
            Panel2.Controls.Add(TreeBoot);
            Panel2.Dock = DockStyle.Fill;
            Panel2.Location = new System.Drawing.Point(0, 0);
            Panel2.Name = "Panel2";
            Panel2.Padding = new System.Windows.Forms.Padding(4);
            Panel2.Size = new System.Drawing.Size(617, 229);
            Panel2.TabIndex = 3;
            // 
            // SplitContainer4
            // 
            SplitContainer4.Dock = DockStyle.Fill;
            SplitContainer4.Location = new System.Drawing.Point(0, 0);
            SplitContainer4.Name = "SplitContainer4";
            SplitContainer4.Orientation = Orientation.Horizontal;
            // 
            // SplitContainer4.Panel1
            // 
            SplitContainer4.Panel1.Controls.Add(Panel3);
            // 
            // SplitContainer4.Panel2
            // 
            SplitContainer4.Panel2.Controls.Add(Panel4);
            SplitContainer4.Size = new System.Drawing.Size(617, 273);
            SplitContainer4.SplitterDistance = 133;
            SplitContainer4.TabIndex = 10;
            // 
            // Panel3
            // 
            Panel3.Controls.Add(TreeGroups);
            Panel3.Dock = DockStyle.Fill;
            Panel3.Location = new System.Drawing.Point(0, 0);
            Panel3.Name = "Panel3";
            Panel3.Padding = new System.Windows.Forms.Padding(4);
            Panel3.Size = new System.Drawing.Size(617, 133);
            Panel3.TabIndex = 9;
            // 
            // Panel4
            // 
            Panel4.Controls.Add(TreeModels);
            Panel4.Dock = DockStyle.Fill;
            Panel4.Location = new System.Drawing.Point(0, 0);
            Panel4.Name = "Panel4";
            Panel4.Padding = new System.Windows.Forms.Padding(4);
            Panel4.Size = new System.Drawing.Size(617, 136);
            Panel4.TabIndex = 5;
            // 
            // Panel5
            // 
            Panel5.BackColor = System.Drawing.SystemColors.Control;
            Panel5.Controls.Add(wb1);
            Panel5.Dock = DockStyle.Fill;
            Panel5.Location = new System.Drawing.Point(0, 0);
            Panel5.Name = "Panel5";
            Panel5.Padding = new System.Windows.Forms.Padding(4);
            Panel5.Size = new System.Drawing.Size(763, 938);
            Panel5.TabIndex = 6;
            // 
            // wb1
            // 
            wb1.Dock = DockStyle.Fill;
            wb1.Location = new System.Drawing.Point(4, 4);
            wb1.Name = "wb1";
            wb1.Size = new System.Drawing.Size(755, 930);
            wb1.TabIndex = 5;
            wb1.Tag = "/11200//";
            wb1.DocumentCompleted += new WebBrowserDocumentCompletedEventHandler(WB1_DocumentCompleted);
            wb1.Navigated += new WebBrowserNavigatedEventHandler(Wb1_Navigated);
            wb1.Navigating += new WebBrowserNavigatingEventHandler(Wb1_Navigating);
            wb1.GotFocus += Wb1_GotFocus;
            wb1.LostFocus += Wb1_LostFocus;
            wb1.PreviewKeyDown += Wb1_PreviewKeyDown;
            // 
            // ContextMenuStrip1
            // 
            ContextMenuStrip1.ImageScalingSize = new System.Drawing.Size(32, 32);
            ContextMenuStrip1.Name = "ContextMenuStrip1";
            ContextMenuStrip1.Size = new System.Drawing.Size(61, 4);
            ContextMenuStrip1.Click += ContextMenuStrip1_Click;
            // 
            // ToolStripContainer1
            // 
            // 
            // ToolStripContainer1.ContentPanel
            // 
            ToolStripContainer1.ContentPanel.Controls.Add(SplitContainer1);
            ToolStripContainer1.ContentPanel.Size = new System.Drawing.Size(1384, 938);
            ToolStripContainer1.Dock = DockStyle.Fill;
            ToolStripContainer1.Location = new System.Drawing.Point(0, 0);
            ToolStripContainer1.Name = "ToolStripContainer1";
            ToolStripContainer1.Size = new System.Drawing.Size(1384, 977);
            ToolStripContainer1.TabIndex = 4;
            ToolStripContainer1.TabStop = false;
            ToolStripContainer1.Text = "ToolStripContainer1";
            // 
            // ToolStripContainer1.TopToolStripPanel
            // 
            ToolStripContainer1.TopToolStripPanel.Controls.Add(ToolStrip1);
            // 
            // ToolStrip1
            // 
            ToolStrip1.Dock = DockStyle.None;
            ToolStrip1.ImageScalingSize = new System.Drawing.Size(32, 32);
            ToolStrip1.Items.AddRange(new ToolStripItem[] { ButtonPrintPreview, ButtonPrint, ButtonPageSetup, ButtonOpen, ToolStripSeparator1, ButtonCopy, ButtonOptions, ToolStripSeparator2, ComboBoxDecimals, ComboBoxSpacing, ComboBoxColumns, ToolStripSeparator3, ButtonTableRules, ButtonTableBorder, ButtonTableColor, ButtonTableHeadingColor, ToolStripSeparator4, ButtonOpenInWord, ButtonOpenInExcel, ButtonOpenInBrowser, ToolStripSeparator5, ButtonHelpAbout, ButtonHelpContents });
            ToolStrip1.Location = new System.Drawing.Point(3, 0);
            ToolStrip1.Name = "ToolStrip1";
            ToolStrip1.Size = new System.Drawing.Size(844, 39);
            ToolStrip1.TabIndex = 6;
            ToolStrip1.GotFocus += ToolStrip1_GotFocus;
            // 
            // ButtonPrintPreview
            // 
            ButtonPrintPreview.DisplayStyle = ToolStripItemDisplayStyle.Image;
            ButtonPrintPreview.Image = (Image)resources.GetObject("ButtonPrintPreview.Image");
            ButtonPrintPreview.ImageTransparentColor = System.Drawing.Color.Red;
            ButtonPrintPreview.Name = "ButtonPrintPreview";
            ButtonPrintPreview.Size = new System.Drawing.Size(36, 36);
            ButtonPrintPreview.Tag = "11211/amosoutputwindow.html/printpreview.html/";
            ButtonPrintPreview.Text = "ToolStripButton1";
            ButtonPrintPreview.Click += ToolStripButton1_Click;
            // 
            // ButtonPrint
            // 
            ButtonPrint.DisplayStyle = ToolStripItemDisplayStyle.Image;
            ButtonPrint.Image = (Image)resources.GetObject("ButtonPrint.Image");
            ButtonPrint.ImageTransparentColor = System.Drawing.Color.Red;
            ButtonPrint.Name = "ButtonPrint";
            ButtonPrint.Size = new System.Drawing.Size(36, 36);
            ButtonPrint.Tag = "11212/amosoutputwindow.html/print9.html/";
            ButtonPrint.Text = "ToolStripButton1";
            ButtonPrint.Click += ToolStripButton1_Click;
            // 
            // ButtonPageSetup
            // 
            ButtonPageSetup.DisplayStyle = ToolStripItemDisplayStyle.Image;
            ButtonPageSetup.Image = (Image)resources.GetObject("ButtonPageSetup.Image");
            ButtonPageSetup.ImageTransparentColor = System.Drawing.Color.Red;
            ButtonPageSetup.Name = "ButtonPageSetup";
            ButtonPageSetup.Size = new System.Drawing.Size(36, 36);
            ButtonPageSetup.Tag = "11214/amosoutputwindow.html/pagesetup.html/";
            ButtonPageSetup.Text = "ToolStripButton1";
            ButtonPageSetup.Click += ToolStripButton1_Click;
            // 
            // ButtonOpen
            // 
            ButtonOpen.DisplayStyle = ToolStripItemDisplayStyle.Image;
            ButtonOpen.Image = (Image)resources.GetObject("ButtonOpen.Image");
            ButtonOpen.ImageTransparentColor = System.Drawing.Color.Red;
            ButtonOpen.Name = "ButtonOpen";
            ButtonOpen.Size = new System.Drawing.Size(36, 36);
            ButtonOpen.Tag = "11215/amosoutputwindow.html/open2.html/";
            ButtonOpen.Text = "ToolStripButton1";
            ButtonOpen.Click += ToolStripButton1_Click;
            // 
            // ToolStripSeparator1
            // 
            ToolStripSeparator1.Name = "ToolStripSeparator1";
            ToolStripSeparator1.Size = new System.Drawing.Size(6, 39);
            // 
            // ButtonCopy
            // 
            ButtonCopy.DisplayStyle = ToolStripItemDisplayStyle.Image;
            ButtonCopy.Image = (Image)resources.GetObject("ButtonCopy.Image");
            ButtonCopy.ImageTransparentColor = System.Drawing.Color.Red;
            ButtonCopy.Name = "ButtonCopy";
            ButtonCopy.Size = new System.Drawing.Size(36, 36);
            ButtonCopy.Tag = "11217/amosoutputwindow.html/copytoclipboard.html/";
            ButtonCopy.Text = "ToolStripButton1";
            ButtonCopy.Click += ToolStripButton1_Click;
            // 
            // ButtonOptions
            // 
            ButtonOptions.DisplayStyle = ToolStripItemDisplayStyle.Image;
            ButtonOptions.Image = (Image)resources.GetObject("ButtonOptions.Image");
            ButtonOptions.ImageTransparentColor = System.Drawing.Color.Red;
            ButtonOptions.Name = "ButtonOptions";
            ButtonOptions.Size = new System.Drawing.Size(36, 36);
            ButtonOptions.Tag = "11218/amosoutputwindow.html/options1.html/";
            ButtonOptions.Text = "ToolStripButton1";
            ButtonOptions.Click += ToolStripButton1_Click;
            // 
            // ToolStripSeparator2
            // 
            ToolStripSeparator2.Name = "ToolStripSeparator2";
            ToolStripSeparator2.Size = new System.Drawing.Size(6, 39);
            // 
            // ComboBoxDecimals
            // 
            ComboBoxDecimals.Name = "ComboBoxDecimals";
            ComboBoxDecimals.Size = new System.Drawing.Size(75, 39);
            ComboBoxDecimals.Tag = "11219/amosoutputwindow.html/decimals.html/";
            ComboBoxDecimals.SelectedIndexChanged += ComboBoxDecimals_SelectedIndexChanged;
            // 
            // ComboBoxSpacing
            // 
            ComboBoxSpacing.Name = "ComboBoxSpacing";
            ComboBoxSpacing.Size = new System.Drawing.Size(75, 39);
            ComboBoxSpacing.Tag = "11220/amosoutputwindow.html/columnspacing.html/";
            ComboBoxSpacing.SelectedIndexChanged += ComboBoxSpacing_SelectedIndexChanged;
            // 
            // ComboBoxColumns
            // 
            ComboBoxColumns.Name = "ComboBoxColumns";
            ComboBoxColumns.Size = new System.Drawing.Size(75, 39);
            ComboBoxColumns.Tag = "11231/amosoutputwindow.html/maximumnumberoftablecolumns.html/";
            ComboBoxColumns.SelectedIndexChanged += ComboBoxColumns_SelectedIndexChanged;
            // 
            // ToolStripSeparator3
            // 
            ToolStripSeparator3.Name = "ToolStripSeparator3";
            ToolStripSeparator3.Size = new System.Drawing.Size(6, 39);
            // 
            // ButtonTableRules
            // 
            ButtonTableRules.DisplayStyle = ToolStripItemDisplayStyle.Image;
            ButtonTableRules.Image = (Image)resources.GetObject("ButtonTableRules.Image");
            ButtonTableRules.ImageTransparentColor = System.Drawing.Color.Red;
            ButtonTableRules.Name = "ButtonTableRules";
            ButtonTableRules.Size = new System.Drawing.Size(36, 36);
            ButtonTableRules.Tag = "11221/amosoutputwindow.html/tablerules.html/";
            ButtonTableRules.Text = "ToolStripButton1";
            ButtonTableRules.Click += ToolStripButton1_Click;
            // 
            // ButtonTableBorder
            // 
            ButtonTableBorder.DisplayStyle = ToolStripItemDisplayStyle.Image;
            ButtonTableBorder.Image = (Image)resources.GetObject("ButtonTableBorder.Image");
            ButtonTableBorder.ImageTransparentColor = System.Drawing.Color.Red;
            ButtonTableBorder.Name = "ButtonTableBorder";
            ButtonTableBorder.Size = new System.Drawing.Size(36, 36);
            ButtonTableBorder.Tag = "11222/amosoutputwindow.html/tableborder.html/";
            ButtonTableBorder.Text = "ToolStripButton1";
            ButtonTableBorder.Click += ToolStripButton1_Click;
            // 
            // ButtonTableColor
            // 
            ButtonTableColor.DisplayStyle = ToolStripItemDisplayStyle.Image;
            ButtonTableColor.Image = (Image)resources.GetObject("ButtonTableColor.Image");
            ButtonTableColor.ImageTransparentColor = System.Drawing.Color.Red;
            ButtonTableColor.Name = "ButtonTableColor";
            ButtonTableColor.Size = new System.Drawing.Size(36, 36);
            ButtonTableColor.Tag = "11223/amosoutputwindow.html/tablecolor.html/";
            ButtonTableColor.Text = "ToolStripButton1";
            ButtonTableColor.Click += ToolStripButton1_Click;
            // 
            // ButtonTableHeadingColor
            // 
            ButtonTableHeadingColor.DisplayStyle = ToolStripItemDisplayStyle.Image;
            ButtonTableHeadingColor.Image = (Image)resources.GetObject("ButtonTableHeadingColor.Image");
            ButtonTableHeadingColor.ImageTransparentColor = System.Drawing.Color.Red;
            ButtonTableHeadingColor.Name = "ButtonTableHeadingColor";
            ButtonTableHeadingColor.Size = new System.Drawing.Size(36, 36);
            ButtonTableHeadingColor.Tag = "11224/amosoutputwindow.html/tableheadingcolor.html/";
            ButtonTableHeadingColor.Text = "ToolStripButton1";
            ButtonTableHeadingColor.Click += ToolStripButton1_Click;
            // 
            // ToolStripSeparator4
            // 
            ToolStripSeparator4.Name = "ToolStripSeparator4";
            ToolStripSeparator4.Size = new System.Drawing.Size(6, 39);
            // 
            // ButtonOpenInWord
            // 
            ButtonOpenInWord.DisplayStyle = ToolStripItemDisplayStyle.Image;
            ButtonOpenInWord.Image = (Image)resources.GetObject("ButtonOpenInWord.Image");
            ButtonOpenInWord.ImageTransparentColor = System.Drawing.Color.Magenta;
            ButtonOpenInWord.Name = "ButtonOpenInWord";
            ButtonOpenInWord.Size = new System.Drawing.Size(36, 36);
            ButtonOpenInWord.Tag = "11233/amosoutputwindow.html/microsoft-word.html/";
            ButtonOpenInWord.Text = "ToolStripButton1";
            ButtonOpenInWord.Click += ButtonOpenInWord_Click;
            // 
            // ButtonOpenInExcel
            // 
            ButtonOpenInExcel.DisplayStyle = ToolStripItemDisplayStyle.Image;
            ButtonOpenInExcel.Image = (Image)resources.GetObject("ButtonOpenInExcel.Image");
            ButtonOpenInExcel.ImageTransparentColor = System.Drawing.Color.Magenta;
            ButtonOpenInExcel.Name = "ButtonOpenInExcel";
            ButtonOpenInExcel.Size = new System.Drawing.Size(36, 36);
            ButtonOpenInExcel.Tag = "11232/amosoutputwindow.html/microsoft-excel.html/";
            ButtonOpenInExcel.Text = "ToolStripButton1";
            ButtonOpenInExcel.Click += ButtonOpenInExcel_Click;
            // 
            // ButtonOpenInBrowser
            // 
            ButtonOpenInBrowser.DisplayStyle = ToolStripItemDisplayStyle.Image;
            ButtonOpenInBrowser.Image = (Image)resources.GetObject("ButtonOpenInBrowser.Image");
            ButtonOpenInBrowser.ImageTransparentColor = System.Drawing.Color.Magenta;
            ButtonOpenInBrowser.Name = "ButtonOpenInBrowser";
            ButtonOpenInBrowser.Size = new System.Drawing.Size(36, 36);
            ButtonOpenInBrowser.Tag = "11234/amosoutputwindow.html/web-browser.html/";
            ButtonOpenInBrowser.Text = "ToolStripButton1";
            ButtonOpenInBrowser.Click += ButtonOpenInBrowser_Click;
            // 
            // ToolStripSeparator5
            // 
            ToolStripSeparator5.Name = "ToolStripSeparator5";
            ToolStripSeparator5.Size = new System.Drawing.Size(6, 39);
            // 
            // ButtonHelpAbout
            // 
            ButtonHelpAbout.DisplayStyle = ToolStripItemDisplayStyle.Image;
            ButtonHelpAbout.Image = (Image)resources.GetObject("ButtonHelpAbout.Image");
            ButtonHelpAbout.ImageTransparentColor = System.Drawing.Color.Red;
            ButtonHelpAbout.Name = "ButtonHelpAbout";
            ButtonHelpAbout.Size = new System.Drawing.Size(36, 36);
            ButtonHelpAbout.Tag = "11225/amosoutputwindow.html/aboutthisapplication.html/";
            ButtonHelpAbout.Text = "ToolStripButton1";
            ButtonHelpAbout.Click += ToolStripButton1_Click;
            // 
            // ButtonHelpContents
            // 
            ButtonHelpContents.DisplayStyle = ToolStripItemDisplayStyle.Image;
            ButtonHelpContents.Image = (Image)resources.GetObject("ButtonHelpContents.Image");
            ButtonHelpContents.ImageTransparentColor = System.Drawing.Color.Red;
            ButtonHelpContents.Name = "ButtonHelpContents";
            ButtonHelpContents.Size = new System.Drawing.Size(36, 36);
            ButtonHelpContents.Tag = "11226/amosoutputwindow.html/helpcontents4.html/";
            ButtonHelpContents.Text = "ToolStripButton1";
            ButtonHelpContents.Click += ToolStripButton1_Click;
            // 
            // Formclass_frmMain
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6.0f, 14.0f);
            AutoScaleMode = AutoScaleMode.Font;
            BackColor = System.Drawing.SystemColors.Control;
            ClientSize = new System.Drawing.Size(1384, 977);
            Controls.Add(ToolStripContainer1);
            Cursor = Cursors.Default;
            Font = new System.Drawing.Font("Arial", 8.0f, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
            Icon = (Icon)resources.GetObject("$this.Icon");
            KeyPreview = true;
            Location = new System.Drawing.Point(4, 19);
            Name = "Formclass_frmMain";
            RightToLeft = RightToLeft.No;
            StartPosition = FormStartPosition.CenterScreen;
            Tag = "/11200//";
            Text = "Zenrara Output";
            Activated += Formclass_frmMain_Activated;
            FormClosing += FrmMain_FormClosing;
            FormClosed += FrmMain_FormClosed;
            Load += FrmMain_Load;
            KeyDown += Formclass_frmMain_KeyDown;
            KeyPress += FrmMain_KeyPress;
            KeyUp += Formclass_frmMain_KeyUp;
            SplitContainer1.Panel1.ResumeLayout(false);
            SplitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)SplitContainer1).EndInit();
            SplitContainer1.ResumeLayout(false);
            SplitContainer2.Panel1.ResumeLayout(false);
            SplitContainer2.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)SplitContainer2).EndInit();
            SplitContainer2.ResumeLayout(false);
            Panel1.ResumeLayout(false);
            SplitContainer3.Panel1.ResumeLayout(false);
            SplitContainer3.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)SplitContainer3).EndInit();
            SplitContainer3.ResumeLayout(false);
            Panel2.ResumeLayout(false);
            SplitContainer4.Panel1.ResumeLayout(false);
            SplitContainer4.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)SplitContainer4).EndInit();
            SplitContainer4.ResumeLayout(false);
            Panel3.ResumeLayout(false);
            Panel4.ResumeLayout(false);
            Panel5.ResumeLayout(false);
            ToolStripContainer1.ContentPanel.ResumeLayout(false);
            ToolStripContainer1.TopToolStripPanel.ResumeLayout(false);
            ToolStripContainer1.TopToolStripPanel.PerformLayout();
            ToolStripContainer1.ResumeLayout(false);
            ToolStripContainer1.PerformLayout();
            ToolStrip1.ResumeLayout(false);
            ToolStrip1.PerformLayout();
            ResumeLayout(false);
        }
    }
}
