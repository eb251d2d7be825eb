Partial Public Class FrmDetailsNumericContinuous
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
	Friend WithEvents RadioTransformLog As System.Windows.Forms.RadioButton
	Friend WithEvents RadioTransformPower As System.Windows.Forms.RadioButton
	Friend WithEvents ButtonCancel As System.Windows.Forms.Button
	Friend WithEvents ButtonOK As System.Windows.Forms.Button
    	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.RadioTransformLog = New System.Windows.Forms.RadioButton
        Me.RadioTransformPower = New System.Windows.Forms.RadioButton
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.ButtonOK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'RadioTransformLog
        '
        Me.RadioTransformLog.Location = New System.Drawing.Point(64, 47)
        Me.RadioTransformLog.Name = "RadioTransformLog"
        Me.RadioTransformLog.Size = New System.Drawing.Size(184, 24)
        Me.RadioTransformLog.TabIndex = 1
        Me.RadioTransformLog.Tag = "/0/12081/"
        Me.RadioTransformLog.Text = "&Logarithmic"
        '
        'RadioTransformPower
        '
        Me.RadioTransformPower.Location = New System.Drawing.Point(64, 79)
        Me.RadioTransformPower.Name = "RadioTransformPower"
        Me.RadioTransformPower.Size = New System.Drawing.Size(184, 24)
        Me.RadioTransformPower.TabIndex = 2
        Me.RadioTransformPower.Tag = "/0/12082/"
        Me.RadioTransformPower.Text = "&Square root"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(156, 135)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(88, 32)
        Me.ButtonCancel.TabIndex = 5
        Me.ButtonCancel.Tag = "/0/3108/"
        Me.ButtonCancel.Text = "Cancel"
        '
        'ButtonOK
        '
        Me.ButtonOK.Location = New System.Drawing.Point(44, 135)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(88, 32)
        Me.ButtonOK.TabIndex = 4
        Me.ButtonOK.Tag = "/0/3107/"
        Me.ButtonOK.Text = "OK"
        '
        'frmDetailsNumericContinuous
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(288, 216)
        Me.ControlBox = False
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.RadioTransformPower)
        Me.Controls.Add(Me.RadioTransformLog)
        Me.HelpButton = True
        Me.KeyPreview = True
        Me.Name = "frmDetailsNumericContinuous"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmDetailsNumericContinuous"
        Me.ResumeLayout(False)

    End Sub

End Class
