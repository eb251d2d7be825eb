' Ties the program's tree views to a loaded HTML document: selecting a node resolves an element
' and shows it, its div and header descendants and its ancestors, and hides the div and header
' siblings at each level above it. It also reformats numbers after the decimal-place setting
' changes, rewrites variable cells as names or labels, and runs print and print preview through
' the browser control. TreeMatrix, TreeGroups and TreeBoot selections all end in
' SelectElementForModelGroupFromNode and then ShowElement, and a TreeMatrix selection first
' decides which of the other trees are enabled. Shared form state includes
' gMostRecentlyClickedElement, ColoredHtmlObject, the decimal-place settings with gFormatString,
' and NMouseMoves.
Option Compare Text
Option Explicit On
Imports ClassLibrary1.rr
Imports mshtml
Imports ClassLibrary1.modUtilities
Imports ClassLibrary1
Imports System.Reflection



Namespace PAAppViewer3
Partial Friend Class formclass_frmMain
    Inherits System.Windows.Forms.Form

    Const OLECMDID_CLEARSELECTION As Int32 = 18

    ''' <summary>
    ''' Adds Delta to the current count and keeps only results from 0 to 18; for example 2 with
    ''' Delta -3 gives -1, so nothing changes. Both copies of the setting are updated, and the
    ''' format string is rebuilt before the document is reformatted so gFormatString already holds
    ''' the new pattern.
    ''' </summary>
    Private Sub AddToDecimalPlaces(Delta As Int16)
        Dim NewValue As Int16 = Nonpersist.DecimalPlaces + Delta
        If NewValue >= 0 And NewValue <= 18 Then
            Nonpersist.DecimalPlaces = NewValue
            Persist.DecimalPlaces = Nonpersist.DecimalPlaces
            MakeFormatString()
            ReFormatNumbers(hbody)
        End If
    End Sub

    Private Sub SetDecimalPlaces()
        ' CInt throws on non-numeric combo text, and nothing here catches it, so the exception
        ' goes to the caller.
        Dim NewValue As Int32 = CInt(ComboBoxDecimals.Text)
        If NewValue >= 0 And NewValue <= 18 Then
            Nonpersist.DecimalPlaces = NewValue
            Persist.DecimalPlaces = Nonpersist.DecimalPlaces
            MakeFormatString()
            ' Unlike AddToDecimalPlaces, this path calls ReFormatNumbersBody rather than
            ' ReFormatNumbers.
            ReFormatNumbersBody(hbody)
        End If
    End Sub

    ''' <summary>
    ''' Builds the pattern from the count, for example 3 gives "#.000" and 0 gives "#.".
    ''' </summary>
    Private Sub MakeFormatString()
        gFormatString = "#." + New String("0"c, Nonpersist.DecimalPlaces)
    End Sub

    Private Sub Timer1_Tick(eventSender As Object, eventArgs As EventArgs) Handles Timer1.Tick
        On Error GoTo ErrorHandler
        ' The timer is switched off first, so the reformat after load runs on a single tick.
        Timer1.Enabled = False
        InitialReformatAfterLoad()
        Exit Sub
ErrorHandler:
        PushReport(Name, "Timer1_Timer")
    End Sub

    Private Sub SelectTree1NodeAndElement(Node As TreeNode)
        On Error GoTo ErrorHandler
        ' This replaces the handler set on the line above, so errors from ShowElement are ignored
        ' and ErrorHandler is not reached.
        On Error Resume Next
        ShowElement(Node.Tag) ' Relates to the node on top of another window
        Exit Sub
ErrorHandler:
        PushReport(Name, "SelectTree1NodeAndElement")
    End Sub

    ''' <summary>
    ''' A Nothing element hides the body node's first child instead. Either way the argument,
    ''' including Nothing, is stored as the most recently clicked element.
    ''' </summary>
    Public Sub ShowElement(emain As IHTMLElement)
        If emain Is Nothing Then
            GetBodyNode.firstChild.style.display = "none"
        Else
            ShowElementSelected(emain)
        End If
        gMostRecentlyClickedElement = emain
    End Sub

    Public Sub ShowElementSelected(emain As IHTMLElement)
        ' The subtree is made visible first, and then the walk up hides competing siblings. Errors
        ' in that walk are shown in a message box and not passed on.
        ShowElementAndChildren(emain)
        Try
            HideSiblingsShowAncestors(emain)
        Catch ex As Exception
            ShouldNeverOccur([MethodBase].GetCurrentMethod, ex.Message)
        End Try
    End Sub

    Public Sub ShowElementInContext(emain As IHTMLElement)
        HighlightOneElement(emain)
    End Sub

    ''' <summary>
    ''' Recurses upward until parentElement is Nothing. At each level it makes the element visible
    ''' and hides its div and header siblings. For body &gt; divA &gt; divB with divB selected,
    ''' divB's siblings are hidden, then divA is shown and its siblings hidden, then body.
    ''' </summary>
    Private Sub HideSiblingsShowAncestors(emain As IHTMLElement)
        Dim sibling As Object
        Dim e As IHTMLElement
        emain.style.display = ""
        If emain.parentElement Is Nothing Then
            Exit Sub
        End If
        For Each sibling In emain.parentElement.children
            Try
                ' The empty branch skips the element itself so it stays visible.
                If sibling Is emain Then
                ElseIf TypeOf sibling Is HTMLDivElement Or TypeOf sibling Is HTMLHeaderElement Then
                    e = sibling
                    e.style.display = "none"
                End If
            Catch ex As Exception
                ShouldNeverOccur([MethodBase].GetCurrentMethod, ex.Message)
            End Try
        Next
        HideSiblingsShowAncestors(emain.parentElement)
    End Sub

    Private Sub ShouldNeverOccur(x As System.Reflection.MethodBase)
        ShouldNeverOccur(x, "No additional information.")
    End Sub
    ''' <summary>
    ''' Shows a system-modal message box whose title carries the name of the failing method.
    ''' </summary>
    Private Sub ShouldNeverOccur(x As System.Reflection.MethodBase, message As String)
        MsgBox(message, MsgBoxStyle.SystemModal, "Should never occur in " + x.Name + "().")
    End Sub

    ''' <summary>
    ''' Descends only into div and header children, so other nodes keep their display value and
    ''' their descendants are not visited. An error in one child subtree is reported and the loop
    ''' goes on to the next child.
    ''' </summary>
    Private Sub ShowElementAndChildren(ee As IHTMLElement)
        Dim e As Object
        ee.style.display = ""
        For Each e In CType(ee, Object).childNodes
            If TypeOf e Is HTMLDivElement OrElse TypeOf e Is HTMLHeaderElement Then
                Try
                    ShowElementAndChildren(e)
                Catch ex As Exception
                    ShouldNeverOccur([MethodBase].GetCurrentMethod, ex.Message)
                End Try
            End If
        Next
    End Sub

    Public Sub StyleDisplayAll()
        ShowElementAndChildren(hbody)
    End Sub
    Public Sub HighlightOneTreeNode(aTreeNode As TreeNode)
        On Error GoTo ErrorHandler
        HighlightOneElement(CType(aTreeNode.Tag, IHTMLElement))
        Exit Sub
ErrorHandler:
        PushRaise(Name, "HighlightOneTreeNode")
    End Sub

    ''' <summary>
    ''' The static flag limits the first-child lookup to the first call.
    ''' </summary>
    Public Sub HighlightOneElement(HtmlObj As IHTMLElement, Optional BringToTop As Boolean = True)
        On Error GoTo ErrorHandler
        Static bLookedForFirstTime As Boolean
        Static eFirstBodyNode As IHTMLElement
        If Not bLookedForFirstTime Then
            bLookedForFirstTime = True
            eFirstBodyNode = FindFirstChildByAttribute(hbody.firstChild, "nodecaption", rr.xr("11245_execution time"))
            If eFirstBodyNode IsNot Nothing Then
            End If
        End If
        ' Re-highlighting the element that is already colored skips RemoveAnyHighlighting. Any
        ' other element clears the old highlight and becomes ColoredHtmlObject.
        If HtmlObj Is ColoredHtmlObject Then
        Else
            RemoveAnyHighlighting()
            ColoredHtmlObject = HtmlObj
        End If
        If Not ColoredHtmlObject Is Nothing Then
            LockWindowUpdate(Me.Handle.ToInt32)
            ' Errors from focus are ignored, and the handler is restored before the unlock, so
            ' LockWindowUpdate(0) still runs after a failed focus.
            On Error Resume Next
            ColoredHtmlObject.focus()
            On Error GoTo ErrorHandler
            LockWindowUpdate(0)
        End If
        Exit Sub
ErrorHandler:
        PushRaise(Name, "HighlightOneElement")
    End Sub

    Public Function AdjustCase(S As String) As String
        Dim i As Int32 : Dim J As Int32
        Dim ReturnString As String
        Dim Temp As String
        ' gPersistCase 0 keeps the text, 1 uppercases, 2 lowercases and 3 makes title case, and
        ' any other value returns "". In title case everything is lowercased, then the first
        ' character and each character after a space are uppercased, so "mean AGE score" becomes
        ' "Mean Age Score". Only spaces count as separators.
        Select Case gPersistCase
            Case 0
                ReturnString = S
            Case 1
                ReturnString = UCase(S)
            Case 2
                ReturnString = LCase(S)
            Case 3 ' Title
                Temp = LCase(S)
                J = Len(Temp)
                If J > 0 Then
                    Mid(Temp, 1, 1) = UCase(Mid(Temp, 1, 1))
                End If
                For i = 2 To J
                    If Mid(Temp, i - 1, 1) = " " Then
                        Mid(Temp, i, 1) = UCase(Mid(Temp, i, 1))
                    End If
                Next
                ReturnString = Temp
            Case Else
                ReturnString = ""
        End Select
        Return ReturnString
    End Function

    Public Sub DisplayVariableNamesOrLabels()
        Dim HourGlass As New CHourGlass
        ' A value of -1 in either setting leaves the document untouched.
        If gPersistNamesLabels = -1 Then
            Exit Sub
        ElseIf gPersistCase = -1 Then
            Exit Sub
        End If
        FindGroupNodes0(GroupNumber:=1, e:=DirectCast(hbody, IHTMLElement))
    End Sub
    ''' <summary>
    ''' Depth-first search in which a "group" element is processed and not searched further. It
    ''' returns True only when e itself is a group. Each non-group element numbers its group
    ''' children from 1, so for children [group, div holding a group, group] the groups get 1, 1 and
    ''' 2. Nothing returns False.
    ''' </summary>
    Private Function FindGroupNodes0(GroupNumber As Int32, e As IHTMLElement) As Boolean
        Dim GroupNum As Int32
        Dim EE As IHTMLElement
        Dim FoundOne As Boolean = False
        If e Is Nothing Then
            Exit Function
        End If
        If GetTheAttribute(e, "ntype") = "group" Then
            DisplayVariableNamesOrLabelsForGroup(GroupNumber, e)
            FoundOne = True
        Else
            GroupNum = 1
            For Each EE In e.children
                If FindGroupNodes0(GroupNum, EE) Then
                    GroupNum += 1
                End If
            Next
        End If
        Return FoundOne
    End Function
    Private Sub DisplayVariableNamesOrLabelsForGroup(GroupNumber As Int32, eGroup As IHTMLElement)
        Dim EE As IHTMLElement
        Dim GroupName As String
        Dim VarName, VarLabel As String
        ' A captioned group is chosen by its number, and an uncaptioned one falls back to the
        ' first group.
        GroupName = GetTheAttribute(eGroup, "nodecaption")
        If (GroupName) <> "" Then
            VariableLabeler.SelectGroupByNumber(GroupNumber)
        Else
            VariableLabeler.SelectFirstGroup()
        End If
        ' Walks every descendant. Each one with a vname attribute has its innerText replaced.
        For Each EE In eGroup.all
            If GetTheAttribute(EE, "vname") <> "" Then
                VarName = AdjustCase(GetTheAttribute(EE, "vname"))
                ' The label is looked up with the case-adjusted name, so the lookup depends on the
                ' case setting.
                VarLabel = AdjustCase(VariableLabeler.LabelFromName(VarName))
                If VarLabel = "" Then
                    EE.innerText = VarName
                Else
                    ' With name "AGE" and label "Age in years", mode 2 gives "AGE (Age in years)"
                    ' and mode 3 gives "Age in years (AGE)". Other modes leave the text as it was.
                    Select Case gPersistNamesLabels
                        Case 0
                            EE.innerText = VarName
                        Case 1
                            EE.innerText = VarLabel
                        Case 2
                            EE.innerText = VarName + " (" + VarLabel + ")"
                        Case 3
                            EE.innerText = VarLabel + " (" + VarName + ")"
                    End Select
                End If
            End If
        Next

    End Sub

    Private Sub DoPrint()
        ' Runs command 6 only when bit 2 of its queried status is set. Otherwise it shows a
        ' message.
        If wb1.ActiveXInstance.QueryStatusWB(6) And 2 Then
            wb1.ActiveXInstance.ExecWB(6, 0)
        Else
            MsgBox(rr.xr("11246_The Print command is unavailable."), MsgBoxStyle.SystemModal)
        End If
    End Sub

    Private Sub PreviewPage()
        On Error GoTo ErrorHandler
        If wb1.ActiveXInstance.QueryStatusWB(7) And 2 Then
            wb1.ActiveXInstance.ExecWB(7, 0)
        Else
            ' An unavailable command and a runtime error both end in the same message.
            GoTo ErrorHandler
        End If
        Exit Sub
ErrorHandler:
        MsgBox(rr.xr("11247_The Print Preview command is unavailable."), MsgBoxStyle.SystemModal)
    End Sub

    Private Sub TreeBoot_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TreeBoot.AfterSelect
        Dim Node As TreeNode = e.Node
        Try
            gClickedElement.HidePopup()
            ' A root node passes its selection to its first child. Setting SelectedNode raises
            ' AfterSelect again for that child, and that second pass refreshes the document.
            If Node.Level = 0 Then
                SelectNode(Node.FirstNode)
            Else
                If TypeOf (Node.Tag) Is HTMLDivElement Then
                    Dim eee As IHTMLElement = Node.Tag
                    If eee IsNot Nothing Then
                        If GetTheAttribute(eee, "ntype") = "bootstrapconfidence" Then
                            SelectNode(Node.FirstNode)
                            ' A bootstrapconfidence node also takes its first child's text.
                            Node.Text = Node.FirstNode.Text
                        End If
                    End If
                End If
                ' The document is refreshed from TreeMatrix's selected node, not from the TreeBoot
                ' node, and the matrix nodes are then recoloured.
                SelectElementForModelGroupFromNode(TreeMatrix.SelectedNode)
                GrayOutSomeMatrixNodes()
            End If
        Catch ex As Exception
            GEHandler(ex)
        End Try
    End Sub
    Private Sub TreeMatrix_MouseDown(sender As Object, e As MouseEventArgs) Handles TreeMatrix.MouseDown
        Try
            Dim Node As TreeNode
            ' Selects the node under the pointer for any mouse button that is pressed.
            Node = TreeMatrix.GetNodeAt(e.Location)
            If Node IsNot Nothing Then
                SelectNode(Node)
            End If
        Catch ex As Exception
            GEHandler(ex)
        End Try
    End Sub

    Private Sub TreeMatrix_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TreeMatrix.AfterSelect
        Dim Node As TreeNode = e.Node
        On Error GoTo ErrorHandler
        gClickedElement.HidePopup()
        ' The other trees are enabled or disabled before the element is shown.
        EnableDisableOtherTrees(Node)
        SelectElementForModelGroupFromNode(TreeMatrix.SelectedNode)
        Exit Sub
ErrorHandler:
        PushReport(Name, [MethodBase].GetCurrentMethod.Name)
    End Sub

    Private Sub SelectNode(aNode As TreeNode)
        ' Throws when the node is Nothing or not in a tree.
        aNode.TreeView.SelectedNode = aNode
    End Sub

    ''' <summary>
    ''' Selects the "Notes for Model" node when it exists and focuses TreeMatrix. Any exception is
    ''' silently dropped.
    ''' </summary>
    Friend Sub SelectInitialTreeNode()
        Dim Node As TreeNode
        Try
            Node = GetNodeNotesForModel()
            If Node IsNot Nothing Then
                SelectNode(Node)
            End If
            TreeMatrix.Focus()
        Catch ex As Exception

        End Try
    End Sub

    Private Function GetNodeNotesForModel() As TreeNode
        Dim Node As TreeNode
        Try
            For Each Node In TreeMatrix.Nodes(0).Nodes
                ' The node is found by its localized text. Option Compare Text makes this
                ' comparison, like the other string comparisons in the file, case-insensitive.
                If Node.Text = rr.xr("40879_Notes for Model") Then
                    Return Node
                End If
            Next
            ' Nothing is also returned when TreeMatrix has no root, because Nodes(0) throws and
            ' the Catch handles it.
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Walks up through parentNode and stops at a "model" or "top" element. A later, outer group
    ''' overwrites GroupName, so the outermost group below the model wins. Outputs that are not
    ''' found stay as passed in, which is why the caller sets them to "" first.
    ''' </summary>
    Private Sub GetGroupModelNames(eNode As IHTMLElement, ByRef GroupName As String, ByRef ModelName As String)
        Dim ee As IHTMLElement = eNode
        Dim sType As String
        While ee IsNot Nothing
            sType = GetTheAttribute(ee, "ntype")
            If sType = "group" Then
                GroupName = GetTheAttribute(ee, "nodecaption")
            ElseIf sType = "model" Then
                ModelName = GetTheAttribute(ee, "nodecaption")
                Exit While
            ElseIf sType = "top" Then
                Exit While
            End If
            ee = CType(ee, Object).parentNode
        End While
    End Sub
    Private Sub EnableDisableOtherTrees(Node As TreeNode)
        Dim ee As IHTMLElement = Node.Tag
        Dim sType = GetTheAttribute(ee, "ntype")
        ' TreeBoot starts disabled, and only the branches below can enable it.
        EnableDisableTree(TreeBoot, False)
        Dim GroupName, ModelName As String
        GroupName = "" : ModelName = ""
        GetGroupModelNames(ee, GroupName, ModelName)

        If GroupName <> "" Then
            EnableTreeGroups()
        Else
            EnableDisableTree(TreeGroups, False)
        End If
        If ModelName <> "" Then
            EnableTreeModels()
        Else
            EnableDisableTree(TreeModels, False)
        End If
        ' For these container types TreeBoot stays disabled, but its selection is reset to the
        ' first root's first child, which raises TreeBoot_AfterSelect.
        If sType = "estimates" Or sType = "matrices" Or sType = "scalars" Or sType = "samplemoments" Then
            If TreeBoot.Nodes.Count > 0 Then
                TreeBoot.SelectedNode = TreeBoot.Nodes(0).FirstNode
            End If
        ElseIf InSubtree(ee, "estimates") Or InSubtree(ee, "samplemoments") Then
            EnableDisableTree(TreeBoot, True)
        Else

        End If
    End Sub

    Private Sub EnableTreeModels()
        ' A tree with zero or one node is left in its current state.
        If TreeModels.Nodes.Count > 1 Then
            EnableDisableTree(TreeModels, True)
        End If
    End Sub

    Private Sub EnableTreeGroups()
        If TreeGroups.Nodes.Count > 1 Then
            EnableDisableTree(TreeGroups, True)
        End If
    End Sub

    ''' <summary>
    ''' The element itself is tested before its parentElement chain.
    ''' </summary>
    Private Function InSubtree(ehtml As IHTMLElement, sNType As String) As Boolean
        ' Returns true if you're in the subtree under the node with the indicated ntype.
        Dim NType As String
        Dim ee As IHTMLElement
        ee = ehtml
        While ee IsNot Nothing
            NType = GetTheAttribute(ee, "ntype")
            If NType = sNType Then
                Return True
            End If
            ee = ee.parentElement
        End While
        Return False
    End Function

    Private Sub EnableDisableTree(ByVal tv As TreeView, ByVal enable As Boolean)
        Dim Node As TreeNode
        ' Does nothing when the tree is already in the requested state. Only top-level nodes are
        ' recoloured, with the same two colours GrayOutSomeMatrixNodes uses.
        If tv.Enabled = enable Then
            Exit Sub
        End If
        If enable Then
            For Each Node In tv.Nodes
                Node.ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000008)
            Next
        Else
            For Each Node In tv.Nodes
                Node.ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000011)
            Next
        End If
        tv.Enabled = enable
    End Sub

    Private Function NTypeFromTreeNode(Node As TreeNode) As String
        On Error GoTo ErrorHandler
        ' Any failure, such as a Tag that is not an element, yields "".
        Return GetTheAttribute(CType(Node.Tag, IHTMLElement), "ntype")
ErrorHandler:
        Return ""
    End Function

    Private Sub GrayOutSomeMatrixNodes()
        Dim GroupNode As TreeNode
        Dim ElementNode As TreeNode
        Dim NType As String
        ' Only direct children of the first root with ntype "estimates" are scanned, and only
        ' their scalars and matrices children are recoloured.
        For Each GroupNode In TreeMatrix.Nodes(0).Nodes
            If NTypeFromTreeNode(GroupNode) = "estimates" Then
                ElementNode = GroupNode.FirstNode
                Do Until ElementNode Is Nothing
                    NType = NTypeFromTreeNode(ElementNode)
                    If NType = "scalars" Or NType = "matrices" Then
                        GrayOutSomeMatrixNodes(ElementNode)
                    End If
                    ElementNode = ElementNode.NextNode
                Loop
            End If
        Next
    End Sub

    Private Sub GrayOutSomeMatrixNodes(ScalarsOrMatricesNode As TreeNode)
        Dim Node As TreeNode
        Node = ScalarsOrMatricesNode.FirstNode
        Do Until Node Is Nothing
            ' A child is grayed when GetElementForModelGroupFromNode returns Nothing for it.
            If GetElementForModelGroupFromNode(Node) Is Nothing Then
                Node.ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000011)
            Else
                Node.ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000008)
            End If
            Node = Node.NextNode
        Loop
    End Sub

    Private Sub TreeGroups_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TreeGroups.AfterSelect
        On Error GoTo ErrorHandler
        gClickedElement.HidePopup()
        ' Like TreeBoot, this refreshes from TreeMatrix's selected node and then recolours it.
        SelectElementForModelGroupFromNode(TreeMatrix.SelectedNode)
        GrayOutSomeMatrixNodes()
        Exit Sub
ErrorHandler:
        PushReport(Name, "TreeGroups_AfterSelect")
    End Sub
    Private Sub TreeMatrix_MouseMove(eventSender As Object, eventArgs As MouseEventArgs) Handles TreeMatrix.MouseMove
        ' Mouse moves are ignored until loading has finished.
        If Not bFinishedLoading Then
            Exit Sub
        End If
        On Error GoTo ErrorHandler
        TreeMouseMove(TreeMatrix, eventArgs.Button)
        Exit Sub
ErrorHandler:
        PushReport(Name, "TreeMatrix_MouseMove")
    End Sub

    Private Function HtmlElementFromTreeNode(Node As TreeNode) As IHTMLElement
        On Error GoTo ErrorHandler
        ' A node that is Nothing or has a non-element Tag yields Nothing.
        Return Node.Tag
ErrorHandler:
        Return Nothing
    End Function

    Private Sub TreeMouseMove(Tree As TreeView, xButton As MouseButtons)
        On Error GoTo ErrorHandler
        Dim EdgDragSource As IHTMLElement
        ' The first three moves counted here do nothing. This method only increments the counter,
        ' so after that every move goes on.
        NMouseMoves += 1
        If NMouseMoves < 4 Then
            Exit Sub
        End If
        If xButton = Windows.Forms.MouseButtons.Left Then
            ' A True result from SelectSelectedTreeNode cancels the drag.
            If SelectSelectedTreeNode() Then
                Exit Sub
            End If
            EdgDragSource = HtmlElementFromTreeNode(Tree.SelectedNode)
            If Not EdgDragSource Is Nothing Then
                ' Starts a late-bound drag of the selected node's element and then empties the
                ' document selection.
                CType(EdgDragSource, Object).dragDrop()
                hdoc.selection.empty()
            End If
        End If
        Exit Sub
ErrorHandler:
        PushReport(Name, "TreeMouseMove")
    End Sub
    Private Sub SelectElementForModelGroupFromNode(Node As TreeNode)
        ' A Nothing result hides the body node's first child through ShowElement.
        ShowElement(GetElementForModelGroupFromNode(Node))
    End Sub
End Class
End Namespace
