<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmDetailsOrderedCategorical
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents Grid1 As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ButtonUp As System.Windows.Forms.Button
    Friend WithEvents ButtonDown As System.Windows.Forms.Button
    Friend WithEvents ButtonAddBoundary As System.Windows.Forms.Button
    Friend WithEvents ButtonRemoveBoundary As System.Windows.Forms.Button
    Friend WithEvents GridUnordered As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents LabelUnordered As System.Windows.Forms.Label
    Friend WithEvents LabelOrdered As System.Windows.Forms.Label
    Friend WithEvents CheckFrequencies As System.Windows.Forms.CheckBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ButtonOK = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.Grid1 = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ButtonUp = New System.Windows.Forms.Button
        Me.ButtonDown = New System.Windows.Forms.Button
        Me.ButtonAddBoundary = New System.Windows.Forms.Button
        Me.ButtonRemoveBoundary = New System.Windows.Forms.Button
        Me.GridUnordered = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.LabelUnordered = New System.Windows.Forms.Label
        Me.LabelOrdered = New System.Windows.Forms.Label
        Me.CheckFrequencies = New System.Windows.Forms.CheckBox
        CType(Me.Grid1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridUnordered, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.Location = New System.Drawing.Point(257, 208)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(114, 20)
        Me.ButtonOK.TabIndex = 0
        Me.ButtonOK.Tag = "/0/3462/"
        Me.ButtonOK.Text = "&OK"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.Location = New System.Drawing.Point(257, 236)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(114, 20)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Tag = "/0/3108/"
        Me.ButtonCancel.Text = "Cancel"
        '
        'Grid1
        '
        Me.Grid1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Grid1.ColumnInfo = "10,1,0,0,0,95,Columns:"
        Me.Grid1.Location = New System.Drawing.Point(13, 132)
        Me.Grid1.Name = "Grid1"
        Me.Grid1.Rows.DefaultSize = 19
        Me.Grid1.Size = New System.Drawing.Size(231, 213)
        Me.Grid1.TabIndex = 2
        Me.Grid1.Tag = "see-frmDetailsOrderedCategorical"
        '
        'ButtonUp
        '
        Me.ButtonUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonUp.Location = New System.Drawing.Point(257, 28)
        Me.ButtonUp.Name = "ButtonUp"
        Me.ButtonUp.Size = New System.Drawing.Size(114, 20)
        Me.ButtonUp.TabIndex = 3
        Me.ButtonUp.Tag = "/0/12087/"
        Me.ButtonUp.Text = "&Up"
        '
        'ButtonDown
        '
        Me.ButtonDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDown.Location = New System.Drawing.Point(257, 55)
        Me.ButtonDown.Name = "ButtonDown"
        Me.ButtonDown.Size = New System.Drawing.Size(114, 20)
        Me.ButtonDown.TabIndex = 4
        Me.ButtonDown.Tag = "/0/12088/"
        Me.ButtonDown.Text = "&Down"
        '
        'ButtonAddBoundary
        '
        Me.ButtonAddBoundary.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonAddBoundary.Location = New System.Drawing.Point(257, 132)
        Me.ButtonAddBoundary.Name = "ButtonAddBoundary"
        Me.ButtonAddBoundary.Size = New System.Drawing.Size(114, 20)
        Me.ButtonAddBoundary.TabIndex = 5
        Me.ButtonAddBoundary.Tag = "/0/12089/"
        Me.ButtonAddBoundary.Text = "&New Boundary"
        '
        'ButtonRemoveBoundary
        '
        Me.ButtonRemoveBoundary.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonRemoveBoundary.Location = New System.Drawing.Point(257, 159)
        Me.ButtonRemoveBoundary.Name = "ButtonRemoveBoundary"
        Me.ButtonRemoveBoundary.Size = New System.Drawing.Size(114, 20)
        Me.ButtonRemoveBoundary.TabIndex = 6
        Me.ButtonRemoveBoundary.Tag = "/0/12090/"
        Me.ButtonRemoveBoundary.Text = "&Remove Boundary"
        '
        'GridUnordered
        '
        Me.GridUnordered.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridUnordered.ColumnInfo = "10,1,0,0,0,95,Columns:"
        Me.GridUnordered.Location = New System.Drawing.Point(13, 28)
        Me.GridUnordered.Name = "GridUnordered"
        Me.GridUnordered.Rows.DefaultSize = 19
        Me.GridUnordered.Size = New System.Drawing.Size(231, 76)
        Me.GridUnordered.TabIndex = 8
        Me.GridUnordered.Tag = "see-frmDetailsOrderedCategorical"
        '
        'LabelUnordered
        '
        Me.LabelUnordered.Location = New System.Drawing.Point(13, 7)
        Me.LabelUnordered.Name = "LabelUnordered"
        Me.LabelUnordered.Size = New System.Drawing.Size(307, 20)
        Me.LabelUnordered.TabIndex = 9
        Me.LabelUnordered.Tag = "/0/12083/"
        Me.LabelUnordered.Text = "Unordered categories"
        '
        'LabelOrdered
        '
        Me.LabelOrdered.Location = New System.Drawing.Point(13, 111)
        Me.LabelOrdered.Name = "LabelOrdered"
        Me.LabelOrdered.Size = New System.Drawing.Size(307, 20)
        Me.LabelOrdered.TabIndex = 10
        Me.LabelOrdered.Tag = "/0/12086/"
        Me.LabelOrdered.Text = "Ordered categories"
        '
        'CheckFrequencies
        '
        Me.CheckFrequencies.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckFrequencies.Location = New System.Drawing.Point(257, 270)
        Me.CheckFrequencies.Name = "CheckFrequencies"
        Me.CheckFrequencies.Size = New System.Drawing.Size(114, 28)
        Me.CheckFrequencies.TabIndex = 11
        Me.CheckFrequencies.Tag = "/0/12091/"
        Me.CheckFrequencies.Text = "&Frequencies"
        '
        'frmDetailsOrderedCategorical
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(384, 352)
        Me.ControlBox = False
        Me.Controls.Add(Me.CheckFrequencies)
        Me.Controls.Add(Me.LabelOrdered)
        Me.Controls.Add(Me.LabelUnordered)
        Me.Controls.Add(Me.GridUnordered)
        Me.Controls.Add(Me.Grid1)
        Me.Controls.Add(Me.ButtonRemoveBoundary)
        Me.Controls.Add(Me.ButtonAddBoundary)
        Me.Controls.Add(Me.ButtonDown)
        Me.Controls.Add(Me.ButtonUp)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOK)
        Me.KeyPreview = True
        Me.Name = "frmDetailsOrderedCategorical"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmDetailsOrderedCategorical"
        CType(Me.Grid1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridUnordered, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
