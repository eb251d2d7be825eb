' Dialog that asks for one positive decimal unit for rounding or truncation. SetRounded or
' SetTruncated must be called before the form loads, because Load builds the validator from the
' stored default and help uses the stored prefix. Each text edit is re-validated, and OK is
' enabled only while no error is shown. OK, Cancel, Enter and Escape set DialogResult and hide the
' form.
Imports ClassLibrary1

Public Class FrmDetailsRoundedTruncated
    ''' <summary>
    ''' Nothing until Load runs, which is why TextChanged exits early before then.
    ''' </summary>
    Public tbdText1 As ClassLibrary1.CTextBoxDecimal

    Private theDefault As Decimal
    Private HelpPrefix As String

    Public Sub SetRounded(ByVal xDefault As Decimal)
        HelpPrefix = "dataview-rounded-"
        Me.Text = Rr.Xr("12064_Rounding Details")
        Label1.Text = Rr.Xr("12065_Measured values (in the raw data file) are rounded to the nearest multiple of...")
        theDefault = xDefault
    End Sub

    Public Sub SetTruncated(ByVal xDefault As Decimal)
        HelpPrefix = "dataview-truncated-"
        Me.Text = Rr.Xr("12066_Truncation Details")
        Label1.Text = Rr.Xr("12067_Measured values (in the raw data file) are truncated to the nearest multiple of...")
        theDefault = xDefault
    End Sub

    Private Sub FrmDetailsRoundedTruncated_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' The validator receives a lower bound of 0.0001, no practical upper bound, and the
        ' caller's default.
        tbdText1 = New ClassLibrary1.CTextBoxDecimal(TextBox1, Decimal.One / 10000D, Decimal.MaxValue, theDefault)
        ' Called through the class name, so the error provider is assigned at class level rather
        ' than on tbdText1.
        CTextBoxDecimal.SetErrorProvider(ErrorProvider1)
        ' Set after tbdText1 exists, so the resulting TextChanged validates the default and sets
        ' OK's enabled state.
        TextBox1.Text = theDefault.ToString()
        Rr.LocalizeControls(Me)
        ClassLibrary1.HelpHelper.AddHelpRequestedHandlers(Me, AddressOf HandleHelpRequested)
    End Sub

    Private Sub TextBox1_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TextBox1.TextChanged
        If tbdText1 Is Nothing Then Exit Sub
        tbdText1.TestValidDecimalBounded()
        ' An empty error string on TextBox1 is the only condition for enabling OK.
        ButtonOK.Enabled = String.IsNullOrEmpty(ErrorProvider1.GetError(TextBox1))
    End Sub

    Private Sub ButtonCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ButtonCancel.Click
        DoButtonCancelClick()
    End Sub
    Private Sub DoButtonCancelClick()
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub ButtonOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ButtonOK.Click
        DoButtonOkClick()
    End Sub
    Private Sub DoButtonOkClick()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub FrmDetailsRoundedTruncated_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Keys.Return and Keys.Escape have the same codes as the Enter and Esc characters, so they
        ' can be compared with KeyChar.
        Dim KeyAscii As Integer = AscW(eventArgs.KeyChar)
        Select Case KeyAscii
            Case System.Windows.Forms.Keys.Return
                ' Enter is consumed even when OK is disabled, so an invalid value cannot be
                ' accepted from the keyboard.
                If ButtonOK.Enabled Then DoButtonOkClick()
                eventArgs.Handled = True
            Case System.Windows.Forms.Keys.Escape
                DoButtonCancelClick()
                eventArgs.Handled = True
        End Select
    End Sub
    Private Sub FrmDetailsRoundedTruncated_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        ClassLibrary1.HelpHelper.KeyUpHelpGEHandler(Me, HelpPrefix, eventArgs)
    End Sub

    Private Sub HandleHelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs)
        HelpHelper.HandleHelpRequestedGEHandler(HelpPrefix, sender, hlpevent)
    End Sub
End Class
