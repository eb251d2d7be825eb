Partial Public Class FrmDetailsExperimental
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	Friend WithEvents Grid1 As C1.Win.C1FlexGrid.C1FlexGrid
	Friend WithEvents ButtonOK As System.Windows.Forms.Button
	Friend WithEvents ButtonCancel As System.Windows.Forms.Button
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.Grid1 = New C1.Win.C1FlexGrid.C1FlexGrid()
		Me.ButtonOK = New System.Windows.Forms.Button()
		Me.ButtonCancel = New System.Windows.Forms.Button()
		CType(Me.Grid1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'Grid1
		'
		Me.Grid1.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right)
		Me.Grid1.ColumnInfo = "10,1,0,0,0,95,Columns:"
		Me.Grid1.Location = New System.Drawing.Point(7, 7)
		Me.Grid1.Name = "Grid1"
		Me.Grid1.Rows.DefaultSize = 19
		Me.Grid1.Size = New System.Drawing.Size(282, 215)
		Me.Grid1.TabIndex = 0
		'
		'ButtonOK
		'
		Me.ButtonOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom
		Me.ButtonOK.Location = New System.Drawing.Point(65, 229)
		Me.ButtonOK.Name = "ButtonOK"
		Me.ButtonOK.Size = New System.Drawing.Size(62, 20)
		Me.ButtonOK.TabIndex = 1
		Me.ButtonOK.Tag = "/0/3462/"
		Me.ButtonOK.Text = "&OK"
		'
		'ButtonCancel
		'
		Me.ButtonCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
		Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.ButtonCancel.Location = New System.Drawing.Point(178, 229)
		Me.ButtonCancel.Name = "ButtonCancel"
		Me.ButtonCancel.Size = New System.Drawing.Size(63, 20)
		Me.ButtonCancel.TabIndex = 2
		Me.ButtonCancel.Tag = "/0/3108/"
		Me.ButtonCancel.Text = "Cancel"
		'
		'frmDetailsExperimental
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(292, 260)
		Me.ControlBox = False
		Me.Controls.Add(Me.ButtonCancel)
		Me.Controls.Add(Me.ButtonOK)
		Me.Controls.Add(Me.Grid1)
		Me.HelpButton = True
		Me.Name = "frmDetailsExperimental"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "frmDetailsExperimental"
		CType(Me.Grid1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub

End Class
