' Lets the user edit a variable group's lower and upper censoring boundaries in two text boxes.
' Initialize copies the boundaries into the boxes, and GetResults copies the boxes back and marks
' the group as the censored translation family. Double.MinValue and Double.MaxValue stand for "no
' boundary" and appear as blank text. Each text change runs a decimal check through a
' CTextBoxDecimal wrapper that reports to ErrorProvider1. OK is enabled only while neither box has
' an error, and OK and Cancel set DialogResult and hide the form.
Imports ClassLibrary1

Partial Public Class FrmDetailsCensored

	''' <summary>
	''' The CTextBoxDecimal wrappers are built only after InitializeComponent, so TextChanged events
	''' raised while the designer sets up the boxes find Nothing and exit early.
	''' </summary>
	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
		DoFurtherInitialization()
	End Sub

	Public Sub Initialize(ByVal variableGroup As CDataView.CVariableGroup)
		' Double.MinValue marks an open lower end and is shown as an empty box rather than as a
		' huge negative number.
		If variableGroup.censoredLowerBoundary = Double.MinValue Then
			TextCensoredBelow.Text = ""
		Else
			TextCensoredBelow.Text = variableGroup.censoredLowerBoundary.ToString()
		End If
		If variableGroup.censoredUpperBoundary = Double.MaxValue Then
			TextCensoredAbove.Text = ""
		Else
			TextCensoredAbove.Text = variableGroup.censoredUpperBoundary.ToString()
		End If

		' Setting Text above raises TextChanged, which validates each box. This call still
		' refreshes the button when neither text actually changed, since no event fires then.
		EnableDisableOkButton()
	End Sub


    Private Const HelpPrefix As String = "dataview-censored-"
	''' <summary>
	''' Remains Nothing until DoFurtherInitialization runs, and the TextChanged handlers test for
	''' that.
	''' </summary>
	Public tbdTextCensoredBelow As CTextBoxDecimal
    Public tbdTextCensoredAbove As CTextBoxDecimal

	Private Sub DoFurtherInitialization()
		' Any decimal value is accepted. Allowing blank lets an empty box mean an open boundary,
		' matching the sentinel mapping in Initialize and GetResults.
		tbdTextCensoredAbove = New CTextBoxDecimal(Me.TextCensoredAbove, -Decimal.MaxValue, Decimal.MaxValue, Decimal.Zero)
		tbdTextCensoredAbove.SetAllowBlank(True)
		tbdTextCensoredBelow = New CTextBoxDecimal(Me.TextCensoredBelow, -Decimal.MaxValue, Decimal.MaxValue, Decimal.Zero)
		tbdTextCensoredBelow.SetAllowBlank(True)
		' Called on the class, not on an instance, so both wrappers report into ErrorProvider1,
		' which EnableDisableOkButton reads.
		CTextBoxDecimal.SetErrorProvider(ErrorProvider1)
	End Sub

	Private Sub FrmDetailsCensored_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = Xr("12048_Censored")
        LocalizeControls(Me)

		HelpHelper.AddHelpRequestedHandlers(Me, AddressOf HandleHelpRequested)
	End Sub

    Public Sub GetResults(ByVal variableGroup As CDataView.CVariableGroup)
		variableGroup.translationFamily = CDataView.EnumTranslationFamily.eCensored

		' Blank maps back to the sentinel, so a boundary left empty round-trips through Initialize
		' as empty again.
		If String.IsNullOrEmpty(TextCensoredBelow.Text) Then
			variableGroup.censoredLowerBoundary = Double.MinValue
		Else
			' Double.Parse throws on text it cannot read. The decimal check only gates OK, not
			' this call. For example, "2.5" gives 2.5.
			variableGroup.censoredLowerBoundary = Double.Parse(TextCensoredBelow.Text)
		End If

		If String.IsNullOrEmpty(TextCensoredAbove.Text) Then
			variableGroup.censoredUpperBoundary = Double.MaxValue
		Else
			variableGroup.censoredUpperBoundary = Double.Parse(TextCensoredAbove.Text)
		End If
	End Sub
	Private Sub FrmDetailsCensored_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
		Select Case e.KeyChar
            Case Microsoft.VisualBasic.ChrW(Keys.Enter) ' Return 
				' Enter is ignored while a box has an error, whereas Escape always cancels.
				' Handled stops the key from being processed further.
				If ButtonOK.Enabled Then DoButtonOkClick()
				e.Handled = True
            Case Microsoft.VisualBasic.ChrW(Keys.Escape)
				DoButtonCancelClick()
				e.Handled = True
		End Select
	End Sub

   ' Handle all validation/completeness checking for both Censored text box boundaries
	Private Sub TextCensoredAbove_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextCensoredAbove.TextChanged
		If tbdTextCensoredAbove Is Nothing Then Exit Sub ' currently initializing

		' Records or clears this box's error in the error provider, which the next call reads.
		Call tbdTextCensoredAbove.TestValidDecimalBounded()
		EnableDisableOkButton()
	End Sub

	Private Sub TextCensoredBelow_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextCensoredBelow.TextChanged
		If tbdTextCensoredBelow Is Nothing Then Exit Sub ' currently initializing
		Call tbdTextCensoredBelow.TestValidDecimalBounded
		EnableDisableOkButton()
	End Sub

	Private Sub EnableDisableOkButton()
		' An empty error string means the box passed validation.
		Dim boolTestValueAbove As Boolean = String.IsNullOrEmpty(ErrorProvider1.GetError(TextCensoredAbove))
		Dim boolTestValueBelow As Boolean = String.IsNullOrEmpty(ErrorProvider1.GetError(TextCensoredBelow))
		Me.ButtonOK.Enabled = boolTestValueAbove And boolTestValueBelow
	End Sub

	Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
		DoButtonOkClick()
	End Sub
	Private Sub DoButtonOkClick()
		' Setting DialogResult ends a modal ShowDialog. Hide keeps the instance alive so
		' GetResults can still read the text boxes.
		DialogResult = System.Windows.Forms.DialogResult.OK
		Hide()
	End Sub

	Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
		DoButtonCancelClick()
	End Sub
	Private Sub DoButtonCancelClick()
		DialogResult = System.Windows.Forms.DialogResult.Cancel
		Hide()
	End Sub

	Private Sub FrmDetailsCensored_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
		' HelpPrefix selects this dialog's help topics for both key and help-request routing.
		HelpHelper.KeyUpHelpGEHandler(Me, HelpPrefix, e)
    End Sub
	Private Sub HandleHelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs)
        HelpHelper.HandleHelpRequestedGEHandler(HelpPrefix, sender, hlpevent)
	End Sub
End Class
