' Opens viewer output files in the embedded browser, clears and rebuilds the navigator trees,
' copies document content to the clipboard, and shows the help and About screens. DoOpenHtml gives
' both file dialogs the same filter, extension and remembered folder, navigates only when
' IsViewerFile accepts the file, and then stores the chosen folder. The copy routines first make a
' selection in the browser document, either from the selected TreeMatrix node or from the most
' recently clicked element. They then run the browser's copy command and empty any selection they
' created themselves. Errors go to YHandler with the form name and the routine name.
Option Compare Text
Imports System.IO
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports ClassLibrary1

Namespace PAAppViewer3
Partial Friend Class formclass_frmMain
	Inherits System.Windows.Forms.Form
	
	Public WithEvents wb1 As System.Windows.Forms.WebBrowser
	Public WithEvents TreeMatrix As System.Windows.Forms.TreeView
	Public WithEvents TreeBoot As System.Windows.Forms.TreeView

	Public WithEvents TreeGroups As System.Windows.Forms.TreeView

    ''' <summary>
    ''' Increments the shared counter f before returning it, so successive calls give distinct,
    ''' increasing keys, converted to text on return.
    ''' </summary>
    Public Function NextKey() As String
        f = f + 1
        Return f
    End Function

    Public Sub NewHtmlString(ByVal HtmlString As String)
        TopElement.insertAdjacentHTML("beforeEnd", HtmlString)
        NewHtmlNode = hdoc.body.children(0)
    End Sub

    Private Sub InitialReformatAfterLoad()
        On Error GoTo Err_
        ReFormatNumbers(NewHtmlNode)

Exit_:
        Exit Sub
Err_:
        YHandler.PushRaise(Name, "InitialReformatAfterLoad")
    End Sub
    Private Sub DoPageSetup()
        wb1.ActiveXInstance.execwb(8, 0)
    End Sub
    Private Function GetFilter() As String
        ' The filter is description|pattern pairs, giving "...
        ' (*.ZenraraOutput)|*.ZenraraOutput|HTML (*.html;*.htm)|*.html;*.htm".
        Return rr.xr("11240_Zenrara Output") + " (*." + GetDefaultExtension() + ")|*." + GetDefaultExtension() _
                                  + "|HTML (*.html;*.htm)|*.html;*.htm"
    End Function
    Private Function GetDefaultExtension() As String
        Return "ZenraraOutput"
    End Function
    Private Sub DoOpenHtml()

        ' Any error jumps to Err_, which reports it and ends the routine.
        On Error GoTo Err_
        ' Both dialogs start in the folder last saved under "InitDir", with an empty default when
        ' none has been stored.
        cmdlg1Open.InitialDirectory = Persist.GetSetting_Renamed("InitDir", "")
        cmdlg1Save.InitialDirectory = Persist.GetSetting_Renamed("InitDir", "")
        cmdlg1Open.Filter = GetFilter()
        cmdlg1Save.Filter = GetFilter()
        cmdlg1Open.DefaultExt = GetDefaultExtension()
        cmdlg1Save.DefaultExt = GetDefaultExtension()
        If (cmdlg1Open.ShowDialog() = DialogResult.Cancel) Then
            Return
        End If
        ' The save dialog is primed with the opened name, so a later save proposes the same file.
        cmdlg1Save.FileName = cmdlg1Open.FileName
        Dim sFile As String = cmdlg1Open.FileName

        ' A file that fails IsViewerFile leaves the trees and the browser untouched and only shows
        ' a message.
        If (IsViewerFile(sFile)) Then
            ClearTreesAndNavigate(sFile)
        Else
            MsgBox(rr.xrMacro("11242_%1 is not an Zenrara output file.", sFile))
        End If
        ' The folder is remembered even when the file was rejected, so the next open starts there.
        Dim pd As New CPathDivide(cmdlg1Open.FileName)
        Persist.SaveSetting_Renamed("InitDir", pd.Directory)
Exit_:
        Exit Sub
Err_:
        YHandler.PushReport(Name, "DoOpenHtml")
    End Sub
    Public Sub ClearTreesAndNavigate(ByVal sURL As String)
        ' The trees are emptied before navigating, so nodes from the previous document never mix
        ' with the new one.
        ClearTrees()
        wb1.Navigate(New Uri(sURL))
    End Sub
    Private Sub ClearTrees()
        TreeMatrix.Nodes.Clear()
        TreeBoot.Nodes.Clear()
        TreeGroups.Nodes.Clear()
        TreeModels.Nodes.Clear()
    End Sub
    Public Sub RefreshTrees()
        Call ClearTrees()
        ' Rebuilds the navigator from the document already loaded, after clearing, without
        ' navigating again.
        Call HtmlToNavigator(Nothing)

    End Sub

    Private Sub RemoveAnyHighlighting()
        On Error GoTo Err_
        'reset the highlighted element, if any
        If Not ColoredHtmlObject Is Nothing Then
            Dim v As Boolean = False
            Dim vv As Boolean = False

        End If
Exit_:
        Exit Sub
Err_:
        YHandler.PushRaise(Name, "RemoveAnyHighlighting")
    End Sub


    Private Function SelectSelectedTreeNode() As Integer
        ' Returns 1 only when no document body is loaded; otherwise it returns 0 whether or not a
        ' node or an element was found.
        If hbody Is Nothing Then
            Return 1
        End If
        Dim htxtrange As mshtml.IHTMLTxtRange
        Dim hele As mshtml.IHTMLElement
        htxtrange = hbody.createTextRange()

        'gets the tree node if any that is currently selected in the navigator
        Dim NavigatorNode As TreeNode = TreeMatrix.SelectedNode
        If Not NavigatorNode Is Nothing Then
            ' A node that maps to no element leaves the current document selection unchanged.
            hele = GetElementForModelGroupFromNode(NavigatorNode)

            If Not hele Is Nothing Then
                'show the element
                ShowElement(hele)

                'tell the html to select the clicked element
                htxtrange.moveToElementText(hele)
                htxtrange.select()

            End If
        End If
        Return 0 '  success
    End Function
    Private Sub CopyTreeNode()
        SelectSelectedTreeNode()
        'create a copy of selection to the clipboard
        wb1.ActiveXInstance.ExecWB(OLECMDID_COPY, 2)
        ' The selection made only for copying is emptied, so no highlight remains in the document.
        hdoc.selection.empty()
    End Sub

    Public Sub DoEditCopy()
        On Error GoTo Err_
        ' Under Option Compare Text this comparison ignores case. b records whether the selection
        ' is made here, so that only this selection is emptied at the end.
        Dim b As Boolean = (hdoc.selection.type = "none")
        If b Then
            SelectMostRecentlyClickedElement()
        End If

        Dim sSelectedText As String = ""
        Dim sSelectedHtml As String = ""

        ' The copy runs only when the fallback produced a selection; otherwise the clipboard keeps
        ' its earlier contents.
        If hdoc.selection.type <> "none" Then
            Dim hasTable As Boolean = False
            Dim hasMultiSelect As Boolean = False
            wb1.ActiveXInstance.ExecWB(OLECMDID_COPY, 2)
            Dim copiedTable As Boolean = False
            Dim copiedMultiSelect As Boolean = False
        End If
        If b Then
            hdoc.selection.empty()
        End If


Exit_:
        Return
Err_:
        YHandler.PushReport(Name, "DoEditCopy")
    End Sub
    Private Sub DoHelpContents()
        On Error GoTo Err_
        ContextHelper.ShowByContextID("11200", "")
        Exit Sub
Err_:
        YHandler.PushReport(Name, "DoHelpContents")
        Exit Sub
    End Sub
    Private Sub DoHelpAbout()
        ' Any earlier About form is disposed before a new one is made, so frmAbout holds one
        ' instance, shown modally over this form.
        If Not frmAbout Is Nothing Then
            frmAbout.Dispose()
        End If
        frmAbout = New formclass_frmAbout()
        Call frmAbout.ShowDialog(Me)

    End Sub


End Class
End Namespace
