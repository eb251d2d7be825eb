' Lets the user choose between a logarithmic and a positive-power formula family using two radio
' buttons. SetFormulaFamily checks the button that matches a given family, and GetFormulaFamily
' reads the choice back. Enter and Escape map to OK and Cancel, which set DialogResult and hide
' the form.
Imports ClassLibrary1

Partial Public Class FrmDetailsNumericContinuous

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

    Private Const HelpPrefix As String = "dataview-numericcontinuous-"
    Private Sub FrmDetailsNumericContinuous_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = Xr("12053_Numeric Transformation")
        LocalizeControls(Me)

        HelpHelper.AddHelpRequestedHandlers(Me, AddressOf HandleHelpRequested)
    End Sub

    ''' <summary>
    ''' Any other family value leaves the radio buttons as they are.
    ''' </summary>
    Public Sub SetFormulaFamily(ByVal formulaType As CDataView.EnumFormulaFamily)
        Select Case formulaType

            Case CDataView.EnumFormulaFamily.eLogarithmic
                RadioTransformLog.Checked = True
            Case CDataView.EnumFormulaFamily.ePositivePower
                RadioTransformPower.Checked = True
        End Select
    End Sub

    Public Function GetFormulaFamily() As CDataView.EnumFormulaFamily
        If RadioTransformLog.Checked Then Return CDataView.EnumFormulaFamily.eLogarithmic
        If RadioTransformPower.Checked Then Return CDataView.EnumFormulaFamily.ePositivePower
        ' Reached when neither button is checked, so the result falls back to logarithmic.
        Return CDataView.EnumFormulaFamily.eLogarithmic ' default
    End Function

    Private Sub FrmDetailsNumericContinuous_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Select Case e.KeyChar
            Case Microsoft.VisualBasic.ChrW(Keys.Enter) ' Return
                ' No validation here, so Enter always accepts.
                DoButtonOkClick()
                e.Handled = True
            Case Microsoft.VisualBasic.ChrW(Keys.Escape)
                DoButtonCancelClick()
                e.Handled = True
        End Select
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        DoButtonOkClick()
    End Sub
    Private Sub DoButtonOkClick()
        ' Hide keeps the form alive after ShowDialog returns, so GetFormulaFamily can still read
        ' the buttons.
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

    Private Sub FrmDetailsNumericContinuous_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        ' HelpPrefix selects this dialog's help topics for both key and help-request routing.
        HelpHelper.KeyUpHelpGEHandler(Me, HelpPrefix, e)
    End Sub
    Private Sub HandleHelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs)
        HelpHelper.HandleHelpRequestedGEHandler(HelpPrefix, sender, hlpevent)
    End Sub

End Class
