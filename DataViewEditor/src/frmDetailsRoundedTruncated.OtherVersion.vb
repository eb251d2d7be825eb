Imports ClassLibrary1

''' <summary>
''' Dialog which is shown to the user when the user selects the Details... command for a recode 
''' family in which the variable is either rounded or truncated.
''' </summary>
''' <remarks></remarks>
Public Class frmDetailsRoundedTruncated


    Public tbdText1 As CTextBoxDecimal
    Dim theDefault As Decimal

    ''' <summary>
    ''' Specifies that this form is for a rounded variable.
    ''' </summary>
    Public Sub SetRounded(ByVal xDefault As Decimal)
        ' Selects which help topics HandleHelpRequested and the F-key handler open.
        HelpPrefix = "dataview-rounded-"
        Me.Text = rr.xr("12064_Rounding Details") ' "Rounding Details"
        Label1.Text = rr.xr("12065_Measured values (in the raw data file) are rounded to the nearest multiple of...") ' "Measured values (in the raw data file) are rounded to the nearest multiple of..."
        ' Load reads this value, so SetRounded or SetTruncated must be called before the form is
        ' shown.
        theDefault = xDefault
    End Sub

    ''' <summary>
    ''' Specifies that this form is for a truncated variable.
    ''' </summary>
    Public Sub SetTruncated(ByVal xDefault As Decimal)
        HelpPrefix = "dataview-truncated-"
        Me.Text = rr.xr("12066_Truncation Details") ' "Truncation Details"
        Label1.Text = rr.xr("12067_Measured values (in the raw data file) are truncated to the nearest multiple of...") ' "Measured values (in the raw data file) are truncated to the nearest multiple of..."
        theDefault = xDefault
    End Sub

    Private Sub frmDetailsRoundedTruncated_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        ' Zero and negative units are rejected because the lower bound is 0.0001. The validator
        ' must exist before the text is set below, because that assignment raises TextChanged.
        tbdText1 = New CTextBoxDecimal(TextBox1, 0.0001D, Decimal.MaxValue, theDefault)
        CTextBoxDecimal.SetErrorProvider(ErrorProvider1)

        ' Setting the text raises TextChanged, which validates the default and enables or disables
        ' OK on first display.
        TextBox1.Text = theDefault.ToString

        rr.LocalizeControls(Me)
        HelpHelper.AddHelpRequestedHandlers(Me, AddressOf HandleHelpRequested)
 
    End Sub

    Private Sub TextBox1_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBox1.TextChanged
        ' Skips TextChanged events raised before Load creates the validator, such as the
        ' designer's initial text.
        If tbdText1 Is Nothing Then Exit Sub
        tbdText1.TestValidDecimalBounded()
        ' OK stays enabled only while the error provider shows no error for the box.
        ButtonOK.Enabled = String.IsNullOrEmpty(ErrorProvider1.GetError(TextBox1))
    End Sub

    Private Sub ButtonCancel_Click(sender As System.Object, e As System.EventArgs) Handles ButtonCancel.Click
        DoButtonCancelClick()
    End Sub

    Private Sub DoButtonCancelClick()
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub ButtonOK_Click(sender As System.Object, e As System.EventArgs) Handles ButtonOK.Click
        DoButtonOkClick()
    End Sub

    Private Sub DoButtonOkClick()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        ' Hide rather than Close leaves the form undisposed, so the caller can still read
        ' tbdText1.
        Me.Hide()
    End Sub

    Private Sub frmDetailsRoundedTruncated_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Select Case e.KeyChar
            Case ChrW(13)
                If ButtonOK.Enabled Then DoButtonOkClick()
                ' Marking the key as handled stops Enter or Escape from also reaching the focused
                ' control.
                e.Handled = True
            Case ChrW(27)
                DoButtonCancelClick()
                e.Handled = True
        End Select
    End Sub

    Private Sub frmDetailsRoundedTruncated_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        HelpHelper.KeyUpHelpGEHandler(Me, HelpPrefix, e)
    End Sub

    Private HelpPrefix As String ' = dataview-rounded- or dataview-truncated-

    Private Sub HandleHelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs)
 
        HelpHelper.HandleHelpRequestedGEHandler(HelpPrefix, sender, hlpevent)
    End Sub
End Class
