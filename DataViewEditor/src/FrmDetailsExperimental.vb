' Edits a table of paired original and new boundary values in a C1FlexGrid. Row 0 is the header
' and columns 1 and 2 hold the pairs. Initialize fills one row per boundary. Adding rows is
' enabled, which leaves a trailing blank new row, so counts subtract two (header and new row). OK
' checks that every data row is complete and that the new values keep the same order as the
' originals. GetResults then sorts by the original column and copies the rows into newly allocated
' arrays.
Imports ClassLibrary1

Partial Public Class FrmDetailsExperimental

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

    Private Const ColumnOriginal As Integer = 1
    Private Const ColumnNew As Integer = 2

    Private Const HelpPrefix As String = "dataview-experimental-"
    Public Sub Initialize(ByVal variableGroup As CDataView.CVariableGroup)
        ' One header row plus one row per boundary. For example, 3 boundaries give 4 rows.
        Grid1.Rows.Count = variableGroup.experimentalNumberOfBoundaries + 1
        ' Column 0 is the row-header column, and the data sits in columns 1 and 2.
        Grid1.Cols.Count = 3
        Grid1(0, ColumnOriginal) = Xr("12049_Original")
        Grid1(0, ColumnNew) = Xr("12050_New")

        Dim ixBoundary As Integer
        ' Grid row ixBoundary + 1 holds boundary ixBoundary because row 0 is the header.
        For ixBoundary = 0 To variableGroup.experimentalNumberOfBoundaries - 1
            Grid1(ixBoundary + 1, ColumnOriginal) = variableGroup.experimentalOriginalBoundaries(ixBoundary)
            Grid1(ixBoundary + 1, ColumnNew) = variableGroup.experimentalNewBoundaries(ixBoundary)
        Next ixBoundary
    End Sub

    Public Sub GetResults(ByVal variableGroup As CDataView.CVariableGroup)
        ' Sorting by the original value makes both arrays come out in ascending original order.
        ' The OK check has already ensured the new values follow the same order.
        Grid1.Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, ColumnOriginal)
        ' Subtracts the header row and the add-new row. For example, 6 rows give 4 boundaries, and
        ' 2 rows give empty arrays.
        variableGroup.experimentalNumberOfBoundaries = Grid1.Rows.Count - 2
        Dim nBoundaries As Integer = variableGroup.experimentalNumberOfBoundaries
        variableGroup.experimentalOriginalBoundaries = New Double(nBoundaries - 1) {}
        variableGroup.experimentalNewBoundaries = New Double(nBoundaries - 1) {}

        Dim ixBoundary As Integer
        For ixBoundary = 0 To nBoundaries - 1
            ' The OK check rejected blank cells, and ValidateEdit allows only parsable text, so
            ' each cell converts.
            variableGroup.experimentalOriginalBoundaries(ixBoundary) = Convert.ToDouble(Grid1(ixBoundary + 1, ColumnOriginal))
            variableGroup.experimentalNewBoundaries(ixBoundary) = Convert.ToDouble(Grid1(ixBoundary + 1, ColumnNew))
        Next ixBoundary
    End Sub

    Private Sub FrmDetailsExperimental_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Grid1.AllowAddNew = True
        Grid1.AllowDelete = True
        ' Header-click sorting is off, so only GetResults reorders rows.
        Grid1.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Grid1.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell
        Grid1.Styles.EmptyArea.BackColor = Me.BackColor
        ' The window title is kept untranslated.
        Me.Text = NoTranslate("Experimental")
        LocalizeControls(Me)

        HelpHelper.AddHelpRequestedHandlers(Me, AddressOf HandleHelpRequested)
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        Dim nRows As Integer
        ' Commits the cell being edited so its value is included in the checks below.
        Grid1.FinishEditing()
        nRows = Grid1.Rows.Count

        Dim ixRow As Integer
        ' Walks data rows from the last one up, skipping the add-new row at nRows - 1. The grid
        ' row index equals the data row number shown to the user.
        For ixRow = nRows - 2 To 1 Step -1
            If Grid1.GetDataDisplay(ixRow, ColumnOriginal) = "" OrElse Grid1.GetDataDisplay(ixRow, ColumnNew) = "" Then
                WinformsStandardMessageBox(XrMacro("12051_Please delete row %1 or fill it in completely.", ixRow.ToString()))
                Exit Sub
            End If
        Next ixRow

        Dim ixRowJ As Integer
        ' Compares every pair of data rows and rejects only strict disagreement. For example, rows
        ' (1, 10) and (2, 5) fail because 1 < 2 but 10 > 5. Equal values on either side pass.
        For ixRowI As Integer = 1 To nRows - 3
            For ixRowJ = ixRowI + 1 To nRows - 2
                If (Convert.ToDouble(Grid1(ixRowI, ColumnOriginal)) < Convert.ToDouble(Grid1(ixRowJ, ColumnOriginal)) AndAlso Convert.ToDouble(Grid1(ixRowI, ColumnNew)) > Convert.ToDouble(Grid1(ixRowJ, ColumnNew))) OrElse _
                    (Convert.ToDouble(Grid1(ixRowI, ColumnOriginal)) > Convert.ToDouble(Grid1(ixRowJ, ColumnOriginal)) AndAlso Convert.ToDouble(Grid1(ixRowI, ColumnNew)) < Convert.ToDouble(Grid1(ixRowJ, ColumnNew))) Then
                    WinformsStandardMessageBox(Xr("12052_Please make sure that the new category boundaries are in the same order as the original category boundaries."))
                    Exit Sub
                End If
            Next ixRowJ
        Next ixRowI

        DialogResult = DialogResult.OK
        Hide()
    End Sub

    Private Sub Grid1_ValidateEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles Grid1.ValidateEdit
        Try
            ' Blank is accepted so a cell can be cleared. The OK check later catches incomplete
            ' rows.
            If String.IsNullOrEmpty(Grid1.Editor.Text) Then Exit Sub ' fine
            Double.Parse(Grid1.Editor.Text) ' test value
        Catch
            ' Text that Double.Parse rejects cancels the edit instead of storing it.
            e.Cancel = True
        End Try
    End Sub

    Private Sub FrmDetailsExperimental_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        ' HelpPrefix selects this dialog's help topics.
        HelpHelper.KeyUpHelpGEHandler(Me, HelpPrefix, e)
    End Sub
    Private Sub HandleHelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs)
        HelpHelper.HandleHelpRequestedGEHandler(HelpPrefix, sender, hlpevent)
    End Sub

End Class
