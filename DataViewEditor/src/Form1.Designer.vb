Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents menuFileOpen As System.Windows.Forms.MenuItem
    Friend WithEvents menuFileSave As System.Windows.Forms.MenuItem
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents menuOrdinal As System.Windows.Forms.MenuItem
    Friend WithEvents menuOrderedCategorical As System.Windows.Forms.MenuItem
    Friend WithEvents menuGenericVariable As System.Windows.Forms.MenuItem
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents menuNewVariable As System.Windows.Forms.MenuItem
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents gridTranslation As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ImageListRawData As System.Windows.Forms.ImageList
    Friend WithEvents menuView As System.Windows.Forms.MenuItem
    Friend WithEvents menuViewData As System.Windows.Forms.MenuItem
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LabelDetails As System.Windows.Forms.Label
    Friend WithEvents ComboScaleFam As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonRenameVariable As System.Windows.Forms.Button
    Friend WithEvents ButtonDetails As System.Windows.Forms.Button
    Friend WithEvents ButtonDeleteVariable As System.Windows.Forms.Button
    Friend WithEvents ButtonViewData As System.Windows.Forms.Button
    Friend WithEvents ButtonCreateVariable As System.Windows.Forms.Button
    Friend WithEvents PanelOriginalVariables As System.Windows.Forms.Panel
    Friend WithEvents PanelNewVariables As System.Windows.Forms.Panel
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents UltraTree1 As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents PanelLabel1 As System.Windows.Forms.Panel
    Friend WithEvents PanelLabel2 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.menuFileOpen = New System.Windows.Forms.MenuItem
        Me.menuFileSave = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.menuOrdinal = New System.Windows.Forms.MenuItem
        Me.menuOrderedCategorical = New System.Windows.Forms.MenuItem
        Me.menuGenericVariable = New System.Windows.Forms.MenuItem
        Me.menuNewVariable = New System.Windows.Forms.MenuItem
        Me.menuView = New System.Windows.Forms.MenuItem
        Me.menuViewData = New System.Windows.Forms.MenuItem
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.components = New System.ComponentModel.Container
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.gridTranslation = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ImageListRawData = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.PanelLabel2 = New System.Windows.Forms.Panel
        Me.Label2 = New System.Windows.Forms.Label
        Me.PanelLabel1 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.PanelNewVariables = New System.Windows.Forms.Panel
        Me.UltraTree1 = New Infragistics.Win.UltraWinTree.UltraTree
        Me.PanelOriginalVariables = New System.Windows.Forms.Panel
        Me.ListView1 = New System.Windows.Forms.ListView
        Me.Label4 = New System.Windows.Forms.Label
        Me.LabelDetails = New System.Windows.Forms.Label
        Me.ComboScaleFam = New System.Windows.Forms.ComboBox
        Me.ButtonRenameVariable = New System.Windows.Forms.Button
        Me.ButtonDetails = New System.Windows.Forms.Button
        Me.ButtonDeleteVariable = New System.Windows.Forms.Button
        Me.ButtonViewData = New System.Windows.Forms.Button
        Me.ButtonCreateVariable = New System.Windows.Forms.Button
        CType(Me.gridTranslation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.PanelLabel2.SuspendLayout()
        Me.PanelLabel1.SuspendLayout()
        Me.PanelNewVariables.SuspendLayout()
        CType(Me.UltraTree1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelOriginalVariables.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem2, Me.menuView})
        '
        'MenuItem1
        '
        Me.MenuItem1.Enabled = False
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuFileOpen, Me.menuFileSave})
        Me.MenuItem1.Text = "&File"
        Me.MenuItem1.Visible = False
        '
        'menuFileOpen
        '
        Me.menuFileOpen.Index = 0
        Me.menuFileOpen.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me.menuFileOpen.Text = "&Open..."
        '
        'menuFileSave
        '
        Me.menuFileSave.Index = 1
        Me.menuFileSave.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.menuFileSave.Text = "&Save"
        '
        'MenuItem2
        '
        Me.MenuItem2.Enabled = False
        Me.MenuItem2.Index = 1
        Me.MenuItem2.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuOrdinal, Me.menuOrderedCategorical, Me.menuGenericVariable, Me.menuNewVariable})
        Me.MenuItem2.Text = "&Edit"
        Me.MenuItem2.Visible = False
        '
        'menuOrdinal
        '
        Me.menuOrdinal.Index = 0
        Me.menuOrdinal.Text = "&Ordinal Group"
        '
        'menuOrderedCategorical
        '
        Me.menuOrderedCategorical.Index = 1
        Me.menuOrderedCategorical.Text = "Ordered &Categorical Group"
        '
        'menuGenericVariable
        '
        Me.menuGenericVariable.Index = 2
        Me.menuGenericVariable.Text = "Generic &Variable Group"
        '
        'menuNewVariable
        '
        Me.menuNewVariable.Index = 3
        Me.menuNewVariable.Text = "&New Variable"
        '
        'menuView
        '
        Me.menuView.Enabled = False
        Me.menuView.Index = 2
        Me.menuView.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuViewData})
        Me.menuView.Text = "&View"
        Me.menuView.Visible = False
        '
        'menuViewData
        '
        Me.menuViewData.Index = 0
        Me.menuViewData.Text = "&Data"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "")
        Me.ImageList1.Images.SetKeyName(1, "")
        Me.ImageList1.Images.SetKeyName(2, "")
        Me.ImageList1.Images.SetKeyName(3, "")
        Me.ImageList1.Images.SetKeyName(4, "")
        '
        'gridTranslation
        '
        Me.gridTranslation.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridTranslation.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.gridTranslation.ColumnInfo = "10,1,0,0,0,85,Columns:"
        Me.gridTranslation.Location = New System.Drawing.Point(7, 326)
        Me.gridTranslation.Name = "gridTranslation"
        Me.gridTranslation.Rows.DefaultSize = 19
        Me.gridTranslation.Size = New System.Drawing.Size(603, 188)
        Me.gridTranslation.TabIndex = 4
        '
        'ImageListRawData
        '
        Me.ImageListRawData.ImageStream = CType(resources.GetObject("ImageListRawData.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListRawData.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageListRawData.Images.SetKeyName(0, "")
        Me.ImageListRawData.Images.SetKeyName(1, "")
        Me.ImageListRawData.Images.SetKeyName(2, "")
        Me.ImageListRawData.Images.SetKeyName(3, "")
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.Panel1.Controls.Add(Me.PanelLabel2)
        Me.Panel1.Controls.Add(Me.PanelLabel1)
        Me.Panel1.Controls.Add(Me.PanelNewVariables)
        Me.Panel1.Controls.Add(Me.PanelOriginalVariables)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.LabelDetails)
        Me.Panel1.Controls.Add(Me.ComboScaleFam)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(530, 326)
        Me.Panel1.TabIndex = 19
        '
        'PanelLabel2
        '
        Me.PanelLabel2.Controls.Add(Me.Label2)
        Me.PanelLabel2.Location = New System.Drawing.Point(213, 14)
        Me.PanelLabel2.Name = "PanelLabel2"
        Me.PanelLabel2.Size = New System.Drawing.Size(174, 28)
        Me.PanelLabel2.TabIndex = 34
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label2.Location = New System.Drawing.Point(-5, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(183, 28)
        Me.Label2.TabIndex = 23
        Me.Label2.Tag = "/0/12074/"
        Me.Label2.Text = "&New and recoded variables"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelLabel1
        '
        Me.PanelLabel1.Controls.Add(Me.Label1)
        Me.PanelLabel1.Location = New System.Drawing.Point(7, 14)
        Me.PanelLabel1.Name = "PanelLabel1"
        Me.PanelLabel1.Size = New System.Drawing.Size(166, 35)
        Me.PanelLabel1.TabIndex = 33
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(20, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(127, 21)
        Me.Label1.TabIndex = 25
        Me.Label1.Tag = "/0/12073/"
        Me.Label1.Text = "&Original variables"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelNewVariables
        '
        Me.PanelNewVariables.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelNewVariables.Controls.Add(Me.UltraTree1)
        Me.PanelNewVariables.Location = New System.Drawing.Point(200, 55)
        Me.PanelNewVariables.Name = "PanelNewVariables"
        Me.PanelNewVariables.Size = New System.Drawing.Size(187, 153)
        Me.PanelNewVariables.TabIndex = 32
        '
        'UltraTree1
        '
        Me.UltraTree1.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.UltraTree1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraTree1.Location = New System.Drawing.Point(0, 0)
        Me.UltraTree1.Name = "UltraTree1"
        Me.UltraTree1.Size = New System.Drawing.Size(183, 149)
        Me.UltraTree1.TabIndex = 21
        Me.UltraTree1.Tag = "see-Label2"
        '
        'PanelOriginalVariables
        '
        Me.PanelOriginalVariables.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelOriginalVariables.Controls.Add(Me.ListView1)
        Me.PanelOriginalVariables.Location = New System.Drawing.Point(7, 62)
        Me.PanelOriginalVariables.Name = "PanelOriginalVariables"
        Me.PanelOriginalVariables.Size = New System.Drawing.Size(166, 139)
        Me.PanelOriginalVariables.TabIndex = 31
        '
        'ListView1
        '
        Me.ListView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListView1.Location = New System.Drawing.Point(0, 0)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(162, 135)
        Me.ListView1.TabIndex = 20
        Me.ListView1.Tag = "see-Label1"
        Me.ListView1.UseCompatibleStateImageBehavior = False
        '
        'Label4
        '
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.Location = New System.Drawing.Point(7, 243)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(516, 20)
        Me.Label4.TabIndex = 30
        Me.Label4.Tag = "/0/12080/"
        Me.Label4.Text = "&Recoding rule"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelDetails
        '
        Me.LabelDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelDetails.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelDetails.Location = New System.Drawing.Point(7, 291)
        Me.LabelDetails.Name = "LabelDetails"
        Me.LabelDetails.Size = New System.Drawing.Size(516, 28)
        Me.LabelDetails.TabIndex = 28
        Me.LabelDetails.Text = "LabelDetails"
        Me.LabelDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ComboScaleFam
        '
        Me.ComboScaleFam.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboScaleFam.Location = New System.Drawing.Point(7, 263)
        Me.ComboScaleFam.Name = "ComboScaleFam"
        Me.ComboScaleFam.Size = New System.Drawing.Size(516, 21)
        Me.ComboScaleFam.TabIndex = 25
        '
        'ButtonRenameVariable
        '
        Me.ButtonRenameVariable.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonRenameVariable.Location = New System.Drawing.Point(536, 191)
        Me.ButtonRenameVariable.Name = "ButtonRenameVariable"
        Me.ButtonRenameVariable.Size = New System.Drawing.Size(74, 41)
        Me.ButtonRenameVariable.TabIndex = 34
        Me.ButtonRenameVariable.Tag = "/0/12078/"
        Me.ButtonRenameVariable.Text = "Rena&me Variable"
        '
        'ButtonDetails
        '
        Me.ButtonDetails.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDetails.Location = New System.Drawing.Point(536, 263)
        Me.ButtonDetails.Name = "ButtonDetails"
        Me.ButtonDetails.Size = New System.Drawing.Size(74, 28)
        Me.ButtonDetails.TabIndex = 33
        Me.ButtonDetails.Tag = "/0/12079/"
        Me.ButtonDetails.Text = "De&tails"
        '
        'ButtonDeleteVariable
        '
        Me.ButtonDeleteVariable.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDeleteVariable.Location = New System.Drawing.Point(536, 137)
        Me.ButtonDeleteVariable.Name = "ButtonDeleteVariable"
        Me.ButtonDeleteVariable.Size = New System.Drawing.Size(74, 42)
        Me.ButtonDeleteVariable.TabIndex = 32
        Me.ButtonDeleteVariable.Tag = "/0/12077/"
        Me.ButtonDeleteVariable.Text = "&Delete Variable"
        '
        'ButtonViewData
        '
        Me.ButtonViewData.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonViewData.Location = New System.Drawing.Point(536, 29)
        Me.ButtonViewData.Name = "ButtonViewData"
        Me.ButtonViewData.Size = New System.Drawing.Size(74, 42)
        Me.ButtonViewData.TabIndex = 31
        Me.ButtonViewData.Tag = "/0/12075/"
        Me.ButtonViewData.Text = "&View Data"
        '
        'ButtonCreateVariable
        '
        Me.ButtonCreateVariable.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCreateVariable.Location = New System.Drawing.Point(536, 83)
        Me.ButtonCreateVariable.Name = "ButtonCreateVariable"
        Me.ButtonCreateVariable.Size = New System.Drawing.Size(74, 42)
        Me.ButtonCreateVariable.TabIndex = 30
        Me.ButtonCreateVariable.Tag = "/0/12076/"
        Me.ButtonCreateVariable.Text = "&Create Variable"
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(616, 518)
        Me.Controls.Add(Me.ButtonRenameVariable)
        Me.Controls.Add(Me.ButtonDetails)
        Me.Controls.Add(Me.ButtonDeleteVariable)
        Me.Controls.Add(Me.ButtonViewData)
        Me.Controls.Add(Me.ButtonCreateVariable)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.gridTranslation)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Menu = Me.MainMenu1
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Data Recode"
        CType(Me.gridTranslation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.PanelLabel2.ResumeLayout(False)
        Me.PanelLabel1.ResumeLayout(False)
        Me.PanelNewVariables.ResumeLayout(False)
        CType(Me.UltraTree1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelOriginalVariables.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
