Partial Public Class FrmDetailsCensored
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
	Friend WithEvents TextCensoredAbove As System.Windows.Forms.TextBox
	Friend WithEvents TextCensoredBelow As System.Windows.Forms.TextBox
	Friend WithEvents ButtonOK As System.Windows.Forms.Button
	Friend WithEvents ButtonCancel As System.Windows.Forms.Button
	Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents Label2 As System.Windows.Forms.Label
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.TextCensoredAbove = New System.Windows.Forms.TextBox()
		Me.TextCensoredBelow = New System.Windows.Forms.TextBox()
		Me.ButtonOK = New System.Windows.Forms.Button()
		Me.ButtonCancel = New System.Windows.Forms.Button()
		Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.SuspendLayout()
		'
		'TextCensoredAbove
		'
		Me.TextCensoredAbove.Location = New System.Drawing.Point(176, 32)
		Me.TextCensoredAbove.Name = "TextCensoredAbove"
		Me.TextCensoredAbove.TabIndex = 2
		Me.TextCensoredAbove.Tag = "see-frmDetailsCensored"
		Me.TextCensoredAbove.Text = "TextBox1"
		'
		'TextCensoredBelow
		'
		Me.TextCensoredBelow.Location = New System.Drawing.Point(176, 80)
		Me.TextCensoredBelow.Name = "TextCensoredBelow"
		Me.TextCensoredBelow.TabIndex = 3
		Me.TextCensoredBelow.Tag = "see-frmDetailsCensored"
		Me.TextCensoredBelow.Text = "TextBox2"
		'
		'ButtonOK
		'
		Me.ButtonOK.Location = New System.Drawing.Point(46, 144)
		Me.ButtonOK.Name = "ButtonOK"
		Me.ButtonOK.Size = New System.Drawing.Size(88, 32)
		Me.ButtonOK.TabIndex = 4
		Me.ButtonOK.Tag = "/0/3107/"
		Me.ButtonOK.Text = "OK"
		'
		'ButtonCancel
		'
		Me.ButtonCancel.Location = New System.Drawing.Point(158, 144)
		Me.ButtonCancel.Name = "ButtonCancel"
		Me.ButtonCancel.Size = New System.Drawing.Size(88, 32)
		Me.ButtonCancel.TabIndex = 5
		Me.ButtonCancel.Tag = "/0/3108/"
		Me.ButtonCancel.Text = "Cancel"
		'
		'ErrorProvider1
		'
		Me.ErrorProvider1.ContainerControl = Me
		'
		'Label1
		'
		Me.Label1.Location = New System.Drawing.Point(24, 32)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(152, 23)
		Me.Label1.TabIndex = 6
		Me.Label1.Tag = "see-frmDetailsCensored"
		Me.Label1.Text = "Censored &above . . ."
		'
		'Label2
		'
		Me.Label2.Location = New System.Drawing.Point(24, 80)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(152, 23)
		Me.Label2.TabIndex = 7
		Me.Label2.Tag = "see-frmDetailsCensored"
		Me.Label2.Text = "Censored &below . . ."
		'
		'frmDetailsCensored
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
		Me.ClientSize = New System.Drawing.Size(292, 218)
		Me.ControlBox = False
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.ButtonCancel)
		Me.Controls.Add(Me.ButtonOK)
		Me.Controls.Add(Me.TextCensoredBelow)
		Me.Controls.Add(Me.TextCensoredAbove)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.HelpButton = True
		Me.KeyPreview = True
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmDetailsCensored"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "frmDetailsCensored"
		Me.ResumeLayout(False)

	End Sub

End Class
