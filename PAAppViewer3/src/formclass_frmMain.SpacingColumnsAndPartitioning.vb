' Applies two display settings, read from combo boxes, to an HTML report held in an mshtml
' document: cell padding written into the TD style rule, and a column limit that splits wide
' matrices into stacked subtables. SetColumns walks the element tree by each element's ntype
' attribute and passes every matching matrix to RepartitionMatrix. RepartitionMatrix first merges
' an already split matrix back through UnpartitionMatrix and AppendTableColumns, then splits it
' again through PartitionMatrix. A split matrix is a caption followed by alternating subtables and
' caption copies, with the partition markers first and last on the end tables, and merging depends
' on exactly that layout. Because of Option Compare Text, every ntype and partition comparison
' here ignores case.
Option Compare Text

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports mshtml

Namespace PAAppViewer3
Partial Class formclass_frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets the left and right padding of table cells from the spacing box, then persists the
    ''' stylesheet; a blank box or a missing TD rule leaves everything untouched.
    ''' </summary>
    Public Sub SetSpacing()

        Dim Spacing As String = ""
        Dim sFormat As String
        Dim stylRule As IHTMLRuleStyle

        Spacing = Trim(ComboBoxSpacing.Text)
        If Spacing = ("") Then Exit Sub

        stylRule = StyleFromSelector("TD")
        If stylRule Is Nothing Then Exit Sub

        ' The box holds a bare number that is read as points, so "3" becomes "3pt" on both sides.
        sFormat = Spacing & "pt"
        stylRule.paddingLeft = sFormat
        stylRule.paddingRight = sFormat

        ' Saving follows both assignments, so the stored rule carries the left and right padding
        ' together.
        Call SaveStylesheet()

    End Sub

    ''' <summary>
    ''' Stores the requested column limit and re-splits every matrix the report contains;
    ''' PartitionMatrix reads the limit from Nonpersist.columns, so it must be set before the walk.
    ''' </summary>
    Public Sub SetColumns()

        Dim sColumns As String = ""

        sColumns = Trim(ComboBoxColumns.Text)
        If sColumns = ("") Then Exit Sub

        ' A value of zero turns splitting off in PartitionMatrix, but RepartitionMatrix still
        ' merges matrices that were split earlier.
        Nonpersist.columns = CInt(sColumns)

        Dim eSection As IHTMLElement
        Dim eColumnType, eTable, eRow, eCell As IHTMLElement
        Dim eMatrix, eBody, eBootBody, eBootCell, eBootMatrix As IHTMLElement
        Dim nodeType As String

        For Each eSection In TopElement.children
            ' Sample moments path: groups, then group, then samplemoments, then ppml or
            ' covariances matrices directly below.
            If GetTheAttribute(eSection, "ntype") = "groups" Then
                For Each eColumnType In eSection.children
                    If GetTheAttribute(eColumnType, "ntype") = "group" Then
                        For Each eTable In eColumnType.children
                            If GetTheAttribute(eTable, "ntype") = "samplemoments" Then
                                For Each eCell In eTable.children
                                    nodeType = GetTheAttribute(eCell, "ntype")
                                    If nodeType = "ppml" Or nodeType = "covariances" Then RepartitionMatrix(eCell)
                                Next eCell
                            End If
                        Next eTable
                    End If
                Next eColumnType
            ElseIf GetTheAttribute(eSection, "ntype") = "models" Then
                ' Model path: parameter pairs hold ppml matrices directly, while each group nests
                ' its estimates and bootstrap results deeper.
                For Each eColumnType In eSection.children
                    If GetTheAttribute(eColumnType, "ntype") = "model" Then
                        For Each eTable In eColumnType.children
                            If GetTheAttribute(eTable, "ntype") = "parameterpairs" Then
                                For Each eCell In eTable.children
                                    If GetTheAttribute(eCell, "ntype") = "ppml" Then RepartitionMatrix(eCell)
                                Next eCell
                            ElseIf GetTheAttribute(eTable, "ntype") = "group" Then
                                ' Estimates keep their ppml and covariances matrices inside a
                                ' matrices element.
                                For Each eRow In eTable.children
                                    If GetTheAttribute(eRow, "ntype") = "estimates" Then
                                        For Each eCell In eRow.children
                                            If GetTheAttribute(eCell, "ntype") = "matrices" Then
                                                For Each eMatrix In eCell.children
                                                    nodeType = GetTheAttribute(eMatrix, "ntype")
                                                    If nodeType = "ppml" Or nodeType = "covariances" Then Call RepartitionMatrix(eMatrix)
                                                Next eMatrix
                                            End If
                                        Next eCell
                                    ElseIf GetTheAttribute(eRow, "ntype") = "bootstrap" Then
                                        ' Bootstrap standard errors keep ppml matrices under
                                        ' matrices; confidence intervals go deeper, through a
                                        ' percentile or biascorrected element, then matrices, then
                                        ' matrix.
                                        For Each eCell In eRow.children
                                            If GetTheAttribute(eCell, "ntype") = "bootstrapstandarderrors" Then
                                                For Each eBody In eCell.children
                                                    If GetTheAttribute(eBody, "ntype") = "matrices" Then
                                                        For Each eBootMatrix In eBody.children
                                                            If GetTheAttribute(eBootMatrix, "ntype") = "ppml" Then Call RepartitionMatrix(eBootMatrix)
                                                        Next eBootMatrix
                                                    End If
                                                Next eBody
                                            ElseIf GetTheAttribute(eCell, "ntype") = "bootstrapconfidence" Then
                                                For Each eBody In eCell.children
                                                    nodeType = GetTheAttribute(eBody, "ntype")
                                                    If nodeType = "percentile" Or nodeType = "biascorrected" Then
                                                        For Each eBootBody In eBody.children
                                                            If GetTheAttribute(eBootBody, "ntype") = "matrices" Then
                                                                For Each eBootCell In eBootBody.children
                                                                    If GetTheAttribute(eBootCell, "ntype") = "matrix" Then
                                                                        For Each eBootMatrix In eBootCell.children
                                                                            If GetTheAttribute(eBootMatrix, "ntype") = "ppml" Then Call RepartitionMatrix(eBootMatrix)
                                                                        Next eBootMatrix
                                                                    End If
                                                                Next eBootCell
                                                            End If
                                                        Next eBootBody
                                                    End If
                                                Next eBody
                                            End If
                                        Next eCell
                                    End If
                                Next eRow
                            End If
                        Next eTable
                    End If
                Next eColumnType
            End If
        Next eSection

    End Sub

    ''' <summary>
    ''' The element after the caption carries partition="first" only when the matrix is currently
    ''' split, and that case is merged back into one table first. Splitting therefore always starts
    ''' from the full table, so moving the limit from 3 to 5 regroups all columns rather than
    ''' splitting the old pieces.
    ''' </summary>
    Private Sub RepartitionMatrix(ByVal eMatrix As IHTMLElement)

        Dim eElement1 As IHTMLElement = eMatrix.firstChild
        Dim eElement2 As IHTMLElement = eElement1.nextSibling
        If GetTheAttribute(eElement2, "partition") = "first" Then Call UnpartitionMatrix(eMatrix)
        Call PartitionMatrix(eMatrix)

    End Sub

    '--- Combine subtables to one long matrix
    Private Sub UnpartitionMatrix(ByVal eMatrix As IHTMLElement)

        ' The first subtable becomes the merged table; each later subtable's columns are appended
        ' to it, and that subtable is then removed along with its caption copy.
        Dim eMatrixCaption As IHTMLElement = eMatrix.firstChild
        Dim eMatrix1 As IHTMLElement = eMatrixCaption.nextSibling
        Dim eElement2 As IHTMLElement = eMatrix1

        ' Each pass consumes one caption and subtable pair. The loop ends only when the consumed
        ' table carries partition="last", which PartitionMatrix puts on the original table holding
        ' the leftover columns.
        Do
            Dim eSubcaption As IHTMLElement = eMatrix1.nextSibling
            eElement2 = eSubcaption.nextSibling

            Call AppendTableColumns(eMatrix1, eElement2)

            If GetTheAttribute(eElement2, "partition") = "last" Then
                eSubcaption.removeNode(True)
                eElement2.removeNode(True)
                Exit Do
            Else
                eSubcaption.removeNode(True)
                eElement2.removeNode(True)
            End If
        Loop

        ' Without this, a matrix later left whole (limit 0 or wide enough) would still show
        ' "first" and be treated as split by RepartitionMatrix.
        eMatrix1.removeAttribute("partition")

    End Sub

    '--- Append the contents of the columns of one table to the previous table
    Private Sub AppendTableColumns(ByVal eTable1 As IHTMLElement, ByVal eTable2 As IHTMLElement)

        ' Each table is a header row, then a caption element whose first child is a row, then a
        ' body of rows; the second table's parts are paired with the first's by position.
        Dim eRowLabel1 As IHTMLElement = eTable1.firstChild
        Dim eCaption1 As IHTMLElement = eRowLabel1.nextSibling
        Dim eRows1 As IHTMLElement = eCaption1.nextSibling
        Dim eRowLabel2 As IHTMLElement = eTable2.firstChild
        Dim eCaption2 As IHTMLElement = eRowLabel2.nextSibling
        Dim eRows2 As IHTMLElement = eCaption2.nextSibling

        ' AppendElements skips the first child of each row, so the second table's leading cells
        ' are not copied over and go away with that table.
        Call AppendElements(eRowLabel1, eRowLabel2)
        Call AppendElements(eCaption1.firstChild, eCaption2.firstChild)

        Dim nRows1 As Integer = eRows1.childNodes.length
        Dim nRows2 As Integer = eRows2.childNodes.length
        Dim i As Integer
        ' Rows are paired from the bottom because PartitionMatrix drops emptied rows, so a later
        ' table can be shorter. For example, with 5 rows against 3, row i of the second table goes
        ' to row 2+i of the first.
        For i = 0 To nRows2 - 1
            Call AppendElements(eRows1.childNodes(nRows1 - nRows2 + i), eRows2.childNodes(i))
        Next i

    End Sub

    ''' <summary>
    ''' Moves every child node except the first from eParent2 to the end of eParent1.
    ''' </summary>
    Private Sub AppendElements(ByVal eParent1 As mshtml.IHTMLElement, ByVal eParent2 As mshtml.IHTMLElement)

        Dim nChild As Integer = eParent2.childNodes.length - 1
        Dim i As Integer
        For i = 1 To nChild
            ' Index 1 is read every time because appendChild moves the node out of eParent2 and
            ' shifts the next one into that slot. With 4 children, 3 passes move the nodes
            ' originally at 1, 2 and 3; a parent with one child or none moves nothing.
            eParent1.appendChild(eParent2.childNodes(1))
        Next i

    End Sub

    '--- Break long matrix to rows of subtables
    Private Sub PartitionMatrix(ByVal eMatrix As IHTMLElement)

        ' Zero means no limit, and the matrix stays one table.
        If (Nonpersist.columns = 0) Then Exit Sub

        Dim eElement1 As IHTMLElement = eMatrix.firstChild
        Dim eMatrix1 As IHTMLElement = eElement1.nextSibling
        Dim eRow1 As IHTMLElement = eMatrix1.firstChild
        Dim eElement2 As IHTMLElement = eRow1.nextSibling
        Dim eRows1 As IHTMLElement = eElement2.nextSibling

        ' The first cell of the header row is not counted as a data column; splitting happens only
        ' when more data columns remain than the limit allows.
        Dim nColumn1 As Integer = eRow1.children.length - 1
        If Not (Nonpersist.columns < nColumn1) Then Exit Sub

        Dim nRows1 As Integer = eRows1.children.length
        Dim eFirstSubmatrix As IHTMLElement = Nothing

        ' iColumn counts the columns still in the original table. Each pass peels the leading
        ' nCloneColumn columns into a new subtable placed before it; for example, 7 columns with a
        ' limit of 3 gives two subtables of 3 and leaves 1 in the original.
        Dim iColumn As Integer = nColumn1
        Do While iColumn > Nonpersist.columns
            Dim nCloneColumn = Nonpersist.columns
            If nCloneColumn > iColumn Then nCloneColumn = iColumn
            Dim eSubmatrix As IHTMLElement
            Dim eCaption As IHTMLElement
            Dim eCaptionRow As IHTMLElement
            Dim eRow As IHTMLElement
            Dim eRowLabel As IHTMLElement
            Dim eBody As IHTMLElement
            Dim eCell As IHTMLElement
            Dim eCell1 As IHTMLElement
            ' A deep copy of the caption goes in before the original caption, so every subtable
            ' gets a caption of its own in front of it.
            Dim nodeCaption As IHTMLDOMNode = CType(eElement1, IHTMLDOMNode)
            With CType(eMatrix, IHTMLDOMNode)
                eRowLabel = .insertBefore(nodeCaption.cloneNode(True), nodeCaption)
            End With
            ' Shallow clones copy the element and its attributes without children, giving empty
            ' header, caption-row and body shells that are passed to MoveChildren with
            ' nCloneColumn.
            eSubmatrix = eMatrix1.cloneNode(False)
            eRow = eSubmatrix.appendChild(eRow1.cloneNode(False))
            MoveChildren(eRow, eRow1, nCloneColumn)
            eCaption = eSubmatrix.appendChild(eElement2.cloneNode(False))
            eCaptionRow = eCaption.appendChild(eElement2.firstChild.cloneNode(False))
            MoveChildren(eCaptionRow, eElement2.firstChild, nCloneColumn)
            eBody = eSubmatrix.appendChild(eRows1.cloneNode(False))
            Dim r As Integer = 0
            ' The length is reread on each pass because rows can be removed inside the loop.
            Do While r < eRows1.childNodes.length
                eCell = eRows1.childNodes.item(r)
                eCell1 = eBody.appendChild(eCell.cloneNode(False))
                Call MoveChildren(eCell1, eCell, nCloneColumn)
                ' A row left with a single child has nothing past its first cell, so it is dropped
                ' from the original table. r steps back so the row that slides into its index is
                ' not skipped, while the copy already in the new body is kept.
                If eCell.childNodes.length = 1 Then
                    eCell.removeNode(True)
                    r -= 1
                End If
                r += 1
            Loop
            ' Inserting before the original caption builds the order caption, subtable, caption,
            ' subtable, and so on, ending with a caption and the original table.
            With CType(eMatrix, IHTMLDOMNode)
                .insertBefore(CType(eSubmatrix, IHTMLDOMNode), eElement1)
            End With

            iColumn = iColumn - nCloneColumn
        Loop

        ' These markers are what RepartitionMatrix and UnpartitionMatrix look for: the subtable
        ' right after the top caption is "first", and the original table with the leftover columns
        ' is "last".
        eFirstSubmatrix = eMatrix.firstChild.nextSibling
        eFirstSubmatrix.setAttribute("partition", "first")
        eMatrix1.setAttribute("partition", "last")

    End Sub

End Class

End Namespace
