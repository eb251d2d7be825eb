Imports LD.DbfileModule2
Imports ClassLibrary1
Imports LD

''' <summary>
''' Splits a variable group's response values into an unordered list and an ordered list. The
''' ordered list interleaves boundary rows, and GetResults writes it back as responses, category
''' numbers and boundary values.
''' </summary>
Public Class FrmDetailsOrderedCategorical

    Private m_variableGroup As CDataView.CVariableGroup
    Private mostRecentGrid As C1.Win.C1FlexGrid.C1FlexGrid
    Private frequencies As IntegerDictionaryAndKeyCollection
    Private AllowNonEmptyNonNumericStrings As Boolean

    ''' <summary>
    ''' Column 1 holds boundary values, and frequencies set its width. Column 0 holds the response
    ''' text or the boundary caption.
    ''' </summary>
    Private Const colValue As Integer = 1    'Second column

    Private Const HelpPrefix As String = "dataview-orderedcategorical-"

    Public Sub Initialize(ByVal variableGroup As CDataView.CVariableGroup)
        Dim numberOfOrderedCategoricalResponses As Integer
        Dim numberOfOrderedCategories As Integer
        Dim element As Integer
        Dim row As Integer
        Dim orderedCategoryIndex As Integer
        Dim nextResponse As Integer
        Dim response As String

        'This divides the available response levels into those that are
        'ordered-categorical and those that are unordered- categorical.
        'In order to do this, the dbfile's frequencies are used.  This
        'is not perfect, but works fairly well.  The first time this command
        ' is run, frequencies won't exist because the Initialize
        'has not yet been run.

        m_variableGroup = variableGroup

        ModDataViewEditor.GetFrequencyDistribution(variableGroup.variableNames(0), frequencies)
        Trace.Assert(frequencies IsNot Nothing, "not frequencies is nothing")

        'Set grids' appearance
        GridUnordered.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.XpThemes

        Grid1.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.XpThemes

        'Hide the 0th row
        GridUnordered.Rows(0).Visible = False
        Grid1.Rows(0).Visible = False

        'Get rid of the black lines that we see around all the cells
        Grid1.Styles.Normal.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.None
        GridUnordered.Styles.Normal.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.None

        'Give the border style to this cell, so that a border appears whenever
        'the cell is selected.  This is needed because the Grid1.Styles.Normal.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.None
        'sets the border style to nothing and keeps it there.
        Grid1.Styles.Editor.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Double

        'There will be two columns always
        GridUnordered.Cols.Count = 2
        Grid1.Cols.Count = 2

        'Extend last column
        GridUnordered.ExtendLastCol = True
        Grid1.ExtendLastCol = True

        GridUnordered.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Grid1.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        GridUnordered.AllowEditing = False
        Grid1.AllowEditing = True

        GridUnordered.Cols(colValue).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
        Grid1.Cols(colValue).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

        GridUnordered.HighLight = C1.Win.C1FlexGrid.HighLightEnum.Never
        Grid1.HighLight = C1.Win.C1FlexGrid.HighLightEnum.Never

        'Removes dotted line focus rect
        GridUnordered.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.Solid
        Grid1.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.Solid

        GridUnordered.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell
        Grid1.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell

        GridUnordered.Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
        Grid1.Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

        GridUnordered.ScrollBars = ScrollBars.Vertical
        Grid1.ScrollBars = ScrollBars.Vertical

        'Create a category value style and set the color for it.
        Grid1.Styles.Add("categoryvalue")

        GridUnordered.Styles.Add("categoryvalue")

        Grid1.Styles.Add("boundarylight")
        Grid1.Styles.Add("boundarydark")

        numberOfOrderedCategoricalResponses = variableGroup.numberOfOrderedCategoricalResponses
        numberOfOrderedCategories = variableGroup.numberOfOrderedCategories

        'The number of rows in Grid1 will be the number of ordered-categorical
        'responses plus the number of category boundaries plus some extra rows.
        Grid1.Rows.Count = numberOfOrderedCategoricalResponses + numberOfOrderedCategories + 10

        'GridUnordered will normally have fewer rows (no boundaries) but will 
        'at least have the same number of rows as Grid1 because it contains
        'no less than "<--------->", which it is going to keep updating to reflect
        'what's in Grid1(n,0). 
        'Set the GridUnordered to have at least that many rows, and one for every
        'value, initially and truncate it after it is filled.
        GridUnordered.Rows.Count = Math.Max(Grid1.Rows.Count, frequencies.TheKeys.Count + 1)

        'Initialize GridUnordered
        row = 0
        For element = 0 To frequencies.TheKeys.Count - 1
            ' The match is case-insensitive, so a key differing from an ordered response only in
            ' case stays out of the unordered list.
            If Not IsInStringArray(frequencies.TheKeys(element), variableGroup.orderedCategoricalResponses) Then
                'increment the row
                row += 1

                'This is an unordered-categorical response
                'Put it in the unordered-categorical grid
                GridUnordered(row, 0) = RowCaptionValue()
                SetRowStyle(GridUnordered, row)
                response = frequencies.TheKeys(element)
                GridUnordered(row, 0) = ReplaceEmptyStringWithDisplayString(response)
            End If
        Next
        ' Row 0 plus the rows filled above.
        GridUnordered.Rows.Count = row + 1


        row = 0
        'Initialize Grid1
        For orderedCategoryIndex = 0 To numberOfOrderedCategories - 1
            ' Responses are gathered category by category, so Grid1 lists them grouped in category
            ' order whatever their order in the arrays.
            For nextResponse = 0 To numberOfOrderedCategoricalResponses - 1

                'See if the category number matches
                If variableGroup.orderedCategoricalCategories(nextResponse) = orderedCategoryIndex Then

                    'Yes, match found.
                    'increment the row
                    row += 1

                    ' SetRowStyle tests column 0 against the boundary caption, so the value
                    ' caption is written first. The response then replaces it in the same cell,
                    ' because column 0 holds the response text itself.
                    Grid1(row, 0) = RowCaptionValue()
                    SetRowStyle(Grid1, row)
                    response = variableGroup.orderedCategoricalResponses(nextResponse)
                    Grid1(row, 0) = ReplaceEmptyStringWithDisplayString(response)

                    'Don't let them edit this row
                    Grid1.Rows(row).AllowEditing = False

                End If
            Next 'next orderedCategoricalResponse


            'Put the boundaries in
            'Do this except after the last category
            If orderedCategoryIndex <> numberOfOrderedCategories - 1 Then

                'increment the row
                row += 1

                'Put in the boundary
                Dim boundary As String = variableGroup.orderedCategoricalBoundaries(orderedCategoryIndex)

                Grid1(row, 0) = RowCaptionBoundary()
                Grid1.Rows(row).AllowEditing = True

                'Set the style and put the value in the Grid1
                If Not BoundaryIsConstant(boundary) Then

                    'not constant (probably parameter name)
                    Grid1(row, colValue) = boundary
                    Grid1.SetCellStyle(row, colValue, "boundarylight")

                Else
                    'constant value (or can't be)
                    Grid1(row, colValue) = Double.Parse(boundary)
                    Grid1.SetCellStyle(row, colValue, "boundarydark")

                End If

            End If 'it's not the last row
        Next 'orderedCategory

        'Truncate the number of rows in Grid1 to those which are occupied.
        Grid1.Rows.Count = row + 1

        AutoSizeGridColumns()

        EnableDisableButtons()

    End Sub

    Private Sub AutoSizeGridColumns()

        'Set this to 1 in order to make AutoSize...by contents work.
        GridUnordered.Cols(0).Width = 1
        Grid1.Cols(0).Width = 1

        'Resize column 0, and then shorten it so that there's no wasted space 
        'but no data is clipped for either grid.
        GridUnordered.AutoSizeCols()
        Grid1.AutoSizeCols()

        ' Both grids are given the wider of the two widths, so their columns line up one above the
        ' other.
        If Grid1.Cols(0).Width > GridUnordered.Cols(0).Width Then
            'Enlarge GridUnordered's column 0 to equal Grid1's column0 
            GridUnordered.Cols(0).Width = Grid1.Cols(0).Width
        Else
            Grid1.Cols(0).Width = GridUnordered.Cols(0).Width
        End If

        'Do likewise for the frequencies
        If Grid1.Cols(1).Width > GridUnordered.Cols(1).Width Then
            'Enlarge GridUnordered's column 1 to equal Grid1's column1 
            GridUnordered.Cols(1).Width = Grid1.Cols(1).Width
        Else
            Grid1.Cols(1).Width = GridUnordered.Cols(1).Width
        End If

    End Sub

    Private Function EmptyStringDisplayString() As String
        'Use these brackets instead of parentheses.
        Return "[" & Rr.Xr("12054_empty string") & "]"
    End Function

    Private Function ReplaceEmptyStringWithDisplayString(ByVal s As String) As String

        'This is probably not needed any more

        If String.IsNullOrEmpty(s) Then
            'Substitute a barely-readable form of the empty string for it
            Return EmptyStringDisplayString()
        End If

        ' Missing values get a label so they are not shown, or written back, as a numeric
        ' constant. GetResults maps the label back.
        If CDbfile.IsMissingValue(s) Then
            'We could just return s, but then it would appear to be a constant
            'in the display, and would be written to the cmd file as a constant.
            Return MissingDisplayString()
        End If

        'If this value was missing, then it would be be ZENRARA missing, and would not be
        'a string. So just return s.
        Return s
    End Function

    Private Function FormatFrequency(ByVal frequency As Integer) As String
        'Returns a string like this "(n=235)"
        Return "(n=" & Convert.ToString(frequency.ToString & ")")
    End Function

    ''' <summary>
    ''' Linear, case-insensitive scan over sa.
    ''' </summary>
    Private Function IsInStringArray(ByVal s As String, ByVal sa() As String) As Boolean
        Dim lowerCaseS As String
        Dim element As Integer

        lowerCaseS = s.ToLower
        For element = 0 To sa.Length - 1
            If lowerCaseS = sa(element).ToLower Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Writes to the group passed in, not to the one given to Initialize. Call this only after OK,
    ''' since it assumes the checks in GridContentsAreValid have passed.
    ''' </summary>
    Public Sub GetResults(ByVal variableGroup As CDataView.CVariableGroup)
        'transfer the results to the variableGroup and the symbolic
        'variable list

        Dim numberOfOrderedCategoricalResponses As Integer
        Dim numberOfOrderedCategories As Integer
        Dim row As Integer
        Dim numberOfBoundaries As Integer
        Dim orderedCategoryNumber As Integer
        Dim orderedCategoryIndex As Integer
        Dim response As String

        'Count how many response levels exist
        numberOfOrderedCategoricalResponses = 0
        ' Starts at 1 because n boundary rows split the list into n+1 categories. For example, the
        ' rows A, B, boundary, C, boundary, D give 4 responses, 3 categories and 2 boundaries.
        numberOfOrderedCategories = 1
        row = 1
        While row < Grid1.Rows.Count
            If Convert.ToString(Grid1(row, 0)) = RowCaptionBoundary() Then
                'It's a boundary row
                'Count it
                numberOfOrderedCategories = numberOfOrderedCategories + 1
            Else
                numberOfOrderedCategoricalResponses = numberOfOrderedCategoricalResponses + 1
            End If

            row = row + 1
        End While

        numberOfBoundaries = numberOfOrderedCategories - 1

        variableGroup.numberOfOrderedCategoricalResponses = numberOfOrderedCategoricalResponses
        variableGroup.numberOfOrderedCategories = numberOfOrderedCategories


        'Size of arrays
        ReDim variableGroup.orderedCategoricalResponses(numberOfOrderedCategoricalResponses - 1)
        ReDim variableGroup.orderedCategoricalCategories(numberOfOrderedCategoricalResponses - 1)
        ReDim variableGroup.orderedCategoricalBoundaries(numberOfBoundaries - 1)

        'Transfer the contents
        orderedCategoryIndex = 0
        orderedCategoryNumber = 0
        row = 1
        While row < Grid1.Rows.Count
            If Convert.ToString(Grid1(row, 0)) <> RowCaptionBoundary() Then
                'It's not a boundary
                'Transfer it
                response = Convert.ToString(Grid1(row, 0))
                ' While frequencies are shown, each cell ends in "    (n=...)". That suffix is cut
                ' at the last "(" so the stored response is the bare value.
                If CheckFrequencies.Checked Then
                    Dim lastindex As Integer = response.LastIndexOf("(")
                    If lastindex <> -1 Then
                        response = response.Substring(0, lastindex).Trim
                    End If
                End If
                ' This reverses ReplaceEmptyStringWithDisplayString. The display labels go back to
                ' "" and to the missing-value string, so they are not written out as literal text.
                If response = EmptyStringDisplayString() Then
                    response = ""
                ElseIf response = MissingDisplayString() Then
                    response = Su.StringFromDouble(CDbfile.GetZenraraMissingValue)
                End If

                variableGroup.orderedCategoricalResponses(orderedCategoryIndex) = response
                ' Categories are numbered by how many boundary rows have been passed so far,
                ' starting at 0.
                variableGroup.orderedCategoricalCategories(orderedCategoryIndex) = orderedCategoryNumber
                orderedCategoryIndex = orderedCategoryIndex + 1
            Else
                'It's a boundary.  Transfer it.
                variableGroup.orderedCategoricalBoundaries(orderedCategoryNumber) = Convert.ToString(Grid1(row, colValue))
                orderedCategoryNumber = orderedCategoryNumber + 1
            End If

            row = row + 1
        End While

    End Sub

    ''' <summary>
    ''' When false, the default, OK rejects any boundary value that is neither empty nor numeric.
    ''' </summary>
    Public Sub SetAllowNonEmptyNonNumericStrings(ByVal TF As Boolean)
        AllowNonEmptyNonNumericStrings = TF
    End Sub

    Private Function GridContentsAreValid() As Boolean

        Dim row As Integer
        Dim numberOfParameterValuedBoundaries As Integer
        Dim numberOfConstantValuedBoundaries As Integer
        Dim lastBoundaryValue As Double

        ' Both lists begin at row 1 because row 0 is hidden.
        If Convert.ToString(Grid1(1, 0)) = RowCaptionBoundary() Then
            'A category boundary is the first row in the list of ordered categories
            'The first category boundary must be preceded by at least one observed value.
            Su.WinformsErrorMessageBox(Rr.Xr("12055_There must be at least one observed value below the lowest category boundary."))
            Return False
        End If

        If Convert.ToString(Grid1(Grid1.Rows.Count - 1, 0)) = RowCaptionBoundary() Then
            'A category boundary is the final row in the list of ordered categories
            'The final category boundary must be followed by at least one observed value.
            Su.WinformsErrorMessageBox(Rr.Xr("12056_There must be at least one observed value above the highest category boundary."))
            Return False
        End If

        'Check against two adjacent category boundary values
        For row = 2 To Grid1.Rows.Count - 1
            ' Boundaries may not sit next to each other, so every category holds at least one
            ' response. Together with the first-row and last-row checks above, this guarantees
            ' that n boundaries split the list into n+1 non-empty categories.
            If Convert.ToString(Grid1(row - 1, 0)) = RowCaptionBoundary() _
                AndAlso Convert.ToString(Grid1(row, 0)) = RowCaptionBoundary() Then
                'Oops!  Two boundary-type items in a row
                Su.WinformsErrorMessageBox(Rr.Xr("12057_There are two adjacent category boundaries. There must be at least one observed value between every pair of boundaries."))
                Return False
            End If
        Next

        'Check against an unordered list of boundary values
        numberOfConstantValuedBoundaries = 0
        numberOfParameterValuedBoundaries = 0
        ' Starting at Double.MinValue lets the first numeric boundary pass the comparison whatever
        ' its value.
        lastBoundaryValue = Double.MinValue
        'Scan the boundary values to make sure they are empty or increase monotonically
        For row = 1 To Grid1.Rows.Count - 1
            If Convert.ToString(Grid1(row, 0)) = RowCaptionBoundary() Then
                'This row is occupied by a boundary
                'Get the value that the user entered
                Dim boundary As String = Convert.ToString(Grid1(row, 1))
                ' An empty boundary value is counted with the named ones, not as a constant.
                If String.IsNullOrEmpty(boundary) Then
                    'Count it
                    numberOfParameterValuedBoundaries = numberOfParameterValuedBoundaries + 1
                Else
                    If IsNumeric(boundary) Then
                        'count it
                        numberOfConstantValuedBoundaries = numberOfConstantValuedBoundaries + 1
                        'It's either a numeric constant or a non-constant such as a p name.
                        If Double.Parse(boundary) > lastBoundaryValue Then
                            'Okay, it's a constant value, and it increases from the last one
                            'Save the current boundary value for comparison with the next
                            'one
                            lastBoundaryValue = Double.Parse(boundary)
                        Else
                            'Not in increasing order
                            Su.WinformsErrorMessageBox(Rr.Xr("12058_The category boundary values must increase monotonically from top to bottom in the 'Ordered categories' list."))
                            Return False
                        End If
                    Else
                        'it's a string that's not numeric and not empty.
                        If AllowNonEmptyNonNumericStrings Then
                            'Our caller (some scripts for instance) has told us that it's okay for the
                            'user to have entered something like "firstdate" because
                            'we will be processing macros later on.
                            'Count it.
                            numberOfParameterValuedBoundaries = numberOfParameterValuedBoundaries + 1
                        Else
                            'Our caller (dialog boxes for instance) has indicated that it's not
                            'okay for the user to have entered something like "firstdate" in the grid,
                            'and requires a constant such as a real number.
                            Su.WinformsErrorMessageBox(Rr.XrMacro("12059_One of the boundary values (%1) is not valid because it is non-numeric.", boundary))
                            Return False
                        End If
                    End If
                End If
            End If
        Next

        ' Mixing is limited. With any named or empty boundary present, at most two may be
        ' constants. For example, 2 constants and 3 names pass, 3 constants and 1 empty fail, and
        ' 4 constants alone pass.
        If numberOfConstantValuedBoundaries > 2 AndAlso numberOfParameterValuedBoundaries > 0 Then
            'They have entered some constant boundaries and some name boundaries.
            'They have to either enter all name boundaries or no more than two constant
            'valued boundaries.
            Su.WinformsErrorMessageBox(Rr.Xr("12060_Either all category boundaries must be fixed at constants, or the number of category boundaries that are fixed at constants must be 0, 1 or 2."))
            Return False
        End If

        ' A list with no boundary at all forms a single category, which is rejected here.
        If numberOfConstantValuedBoundaries + numberOfParameterValuedBoundaries = 0 Then
            Su.WinformsErrorMessageBox(Rr.Xr("12061_There must be at least one category boundary."))
            Return False
        End If

        Return True

    End Function

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        DoButtonOkClick()
    End Sub

    ''' <summary>
    ''' The form is hidden rather than closed while the grid contents are invalid, so the user can
    ''' correct them. After OK, GetResults can still read the grid.
    ''' </summary>
    Private Sub DoButtonOkClick()

        If GridContentsAreValid() Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Hide()
        End If
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        DoButtonCancelClick()
    End Sub

    Private Sub DoButtonCancelClick()

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub FrmDetailsOrderedCategorical_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Select Case AscW(e.KeyChar)
            ' Only character 10 (line feed, from Ctrl+Enter) is handled here. Plain Enter sends
            ' 13, which falls through. KeyPreview lets the form see these keys before the grids
            ' do.
            Case 10    'Returnkey for Enter, ctrl-Enter
                DoButtonOkClick()
                e.Handled = True
            Case 27    'Escape
                DoButtonCancelClick()
                e.Handled = True
        End Select
    End Sub

    Private Sub ButtonUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUp.Click
        CursorUp()
    End Sub

    ''' <summary>
    ''' Boundary rows keep the default row style. Their value cell gets its own style instead.
    ''' </summary>
    Private Sub SetRowStyle(ByVal aGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal row As Integer)
        If Convert.ToString(aGrid.Item(row, 0)) <> RowCaptionBoundary() Then
            aGrid.Rows(row).Style = aGrid.Styles("categoryvalue")
        End If
    End Sub


    Private Sub CursorUp()

        ' The Alt+Up handler calls this directly, so this check applies the same limits as the
        ' button.
        If Not ButtonUp.Enabled Then Exit Sub 'This apparently is needed since the keydown message arrives now even though the button is disabled

        'Move the cur row of grid1 up one row

        If mostRecentGrid Is Grid1 Then

            ' Only a value row can reach here at row 1, because Up is disabled when row 1 is a
            ' boundary. A boundary therefore never leaves the ordered list.
            If Grid1.Row = 1 Then
                'We are moving the top category value up and out of the ordered list.

                'Move this row to the bottom of GridUnordered
                'The bottom of grid in Grid1 is not expandable, but the one in GridUnordered is.
                GridUnordered.Rows.Add()
                'Copy grid1 row 1 to gridUnordered
                Dim col As Integer
                For col = 0 To GridUnordered.Cols.Count - 1
                    GridUnordered.Item(GridUnordered.Rows.Count - 1, col) = Grid1.Item(1, col)
                Next

                'The new row has no style, so set its style
                SetRowStyle(GridUnordered, GridUnordered.Rows.Count - 1)

                'Set the current row to be the one moved to the bottom of ungrouped categorical values. 
                'Change the mostRecentGrid accordingly.
                mostRecentGrid = GridUnordered
                GridUnordered.Row = GridUnordered.Rows.Count - 1

                'Remove the top row of grid1
                Grid1.RemoveItem(1)
                GridUnordered.Focus()


            Else

                'Move the Grid1.row up one row
                Grid1.Rows(Grid1.Row).Move(Grid1.Row - 1)
                Grid1.Focus()

            End If

        Else

            If mostRecentGrid Is GridUnordered Then
                'Do an ordinary move
                GridUnordered.Rows.Item(GridUnordered.Row).Move(GridUnordered.Row - 1)
                GridUnordered.Focus()

            End If

        End If
        Grid1.ShowCell(Grid1.Row, Grid1.Col)
        GridUnordered.ShowCell(GridUnordered.Row, GridUnordered.Col)
        EnableDisableButtons()
    End Sub

    Private Sub ButtonDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDown.Click
        CursorDown()
    End Sub

    Private Sub CursorDown()

        ' The Alt+Down handler calls this directly, so this check applies the same limits as the
        ' button.
        If Not ButtonDown.Enabled Then Exit Sub 'This apparently is needed since the keydown message arrives now even though the button is disabled

        'Determine which grid the last click was in.

        If mostRecentGrid Is GridUnordered Then

            If GridUnordered.Row = GridUnordered.Rows.Count - 1 Then

                'We are moving the lowest ungrouped item in the unordered grid up to the top of ordered grid.
                'It goes above the top boundary automatically. Later, the user can resize it or delete it from the list 
                'of ordered categoricals and re-add it to the unordered list. 

                'Move this row to the top of grid1
                Grid1.Rows.Insert(1)
                'Copy row from GridUnordered to Grid1
                Dim col As Integer
                For col = 0 To Grid1.Cols.Count - 1
                    Grid1.Item(1, col) = GridUnordered.Item(GridUnordered.Row, col)
                Next

                'Don't let them edit this row
                Grid1.Rows(1).AllowEditing = False

                'Show this row as a regular ordered categorical row
                'Give the new row a regular categorical style
                For col = 1 To Grid1.Cols.Count - 1
                    Grid1.SetCellStyle(1, col, "categoryvalue")
                Next
                SetRowStyle(Grid1, 1)

                'Set the current grid to grid1 since that's the one the row moved to.
                'i.e. change the mostRecentGrid accordingly
                mostRecentGrid = Grid1
                Grid1.Row = 1
                'Remove the bottom row of GridUnordered
                GridUnordered.RemoveItem()

                Grid1.Focus()


            Else
                'Do an ordinary move
                GridUnordered.Rows.Item(GridUnordered.Row).Move(GridUnordered.Row + 1)
                GridUnordered.Focus()

            End If

        Else
            If mostRecentGrid Is Grid1 Then

                'Do an ordinary move
                Grid1.Rows.Item(Grid1.Row).Move(Grid1.Row + 1)
                Grid1.Focus()

            End If
        End If
        Grid1.ShowCell(Grid1.Row, Grid1.Col)
        GridUnordered.ShowCell(GridUnordered.Row, GridUnordered.Col)
        EnableDisableButtons()
    End Sub

    Private Sub Grid1_AfterSelChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles Grid1.AfterSelChange
        If Convert.ToString(Grid1(Grid1.Row, 0)) = RowCaptionBoundary() Then
            ' Selecting a boundary row opens the editor at once, because its value is the only
            ' editable cell.
            Grid1.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.Solid
            Grid1.StartEditing()
        Else
            Grid1.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.Solid
        End If
        EnableDisableButtons()
    End Sub

    Private Sub EnableDisableButtons()

        'Set defaults
        ButtonUp.Enabled = True

        'If most recent grid is GridUnordered
        If mostRecentGrid Is GridUnordered Then
            'If top row is selected in unordered list, then disable the up button
            If GridUnordered.Row = 1 Then
                ButtonUp.Enabled = False
            End If
        End If

        'If most recent grid is OrderedGrid
        If mostRecentGrid Is Grid1 Then
            'If top row of the ordered list is a selected boundary, then disable the up button
            If Grid1.Row = 1 AndAlso Convert.ToString(Grid1(1, 0)) = RowCaptionBoundary() Then
                ButtonUp.Enabled = False
            End If
        End If

        ' Down is disabled only at the bottom of Grid1. At the bottom of GridUnordered, Down moves
        ' the row into Grid1.
        ButtonDown.Enabled = mostRecentGrid IsNot Grid1 OrElse Grid1.Row <> Grid1.Rows.Count - 1

        'Enable the Remove Boundary button only if the category boundaries grid (Grid1) is the
        'current grid and a boundary row has been selected.
        'ie if Grid1 has focus and a boundary row is selected
        ButtonRemoveBoundary.Enabled = mostRecentGrid Is Grid1 AndAlso _
                                    Convert.ToString(Grid1(Grid1.Row, 0)) = RowCaptionBoundary()
    End Sub

    Private Sub ButtonAddBoundary_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAddBoundary.Click

        'Add a blank line by the currently selected row of grid1.  Blank value appears in column 1
        Grid1.AddItem(RowCaptionBoundary(), Grid1.Row)
        Grid1.Row -= 1
        Grid1.Col = colValue
        Grid1(Grid1.Row, colValue) = ""
        EnableDisableButtons()
        Grid1.Focus()
    End Sub

    Private Function RowCaptionBoundary() As String
        Return "<--------------->"
    End Function

    Private Function RowCaptionValue() As String
        Return Rr.Xr("12062_Category")
    End Function

    Private Sub ButtonRemoveBoundary_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRemoveBoundary.Click

        ' Remove the blank line
        Grid1.RemoveItem(Grid1.Row)
        EnableDisableButtons()
    End Sub

    Private Sub FrmDetailsOrderedCategorical_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        Text = Rr.Xr("12063_Ordered-Categorical Details")
        'Changed the orderedCategorical/Boundaries Grid to a standard C1FlexGrid
        'Set its properties so that it mostly acts like a list (and not a cell sheet)
        'Disallow sorting
        Grid1.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        GridUnordered.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None

        Grid1.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell
        GridUnordered.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell
        'Disallow selecting 'the 1 2 3 4' rectangle with a mouse drag.
        'However, there are contexts in which it is convenient to select the 1 2 3 4 row as a 
        'convenient rectangle.

        'Fix the backcolor of the empty area below the rows in case user enlarges the dialog box
        Grid1.Styles.EmptyArea.BackColor = Me.BackColor
        GridUnordered.Styles.EmptyArea.BackColor = Me.BackColor

        Rr.LocalizeControls(Me)

        HelpHelper.AddHelpRequestedHandlers(Me, AddressOf Me.HandleHelpRequested)

    End Sub

    Private Sub Grid1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid1.GotFocus
        mostRecentGrid = Grid1
        EnableDisableButtons()
    End Sub

    Private Sub GridUnordered_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridUnordered.GotFocus
        mostRecentGrid = GridUnordered
        EnableDisableButtons()
    End Sub

    Private Sub FrmDetailsOrderedCategorical_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Try

            'Disable the help from control in the key-up handler if we have
            'processed the keys.  This is so that the help will not
            'appear next time the user gives focus to a control.
            'If we don't handle the event, WinForms will show the help
            'to whichever control has focus when we exit.

            If e.KeyValue = 38 Then 'up arrow
                If e.Modifiers = Keys.Alt Then
                    'Disable help for this one too
                    e.Handled = True
                End If
            ElseIf e.KeyValue = 40 Then 'down arrow
                If e.Modifiers = Keys.Alt Then
                    'Disable help for this one too
                    e.Handled = True
                End If

            End If

            ' Every other key goes to the help handler. Any exception is passed to GEHandler
            ' rather than escaping the event.
            If Not e.Handled Then  'help not shown before yet we didn't handle the keys here
                HelpHelper.KeyUpHelpGEHandler(Me, HelpPrefix, e)
            End If
        Catch ex As Exception
            GEHandler(ex)
        End Try
    End Sub

    Private Sub HandleHelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs)
        HelpHelper.HandleHelpRequestedGEHandler(HelpPrefix, sender, hlpevent)
    End Sub


    Private Sub FrmDetailsOrderedCategorical_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyValue = 38 Then 'up arrow
            ' Alt+Up and Alt+Down act as the Up and Down buttons. CursorUp and CursorDown apply
            ' the buttons' enabled state.
            If e.Modifiers = Keys.Alt Then
                CursorUp()
                e.Handled = True
            End If
        ElseIf e.KeyValue = 40 Then 'down arrow
            If e.Modifiers = Keys.Alt Then
                CursorDown()
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Focusing Grid1 fires its GotFocus handler, which sets mostRecentGrid so the move buttons act
    ''' on a known grid.
    ''' </summary>
    Private Sub FrmDetailsOrderedCategorical_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        'Set the focus to the ordered grid so that the up/down buttons are enabled.
        Grid1.Focus()
    End Sub

    Private Sub AddFrequencies()
        AddFrequencies(Grid1)
        AddFrequencies(GridUnordered)
    End Sub


    Private Sub AddFrequencies(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid)
        Dim s As String


        For row As Integer = 1 To grid.Rows.Count - 1
            If Convert.ToString(grid(row, 0)) <> RowCaptionBoundary() Then
                'Add the frequency count to each row that's not a boundary
                s = Convert.ToString(grid(row, 0))
                ' The suffix is four spaces then "(n=count)", for example "3    (n=235)".
                ' RemoveFrequencies and GetResults strip it again at the last "(".
                s = s & "    " & FormatFrequency(frequencies(FrequencyKey(s)))
                grid(row, 0) = s
            End If
        Next

    End Sub

    Private Function FrequencyKey(ByVal aResponse As String) As String
        'Map a displayed label back to its key in frequencies, whose lookups ignore case
        If aResponse = EmptyStringDisplayString() Then Return ""
        Return SubstituteMissingValue(aResponse)
    End Function

    Private Function SubstituteMissingValue(ByVal aResponse As String) As String
        'Convert the [missing] display string to the appropriate 
        'string translation of an ZENRARA missing value constant
        If aResponse = MissingDisplayString() Then
            Return Su.StringFromDouble(CDbfile.GetZenraraMissingValue)
        End If
        Return aResponse
    End Function

    Private Sub RemoveFrequencies()
        'Remove the frequencies from the labels
        RemoveFrequencies(Grid1)
        RemoveFrequencies(GridUnordered)
    End Sub

    Private Sub RemoveFrequencies(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid)
        Dim s As String
        Dim lastIndex As Integer

        For row As Integer = 1 To grid.Rows.Count - 1
            If Convert.ToString(grid(row, 0)) <> RowCaptionBoundary() Then
                'Remove the frequency count from each row that's not a boundary
                s = Convert.ToString(grid(row, 0))
                lastIndex = s.LastIndexOf("(")
                If lastIndex <> -1 Then
                    s = s.Substring(0, lastIndex).Trim
                End If
                grid(row, 0) = s
            End If
        Next
    End Sub

    Private Sub CheckFrequencies_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckFrequencies.CheckedChanged
        ' Add and remove must alternate, or a second suffix would be appended. The suffix travels
        ' with a row when it moves between grids, so both grids are always updated together.
        If CheckFrequencies.Checked Then
            AddFrequencies()
        Else
            RemoveFrequencies()
        End If
        ' Column 0 text changes width when frequencies are added or removed.
        AutoSizeGridColumns()
    End Sub

End Class
