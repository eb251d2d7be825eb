<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ShowData
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents panelRaw As System.Windows.Forms.Panel
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents panelTransformed As System.Windows.Forms.Panel
    Friend WithEvents gridRaw As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents gridTransformed As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents LabelRaw As System.Windows.Forms.Label
    Friend WithEvents LabelTransformed As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ShowData))
        Me.panelRaw = New System.Windows.Forms.Panel()
        Me.gridRaw = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.LabelRaw = New System.Windows.Forms.Label()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.panelTransformed = New System.Windows.Forms.Panel()
        Me.gridTransformed = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.LabelTransformed = New System.Windows.Forms.Label()
        Me.panelRaw.SuspendLayout()
        CType(Me.gridRaw, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelTransformed.SuspendLayout()
        CType(Me.gridTransformed, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panelRaw
        '
        Me.panelRaw.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.panelRaw.Controls.Add(Me.gridRaw)
        Me.panelRaw.Controls.Add(Me.LabelRaw)
        Me.panelRaw.Dock = System.Windows.Forms.DockStyle.Left
        Me.panelRaw.Location = New System.Drawing.Point(0, 0)
        Me.panelRaw.Name = "panelRaw"
        Me.panelRaw.Size = New System.Drawing.Size(200, 360)
        Me.panelRaw.TabIndex = 0
        '
        'gridRaw
        '
        Me.gridRaw.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridRaw.ColumnInfo = "10,1,0,0,0,85,Columns:"
        Me.gridRaw.Location = New System.Drawing.Point(13, 35)
        Me.gridRaw.Name = "gridRaw"
        Me.gridRaw.Rows.DefaultSize = 19
        Me.gridRaw.Size = New System.Drawing.Size(174, 312)
        Me.gridRaw.TabIndex = 1
        Me.gridRaw.Tag = "see-LabelRaw"
        '
        'LabelRaw
        '
        Me.LabelRaw.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelRaw.BackColor = System.Drawing.SystemColors.Control
        Me.LabelRaw.Location = New System.Drawing.Point(0, 0)
        Me.LabelRaw.Name = "LabelRaw"
        Me.LabelRaw.Size = New System.Drawing.Size(167, 23)
        Me.LabelRaw.TabIndex = 0
        Me.LabelRaw.Tag = "/0/12073/"
        Me.LabelRaw.Text = "&Original variables"
        '
        'Splitter1
        '
        Me.Splitter1.Location = New System.Drawing.Point(200, 0)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(8, 360)
        Me.Splitter1.TabIndex = 1
        Me.Splitter1.TabStop = False
        '
        'panelTransformed
        '
        Me.panelTransformed.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.panelTransformed.Controls.Add(Me.gridTransformed)
        Me.panelTransformed.Controls.Add(Me.LabelTransformed)
        Me.panelTransformed.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelTransformed.Location = New System.Drawing.Point(208, 0)
        Me.panelTransformed.Name = "panelTransformed"
        Me.panelTransformed.Size = New System.Drawing.Size(280, 360)
        Me.panelTransformed.TabIndex = 2
        '
        'gridTransformed
        '
        Me.gridTransformed.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridTransformed.ColumnInfo = "10,1,0,0,0,85,Columns:"
        Me.gridTransformed.Location = New System.Drawing.Point(13, 35)
        Me.gridTransformed.Name = "gridTransformed"
        Me.gridTransformed.Rows.DefaultSize = 19
        Me.gridTransformed.Size = New System.Drawing.Size(248, 305)
        Me.gridTransformed.TabIndex = 1
        Me.gridTransformed.Tag = "see-LabelTransformed"
        '
        'LabelTransformed
        '
        Me.LabelTransformed.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelTransformed.BackColor = System.Drawing.SystemColors.Control
        Me.LabelTransformed.Location = New System.Drawing.Point(0, 0)
        Me.LabelTransformed.Name = "LabelTransformed"
        Me.LabelTransformed.Size = New System.Drawing.Size(261, 23)
        Me.LabelTransformed.TabIndex = 0
        Me.LabelTransformed.Tag = "/0/12074/"
        Me.LabelTransformed.Text = "&New and recoded variables"
        '
        'ShowData
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(488, 360)
        Me.Controls.Add(Me.panelTransformed)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.panelRaw)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "ShowData"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Data"
        Me.panelRaw.ResumeLayout(False)
        CType(Me.gridRaw, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelTransformed.ResumeLayout(False)
        CType(Me.gridTransformed, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
