Namespace PAAppViewer3
Partial Class formclass_frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(formclass_frmMain))
        ToolTip1 = New System.Windows.Forms.ToolTip(components)
        TreeModels = New System.Windows.Forms.TreeView()
        TreeGroups = New System.Windows.Forms.TreeView()
        TreeBoot = New System.Windows.Forms.TreeView()
        TreeMatrix = New System.Windows.Forms.TreeView()
        Timer1 = New System.Windows.Forms.Timer(components)
        cmdlg1Open = New System.Windows.Forms.OpenFileDialog()
        cmdlg1Save = New System.Windows.Forms.SaveFileDialog()
        cmdlg1Color = New System.Windows.Forms.ColorDialog()
        SplitContainer1 = New System.Windows.Forms.SplitContainer()
        SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Panel1 = New System.Windows.Forms.Panel()
        SplitContainer3 = New System.Windows.Forms.SplitContainer()
        Panel2 = New System.Windows.Forms.Panel()
        SplitContainer4 = New System.Windows.Forms.SplitContainer()
        Panel3 = New System.Windows.Forms.Panel()
        Panel4 = New System.Windows.Forms.Panel()
        Panel5 = New System.Windows.Forms.Panel()
        wb1 = New System.Windows.Forms.WebBrowser()
        ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(components)
        ToolStripContainer1 = New System.Windows.Forms.ToolStripContainer()
        ToolStrip1 = New System.Windows.Forms.ToolStrip()
        ButtonPrintPreview = New System.Windows.Forms.ToolStripButton()
        ButtonPrint = New System.Windows.Forms.ToolStripButton()
        ButtonPageSetup = New System.Windows.Forms.ToolStripButton()
        ButtonOpen = New System.Windows.Forms.ToolStripButton()
        ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        ButtonCopy = New System.Windows.Forms.ToolStripButton()
        ButtonOptions = New System.Windows.Forms.ToolStripButton()
        ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        ComboBoxDecimals = New System.Windows.Forms.ToolStripComboBox()
        ComboBoxSpacing = New System.Windows.Forms.ToolStripComboBox()
        ComboBoxColumns = New System.Windows.Forms.ToolStripComboBox()
        ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        ButtonTableRules = New System.Windows.Forms.ToolStripButton()
        ButtonTableBorder = New System.Windows.Forms.ToolStripButton()
        ButtonTableColor = New System.Windows.Forms.ToolStripButton()
        ButtonTableHeadingColor = New System.Windows.Forms.ToolStripButton()
        ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        ButtonHelpAbout = New System.Windows.Forms.ToolStripButton()
        ButtonHelpContents = New System.Windows.Forms.ToolStripButton()
        ButtonOpenInWord = New System.Windows.Forms.ToolStripButton()
        ButtonOpenInExcel = New System.Windows.Forms.ToolStripButton()
        ButtonOpenInBrowser = New System.Windows.Forms.ToolStripButton()
        ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        CType(SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        SplitContainer1.Panel1.SuspendLayout()
        SplitContainer1.Panel2.SuspendLayout()
        SplitContainer1.SuspendLayout()
        CType(SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        SplitContainer2.Panel1.SuspendLayout()
        SplitContainer2.Panel2.SuspendLayout()
        SplitContainer2.SuspendLayout()
        Panel1.SuspendLayout()
        CType(SplitContainer3, System.ComponentModel.ISupportInitialize).BeginInit()
        SplitContainer3.Panel1.SuspendLayout()
        SplitContainer3.Panel2.SuspendLayout()
        SplitContainer3.SuspendLayout()
        Panel2.SuspendLayout()
        CType(SplitContainer4, System.ComponentModel.ISupportInitialize).BeginInit()
        SplitContainer4.Panel1.SuspendLayout()
        SplitContainer4.Panel2.SuspendLayout()
        SplitContainer4.SuspendLayout()
        Panel3.SuspendLayout()
        Panel4.SuspendLayout()
        Panel5.SuspendLayout()
        ToolStripContainer1.ContentPanel.SuspendLayout()
        ToolStripContainer1.TopToolStripPanel.SuspendLayout()
        ToolStripContainer1.SuspendLayout()
        ToolStrip1.SuspendLayout()
        SuspendLayout()
        ' 
        ' TreeModels
        ' 
        TreeModels.BorderStyle = System.Windows.Forms.BorderStyle.None
        TreeModels.Dock = System.Windows.Forms.DockStyle.Fill
        TreeModels.Font = New System.Drawing.Font("Arial", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CByte(0))
        TreeModels.LabelEdit = True
        TreeModels.Location = New System.Drawing.Point(4, 4)
        TreeModels.Name = "TreeModels"
        TreeModels.Size = New System.Drawing.Size(609, 128)
        TreeModels.TabIndex = 4
        TreeModels.Tag = "/11200/11204/"
        ToolTip1.SetToolTip(TreeModels, "Models")
        ' 
        ' TreeGroups
        ' 
        TreeGroups.BorderStyle = System.Windows.Forms.BorderStyle.None
        TreeGroups.Dock = System.Windows.Forms.DockStyle.Fill
        TreeGroups.Font = New System.Drawing.Font("Arial", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CByte(0))
        TreeGroups.LabelEdit = True
        TreeGroups.Location = New System.Drawing.Point(4, 4)
        TreeGroups.Name = "TreeGroups"
        TreeGroups.Size = New System.Drawing.Size(609, 125)
        TreeGroups.TabIndex = 8
        TreeGroups.Tag = "/11200/11203/"
        ToolTip1.SetToolTip(TreeGroups, "Groups")
        ' 
        ' TreeBoot
        ' 
        TreeBoot.BorderStyle = System.Windows.Forms.BorderStyle.None
        TreeBoot.Dock = System.Windows.Forms.DockStyle.Fill
        TreeBoot.Font = New System.Drawing.Font("Arial", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CByte(0))
        TreeBoot.LabelEdit = True
        TreeBoot.Location = New System.Drawing.Point(4, 4)
        TreeBoot.Name = "TreeBoot"
        TreeBoot.Size = New System.Drawing.Size(609, 221)
        TreeBoot.TabIndex = 2
        TreeBoot.Tag = "/11200/11202/"
        ToolTip1.SetToolTip(TreeBoot, "Estimates or bootstrap results")
        ' 
        ' TreeMatrix
        ' 
        TreeMatrix.BorderStyle = System.Windows.Forms.BorderStyle.None
        TreeMatrix.Dock = System.Windows.Forms.DockStyle.Fill
        TreeMatrix.Font = New System.Drawing.Font("Arial", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CByte(0))
        TreeMatrix.FullRowSelect = True
        TreeMatrix.LabelEdit = True
        TreeMatrix.Location = New System.Drawing.Point(4, 4)
        TreeMatrix.Name = "TreeMatrix"
        TreeMatrix.Size = New System.Drawing.Size(609, 420)
        TreeMatrix.TabIndex = 1
        TreeMatrix.Tag = "/11200/11201/"
        ToolTip1.SetToolTip(TreeMatrix, "Navigation tree")
        ' 
        ' Timer1
        ' 
        Timer1.Interval = 1
        ' 
        ' SplitContainer1
        ' 
        SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        SplitContainer1.Location = New System.Drawing.Point(0, 0)
        SplitContainer1.Name = "SplitContainer1"
        ' 
        ' SplitContainer1.Panel1
        ' 
        SplitContainer1.Panel1.Controls.Add(SplitContainer2)
        ' 
        ' SplitContainer1.Panel2
        ' 
        SplitContainer1.Panel2.Controls.Add(Panel5)
        SplitContainer1.Size = New System.Drawing.Size(1384, 938)
        SplitContainer1.SplitterDistance = 617
        SplitContainer1.TabIndex = 7
        ' 
        ' SplitContainer2
        ' 
        SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        SplitContainer2.Location = New System.Drawing.Point(0, 0)
        SplitContainer2.Name = "SplitContainer2"
        SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        ' 
        ' SplitContainer2.Panel1
        ' 
        SplitContainer2.Panel1.Controls.Add(Panel1)
        ' 
        ' SplitContainer2.Panel2
        ' 
        SplitContainer2.Panel2.Controls.Add(SplitContainer3)
        SplitContainer2.Size = New System.Drawing.Size(617, 938)
        SplitContainer2.SplitterDistance = 428
        SplitContainer2.TabIndex = 7
        ' 
        ' Panel1
        ' 
        Panel1.Controls.Add(TreeMatrix)
        Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Panel1.Location = New System.Drawing.Point(0, 0)
        Panel1.Name = "Panel1"
        Panel1.Padding = New System.Windows.Forms.Padding(4)
        Panel1.Size = New System.Drawing.Size(617, 428)
        Panel1.TabIndex = 2
        ' 
        ' SplitContainer3
        ' 
        SplitContainer3.Dock = System.Windows.Forms.DockStyle.Fill
        SplitContainer3.Location = New System.Drawing.Point(0, 0)
        SplitContainer3.Name = "SplitContainer3"
        SplitContainer3.Orientation = System.Windows.Forms.Orientation.Horizontal
        ' 
        ' SplitContainer3.Panel1
        ' 
        SplitContainer3.Panel1.Controls.Add(Panel2)
        ' 
        ' SplitContainer3.Panel2
        ' 
        SplitContainer3.Panel2.Controls.Add(SplitContainer4)
        SplitContainer3.Size = New System.Drawing.Size(617, 506)
        SplitContainer3.SplitterDistance = 229
        SplitContainer3.TabIndex = 8
        ' 
        ' Panel2
        ' 
        Panel2.Controls.Add(TreeBoot)
        Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Panel2.Location = New System.Drawing.Point(0, 0)
        Panel2.Name = "Panel2"
        Panel2.Padding = New System.Windows.Forms.Padding(4)
        Panel2.Size = New System.Drawing.Size(617, 229)
        Panel2.TabIndex = 3
        ' 
        ' SplitContainer4
        ' 
        SplitContainer4.Dock = System.Windows.Forms.DockStyle.Fill
        SplitContainer4.Location = New System.Drawing.Point(0, 0)
        SplitContainer4.Name = "SplitContainer4"
        SplitContainer4.Orientation = System.Windows.Forms.Orientation.Horizontal
        ' 
        ' SplitContainer4.Panel1
        ' 
        SplitContainer4.Panel1.Controls.Add(Panel3)
        ' 
        ' SplitContainer4.Panel2
        ' 
        SplitContainer4.Panel2.Controls.Add(Panel4)
        SplitContainer4.Size = New System.Drawing.Size(617, 273)
        SplitContainer4.SplitterDistance = 133
        SplitContainer4.TabIndex = 10
        ' 
        ' Panel3
        ' 
        Panel3.Controls.Add(TreeGroups)
        Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Panel3.Location = New System.Drawing.Point(0, 0)
        Panel3.Name = "Panel3"
        Panel3.Padding = New System.Windows.Forms.Padding(4)
        Panel3.Size = New System.Drawing.Size(617, 133)
        Panel3.TabIndex = 9
        ' 
        ' Panel4
        ' 
        Panel4.Controls.Add(TreeModels)
        Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Panel4.Location = New System.Drawing.Point(0, 0)
        Panel4.Name = "Panel4"
        Panel4.Padding = New System.Windows.Forms.Padding(4)
        Panel4.Size = New System.Drawing.Size(617, 136)
        Panel4.TabIndex = 5
        ' 
        ' Panel5
        ' 
        Panel5.BackColor = System.Drawing.SystemColors.Control
        Panel5.Controls.Add(wb1)
        Panel5.Dock = System.Windows.Forms.DockStyle.Fill
        Panel5.Location = New System.Drawing.Point(0, 0)
        Panel5.Name = "Panel5"
        Panel5.Padding = New System.Windows.Forms.Padding(4)
        Panel5.Size = New System.Drawing.Size(763, 938)
        Panel5.TabIndex = 6
        ' 
        ' wb1
        ' 
        wb1.Dock = System.Windows.Forms.DockStyle.Fill
        wb1.Location = New System.Drawing.Point(4, 4)
        wb1.Name = "wb1"
        wb1.Size = New System.Drawing.Size(755, 930)
        wb1.TabIndex = 5
        wb1.Tag = "/11200//"
        ' 
        ' ContextMenuStrip1
        ' 
        ContextMenuStrip1.ImageScalingSize = New System.Drawing.Size(32, 32)
        ContextMenuStrip1.Name = "ContextMenuStrip1"
        ContextMenuStrip1.Size = New System.Drawing.Size(61, 4)
        ' 
        ' ToolStripContainer1
        ' 
        ' 
        ' ToolStripContainer1.ContentPanel
        ' 
        ToolStripContainer1.ContentPanel.Controls.Add(SplitContainer1)
        ToolStripContainer1.ContentPanel.Size = New System.Drawing.Size(1384, 938)
        ToolStripContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        ToolStripContainer1.Location = New System.Drawing.Point(0, 0)
        ToolStripContainer1.Name = "ToolStripContainer1"
        ToolStripContainer1.Size = New System.Drawing.Size(1384, 977)
        ToolStripContainer1.TabIndex = 4
        ToolStripContainer1.TabStop = False
        ToolStripContainer1.Text = "ToolStripContainer1"
        ' 
        ' ToolStripContainer1.TopToolStripPanel
        ' 
        ToolStripContainer1.TopToolStripPanel.Controls.Add(ToolStrip1)
        ' 
        ' ToolStrip1
        ' 
        ToolStrip1.Dock = System.Windows.Forms.DockStyle.None
        ToolStrip1.ImageScalingSize = New System.Drawing.Size(32, 32)
        ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {ButtonPrintPreview, ButtonPrint, ButtonPageSetup, ButtonOpen, ToolStripSeparator1, ButtonCopy, ButtonOptions, ToolStripSeparator2, ComboBoxDecimals, ComboBoxSpacing, ComboBoxColumns, ToolStripSeparator3, ButtonTableRules, ButtonTableBorder, ButtonTableColor, ButtonTableHeadingColor, ToolStripSeparator4, ButtonOpenInWord, ButtonOpenInExcel, ButtonOpenInBrowser, ToolStripSeparator5, ButtonHelpAbout, ButtonHelpContents})
        ToolStrip1.Location = New System.Drawing.Point(3, 0)
        ToolStrip1.Name = "ToolStrip1"
        ToolStrip1.Size = New System.Drawing.Size(844, 39)
        ToolStrip1.TabIndex = 6
        ' 
        ' ButtonPrintPreview
        ' 
        ButtonPrintPreview.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ButtonPrintPreview.Image = CType(resources.GetObject("ButtonPrintPreview.Image"), System.Drawing.Image)
        ButtonPrintPreview.ImageTransparentColor = System.Drawing.Color.Red
        ButtonPrintPreview.Name = "ButtonPrintPreview"
        ButtonPrintPreview.Size = New System.Drawing.Size(36, 36)
        ButtonPrintPreview.Tag = "11211/amosoutputwindow.htm/printpreview.htm/"
        ButtonPrintPreview.Text = "ToolStripButton1"
        ' 
        ' ButtonPrint
        ' 
        ButtonPrint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ButtonPrint.Image = CType(resources.GetObject("ButtonPrint.Image"), System.Drawing.Image)
        ButtonPrint.ImageTransparentColor = System.Drawing.Color.Red
        ButtonPrint.Name = "ButtonPrint"
        ButtonPrint.Size = New System.Drawing.Size(36, 36)
        ButtonPrint.Tag = "11212/amosoutputwindow.htm/print9.htm/"
        ButtonPrint.Text = "ToolStripButton1"
        ' 
        ' ButtonPageSetup
        ' 
        ButtonPageSetup.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ButtonPageSetup.Image = CType(resources.GetObject("ButtonPageSetup.Image"), System.Drawing.Image)
        ButtonPageSetup.ImageTransparentColor = System.Drawing.Color.Red
        ButtonPageSetup.Name = "ButtonPageSetup"
        ButtonPageSetup.Size = New System.Drawing.Size(36, 36)
        ButtonPageSetup.Tag = "11214/amosoutputwindow.htm/pagesetup.htm/"
        ButtonPageSetup.Text = "ToolStripButton1"
        ' 
        ' ButtonOpen
        ' 
        ButtonOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ButtonOpen.Image = CType(resources.GetObject("ButtonOpen.Image"), System.Drawing.Image)
        ButtonOpen.ImageTransparentColor = System.Drawing.Color.Red
        ButtonOpen.Name = "ButtonOpen"
        ButtonOpen.Size = New System.Drawing.Size(36, 36)
        ButtonOpen.Tag = "11215/amosoutputwindow.htm/open2.htm/"
        ButtonOpen.Text = "ToolStripButton1"
        ' 
        ' ToolStripSeparator1
        ' 
        ToolStripSeparator1.Name = "ToolStripSeparator1"
        ToolStripSeparator1.Size = New System.Drawing.Size(6, 39)
        ' 
        ' ButtonCopy
        ' 
        ButtonCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ButtonCopy.Image = CType(resources.GetObject("ButtonCopy.Image"), System.Drawing.Image)
        ButtonCopy.ImageTransparentColor = System.Drawing.Color.Red
        ButtonCopy.Name = "ButtonCopy"
        ButtonCopy.Size = New System.Drawing.Size(36, 36)
        ButtonCopy.Tag = "11217/amosoutputwindow.htm/copytoclipboard.htm/"
        ButtonCopy.Text = "ToolStripButton1"
        ' 
        ' ButtonOptions
        ' 
        ButtonOptions.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ButtonOptions.Image = CType(resources.GetObject("ButtonOptions.Image"), System.Drawing.Image)
        ButtonOptions.ImageTransparentColor = System.Drawing.Color.Red
        ButtonOptions.Name = "ButtonOptions"
        ButtonOptions.Size = New System.Drawing.Size(36, 36)
        ButtonOptions.Tag = "11218/amosoutputwindow.htm/options1.htm/"
        ButtonOptions.Text = "ToolStripButton1"
        ' 
        ' ToolStripSeparator2
        ' 
        ToolStripSeparator2.Name = "ToolStripSeparator2"
        ToolStripSeparator2.Size = New System.Drawing.Size(6, 39)
        ' 
        ' ComboBoxDecimals
        ' 
        ComboBoxDecimals.Name = "ComboBoxDecimals"
        ComboBoxDecimals.Size = New System.Drawing.Size(75, 39)
        ComboBoxDecimals.Tag = "11219/amosoutputwindow.htm/decimals.htm/"
        ' 
        ' ComboBoxSpacing
        ' 
        ComboBoxSpacing.Name = "ComboBoxSpacing"
        ComboBoxSpacing.Size = New System.Drawing.Size(75, 39)
        ComboBoxSpacing.Tag = "11220/amosoutputwindow.htm/columnspacing.htm/"
        ' 
        ' ComboBoxColumns
        ' 
        ComboBoxColumns.Name = "ComboBoxColumns"
        ComboBoxColumns.Size = New System.Drawing.Size(75, 39)
        ComboBoxColumns.Tag = "11231/amosoutputwindow.htm/maximumnumberoftablecolumns.htm/"
        ' 
        ' ToolStripSeparator3
        ' 
        ToolStripSeparator3.Name = "ToolStripSeparator3"
        ToolStripSeparator3.Size = New System.Drawing.Size(6, 39)
        ' 
        ' ButtonTableRules
        ' 
        ButtonTableRules.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ButtonTableRules.Image = CType(resources.GetObject("ButtonTableRules.Image"), System.Drawing.Image)
        ButtonTableRules.ImageTransparentColor = System.Drawing.Color.Red
        ButtonTableRules.Name = "ButtonTableRules"
        ButtonTableRules.Size = New System.Drawing.Size(36, 36)
        ButtonTableRules.Tag = "11221/amosoutputwindow.htm/tablerules.htm/"
        ButtonTableRules.Text = "ToolStripButton1"
        ' 
        ' ButtonTableBorder
        ' 
        ButtonTableBorder.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ButtonTableBorder.Image = CType(resources.GetObject("ButtonTableBorder.Image"), System.Drawing.Image)
        ButtonTableBorder.ImageTransparentColor = System.Drawing.Color.Red
        ButtonTableBorder.Name = "ButtonTableBorder"
        ButtonTableBorder.Size = New System.Drawing.Size(36, 36)
        ButtonTableBorder.Tag = "11222/amosoutputwindow.htm/tableborder.htm/"
        ButtonTableBorder.Text = "ToolStripButton1"
        ' 
        ' ButtonTableColor
        ' 
        ButtonTableColor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ButtonTableColor.Image = CType(resources.GetObject("ButtonTableColor.Image"), System.Drawing.Image)
        ButtonTableColor.ImageTransparentColor = System.Drawing.Color.Red
        ButtonTableColor.Name = "ButtonTableColor"
        ButtonTableColor.Size = New System.Drawing.Size(36, 36)
        ButtonTableColor.Tag = "11223/amosoutputwindow.htm/tablecolor.htm/"
        ButtonTableColor.Text = "ToolStripButton1"
        ' 
        ' ButtonTableHeadingColor
        ' 
        ButtonTableHeadingColor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ButtonTableHeadingColor.Image = CType(resources.GetObject("ButtonTableHeadingColor.Image"), System.Drawing.Image)
        ButtonTableHeadingColor.ImageTransparentColor = System.Drawing.Color.Red
        ButtonTableHeadingColor.Name = "ButtonTableHeadingColor"
        ButtonTableHeadingColor.Size = New System.Drawing.Size(36, 36)
        ButtonTableHeadingColor.Tag = "11224/amosoutputwindow.htm/tableheadingcolor.htm/"
        ButtonTableHeadingColor.Text = "ToolStripButton1"
        ' 
        ' ToolStripSeparator4
        ' 
        ToolStripSeparator4.Name = "ToolStripSeparator4"
        ToolStripSeparator4.Size = New System.Drawing.Size(6, 39)
        ' 
        ' ButtonHelpAbout
        ' 
        ButtonHelpAbout.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ButtonHelpAbout.Image = CType(resources.GetObject("ButtonHelpAbout.Image"), System.Drawing.Image)
        ButtonHelpAbout.ImageTransparentColor = System.Drawing.Color.Red
        ButtonHelpAbout.Name = "ButtonHelpAbout"
        ButtonHelpAbout.Size = New System.Drawing.Size(36, 36)
        ButtonHelpAbout.Tag = "11225/amosoutputwindow.htm/aboutthisapplication.htm/"
        ButtonHelpAbout.Text = "ToolStripButton1"
        ' 
        ' ButtonHelpContents
        ' 
        ButtonHelpContents.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ButtonHelpContents.Image = CType(resources.GetObject("ButtonHelpContents.Image"), System.Drawing.Image)
        ButtonHelpContents.ImageTransparentColor = System.Drawing.Color.Red
        ButtonHelpContents.Name = "ButtonHelpContents"
        ButtonHelpContents.Size = New System.Drawing.Size(36, 36)
        ButtonHelpContents.Tag = "11226/amosoutputwindow.htm/helpcontents4.htm/"
        ButtonHelpContents.Text = "ToolStripButton1"
        ' 
        ' ButtonOpenInWord
        ' 
        ButtonOpenInWord.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ButtonOpenInWord.Image = CType(resources.GetObject("ButtonOpenInWord.Image"), System.Drawing.Image)
        ButtonOpenInWord.ImageTransparentColor = System.Drawing.Color.Magenta
        ButtonOpenInWord.Name = "ButtonOpenInWord"
        ButtonOpenInWord.Size = New System.Drawing.Size(36, 36)
        ButtonOpenInWord.Text = "ToolStripButton1"
        ' 
        ' ButtonOpenInExcel
        ' 
        ButtonOpenInExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ButtonOpenInExcel.Image = CType(resources.GetObject("ButtonOpenInExcel.Image"), System.Drawing.Image)
        ButtonOpenInExcel.ImageTransparentColor = System.Drawing.Color.Magenta
        ButtonOpenInExcel.Name = "ButtonOpenInExcel"
        ButtonOpenInExcel.Size = New System.Drawing.Size(36, 36)
        ButtonOpenInExcel.Text = "ToolStripButton1"
        ' 
        ' ButtonOpenInBrowser
        ' 
        ButtonOpenInBrowser.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ButtonOpenInBrowser.Image = CType(resources.GetObject("ButtonOpenInBrowser.Image"), System.Drawing.Image)
        ButtonOpenInBrowser.ImageTransparentColor = System.Drawing.Color.Magenta
        ButtonOpenInBrowser.Name = "ButtonOpenInBrowser"
        ButtonOpenInBrowser.Size = New System.Drawing.Size(36, 36)
        ButtonOpenInBrowser.Text = "ToolStripButton1"
        ' 
        ' ToolStripSeparator5
        ' 
        ToolStripSeparator5.Name = "ToolStripSeparator5"
        ToolStripSeparator5.Size = New System.Drawing.Size(6, 39)
        ' 
        ' formclass_frmMain
        ' 
        AutoScaleDimensions = New System.Drawing.SizeF(6F, 14F)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        BackColor = System.Drawing.SystemColors.Control
        ClientSize = New System.Drawing.Size(1384, 977)
        Controls.Add(ToolStripContainer1)
        Cursor = System.Windows.Forms.Cursors.Default
        Font = New System.Drawing.Font("Arial", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CByte(0))
        Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        KeyPreview = True
        Location = New System.Drawing.Point(4, 19)
        Name = "formclass_frmMain"
        RightToLeft = System.Windows.Forms.RightToLeft.No
        StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Tag = "/11200//"
        Text = "Zenrara Output"
        SplitContainer1.Panel1.ResumeLayout(False)
        SplitContainer1.Panel2.ResumeLayout(False)
        CType(SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        SplitContainer1.ResumeLayout(False)
        SplitContainer2.Panel1.ResumeLayout(False)
        SplitContainer2.Panel2.ResumeLayout(False)
        CType(SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        SplitContainer2.ResumeLayout(False)
        Panel1.ResumeLayout(False)
        SplitContainer3.Panel1.ResumeLayout(False)
        SplitContainer3.Panel2.ResumeLayout(False)
        CType(SplitContainer3, System.ComponentModel.ISupportInitialize).EndInit()
        SplitContainer3.ResumeLayout(False)
        Panel2.ResumeLayout(False)
        SplitContainer4.Panel1.ResumeLayout(False)
        SplitContainer4.Panel2.ResumeLayout(False)
        CType(SplitContainer4, System.ComponentModel.ISupportInitialize).EndInit()
        SplitContainer4.ResumeLayout(False)
        Panel3.ResumeLayout(False)
        Panel4.ResumeLayout(False)
        Panel5.ResumeLayout(False)
        ToolStripContainer1.ContentPanel.ResumeLayout(False)
        ToolStripContainer1.TopToolStripPanel.ResumeLayout(False)
        ToolStripContainer1.TopToolStripPanel.PerformLayout()
        ToolStripContainer1.ResumeLayout(False)
        ToolStripContainer1.PerformLayout()
        ToolStrip1.ResumeLayout(False)
        ToolStrip1.PerformLayout()
        ResumeLayout(False)
    End Sub
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents SplitContainer2 As SplitContainer
    Friend WithEvents SplitContainer3 As SplitContainer
    Friend WithEvents SplitContainer4 As SplitContainer
    Public WithEvents TreeModels As TreeView
End Class
End Namespace
