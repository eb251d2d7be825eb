' Builds the navigator tree views (matrix, models, groups and bootstrap) from a viewer HTML
' document whose elements carry "ntype" and "nodecaption" attributes, storing each element in its
' TreeNode.Tag. When the browser finishes loading, the settings are reset, the trees are filled,
' default nodes are selected and document events are routed to the form. A matrix-tree node is
' then mapped to the matching element for the currently selected model, group and bootstrap node.
' It does this by recording captions up to the "top" element and replaying them downward.
' CountModelsAndGroups sets gNGroups, gNModels and gHaveBootstrapResults, which that mapping
' reads. Option Compare Text makes every string comparison here case-insensitive.
Option Compare Text

Imports System.Windows.Forms
Imports System.Diagnostics

Imports mshtml
Imports ClassLibrary1

Namespace PAAppViewer3
Partial Friend Class formclass_frmMain
    Inherits System.Windows.Forms.Form

#Region "Form globals"

    '  gHtmlString is a global variable  This is hack to do a multiple RAMs at once task.
    '  gHtmlString contains html string to be passed between forms or loaded into the browser object.
#End Region


#Region "Open and populate the navigator tree view"
    ''' <summary>
    ''' Returns Nothing for a Nothing node, or when any step fails. An example with the ancestor
    ''' chain A (the node's element), B, C (ntype "top"): CaptionColl becomes {A, B, C}. The replay
    ''' loop runs itest = 2, 1, finding TopElement's child captioned B and then that element's child
    ''' captioned A. Model and group steps are redirected to the siblings numbered by the TreeModels
    ''' and TreeGroups selections.
    ''' </summary>
    Private Function GetElementForModelGroupFromNode(Node As TreeNode) As IHTMLElement
        '  GetElementForModelGroupFromNode returns an html element in the matrix tree
        '    given a node in somewhere else, such as the estimates tree
        If Node Is Nothing Then
            Return Nothing
        End If
        ' Any runtime error jumps to L1, which reports it and returns the value assigned so far,
        ' initially Nothing.
        On Error GoTo L1
        GetElementForModelGroupFromNode = Nothing
        '  Return parent nodes back to top level in a collection
        Dim CaptionColl As Collection
        Dim CaptionString As String
        Dim e As IHTMLElement
        Dim NType As String
        Dim itest As Integer
        Dim bInEstimates As Boolean
        Dim bInModels As Boolean
        Dim bInGroups As Boolean
        CaptionColl = New Collection
        e = Node.Tag
        Do While Not (e Is Nothing)
            CaptionString = ""
            '  Although the select template does not have a good caption for the parameter
            '    estimate, the nodecaption field is still filled in with something constructed,
            '    i.e.  outfluence.  Why don't we have a good caption for parameters?
            On Error Resume Next
            ' If the caption read fails, CaptionString stays "" and is still added, so the
            ' collection keeps one entry per ancestor.
            CaptionString = GetTheAttribute(e, "nodecaption")
            On Error GoTo L1
            CaptionColl.Add(CaptionString)
            NType = GetTheAttribute(e, "ntype")
            Select Case NType
                Case "top"
                    Exit Do
                Case "models"
                    bInModels = True
                Case "groups"
                    bInGroups = True
                Case "estimates"
                    bInEstimates = True
            End Select
            e = e.parentElement
        Loop
        ' A node outside any models, groups or estimates branch does not vary by model or group,
        ' so its own element is the answer.
        If Not bInModels And Not bInGroups And Not bInEstimates Then
            GetElementForModelGroupFromNode = Node.Tag
            Exit Function
        End If
        ' With a single model, a single group and no bootstrap results, the stored element is
        ' already the only candidate.
        If Not gHaveBootstrapResults Then
            If gNGroups = 1 And gNModels = 1 Then
                GetElementForModelGroupFromNode = Node.Tag
                Exit Function
            End If
        End If
        Dim ModelNumber, GroupNumber As Integer
        ' SelectedNodeNumber is 1-based and returns 0 when no root node is selected, in which case
        ' the function returns Nothing.
        ModelNumber = SelectedNodeNumber(TreeModels)
        If ModelNumber = 0 Then
            Exit Function
        End If
        GroupNumber = SelectedNodeNumber(TreeGroups)
        If GroupNumber = 0 Then
            Exit Function
        End If
        Dim ElementForGroup As IHTMLElement = Nothing
        Dim ScalarInGroup As IHTMLElement = Nothing
        Dim MatrixInGroup As IHTMLElement = Nothing
        Dim SampleMomentsElement As IHTMLElement = Nothing
        e = TopElement
        ' Item Count is the caption of the "top" element itself, so the replay starts one below it
        ' from TopElement.
        For itest = CaptionColl.Count - 1 To 1 Step -1
            e = FindFirstChildByAttribute(e, "nodecaption", CaptionColl(itest))
            If e Is Nothing Then
                Exit Function
            End If
            ' The caption match finds the first model with that caption, and FindSiblingByNumber
            ' moves to the model the user selected. The group step below does the same with the
            ' group number.
            If GetTheAttribute(e, "ntype") = "model" Then
                e = FindSiblingByNumber(e, ModelNumber)
            End If
            If GetTheAttribute(e, "ntype") = "group" Then
                e = FindSiblingByNumber(e, GroupNumber)
                If e Is Nothing Then
                    Trace.Assert(False, "Should never occur in GetElementForModelGroupFromNode 2")
                    Exit Function
                End If
                ' The group element is kept as the base for the bootstrap paths built below.
                ElementForGroup = e
            End If
            ' Records which container kind the path went through; this decides which bootstrap
            ' subtree mirrors the estimate.
            If GetTheAttribute(e, "ntype") = "samplemoments" Then
                SampleMomentsElement = e
            ElseIf GetTheAttribute(e, "ntype") = "scalars" Then
                ScalarInGroup = e
            ElseIf GetTheAttribute(e, "ntype") = "matrices" Then
                MatrixInGroup = e
            End If
        Next itest
        '  Now deal with the bootstrap node, if necessary
        Dim bTreeJustCreated As Boolean
        ' The bootstrap tree counts as "just created" when it is empty, disabled, or has its
        ' "Estimates" child (the first child of the root) selected. In those cases the plain
        ' estimate element e is returned. Nodes(0) is only touched in the Else branch, where the
        ' tree has nodes.
        If TreeBoot.Nodes.Count = 0 Or Not TreeBoot.Enabled Then
            bTreeJustCreated = True
        Else
            bTreeJustCreated = TreeBoot.SelectedNode Is TreeBoot.Nodes(0).FirstNode
        End If
        If bTreeJustCreated Then
            '  Do nothing
            GetElementForModelGroupFromNode = e
        Else
            Dim eTreeBootSelectedNode As IHTMLElement
            Dim eBootElement As IHTMLElement
            ' CaptionString is reused here to hold the caption of the selected bootstrap node,
            ' which the ppml cases use further down.
            eTreeBootSelectedNode = TreeBoot.SelectedNode.Tag
            Dim sBootstrapType As String
            sBootstrapType = GetTheAttribute(eTreeBootSelectedNode, "ntype")
            CaptionString = GetTheAttribute(eTreeBootSelectedNode, "nodecaption")
            Select Case sBootstrapType
                Case "bootstrapstandarderrors"
                    '  So there are bootstrap standard errors for each model/group, each with possibly multiple matrices
                    '  If there are matrices, then the scalars, if they exist, are embedded in the matrices
                    If Not MatrixInGroup Is Nothing Then
                        ' The bootstrap counterpart lives under the same group:
                        ' bootstrap\bootstrapstandarderrors\matrices, then the child whose caption
                        ' equals that of the estimate element e.
                        eBootElement = NodeTypePath(ElementForGroup, "bootstrap\bootstrapstandarderrors\matrices")
                        eBootElement = NodeCaptionPath(eBootElement, GetTheAttribute(e, "nodecaption"))
                        GetElementForModelGroupFromNode = eBootElement
                    ElseIf Not ScalarInGroup Is Nothing Then
                        eBootElement = NodeTypePath(ElementForGroup, "bootstrap\bootstrapstandarderrors\scalars")
                        eBootElement = NodeCaptionPath(eBootElement, GetTheAttribute(e, "nodecaption"))
                        GetElementForModelGroupFromNode = eBootElement
                    ElseIf Not SampleMomentsElement Is Nothing Then
                        ' Sample moments are not tied to a model, so the lookup starts at the
                        ' first model's group path and then steps to the GroupNumber-th group. For
                        ' example, with GroupNumber 2 it uses the second group of the first model.
                        eBootElement = NodeTypePath(hbody, "top\models\model\group")
                        eBootElement = FindSiblingByNumber(eBootElement, GroupNumber)
                        eBootElement = NodeTypePath(eBootElement, "bootstrap\bootstrapstandarderrors\matrices")
                        eBootElement = NodeCaptionPath(eBootElement, GetTheAttribute(e, "nodecaption"))
                        GetElementForModelGroupFromNode = eBootElement
                    End If
                Case "bootstrapconfidence"
                    ' Selecting the confidence-interval root itself maps to no element, so Nothing
                    ' is returned.
                    Exit Function
                Case "ppml", "biascorrected", "percentile"
                    Dim sBootstrapsSubType As String
                    ' biascorrected and percentile name their own subtree. A ppml node takes the
                    ' subtype from its parent bootstrap node's element, read late-bound.
                    If sBootstrapType <> "ppml" Then
                        sBootstrapsSubType = sBootstrapType
                    Else
                        sBootstrapsSubType = TreeBoot.SelectedNode.Parent.Tag.nType
                    End If
                    If Not MatrixInGroup Is Nothing Then
                        eBootElement = NodeTypePath(ElementForGroup, "bootstrap\bootstrapconfidence\" & sBootstrapsSubType & "\matrices")
                        eBootElement = NodeCaptionPath(eBootElement, GetTheAttribute(e, "nodecaption"))
                        '  If the selected node is a ppml node, then "load" to the appropriate
                        '    matrix in the Estimates tree.
                        If sBootstrapType = "ppml" Then eBootElement = NodeCaptionPath(eBootElement, CaptionString)
                        GetElementForModelGroupFromNode = eBootElement
                    ElseIf Not ScalarInGroup Is Nothing Then
                        eBootElement = NodeTypePath(ElementForGroup, "bootstrap\bootstrapconfidence\" & sBootstrapsSubType & "\scalars")
                        eBootElement = NodeCaptionPath(eBootElement, GetTheAttribute(e, "nodecaption"))
                        GetElementForModelGroupFromNode = eBootElement
                    ElseIf Not SampleMomentsElement Is Nothing Then
                        eBootElement = NodeTypePath(hbody, "top\models\model\group")
                        eBootElement = FindSiblingByNumber(eBootElement, GroupNumber)
                        eBootElement = NodeTypePath(eBootElement, "bootstrap\bootstrapconfidence\" & sBootstrapsSubType & "\matrices")
                        eBootElement = NodeCaptionPath(eBootElement, GetTheAttribute(e, "nodecaption"))
                        '  If the selected node is a ppml node, then "load" to the appropriate
                        '    matrix in the Estimates tree.
                        If sBootstrapType = "ppml" Then eBootElement = NodeCaptionPath(eBootElement, CaptionString)
                        GetElementForModelGroupFromNode = eBootElement
                    Else
                        ' Reached only when the path passed through none of matrices, scalars or
                        ' sample moments.
                        Trace.Assert(False, "Should never occur in GetElementForModelGroupFromNode 3")
                        GetElementForModelGroupFromNode = Nothing
                    End If
            End Select
        End If
        Exit Function
L1:
        YHandler.PushReport(Me.Name, "GetElementForModelGroupFromNode")
    End Function

    ''' <summary>
    ''' Returns the SiblingNumber-th sibling (1-based) that has the same ntype as eStarting,
    ''' whatever its position. For example, with siblings [model, x, model, model], starting at the
    ''' last one and asking for 2: the rewind stops at the first model, and the forward walk counts
    ''' 1, skips x, and counts 2 at the second model. Zero, negative or too-large numbers walk off
    ''' the end and return Nothing.
    ''' </summary>
    Private Function FindSiblingByNumber(eStarting As IHTMLElement, SiblingNumber As Integer) As IHTMLElement
        Dim SiblingCount As Integer
        Dim nType As String
        Dim eLastSiblingSeen As IHTMLElement
        nType = GetTheAttribute(eStarting, "ntype")
        FindSiblingByNumber = eStarting
        eLastSiblingSeen = eStarting
        '  Now find the earliest sibling of the starting element
        '   This may, in fact, be the target.
        Do
            ' Late-bound previousSibling rewinds to the earliest sibling, remembering the last one
            ' seen with a matching ntype.
            FindSiblingByNumber = CObj(FindSiblingByNumber).previousSibling
            If FindSiblingByNumber Is Nothing Then Exit Do
            If GetTheAttribute(FindSiblingByNumber, "ntype") = nType Then eLastSiblingSeen = FindSiblingByNumber
        Loop
        FindSiblingByNumber = eLastSiblingSeen
        SiblingCount = 1
        Do
            If SiblingCount = SiblingNumber Then Exit Do
            FindSiblingByNumber = CObj(FindSiblingByNumber).nextSibling
            If FindSiblingByNumber Is Nothing Then Exit Do
            If GetTheAttribute(FindSiblingByNumber, "ntype") = nType Then SiblingCount = SiblingCount + 1
        Loop
    End Function

    ''' <summary>
    ''' Walks up the parent chain until an element with ntype "top" or the root is reached; it
    ''' changes no state.
    ''' </summary>
    Private Sub DisplayAncestors(e As IHTMLElement)
        Do While Not e Is Nothing
            If GetTheAttribute(e, "ntype") = "top" Then Exit Sub
            e = e.parentElement
        Loop
    End Sub

    ''' <summary>
    ''' Only root-level nodes are examined, so the result is the 1-based position of the selected
    ''' root node, or 0 when none is selected.
    ''' </summary>
    Private Function SelectedNodeNumber(Tree1 As TreeView) As Integer
        Dim i As Integer
        For i = 0 To Tree1.Nodes.Count - 1
            If Tree1.Nodes.Item(i).IsSelected Then
                SelectedNodeNumber = i + 1
                Exit For
            End If
        Next i
    End Function

    ''' <summary>
    ''' Re-resolves the element for the current matrix node under the newly selected model, then
    ''' updates which matrix nodes are grayed out.
    ''' </summary>
    Private Sub TreeModels_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeModels.AfterSelect
        On Error GoTo L0
        gClickedElement.HidePopup()
        Call SelectElementForModelGroupFromNode(TreeMatrix.SelectedNode)
        '  Display the nodes in the Matrix tree as appropriate, given whether the method is normal, PPML, bootstrap OR jackknife,
        '    and given whether the type of model is simple or a mean and covariance model.
        Call GrayOutSomeMatrixNodes()
        Exit Sub
L0:
        YHandler.PushReport(Me.Name, "TreeModels_NodeClick")
    End Sub

    Private Sub wb1_Navigating(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles wb1.Navigating
        '  This handles the problem that occurs when people click on hyper-links in a page
        '  being viewed in the application.
        Dim cancel As String
        Dim strUrl As String
        Dim targetFrameName As String
        strUrl = eventArgs.Url.ToString
        targetFrameName = eventArgs.TargetFrameName
        cancel = eventArgs.Cancel
        On Error GoTo L0
        If strUrl = "http:///" Then
            eventArgs.Cancel = True
            Exit Sub
        End If
        Exit Sub
L0:
        YHandler.PushReport(Me.Name, "wb1_BeforeNavigate2")
    End Sub
    ''' <summary>
    ''' After NewHtmlString takes the text, the form is repainted and the trees are rebuilt through
    ''' RefreshTrees.
    ''' </summary>
    Sub AppendHtmlString(S As String)
        Call NewHtmlString(S)
        Refresh()
        Call RefreshTrees()
    End Sub

    ''' <summary>
    ''' Runs for each completed load. Placeholder and empty URLs are ignored, the start page only
    ''' flushes pending HTML, and a real viewer document resets options and rebuilds the navigator.
    ''' </summary>
    Private Sub WB1_DocumentCompleted(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles wb1.DocumentCompleted
        Dim strUrl As String
        strUrl = eventArgs.Url.ToString
        On Error GoTo L0
        '  Ignore most document completa
        If strUrl = "http:///" Then Exit Sub
        If strUrl = "" Then Exit Sub
        FirstPartOfDocumentComplete(strUrl)
        If strUrl = InitialURL1 Then
            '  Don't try to initialize or access viewer HTML
            '  is you are just starting the application.
            If gHtmlString <> "" Then
                ' gHtmlString is cleared right after use, so the pending HTML is appended only
                ' once even if the start page completes again.
                Call AppendHtmlString(gHtmlString)
                gHtmlString = ""
            End If
            Exit Sub
        End If
        Dim PathObject As CPathDivide
        PathObject = New CPathDivide(strUrl)
        ' A URL whose file name matches the start page is skipped as well, even when the full URL
        ' string differs.
        If PathObject.NamePlusExtension = InitialURLFileName1 Then
            Exit Sub
        End If
        DocumentCompleted = True
        If wb1 Is Nothing Then Exit Sub
        If strUrl = "" Then Exit Sub
        If frmDiagnostic Is Nothing Then frmDiagnostic = New formclass_frmDiagnostic
        frmDiagnostic.Say("wb1 doccomplete: " & strUrl)
        ' Persisted case and name/label choices return to index 0. IgnoreEvents keeps the options
        ' form from reacting while its radio buttons are set in code.
        gPersistCase = 0
        gPersistNamesLabels = 0
        If frmOptions Is Nothing Then frmOptions = New formclass_frmOptions
        frmOptions.IgnoreEvents = True
        frmOptions.GetRadioCase(gPersistCase).Checked = True
        frmOptions.GetRadioNameLabel(gPersistNamesLabels).Checked = True
        frmOptions.IgnoreEvents = False
        If frmMain.ComboBoxColumns.Items.Count > 0 Then
            '  Relabel the scalar table to the last column in the scalar table
            frmMain.ComboBoxColumns.SelectedIndex = 0
        End If
        ' Passing Nothing makes the tree build start from the body's first child node.
        Call HtmlToNavigator(Nothing)
        Call frmMain.SelectInitialTreeNode()
        ' Runs on every completed viewer load, after the trees are built and the first node is
        ' selected.
        Call AddHandlers()
        Exit Sub
L0:
        YHandler.PushReport(Me.Name, System.Reflection.MethodBase.GetCurrentMethod.Name)
    End Sub

    ''' <summary>
    ''' One DHTMLEventHandler serves four document events; its Handler delegate sends all of them to
    ''' WebBrowserGenericEvent, which sorts them by event type.
    ''' </summary>
    Private Sub AddHandlers()
        If hdoc Is Nothing Then Exit Sub
        Dim d As DHTMLEventHandler
        d = New DHTMLEventHandler(hdoc)
        d.Handler = AddressOf WebBrowserGenericEvent

        hdoc.onclick = d
        hdoc.onkeyup = d
        hdoc.onmouseover = d
        hdoc.onmouseup = d

    End Sub

    Private Sub WebBrowserGenericEvent(ByVal e As IHTMLEventObj)
        ' Setting returnValue to True leaves the browser's default action in place. Each event is
        ' forwarded only when its source lies inside the element that handles it.
        e.returnValue = True
        Select Case e.type
            Case "click"
                If IsDescendantOf(e.srcElement, hbody) Then hbody_onclick()
            Case "keyup"
                If IsDescendantOf(e.srcElement, hbody) Then hbody_onkeyup()
            Case "mouseover"
                If IsDescendantOf(e.srcElement, TopElement) Then TopElement_onmouseover()
            Case "mouseup"
                If IsDescendantOf(e.srcElement, ColoredHtmlObject) Then ColoredHtmlObject_onmouseup()
        End Select
    End Sub

    ''' <summary>
    ''' An element counts as its own descendant. A Nothing ancestor is never matched, so the result
    ''' is then False.
    ''' </summary>
    Private Function IsDescendantOf(possibleDescendant As IHTMLElement, possibleAncestor As IHTMLElement) As Boolean
        Dim eTest As IHTMLElement
        eTest = possibleDescendant
        Do While Not eTest Is Nothing
            If eTest Is possibleAncestor Then
                IsDescendantOf = True
                Exit Function
            End If
            eTest = eTest.parentElement
        Loop
        IsDescendantOf = False

    End Function

    ''' <summary>
    ''' Expands only the first root node; the matrix tree must have at least one root node, or
    ''' Nodes(0) throws.
    ''' </summary>
    Private Sub ExpandSomeMatrixTreeNodes()
        Dim Node As TreeNode
        Node = TreeMatrix.Nodes(0)
        Node.Expand()
    End Sub

    ''' <summary>
    ''' Accepts every URL.
    ''' </summary>
    Private Function IsViewerFile(URL As String) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The "version" attribute must be present and, as an integer, at least the viewer's version
    ''' number. For example, "5" against viewer version 6 gives False, while "7" gives True. A
    ''' non-numeric value makes CInt throw.
    ''' </summary>
    Private Function FileVersionIsOK(e As IHTMLElement) As Boolean
        '  This is here so that in the future we can load old templates.
        Dim sVersion As String
        FileVersionIsOK = False
        sVersion = GetTheAttribute(e, "version")
        If sVersion <> "" Then
            If CInt(sVersion) >= MOutputViewer.ViewerVersionNumber() Then FileVersionIsOK = True
        End If
    End Function

#Region "Convert the navigator node in the HTML page to tree views"
    ''' <summary>
    ''' The order matters. The trees are filled first and their default nodes selected, including
    ''' the bootstrap "Estimates" child. Labels are loaded before the first matrix node is resolved,
    ''' and the model and group counts are taken last. An obsolete file gets only a message and no
    ''' trees.
    ''' </summary>
    Public Sub HtmlToNavigator(eBaseNode As IHTMLElement)
        If FileVersionIsOK(hbody.firstChild) Then
            Call HtmlToTree(eBaseNode)
            If TreeBoot.Nodes.Count > 0 Then Call SelectNode(TreeBoot.Nodes(0).FirstNode)
            If TreeGroups.Nodes.Count > 0 Then Call SelectNode(TreeGroups.Nodes(0))
            If TreeMatrix.Nodes.Count > 0 Then Call SelectNode(TreeMatrix.Nodes(0).FirstNode)
            If TreeModels.Nodes.Count > 0 Then Call SelectNode(TreeModels.Nodes(0))
            VariableLabeler.GetVariableLabels()
            If TreeMatrix.Nodes.Count > 0 Then Call SelectElementForModelGroupFromNode(TreeMatrix.Nodes(0).FirstNode)
            Call CountModelsAndGroups()
        Else
            MsgBox(rr.xr("11248_This output file is in an obsolete format. It can be viewed. However, some features of the output viewer will be unavailable."), MsgBoxStyle.SystemModal)
        End If
    End Sub
    ''' <summary>
    ''' Only direct children with the matching ntype are counted. The bootstrap check looks under
    ''' the first model element reached through top\models\model.
    ''' </summary>
    Private Sub CountModelsAndGroups()
        '  This sub counts the groups and models in the final navigator.
        '  It is used for determining if bootstrap confidence interval tables
        '    should appear unconditionally.
        Dim eGroups As IHTMLElement
        Dim eGroup As IHTMLElement
        Dim eModels As IHTMLElement
        Dim eModel As IHTMLElement
        Dim eBootstrap As IHTMLElement
        gNGroups = 0
        eGroups = NodeTypePath(hbody, "top\groups")
        If Not eGroups Is Nothing Then
            For Each eGroup In eGroups.children
                If GetTheAttribute(eGroup, "ntype") = "group" Then gNGroups = gNGroups + 1
            Next
        End If
        gNModels = 0
        eModels = NodeTypePath(hbody, "top\models")
        If Not eModels Is Nothing Then
            For Each eModel In eModels.children
                If GetTheAttribute(eModel, "ntype") = "model" Then gNModels = gNModels + 1
            Next
        End If
        eBootstrap = NodeTypePath(hbody, "top\models\model\bootstrap")
        gHaveBootstrapResults = Not eBootstrap Is Nothing
    End Sub

    ''' <summary>
    ''' LockWindowUpdate on the form's handle suppresses redraw while the trees fill; passing 0
    ''' releases the lock.
    ''' </summary>
    Private Sub HtmlToTree(eBaseNode As IHTMLElement)
        LockWindowUpdate(Me.Handle.ToInt32)
        HtmlToTree_0(eBaseNode)
        LockWindowUpdate(0)
    End Sub

    ''' <summary>
    ''' An empty body builds nothing. Otherwise the matrix, models and groups trees are filled
    ''' first, then the bootstrap tree, then the first matrix root is expanded.
    ''' </summary>
    Private Sub HtmlToTree_0(eBaseNode As IHTMLElement)
        Dim e As IHTMLElement
        If eBaseNode Is Nothing Then
            If hbody.childNodes.length = 0 Then Exit Sub
            e = hbody.childNodes(0)
        Else
            e = eBaseNode
        End If
        Call AddBranchToMatrixTree(e, Nothing)
        Call AddMoreBootNodes()
        Call ExpandSomeMatrixTreeNodes()
    End Sub

    ''' <summary>
    ''' Runs only when the first model's first group has a bootstrap child. The root is
    ''' "Estimates/Bootstrap", and its first child is the plain "Estimates" node, which the
    ''' selection logic compares against. The standard-errors and confidence nodes follow it.
    ''' </summary>
    Private Sub AddMoreBootNodes()
        Dim eBoot As IHTMLElement
        Dim nodeBoot As TreeNode
        eBoot = NodeTypePath(hbody.firstChild, "models\model\group\bootstrap")
        If eBoot IsNot Nothing Then
            Dim eStandardErrors As IHTMLElement
            Dim eConfidenceIntervals As IHTMLElement
            Dim eDistribution As IHTMLElement
            Dim eDistributionsNode As IHTMLElement
            Dim nodeConfidence As TreeNode
            Dim nodeDistributions As TreeNode
            nodeBoot = TreeBoot.Nodes.Add(rr.xr("11249_Estimates/Bootstrap"))
            nodeBoot.Expand()
            nodeBoot.Nodes.Add(rr.xr("11250_Estimates"))

            eStandardErrors = NodeTypePath(eBoot, "bootstrapstandarderrors")
            If eStandardErrors IsNot Nothing Then
                '  We can simply add the children in this case, as the names of the models and groups
                '    in the parameter estimates will match the names in the parameter bootstraps.
                '    No dynamic renumbering will occur.
                AddNodeToTree(TreeBoot, eStandardErrors, nodeBoot)
            End If

            ' The confidence node gets biascorrected and percentile children when present, each
            ' filled with the children of its first matrix; these become the ppml nodes handled in
            ' the mapping function.
            eConfidenceIntervals = NodeTypePath(eBoot, "bootstrapconfidence")
            If eConfidenceIntervals IsNot Nothing Then
                nodeConfidence = AddNodeToTree(TreeBoot, eConfidenceIntervals, nodeBoot)

                eDistributionsNode = NodeTypePath(eConfidenceIntervals, "biascorrected")
                If eDistributionsNode IsNot Nothing Then
                    nodeDistributions = AddNodeToTree(TreeBoot, eDistributionsNode, nodeConfidence)
                    eDistribution = NodeTypePath(eDistributionsNode, "matrices\matrix")
                    If eDistribution IsNot Nothing Then AddChildrenToTree(TreeBoot, eDistribution, nodeDistributions)
                End If

                eDistributionsNode = NodeTypePath(eConfidenceIntervals, "percentile")
                If eDistributionsNode IsNot Nothing Then
                    nodeDistributions = AddNodeToTree(TreeBoot, eDistributionsNode, nodeConfidence)
                    eDistribution = NodeTypePath(eDistributionsNode, "matrices\matrix")
                    If eDistribution IsNot Nothing Then AddChildrenToTree(TreeBoot, eDistribution, nodeDistributions)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each backslash-separated segment selects the first direct child with that ntype. For
    ''' example, "top\models" from hbody finds the body's first "top" child, then that element's
    ''' first "models" child. A missing step returns Nothing.
    ''' </summary>
    Private Function NodeTypePath(StartingElement As IHTMLElement, APath As String) As IHTMLElement
        '  This function takes a starting node and a path and uses the node and path
        '    generate a list of html elements (through the first sub levels of each node)
        '    in the path.
        Dim arrPath() As String
        arrPath = Split(APath, "\")
        Dim NumberOfElements, iElement As Integer

        NumberOfElements = UBound(arrPath)
        NodeTypePath = StartingElement
        For iElement = 0 To NumberOfElements
            If NodeTypePath Is Nothing Then
                Exit Function
            End If
            NodeTypePath = FindFirstChildByAttribute(NodeTypePath, "ntype", arrPath(iElement))
        Next
    End Function
    ''' <summary>
    ''' Works like NodeTypePath but matches on nodecaption; a caption containing a backslash is
    ''' treated as two steps.
    ''' </summary>
    Private Function NodeCaptionPath(StartingElement As IHTMLElement, APath As String) As IHTMLElement
        '  This function takes a starting node and a path and uses the node and path
        '    generate a list of html elements (through the first sub levels of each node)
        '    in the path.
        Dim arrPath() As String
        arrPath = Split(APath, "\")
        Dim NumberOfElements, iElement As Integer

        NumberOfElements = UBound(arrPath)
        NodeCaptionPath = StartingElement
        For iElement = 0 To NumberOfElements
            If NodeCaptionPath Is Nothing Then
                Exit Function
            End If
            NodeCaptionPath = FindFirstChildByAttribute(NodeCaptionPath, "nodecaption", arrPath(iElement))
        Next
    End Function

    ''' <summary>
    ''' Scans all child nodes in document order and returns the first whose attribute equals the
    ''' value, compared case-insensitively. A runtime error during the scan, such as a Nothing
    ''' starting element, ends it with Nothing.
    ''' </summary>
    Private Function FindFirstChildByAttribute(StartingElement As IHTMLElement, AttributeName As String, AttributeValue As String) As IHTMLElement
        Dim eChild As IHTMLElement

        FindFirstChildByAttribute = Nothing
        On Error GoTo L0
        For Each eChild In CObj(StartingElement).childNodes
            If GetTheAttribute(eChild, AttributeName) = AttributeValue Then
                FindFirstChildByAttribute = eChild
                Exit Function
            End If
        Next
        Exit Function
L0:
    End Function



    ''' <summary>
    ''' Adds a single node with no children, captioned by nodecaption or else appname, with the
    ''' element in Tag. If both attributes are empty, nothing is added and Nothing is returned.
    ''' </summary>
    Private Function AddNodeToTree(TreeView1 As TreeView, HtmlNode As IHTMLElement, aTreeNode As TreeNode) As TreeNode
        Dim NodeName As String
        AddNodeToTree = Nothing

        NodeName = GetTheAttribute(HtmlNode, "nodecaption")
        If NodeName = "" Then NodeName = GetTheAttribute(HtmlNode, "appname")
        If NodeName = "" Then
            Exit Function
        End If
        Dim SubNode As TreeNode
        If aTreeNode Is Nothing Then
            SubNode = TreeView1.Nodes.Add("")
        Else
            SubNode = aTreeNode.Nodes.Add("")
        End If
        SubNode.Text = NodeName
        SubNode.Tag = HtmlNode
        AddNodeToTree = SubNode
        Trace.Assert(Not (AddNodeToTree Is Nothing), "Should never occur in AddNodeToTree")
    End Function

    ''' <summary>
    ''' Copies the element and its whole subtree recursively. An element with neither caption nor
    ''' appname is skipped together with all its descendants.
    ''' </summary>
    Private Sub AddBranchToTree(TreeView1 As TreeView, HtmlNode As IHTMLElement, aTreeNode As TreeNode)
        Dim hc As IHTMLDOMChildrenCollection
        Dim iChild As Integer
        Dim NodeName As String
        Dim NewTreeNode As TreeNode

        NodeName = GetTheAttribute(HtmlNode, "nodecaption")
        If NodeName = "" Then
            NodeName = GetTheAttribute(HtmlNode, "appname")
        End If
        If NodeName = "" Then
            '  Skip empty nodes
            Exit Sub
        End If
        If aTreeNode Is Nothing Then
            NewTreeNode = New TreeNode
            TreeView1.Nodes.Add(NewTreeNode)
        Else
            NewTreeNode = aTreeNode.Nodes.Add("")
        End If
        NewTreeNode.Text = NodeName
        NewTreeNode.Tag = HtmlNode
        hc = CObj(HtmlNode).childNodes
        For iChild = 0 To hc.length - 1
            ' A child that fails to convert is skipped while its siblings are still added.
            On Error Resume Next
            Call AddBranchToTree(TreeView1, hc.item(iChild), NewTreeNode)
        Next
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' The Static counters persist between calls and reset only when a "top" element is processed,
    ''' so a build must start at the top element. The models and groups containers create no matrix
    ''' node of their own.
    ''' </summary>
    Private Sub AddBranchToMatrixTree(HtmlNode As IHTMLElement, aTreeNode As TreeNode)
        Static nModelsNodes As Integer
        Static nGroupsNodes As Integer
        Static nModel As Integer
        Static nGroup As Integer
        Dim NodeName As String
        Dim NewTreeNode As TreeNode
        Dim NType As String
        Dim eBootstrapSummary As IHTMLElement

        NodeName = GetTheAttribute(HtmlNode, "nodecaption")
        If NodeName = "" Then
            ' Skip empty nodes
            Exit Sub
            '  Note that this is only called to create the initial display tree, so
            '   we don't have to worry about closed branches or the cases of models or
            '   groups aded after initial creation.
        End If
        NType = GetTheAttribute(HtmlNode, "ntype")
        If NType = "top" Then
            nModelsNodes = 0
            nGroupsNodes = 0
            nModel = 0
            nGroup = 0
        End If
        If NType = "models" Then
            nModelsNodes = nModelsNodes + 1
            nGroup = 0
            nModel = 0
            Call AddDescendantsToMatrixTree(HtmlNode, aTreeNode)
        ElseIf NType = "groups" Then
            '  So if there are two models and no groups, there will be a node
            '    in the groups tree, no name yet.
            nGroupsNodes = nGroupsNodes + 1
            '  Note that no children of the group node will be added at this time,
            '    so assume they were added way below at the SingleGroupModel node.
            '    and the MultiGroupModel node.
            Call AddDescendantsToMatrixTree(HtmlNode, aTreeNode)
        ElseIf NType = "model" Then
            nModel = nModel + 1
            ' Each model element adds one root node to TreeModels, in document order, which gives
            ' the numbering used by SelectedNodeNumber.
            TreeModels.Nodes.Add("").Text = GetTheAttribute(HtmlNode, "nodecaption")
            Call AddDescendantsToMatrixTree(HtmlNode, aTreeNode)
        ElseIf NType = "group" Then
            nGroup = nGroup + 1
            ' Groups fill TreeGroups only before any models container has been seen since the last
            ' top element, so groups nested inside models are not listed twice.
            If nModelsNodes = 0 Then
                TreeGroups.Nodes.Add("").Text = GetTheAttribute(HtmlNode, "nodecaption")
            End If
            Call AddDescendantsToMatrixTree(HtmlNode, aTreeNode)
        ElseIf NType = "bootstrap" Then
            '  The bootstrap summary will appear in both trees.
            eBootstrapSummary = FindFirstChildByAttribute(HtmlNode, "ntype", "bootstrapsummary")
            If Not eBootstrapSummary Is Nothing Then
                ' Each summary branch replaces any earlier copy under the first matrix root, so
                ' the copy from the last bootstrap element processed remains. The matrix tree must
                ' already have a root node.
                RemoveAnyExistingSubNode(TreeMatrix, TreeMatrix.Nodes(0), "bootstrapsummary")
                Call AddBranchToTree(TreeMatrix, eBootstrapSummary, TreeMatrix.Nodes(0))
            End If

            '  Also start bollenstine info.
            eBootstrapSummary = FindFirstChildByAttribute(HtmlNode, "ntype", "bollenstine")
            If Not eBootstrapSummary Is Nothing Then
                RemoveAnyExistingSubNode(TreeMatrix, TreeMatrix.Nodes(0), "bollenstine")
                Call AddBranchToTree(TreeMatrix, eBootstrapSummary, TreeMatrix.Nodes(0))
            End If

            eBootstrapSummary = FindFirstChildByAttribute(HtmlNode, "ntype", "bootstrapdistributions")
            If Not eBootstrapSummary Is Nothing Then
                RemoveAnyExistingSubNode(TreeMatrix, TreeMatrix.Nodes(0), "bootstrapdistributions")
                Call AddBranchToTree(TreeMatrix, eBootstrapSummary, TreeMatrix.Nodes(0))
            End If

            eBootstrapSummary = FindFirstChildByAttribute(HtmlNode, "ntype", "bootstrapdetails")
            If Not eBootstrapSummary Is Nothing Then
                RemoveAnyExistingSubNode(TreeMatrix, TreeMatrix.Nodes(0), "bootstrapdetails")
                Call AddBranchToTree(TreeMatrix, eBootstrapSummary, TreeMatrix.Nodes(0))
            End If
        Else
            If aTreeNode Is Nothing Then
                NewTreeNode = TreeMatrix.Nodes.Add("")
            Else
                ' Elements with the same caption under different models or groups share one matrix
                ' node, and Tag keeps the last element assigned. For that reason the mapping
                ' function re-locates elements through captions rather than trusting Tag.
                NewTreeNode = FindChildNodeByText(aTreeNode, NodeName)
            End If
            NewTreeNode.Text = NodeName
            NewTreeNode.Tag = HtmlNode
            Call AddDescendantsToMatrixTree(HtmlNode, NewTreeNode)
        End If
    End Sub

    ''' <summary>
    ''' Removes only the first direct child whose element has the given ntype and leaves any later
    ''' matches in place.
    ''' </summary>
    Private Sub RemoveAnyExistingSubNode(tv As TreeView, ParentNode As TreeNode, sNType As String)
        Dim NextNode As TreeNode
        Dim eSearchingNode As IHTMLElement
        NextNode = ParentNode.FirstNode
        Do While Not NextNode Is Nothing
            eSearchingNode = NextNode.Tag
            If GetTheAttribute(eSearchingNode, "ntype") = sNType Then
                ParentNode.Nodes.RemoveAt(NextNode.Index)
                Exit Do
            Else
                NextNode = NextNode.NextNode
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Returns the first child whose text equals the caption, ignoring case, or adds a new child
    ''' with that caption. For example, asking for "Matrices" under a parent that already has
    ''' "matrices" returns the existing node. When the parent is empty or bAsAppViewer is set, a new
    ''' child is always added without searching.
    ''' </summary>
    Private Function FindChildNodeByText(aTreeNode As TreeNode, NodeCaption As String) As TreeNode
        Dim NextNode As TreeNode
        Dim bFound As Boolean
        If aTreeNode.GetNodeCount(False) = 0 Or bAsAppViewer Then
            '  Because we build the matrix tree one branch at a time,
            '    this root has just been added.
            FindChildNodeByText = aTreeNode.Nodes.Add("")
            FindChildNodeByText.Text = NodeCaption
            Exit Function
        Else
            NextNode = aTreeNode.FirstNode
        End If
        Do While Not NextNode Is Nothing
            If NextNode.Text = NodeCaption Then
                bFound = True
                FindChildNodeByText = NextNode
                Exit Do
            End If
            NextNode = NextNode.NextNode
        Loop
        If Not bFound Then
            FindChildNodeByText = aTreeNode.Nodes.Add("")
            FindChildNodeByText.Text = NodeCaption
            Exit Function
        End If
        Exit Function

    End Function

#End Region
#End Region

End Class
End Namespace
