Namespace CyveTia
Partial Class FrmScript
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim SyntaxDocument1 As ActiproSoftware.SyntaxEditor.Document = New ActiproSoftware.SyntaxEditor.Document()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmScript))
        Me.lvwErrors = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Syntax1 = New ActiproSoftware.SyntaxEditor.SyntaxEditor()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.FontDialog1 = New System.Windows.Forms.FontDialog()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPageSyntaxErrors = New System.Windows.Forms.TabPage()
        Me.TabPageDebugOutput = New System.Windows.Forms.TabPage()
        Me.TextBoxDebugOutput = New System.Windows.Forms.TextBox()
        Me.TabPageLogging = New System.Windows.Forms.TabPage()
        Me.TextBoxLogging = New System.Windows.Forms.TextBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemNewVBPlugin = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemNewVBProgram = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemNewSimpleUserDefinedEstimand = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemNewUserDefinedEstimandCS = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemNewBayesEstimandCS = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemNewBayesEstimandVB = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemNewUserDefinedEstimandVB = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemNewCSPlugin = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemNewCSProgram = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemFileOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemFileSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemFileSaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemFilePrintPreview = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemFilePrint = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemRunCompile = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemUseThisPlugin = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemFileExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemEditCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.FormatToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemFont = New System.Windows.Forms.ToolStripMenuItem()
        Me.RunToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemRunAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemRunSelection = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemCheckSyntax = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemHelpContents = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemHelpAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripPanel1 = New System.Windows.Forms.ToolStripPanel()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButtonUseThisPlugin = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButtonFileOpen = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonFilePrintPreview = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonFilePrint = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonEditCopy = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButtonRunAll = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonRunSelection = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonCheckSyntax = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonHelpAbout = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonHelpContents = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripComboBoxLanguage = New System.Windows.Forms.ToolStripComboBox()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem_Edit = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_SelectEstimand = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_DoNotUse = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_DisplayFullPath = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusLabelEstimandToEstimate = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.ComboParameterNames = New System.Windows.Forms.ComboBox()
        Me.ComboVariableNames = New System.Windows.Forms.ComboBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.TabControl1.SuspendLayout()
        Me.TabPageSyntaxErrors.SuspendLayout()
        Me.TabPageDebugOutput.SuspendLayout()
        Me.TabPageLogging.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.ToolStripPanel1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvwErrors
        '
        Me.lvwErrors.Alignment = System.Windows.Forms.ListViewAlignment.Default
        Me.lvwErrors.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.lvwErrors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvwErrors.FullRowSelect = True
        Me.lvwErrors.GridLines = True
        Me.lvwErrors.Location = New System.Drawing.Point(0, 0)
        Me.lvwErrors.MultiSelect = False
        Me.lvwErrors.Name = "lvwErrors"
        Me.lvwErrors.Size = New System.Drawing.Size(643, 124)
        Me.lvwErrors.TabIndex = 1
        Me.lvwErrors.Tag = "LOCALIZE"
        Me.lvwErrors.UseCompatibleStateImageBehavior = False
        Me.lvwErrors.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Description"
        Me.ColumnHeader1.Width = 456
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Line"
        '
        'Syntax1
        '
        Me.Syntax1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Syntax1.Document = SyntaxDocument1
        Me.Syntax1.Font = New System.Drawing.Font("Courier New", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Syntax1.Location = New System.Drawing.Point(0, 146)
        Me.Syntax1.Name = "Syntax1"
        Me.Syntax1.Size = New System.Drawing.Size(651, 20)
        Me.Syntax1.TabIndex = 0
        Me.Syntax1.Tag = "LOCALIZE"
        '
        'FontDialog1
        '
        Me.FontDialog1.Color = System.Drawing.SystemColors.ControlText
        '
        'TabControl1
        '
        Me.TabControl1.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.TabControl1.Controls.Add(Me.TabPageSyntaxErrors)
        Me.TabControl1.Controls.Add(Me.TabPageDebugOutput)
        Me.TabControl1.Controls.Add(Me.TabPageLogging)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(651, 157)
        Me.TabControl1.TabIndex = 6
        '
        'TabPageSyntaxErrors
        '
        Me.TabPageSyntaxErrors.Controls.Add(Me.lvwErrors)
        Me.TabPageSyntaxErrors.Location = New System.Drawing.Point(4, 4)
        Me.TabPageSyntaxErrors.Name = "TabPageSyntaxErrors"
        Me.TabPageSyntaxErrors.Size = New System.Drawing.Size(643, 124)
        Me.TabPageSyntaxErrors.TabIndex = 0
        Me.TabPageSyntaxErrors.Text = "Syntax Errors"
        '
        'TabPageDebugOutput
        '
        Me.TabPageDebugOutput.Controls.Add(Me.TextBoxDebugOutput)
        Me.TabPageDebugOutput.Location = New System.Drawing.Point(4, 4)
        Me.TabPageDebugOutput.Name = "TabPageDebugOutput"
        Me.TabPageDebugOutput.Size = New System.Drawing.Size(1034, 196)
        Me.TabPageDebugOutput.TabIndex = 1
        Me.TabPageDebugOutput.Text = "Debug Output"
        '
        'TextBoxDebugOutput
        '
        Me.TextBoxDebugOutput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxDebugOutput.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxDebugOutput.Location = New System.Drawing.Point(0, 0)
        Me.TextBoxDebugOutput.Name = "TextBoxDebugOutput"
        Me.TextBoxDebugOutput.Size = New System.Drawing.Size(1034, 26)
        Me.TextBoxDebugOutput.TabIndex = 0
        Me.TextBoxDebugOutput.Tag = "LOCALIZE"
        Me.TextBoxDebugOutput.Text = "TextBoxDebugOutput"
        '
        'TabPageLogging
        '
        Me.TabPageLogging.Controls.Add(Me.TextBoxLogging)
        Me.TabPageLogging.Location = New System.Drawing.Point(4, 4)
        Me.TabPageLogging.Name = "TabPageLogging"
        Me.TabPageLogging.Size = New System.Drawing.Size(1034, 196)
        Me.TabPageLogging.TabIndex = 2
        Me.TabPageLogging.Text = "Logging"
        Me.TabPageLogging.UseVisualStyleBackColor = True
        '
        'TextBoxLogging
        '
        Me.TextBoxLogging.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxLogging.Location = New System.Drawing.Point(0, 0)
        Me.TextBoxLogging.Multiline = True
        Me.TextBoxLogging.Name = "TextBoxLogging"
        Me.TextBoxLogging.Size = New System.Drawing.Size(1034, 196)
        Me.TextBoxLogging.TabIndex = 0
        '
        'MenuStrip1
        '
        Me.MenuStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.MenuItemEdit, Me.FormatToolStripMenuItem, Me.RunToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(651, 33)
        Me.MenuStrip1.TabIndex = 9
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItemNewVBPlugin, Me.MenuItemNewVBProgram, Me.MenuItemNewSimpleUserDefinedEstimand, Me.MenuItemNewUserDefinedEstimandCS, Me.MenuItemNewBayesEstimandCS, Me.MenuItemNewBayesEstimandVB, Me.MenuItemNewUserDefinedEstimandVB, Me.MenuItemNewCSPlugin, Me.MenuItemNewCSProgram, Me.MenuItemFileOpen, Me.MenuItemFileSave, Me.MenuItemFileSaveAs, Me.MenuItemFilePrintPreview, Me.MenuItemFilePrint, Me.MenuItemRunCompile, Me.MenuItemUseThisPlugin, Me.MenuItemFileExit})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(97, 29)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'MenuItemNewVBPlugin
        '
        Me.MenuItemNewVBPlugin.Name = "MenuItemNewVBPlugin"
        Me.MenuItemNewVBPlugin.Size = New System.Drawing.Size(433, 30)
        Me.MenuItemNewVBPlugin.Text = "Write New VB Plugin"
        '
        'MenuItemNewVBProgram
        '
        Me.MenuItemNewVBProgram.Name = "MenuItemNewVBProgram"
        Me.MenuItemNewVBProgram.Size = New System.Drawing.Size(433, 30)
        Me.MenuItemNewVBProgram.Text = "Write New VB Program"
        '
        'MenuItemNewSimpleUserDefinedEstimand
        '
        Me.MenuItemNewSimpleUserDefinedEstimand.Name = "MenuItemNewSimpleUserDefinedEstimand"
        Me.MenuItemNewSimpleUserDefinedEstimand.Size = New System.Drawing.Size(433, 30)
        Me.MenuItemNewSimpleUserDefinedEstimand.Text = "Write New CS Simple User-defined Estimand"
        '
        'MenuItemNewUserDefinedEstimandCS
        '
        Me.MenuItemNewUserDefinedEstimandCS.Name = "MenuItemNewUserDefinedEstimandCS"
        Me.MenuItemNewUserDefinedEstimandCS.Size = New System.Drawing.Size(433, 30)
        Me.MenuItemNewUserDefinedEstimandCS.Text = "Write New CS User-Defined Estimand"
        '
        'MenuItemNewBayesEstimandCS
        '
        Me.MenuItemNewBayesEstimandCS.Name = "MenuItemNewBayesEstimandCS"
        Me.MenuItemNewBayesEstimandCS.Size = New System.Drawing.Size(433, 30)
        Me.MenuItemNewBayesEstimandCS.Text = "Write New CS Bayesian Estimand"
        '
        'MenuItemNewBayesEstimandVB
        '
        Me.MenuItemNewBayesEstimandVB.Name = "MenuItemNewBayesEstimandVB"
        Me.MenuItemNewBayesEstimandVB.Size = New System.Drawing.Size(433, 30)
        Me.MenuItemNewBayesEstimandVB.Text = "Write New VB Bayesian Estimand"
        '
        'MenuItemNewUserDefinedEstimandVB
        '
        Me.MenuItemNewUserDefinedEstimandVB.Name = "MenuItemNewUserDefinedEstimandVB"
        Me.MenuItemNewUserDefinedEstimandVB.Size = New System.Drawing.Size(433, 30)
        Me.MenuItemNewUserDefinedEstimandVB.Text = "Write New VB User-Defined Estimand"
        '
        'MenuItemNewCSPlugin
        '
        Me.MenuItemNewCSPlugin.Name = "MenuItemNewCSPlugin"
        Me.MenuItemNewCSPlugin.Size = New System.Drawing.Size(433, 30)
        Me.MenuItemNewCSPlugin.Text = "Write New CS Plugin"
        '
        'MenuItemNewCSProgram
        '
        Me.MenuItemNewCSProgram.Name = "MenuItemNewCSProgram"
        Me.MenuItemNewCSProgram.Size = New System.Drawing.Size(433, 30)
        Me.MenuItemNewCSProgram.Text = "Write New CS Program"
        '
        'MenuItemFileOpen
        '
        Me.MenuItemFileOpen.Name = "MenuItemFileOpen"
        Me.MenuItemFileOpen.ShortcutKeyDisplayString = "Ctrl+O"
        Me.MenuItemFileOpen.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.MenuItemFileOpen.Size = New System.Drawing.Size(433, 30)
        Me.MenuItemFileOpen.Text = "Open Plugin Script"
        '
        'MenuItemFileSave
        '
        Me.MenuItemFileSave.Name = "MenuItemFileSave"
        Me.MenuItemFileSave.ShortcutKeyDisplayString = "Ctrl+S"
        Me.MenuItemFileSave.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.MenuItemFileSave.Size = New System.Drawing.Size(433, 30)
        Me.MenuItemFileSave.Text = "Save"
        '
        'MenuItemFileSaveAs
        '
        Me.MenuItemFileSaveAs.Name = "MenuItemFileSaveAs"
        Me.MenuItemFileSaveAs.Size = New System.Drawing.Size(433, 30)
        Me.MenuItemFileSaveAs.Text = "Save as ..."
        '
        'MenuItemFilePrintPreview
        '
        Me.MenuItemFilePrintPreview.Name = "MenuItemFilePrintPreview"
        Me.MenuItemFilePrintPreview.Size = New System.Drawing.Size(433, 30)
        Me.MenuItemFilePrintPreview.Text = "Print the Program Text"
        '
        'MenuItemFilePrint
        '
        Me.MenuItemFilePrint.Name = "MenuItemFilePrint"
        Me.MenuItemFilePrint.ShortcutKeyDisplayString = "Ctrl+P"
        Me.MenuItemFilePrint.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.MenuItemFilePrint.Size = New System.Drawing.Size(433, 30)
        Me.MenuItemFilePrint.Text = "Print ..."
        '
        'MenuItemRunCompile
        '
        Me.MenuItemRunCompile.Name = "MenuItemRunCompile"
        Me.MenuItemRunCompile.Size = New System.Drawing.Size(433, 30)
        Me.MenuItemRunCompile.Text = "Force to compile script"
        '
        'MenuItemUseThisPlugin
        '
        Me.MenuItemUseThisPlugin.Name = "MenuItemUseThisPlugin"
        Me.MenuItemUseThisPlugin.Size = New System.Drawing.Size(433, 30)
        Me.MenuItemUseThisPlugin.Text = "Use this Plugin in Zenrara"
        '
        'MenuItemFileExit
        '
        Me.MenuItemFileExit.Name = "MenuItemFileExit"
        Me.MenuItemFileExit.Size = New System.Drawing.Size(433, 30)
        Me.MenuItemFileExit.Text = "Exit"
        '
        'MenuItemEdit
        '
        Me.MenuItemEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItemEditCopy})
        Me.MenuItemEdit.Name = "MenuItemEdit"
        Me.MenuItemEdit.Size = New System.Drawing.Size(101, 29)
        Me.MenuItemEdit.Text = "Copy"
        '
        'MenuItemEditCopy
        '
        Me.MenuItemEditCopy.Name = "MenuItemEditCopy"
        Me.MenuItemEditCopy.ShortcutKeyDisplayString = "Ctrl+C"
        Me.MenuItemEditCopy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.MenuItemEditCopy.Size = New System.Drawing.Size(248, 30)
        Me.MenuItemEditCopy.Text = "Copy"
        '
        'FormatToolStripMenuItem
        '
        Me.FormatToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItemFont})
        Me.FormatToolStripMenuItem.Name = "FormatToolStripMenuItem"
        Me.FormatToolStripMenuItem.Size = New System.Drawing.Size(128, 29)
        Me.FormatToolStripMenuItem.Text = "Format"
        '
        'MenuItemFont
        '
        Me.MenuItemFont.Name = "MenuItemFont"
        Me.MenuItemFont.Size = New System.Drawing.Size(192, 30)
        Me.MenuItemFont.Text = "Font ..."
        '
        'RunToolStripMenuItem
        '
        Me.RunToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItemRunAll, Me.MenuItemRunSelection, Me.MenuItemCheckSyntax})
        Me.RunToolStripMenuItem.Name = "RunToolStripMenuItem"
        Me.RunToolStripMenuItem.Size = New System.Drawing.Size(122, 29)
        Me.RunToolStripMenuItem.Text = "Run as plugin"
        '
        'MenuItemRunAll
        '
        Me.MenuItemRunAll.Name = "MenuItemRunAll"
        Me.MenuItemRunAll.ShortcutKeyDisplayString = "F5"
        Me.MenuItemRunAll.Size = New System.Drawing.Size(357, 30)
        Me.MenuItemRunAll.Text = "Run as plugin"
        '
        'MenuItemRunSelection
        '
        Me.MenuItemRunSelection.Name = "MenuItemRunSelection"
        Me.MenuItemRunSelection.ShortcutKeyDisplayString = "Ctrl+F5"
        Me.MenuItemRunSelection.Size = New System.Drawing.Size(357, 30)
        Me.MenuItemRunSelection.Text = "Run selection"
        '
        'MenuItemCheckSyntax
        '
        Me.MenuItemCheckSyntax.Name = "MenuItemCheckSyntax"
        Me.MenuItemCheckSyntax.ShortcutKeyDisplayString = "Ctrl+F6"
        Me.MenuItemCheckSyntax.Size = New System.Drawing.Size(357, 30)
        Me.MenuItemCheckSyntax.Text = "Syntax Check"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItemHelpContents, Me.MenuItemHelpAbout})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(108, 29)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'MenuItemHelpContents
        '
        Me.MenuItemHelpContents.Name = "MenuItemHelpContents"
        Me.MenuItemHelpContents.Size = New System.Drawing.Size(215, 30)
        Me.MenuItemHelpContents.Text = "Contents ..."
        '
        'MenuItemHelpAbout
        '
        Me.MenuItemHelpAbout.Name = "MenuItemHelpAbout"
        Me.MenuItemHelpAbout.Size = New System.Drawing.Size(215, 30)
        Me.MenuItemHelpAbout.Text = "About ..."
        '
        'ToolStripPanel1
        '
        Me.ToolStripPanel1.Controls.Add(Me.ToolStrip1)
        Me.ToolStripPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.ToolStripPanel1.Location = New System.Drawing.Point(0, 33)
        Me.ToolStripPanel1.Name = "ToolStripPanel1"
        Me.ToolStripPanel1.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.ToolStripPanel1.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.ToolStripPanel1.Size = New System.Drawing.Size(651, 33)
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButtonUseThisPlugin, Me.ToolStripSeparator1, Me.ToolStripButtonFileOpen, Me.ToolStripButtonFilePrintPreview, Me.ToolStripButtonFilePrint, Me.ToolStripButtonEditCopy, Me.ToolStripSeparator2, Me.ToolStripButtonRunAll, Me.ToolStripButtonRunSelection, Me.ToolStripButtonCheckSyntax, Me.ToolStripButtonHelpAbout, Me.ToolStripButtonHelpContents, Me.ToolStripComboBoxLanguage})
        Me.ToolStrip1.Location = New System.Drawing.Point(5, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(490, 33)
        Me.ToolStrip1.TabIndex = 0
        '
        'ToolStripButtonUseThisPlugin
        '
        Me.ToolStripButtonUseThisPlugin.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonUseThisPlugin.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonUseThisPlugin.Name = "ToolStripButtonUseThisPlugin"
        Me.ToolStripButtonUseThisPlugin.Size = New System.Drawing.Size(23, 30)
        Me.ToolStripButtonUseThisPlugin.Text = "Start Plugin"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 33)
        '
        'ToolStripButtonFileOpen
        '
        Me.ToolStripButtonFileOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonFileOpen.Image = CType(resources.GetObject("ToolStripButtonFileOpen.Image"), System.Drawing.Image)
        Me.ToolStripButtonFileOpen.ImageTransparentColor = System.Drawing.Color.Red
        Me.ToolStripButtonFileOpen.Name = "ToolStripButtonFileOpen"
        Me.ToolStripButtonFileOpen.Size = New System.Drawing.Size(28, 30)
        Me.ToolStripButtonFileOpen.Tag = "mnuFileOpen"
        Me.ToolStripButtonFileOpen.Text = "ToolStripButton3"
        '
        'ToolStripButtonFilePrintPreview
        '
        Me.ToolStripButtonFilePrintPreview.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonFilePrintPreview.Image = CType(resources.GetObject("ToolStripButtonFilePrintPreview.Image"), System.Drawing.Image)
        Me.ToolStripButtonFilePrintPreview.ImageTransparentColor = System.Drawing.Color.Red
        Me.ToolStripButtonFilePrintPreview.Name = "ToolStripButtonFilePrintPreview"
        Me.ToolStripButtonFilePrintPreview.Size = New System.Drawing.Size(28, 30)
        Me.ToolStripButtonFilePrintPreview.Tag = "mnuFilePrintPreview"
        Me.ToolStripButtonFilePrintPreview.Text = "ToolStripButton5"
        Me.ToolStripButtonFilePrintPreview.ToolTipText = "Print the Program Text"
        '
        'ToolStripButtonFilePrint
        '
        Me.ToolStripButtonFilePrint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonFilePrint.Image = CType(resources.GetObject("ToolStripButtonFilePrint.Image"), System.Drawing.Image)
        Me.ToolStripButtonFilePrint.ImageTransparentColor = System.Drawing.Color.Red
        Me.ToolStripButtonFilePrint.Name = "ToolStripButtonFilePrint"
        Me.ToolStripButtonFilePrint.Size = New System.Drawing.Size(28, 30)
        Me.ToolStripButtonFilePrint.Tag = "mnuFilePrint"
        Me.ToolStripButtonFilePrint.Text = "ToolStripButton6"
        '
        'ToolStripButtonEditCopy
        '
        Me.ToolStripButtonEditCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonEditCopy.Image = CType(resources.GetObject("ToolStripButtonEditCopy.Image"), System.Drawing.Image)
        Me.ToolStripButtonEditCopy.ImageTransparentColor = System.Drawing.Color.Red
        Me.ToolStripButtonEditCopy.Name = "ToolStripButtonEditCopy"
        Me.ToolStripButtonEditCopy.Size = New System.Drawing.Size(28, 30)
        Me.ToolStripButtonEditCopy.Tag = "mnuEditCopy"
        Me.ToolStripButtonEditCopy.Text = "ToolStripButton8"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 33)
        '
        'ToolStripButtonRunAll
        '
        Me.ToolStripButtonRunAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonRunAll.Image = CType(resources.GetObject("ToolStripButtonRunAll.Image"), System.Drawing.Image)
        Me.ToolStripButtonRunAll.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButtonRunAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonRunAll.Name = "ToolStripButtonRunAll"
        Me.ToolStripButtonRunAll.Size = New System.Drawing.Size(23, 30)
        Me.ToolStripButtonRunAll.Text = "Start Plugin"
        '
        'ToolStripButtonRunSelection
        '
        Me.ToolStripButtonRunSelection.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonRunSelection.Image = CType(resources.GetObject("ToolStripButtonRunSelection.Image"), System.Drawing.Image)
        Me.ToolStripButtonRunSelection.ImageTransparentColor = System.Drawing.Color.Red
        Me.ToolStripButtonRunSelection.Name = "ToolStripButtonRunSelection"
        Me.ToolStripButtonRunSelection.Size = New System.Drawing.Size(28, 30)
        Me.ToolStripButtonRunSelection.Text = "start selection"
        '
        'ToolStripButtonCheckSyntax
        '
        Me.ToolStripButtonCheckSyntax.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonCheckSyntax.Image = CType(resources.GetObject("ToolStripButtonCheckSyntax.Image"), System.Drawing.Image)
        Me.ToolStripButtonCheckSyntax.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonCheckSyntax.Name = "ToolStripButtonCheckSyntax"
        Me.ToolStripButtonCheckSyntax.Size = New System.Drawing.Size(28, 30)
        Me.ToolStripButtonCheckSyntax.Tag = "mnuCheckSyntax"
        Me.ToolStripButtonCheckSyntax.Text = "ToolStripButton11"
        '
        'ToolStripButtonHelpAbout
        '
        Me.ToolStripButtonHelpAbout.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonHelpAbout.Image = CType(resources.GetObject("ToolStripButtonHelpAbout.Image"), System.Drawing.Image)
        Me.ToolStripButtonHelpAbout.ImageTransparentColor = System.Drawing.Color.Red
        Me.ToolStripButtonHelpAbout.Name = "ToolStripButtonHelpAbout"
        Me.ToolStripButtonHelpAbout.Size = New System.Drawing.Size(28, 30)
        Me.ToolStripButtonHelpAbout.Tag = "mnuHelpAbout"
        Me.ToolStripButtonHelpAbout.Text = "ToolStripButton13"
        '
        'ToolStripButtonHelpContents
        '
        Me.ToolStripButtonHelpContents.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonHelpContents.Image = CType(resources.GetObject("ToolStripButtonHelpContents.Image"), System.Drawing.Image)
        Me.ToolStripButtonHelpContents.ImageTransparentColor = System.Drawing.Color.Red
        Me.ToolStripButtonHelpContents.Name = "ToolStripButtonHelpContents"
        Me.ToolStripButtonHelpContents.Size = New System.Drawing.Size(28, 30)
        Me.ToolStripButtonHelpContents.Tag = "mnuHelpContents"
        Me.ToolStripButtonHelpContents.Text = "ToolStripButton10"
        '
        'ToolStripComboBoxLanguage
        '
        Me.ToolStripComboBoxLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripComboBoxLanguage.Name = "ToolStripComboBoxLanguage"
        Me.ToolStripComboBoxLanguage.Size = New System.Drawing.Size(194, 33)
        '
        'StatusStrip1
        '
        Me.StatusStrip1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.StatusStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabelEstimandToEstimate})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 399)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(651, 30)
        Me.StatusStrip1.TabIndex = 13
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem_Edit, Me.ToolStripMenuItem_SelectEstimand, Me.ToolStripMenuItem_DoNotUse, Me.ToolStripMenuItem_DisplayFullPath})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(463, 124)
        '
        'ToolStripMenuItem_Edit
        '
        Me.ToolStripMenuItem_Edit.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ToolStripMenuItem_Edit.Name = "ToolStripMenuItem_Edit"
        Me.ToolStripMenuItem_Edit.Size = New System.Drawing.Size(462, 30)
        Me.ToolStripMenuItem_Edit.Text = "Edit"
        '
        'ToolStripMenuItem_SelectEstimand
        '
        Me.ToolStripMenuItem_SelectEstimand.Name = "ToolStripMenuItem_SelectEstimand"
        Me.ToolStripMenuItem_SelectEstimand.Size = New System.Drawing.Size(462, 30)
        Me.ToolStripMenuItem_SelectEstimand.Text = "Select Estimand"
        '
        'ToolStripMenuItem_DoNotUse
        '
        Me.ToolStripMenuItem_DoNotUse.Name = "ToolStripMenuItem_DoNotUse"
        Me.ToolStripMenuItem_DoNotUse.Size = New System.Drawing.Size(462, 30)
        Me.ToolStripMenuItem_DoNotUse.Text = "Do not use Estimand"
        '
        'ToolStripMenuItem_DisplayFullPath
        '
        Me.ToolStripMenuItem_DisplayFullPath.Name = "ToolStripMenuItem_DisplayFullPath"
        Me.ToolStripMenuItem_DisplayFullPath.Size = New System.Drawing.Size(462, 30)
        Me.ToolStripMenuItem_DisplayFullPath.Text = "Display full path"
        '
        'StatusLabelEstimandToEstimate
        '
        Me.StatusLabelEstimandToEstimate.Name = "StatusLabelEstimandToEstimate"
        Me.StatusLabelEstimandToEstimate.Size = New System.Drawing.Size(259, 25)
        Me.StatusLabelEstimandToEstimate.Text = "StatusLabelEstimandToEstimate"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Top
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.ComboParameterNames)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.ComboVariableNames)
        Me.SplitContainer1.Size = New System.Drawing.Size(651, 146)
        Me.SplitContainer1.SplitterDistance = 322
        Me.SplitContainer1.TabIndex = 15
        '
        'ComboParameterNames
        '
        Me.ComboParameterNames.Dock = System.Windows.Forms.DockStyle.Top
        Me.ComboParameterNames.FormattingEnabled = True
        Me.ComboParameterNames.Location = New System.Drawing.Point(0, 0)
        Me.ComboParameterNames.Name = "ComboParameterNames"
        Me.ComboParameterNames.Size = New System.Drawing.Size(322, 28)
        Me.ComboParameterNames.TabIndex = 0
        '
        'ComboVariableNames
        '
        Me.ComboVariableNames.Dock = System.Windows.Forms.DockStyle.Top
        Me.ComboVariableNames.FormattingEnabled = True
        Me.ComboVariableNames.Location = New System.Drawing.Point(0, 0)
        Me.ComboVariableNames.Name = "ComboVariableNames"
        Me.ComboVariableNames.Size = New System.Drawing.Size(325, 28)
        Me.ComboVariableNames.TabIndex = 0
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 66)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.Syntax1)
        Me.SplitContainer2.Panel1.Controls.Add(Me.SplitContainer1)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.TabControl1)
        Me.SplitContainer2.Size = New System.Drawing.Size(651, 333)
        Me.SplitContainer2.SplitterDistance = 166
        Me.SplitContainer2.SplitterWidth = 10
        Me.SplitContainer2.TabIndex = 17
        '
        'frmScript
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(8, 19)
        Me.ClientSize = New System.Drawing.Size(651, 429)
        Me.Controls.Add(Me.SplitContainer2)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.ToolStripPanel1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmScript"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Scripting"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPageSyntaxErrors.ResumeLayout(False)
        Me.TabPageDebugOutput.ResumeLayout(False)
        Me.TabPageDebugOutput.PerformLayout()
        Me.TabPageLogging.ResumeLayout(False)
        Me.TabPageLogging.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ToolStripPanel1.ResumeLayout(False)
        Me.ToolStripPanel1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
