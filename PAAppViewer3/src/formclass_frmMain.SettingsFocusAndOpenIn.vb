' Reads display settings from the HTML document in the browser control, moves keyboard focus
' between four tree views, the browser and the toolbar, and opens a saved copy of the page in
' outside programs. FirstPartOfDocumentComplete sets the form-level hdoc, hbody and TopElement and
' loads the decimals, spacing and border controls from the page; the combo handlers act only once
' bFinishedLoading is set. Ctrl+1 to 6, or digit keys pressed in the browser, go through SetFocus,
' and GotFocus/LostFocus handlers darken the panel around the focused control. ButtonOpenGeneric
' writes the live page to a numbered temporary file and starts a program on it. Option Compare
' Text makes every string comparison, Select Case and InStr below case-insensitive.
Option Compare Text

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports ClassLibrary1

Namespace PAAppViewer3
Partial Class formclass_frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Asks SHGetFileInfo to fill SHFILEINFO.hIcon, which GetFileIcon converts and then destroys.
    ''' </summary>
    Private Const SHGFI_ICON As Integer = 256
    Private Const FILE_ATTRIBUTE_NORMAL As Integer = 128


    '=================================================================
    '       Add the children of an element to the given TreeView
    '=================================================================
    Private Sub AddChildrenToTree(TreeView1 As TreeView,
                                  eParent As mshtml.IHTMLElement,
                                  XNode As TreeNode)
        Dim i As Integer
        '
        ' Add the children to the node
        '
        Dim ichildren As mshtml.IHTMLDOMChildrenCollection


        ' childNodes holds every kind of child node, not only elements; an empty collection gives
        ' length 0, so the loop does not run.
        ichildren = eParent.childNodes

        For i = 0 To ichildren.length - 1
            ' An error raised while adding one child skips that child and the loop goes on with
            ' the next; the handler is switched off again after the loop.
            On Error Resume Next
            AddNodeToTree(TreeView1, ichildren.item(i), XNode)
        Next



        On Error GoTo 0
    End Sub


    '=================================================================
    '   Add the descendants of an element to the Matrix tree
    '=================================================================
    '
    Private Sub AddDescendantsToMatrixTree(eAncestor As mshtml.IHTMLElement, XNode As TreeNode)
        '
        ' Add a matrix node to the Matrix tree view for all the descendant nodes of the given node
        '
        Dim descendants As mshtml.IHTMLDOMChildrenCollection
        Dim i As Integer
        Dim el As mshtml.IHTMLElement
        '
        ' Add the descendants that are elements
        '
        descendants = eAncestor.childNodes

        For i = 0 To descendants.length - 1
            Try
                ' TryCast yields Nothing for child nodes that are not elements, so only elements
                ' are recursed into.
                el = TryCast(descendants.item(i), mshtml.IHTMLElement)

                If el IsNot Nothing Then
                    '
                    ' Recurse and add the children to the tree
                    '
                    AddBranchToMatrixTree(el, XNode)
                End If
            Catch ex As Exception

                ' The failure is only traced; the loop continues with the remaining children.
                System.Diagnostics.Trace.WriteLine("Should never occur in AddDescendantsToMatrixTree")
            End Try

        Next i
    End Sub


    '=================================================================
    '       Get the body node of the document in the web browser control
    '=================================================================
    '
    Public Function GetBodyNode() As mshtml.HTMLBody
        ' Any failure, such as no document being loaded yet, jumps to L0, so callers must handle a
        ' Nothing result.
        On Error GoTo L0
        Dim x As mshtml.HTMLBody

        '
        ' Retrieve the node from the web browser control
        '
        x = wb1.Document.DomDocument.body
        '
        ' Return the body node
        '
        Return x
L0:
        Return Nothing
    End Function


    Private Sub wb1_Navigated(eventSender As Object, eventArgs As WebBrowserNavigatedEventArgs) Handles wb1.Navigated

        Dim NewLocation As String


        NewLocation = eventArgs.Url.ToString
        On Error GoTo L0
        Exit Sub
L0:
        ' Reports the error under the form's name with the label wb1_NavigateComplete2.
        YHandler.PushReport(Name, "wb1_NavigateComplete2")

    End Sub

    ''' <summary>
    ''' Returns sDefault both when the attribute comes back empty and when GetTheAttribute raises,
    ''' e.g. a top element with no Decimals attribute gives "3".
    ''' </summary>
    Private Function GetAttributeWithDefault(e As mshtml.IHTMLElement, sAttribute As String, sDefault As String) As String
        On Error GoTo L0
        Dim x As String
        '
        x = GetTheAttribute(e, sAttribute)
        If (x = "") Then Return sDefault
        Return x
L0:     Return sDefault
    End Function

    Private Sub FirstPartOfDocumentComplete(URL As Object)
        Dim e As mshtml.IHTMLRuleStyle
        Dim s As String
        Dim bChecked As Boolean
        '
        If (URL = "http:///") Then
            Exit Sub
        End If

        '
        ' Get HTML document
        '
        hdoc = wb1.Document.DomDocument
        ' set form level pointer
        '
        hbody = hdoc.body
        ' set form level pointer

        '
        ' Find the top element
        '
        TopElement = FindFirstChildByAttribute(hbody, "ntype", "top")

        ' Pages without a DIV marked ntype="top" get one appended to the body, so TopElement is
        ' never Nothing after this block.
        If (TopElement Is Nothing) Then
            TopElement = hdoc.createElement("DIV")
            TopElement.setAttribute("nodecaption", "Zenrara Applications", 1)
            TopElement.setAttribute("ntype", "top", 1)
            TopElement.setAttribute("helpfile", "ZenraraApps", 1)
            TopElement.setAttribute("version", CStr(MOutputViewer.ViewerVersionNumber), 1)
            hbody.appendChild(TopElement)
        End If
        Nonpersist.DecimalPlaces = GetAttributeWithDefault(TopElement, "Decimals", "3")
        Persist.DecimalPlaces = Nonpersist.DecimalPlaces
        MakeFormatString()
        ' Combo item 0 stands for one decimal place, e.g. the default "3" selects index 2; the
        ' change handler does nothing unless bFinishedLoading is already set.
        ComboBoxDecimals.SelectedIndex = Nonpersist.DecimalPlaces - 1

        e = StyleFromSelector("TD")
        If e IsNot Nothing Then
            s = e.paddingLeft
            ' The length check keeps VB_Right from getting a negative start; a padding such as
            ' "7pt" becomes "7" and selects item 7, while any other unit or form falls back to 5.
            If Len(s) >= 2 AndAlso VB_Right(s, 2) = "pt" Then
                s = VB_Left(s, Len(s) - 2)
            Else
                s = "5"
            End If
            If IsNumeric(s) Then
                Try
                    ComboBoxSpacing.SelectedIndex = s
                Finally
                    'Do nothing
                End Try
            End If
        End If



        ' The table-rules button mirrors whether the .B2 rule has a solid bottom border; a missing
        ' rule leaves it unchecked, and "SOLID" also matches under Option Compare Text.
        bChecked = False
        e = StyleFromSelector(".B2")
        If e IsNot Nothing Then
            If e.borderBottomStyle = "solid" Then bChecked = True
        End If
        ButtonTableRules.Checked = bChecked

        bChecked = False
        ' Same test as above on the Table rule, driving the table-border button.
        e = StyleFromSelector("Table")
        If e IsNot Nothing Then
            If e.borderBottomStyle = "solid" Then bChecked = True
        End If
        ButtonTableBorder.Checked = bChecked

    End Sub
    ''' <summary>
    ''' Returns the last k characters; k larger than the string length raises
    ''' ArgumentOutOfRangeException, so callers check the length first.
    ''' </summary>
    Private Function VB_Right(s As String, k As Integer) As String
        Return s.Substring(s.Length - k)
    End Function
    Private Function VB_Left(s As String, k As Integer) As String
        Return s.Substring(0, k)
    End Function

    ''' <summary>
    ''' Changes made while settings are still being loaded from the page, as in
    ''' FirstPartOfDocumentComplete, are ignored until bFinishedLoading is set.
    ''' </summary>
    Private Sub ComboBoxDecimals_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxDecimals.SelectedIndexChanged
        If Not bFinishedLoading Then Exit Sub
        SetDecimalPlaces()
    End Sub

    Private Sub ComboBoxSpacing_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxSpacing.SelectedIndexChanged
        If Not bFinishedLoading Then Exit Sub
        SetSpacing()
    End Sub

    Private Sub ComboBoxColumns_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxColumns.SelectedIndexChanged
        If Not bFinishedLoading Then Exit Sub
        SetColumns()
    End Sub


    ''' <summary>
    ''' Dispatches on which item is highlighted at click time, so the first three items must stay in
    ''' this order; clicks on other items do nothing here.
    ''' </summary>
    Private Sub ContextMenuStrip1_Click(sender As Object, e As EventArgs) Handles ContextMenuStrip1.Click
        '
        ' Handle options
        ' 
        If ContextMenuStrip1.Items(0).Selected Then
            SelectMostRecentlyClickedElement()
        ElseIf ContextMenuStrip1.Items(1).Selected Then
            DoEditCopy()
        ElseIf ContextMenuStrip1.Items(2).Selected Then
            DoShowXPath()
        Else
            '
            ' Taken care of automatically
            '
        End If

    End Sub

    Private Sub formclass_frmMain_KeyUp(sender As Object, e As KeyEventArgs) Handles MyBase.KeyUp

        HelpHelper.KeyUpHelpGEHandler(Me, HelpPrefix, e)
    End Sub

    Private Sub wb1_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles wb1.PreviewKeyDown
        ' Keys.D1 to Keys.D6 have the same codes as the characters "1" to "6", so Chr maps them
        ' straight onto SetFocus cases; modifiers are not checked here, so a plain digit in the
        ' browser also moves focus.
        SetFocus(Chr(e.KeyCode))
    End Sub

    ''' <summary>
    ''' Returns True only for "1" to "6", which the callers use as the focus keys; every target
    ''' except the browser first calls ConditionallySetFocusToBrowser.
    ''' </summary>
    Private Function SetFocus(keyChar As Char) As Boolean
        Select Case keyChar
            Case "1"
                ConditionallySetFocusToBrowser()
                TreeMatrix.Focus()
                Return True
            Case "2"
                ConditionallySetFocusToBrowser()
                TreeBoot.Focus()
                Return True
            Case "3"
                ConditionallySetFocusToBrowser()
                TreeGroups.Focus()
                Return True
            Case "4"
                ConditionallySetFocusToBrowser()
                TreeModels.Focus()
                Return True
            Case "5"
                SetFocusToWebBrowser()
                Return True
            Case "6"
                ConditionallySetFocusToBrowser()
                ToolStrip1.Focus()
                Return True
            Case Else
                Return False
        End Select
    End Function


    ''' <summary>
    ''' Clears the flag that wb1_GotFocus sets, after giving the browser focus once more.
    ''' </summary>
    Private Sub ConditionallySetFocusToBrowser()
        If BrowserHasFocus Then
            wb1.Focus()
            BrowserHasFocus = False
        End If
    End Sub

    Private Sub SetFocusToWebBrowser()
        wb1.Focus()
    End Sub

    Private Sub TreeMatrix_KeyPress(sender As Object, e As KeyPressEventArgs) Handles _
        TreeGroups.KeyPress,
        TreeBoot.KeyPress,
        TreeModels.KeyPress,
        TreeMatrix.KeyPress


        ' Enter in any of the four trees jumps to the browser; Handled stops the tree from also
        ' acting on the key.
        If e.KeyChar = vbCr Then
            SetFocusToWebBrowser()
            e.Handled = True
        End If
    End Sub


    ''' <summary>
    ''' When nothing or only the body is active, focusing the document and sending TAB moves focus
    ''' onto the first tabbable item in the page; any failure here, such as hdoc not yet set, is
    ''' ignored.
    ''' </summary>
    Private Sub wb1_GotFocus(sender As Object, e As EventArgs) Handles wb1.GotFocus
        BrowserHasFocus = True
        Panel5.BackColor = SystemColors.ControlDarkDark
        Try
            If wb1.Document.ActiveElement Is Nothing OrElse wb1.Document.ActiveElement Is hdoc.body Then
                wb1.Document.Focus()
                SendKeys.SendWait("{TAB}")
            End If
        Catch e1 As Exception

        End Try
    End Sub

    Private Sub wb1_LostFocus(sender As Object, e As EventArgs) Handles wb1.LostFocus

        Panel5.BackColor = SystemColors.Control
    End Sub

    ''' <summary>
    ''' Each tree has its own panel, and the darker back colour shows through the panel padding as a
    ''' focus frame.
    ''' </summary>
    Private Sub TreeMatrix_GotFocus(sender As Object, e As EventArgs) Handles TreeMatrix.GotFocus
        Panel1.BackColor = SystemColors.ControlDarkDark
    End Sub

    Private Sub TreeMatrix_LostFocus(sender As Object, e As EventArgs) Handles TreeMatrix.LostFocus
        Panel1.BackColor = SystemColors.Control
    End Sub

    Private Sub TreeBoot_GotFocus(sender As Object, e As EventArgs) Handles TreeBoot.GotFocus
        Panel2.BackColor = SystemColors.ControlDarkDark
    End Sub

    Private Sub TreeBoot_LostFocus(sender As Object, e As EventArgs) Handles TreeBoot.LostFocus
        Panel2.BackColor = SystemColors.Control
    End Sub

    Private Sub TreeGroups_GotFocus(sender As Object, e As EventArgs) Handles TreeGroups.GotFocus
        Panel3.BackColor = SystemColors.ControlDarkDark
    End Sub

    Private Sub TreeGroups_LostFocus(sender As Object, e As EventArgs) Handles TreeGroups.LostFocus
        Panel3.BackColor = SystemColors.Control
    End Sub

    Private Sub TreeModels_GotFocus(sender As Object, e As EventArgs) Handles TreeModels.GotFocus
        Panel4.BackColor = SystemColors.ControlDarkDark
    End Sub

    Private Sub TreeModels_LostFocus(sender As Object, e As EventArgs) Handles TreeModels.LostFocus
        Panel4.BackColor = SystemColors.Control
    End Sub


    ''' <summary>
    ''' Moves keyboard focus from the strip itself onto a button so arrow keys and Enter work on the
    ''' toolbar.
    ''' </summary>
    Private Sub ToolStrip1_GotFocus(sender As Object, e As EventArgs) Handles ToolStrip1.GotFocus
        ButtonPrintPreview.Select()
    End Sub

    ''' <summary>
    ''' Returns a managed Bitmap copy of the shell icon for the extension; ToBitmap must run before
    ''' DestroyIcon, since Icon.FromHandle does not own the native handle and the icon is unusable
    ''' once destroyed.
    ''' </summary>
    Private Function GetFileIcon(fileExt As String, Optional ICOsize As IconSize = IconSize.SHGFI_SMALLICON) As Bitmap
        Dim shinfo As New SHFILEINFO
        Dim IcoHandle As IntPtr

        IcoHandle = SHGetFileInfo(fileExt, FILE_ATTRIBUTE_NORMAL, shinfo, Marshal.SizeOf(shinfo), SHGFI_ICON Or CInt(ICOsize) Or 16)

        Dim ico As Icon = Icon.FromHandle(shinfo.hIcon)

        GetFileIcon = ico.ToBitmap

        DestroyIcon(shinfo.hIcon)
    End Function

    Private Function GetExeFromDocumentExtension(ByVal [extension] As String) As String
        Dim Err2 As Long
        ' Buffer capacity in characters passed to AssocQueryString; a longer path makes the call
        ' fail and the function return "".
        Dim bufferLength As Integer = 1041
        Dim bufferStringBuilder As New StringBuilder(bufferLength)

        Try
            ' Asks the shell for the executable registered for the extension's open verb.
            Err2 = AssocQueryString( _
                ASSOCF.ASSOCF_NONE,
                ASSOCSTR.ASSOCSTR_EXECUTABLE,
                extension,
                "open",
                bufferStringBuilder,
                bufferLength _
            )

        Catch err As Exception
            Trace.WriteLine("An exception occurred in {0} when calling AssocQueryString" & vbCrLf & err.ToString(), "GetExeFromDocumentExtension")
            Return ""

        End Try

        ' A nonzero HRESULT means no usable association, and an empty string is returned.
        If Err2 <> 0 Then
            Trace.WriteLine("AssocQueryString returned " & Err2 & ", LastDllError: " & "  " & Err().LastDllError)
            GetExeFromDocumentExtension = ""
        Else
            ' A result of openwith.exe means the shell would only ask the user to pick a program,
            ' so it counts as no association.
            If Path.GetFileName(bufferStringBuilder.ToString).ToLower = "openwith.exe" Then
                GetExeFromDocumentExtension = ""
            Else
                GetExeFromDocumentExtension = bufferStringBuilder.ToString
            End If
        End If

    End Function


    '=================================================================
    '       Open the current document in the browser
    '=================================================================
    '
    Private Sub ButtonOpenInBrowser_Click(sender As Object, e As EventArgs) Handles ButtonOpenInBrowser.Click
        ButtonOpenGeneric(BrowserProgramPath)
    End Sub

    '=================================================================
    '       Open the current document in Excel
    '=================================================================
    '
    Private Sub ButtonOpenInExcel_Click(sender As Object, e As EventArgs) Handles ButtonOpenInExcel.Click
        ButtonOpenGeneric(ExcelProgramPath)
    End Sub

    '=================================================================
    '       Open the current document in Word
    '=================================================================
    '
    Private Sub ButtonOpenInWord_Click(sender As Object, e As EventArgs) Handles ButtonOpenInWord.Click
        ButtonOpenGeneric(WordProgramPath)
    End Sub


    ''' <summary>
    ''' Each call bumps a Static counter shared by all three open buttons, so the files get
    ''' different names, e.g. a page named report.html opened three times gives report-003.html in
    ''' the temp folder; past 999 the number grows to four digits.
    ''' </summary>
    Private Sub ButtonOpenGeneric(programPath As String)
        Dim fileRootName As String
        Static OpenSaveCounter As Long
        Dim fileName As String
        Dim saveNode As TreeNode

        fileRootName = ""
        Try
            fileRootName = Path.GetFileNameWithoutExtension(wb1.Url.AbsoluteUri)
        Catch ex As Exception
            fileRootName = ""
        End Try
        '
        ' If all else fails
        '
        If fileRootName = "" Then fileRootName = "base"
        OpenSaveCounter = OpenSaveCounter + 1

        ' The temp folder is joined by plain concatenation, so ZenraraTemp must end with a
        ' directory separator.
        fileName = ClassLibrary1.GetPaths.ZenraraTemp() & fileRootName & "-" & Format(OpenSaveCounter, "000") & ".html"

        '
        ' Save this, then open it in the program
        '
        saveNode = Nothing
        ' When hdoc is not set nothing is written or started, though the counter has already moved
        ' on.
        Try
            '
            ' Must be set up
            '
            If hdoc IsNot Nothing Then
                '
                ' Select full Matrix node
                '
                saveNode = TreeMatrix.SelectedNode
                ' The root Matrix node is selected before the HTML is written, and the Finally
                ' block restores the earlier selection even when writing or starting the program
                ' fails.
                If TreeMatrix.Nodes.Count > 0 Then SelectElementForModelGroupFromNode(TreeMatrix.Nodes(0))

                Using outfile As New StreamWriter(fileName)
                    ' Writes the live DOM of the html element, including changes made in the
                    ' viewer, rather than the file that was first loaded.
                    outfile.Write("<!DOCTYPE html>" & vbCrLf & wb1.Document.Body.Parent.OuterHtml)
                End Using
                ' Quotes the path so a temp folder with spaces reaches the program as one
                ' argument.
                System.Diagnostics.Process.Start(programPath, """" & fileName & """")
            End If
        Catch ex As Exception
            GEHandler(ex)
        Finally
            If saveNode IsNot Nothing Then
                SelectElementForModelGroupFromNode(saveNode)
            End If
        End Try
    End Sub


    Private Sub formclass_frmMain_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        ' Padding equal to the system focus rectangle thickness leaves that much of each panel's
        ' back colour visible around its child; it is set again on every activation.
        Panel1.Padding = New Padding(CFocusRectangle.GetFocusRectangleThickness)
        Panel2.Padding = Panel1.Padding
        Panel3.Padding = Panel1.Padding
        Panel4.Padding = Panel1.Padding
        Panel5.Padding = Panel1.Padding

    End Sub

    '=================================================================
    '       Give the items in the matrices focus
    '=================================================================
    '
    Private Sub formclass_frmMain_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Modifiers is compared for equality, so only Control alone qualifies, not Control with
        ' Shift or Alt.
        If e.Modifiers = Keys.Control Then
            If e.KeyCode = Keys.D1 OrElse e.KeyCode = Keys.D2 OrElse e.KeyCode = Keys.D3 OrElse e.KeyCode = Keys.D4 OrElse e.KeyCode = Keys.D5 OrElse e.KeyCode = Keys.D6 Then
                SetFocus(Chr(e.KeyCode))
                e.Handled = True
                ' Suppressing the key press stops the digit from also being typed into the focused
                ' control.
                e.SuppressKeyPress = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Flags for AssocQueryString; only ASSOCF_NONE is passed here, and ASSOCF_INIT_BYEXENAME and
    ''' ASSOCF_OPEN_BYEXENAME share the value 2.
    ''' </summary>
    Public Enum ASSOCF As Integer
        ASSOCF_NONE = 0
        ASSOCF_INIT_NOREMAPCLSID = 1
        ASSOCF_INIT_BYEXENAME = 2
        ASSOCF_OPEN_BYEXENAME = 2
        ASSOCF_INIT_DEFAULTTOSTAR = 4
        ASSOCF_INIT_DEFAULTTOFOLDER = 8
        ASSOCF_NOUSERSETTINGS = 16
        ASSOCF_NOTRUNCATE = 32
        ASSOCF_VERIFY = 64
        ASSOCF_REMAPRUNDLL = 128
        ASSOCF_NOFIXUPS = 256
        ASSOCF_IGNOREBASECLASS = 512
        ASSOCF_INIT_IGNOREUNKNOWN = 1024
        ASSOCF_INIT_FIXED_PROGID = 2048
        ASSOCF_IS_PROTOCOL = 4096
        ASSOCF_INIT_FOR_FILE = 8192
    End Enum

    ''' <summary>
    ''' Chooses which string AssocQueryString returns; GetExeFromDocumentExtension passes
    ''' ASSOCSTR_EXECUTABLE.
    ''' </summary>
    Public Enum ASSOCSTR As Integer
        ASSOCSTR_COMMAND = 1
        ASSOCSTR_EXECUTABLE = 2
        ASSOCSTR_FRIENDLYDOCNAME = 3
        ASSOCSTR_FRIENDLYAPPNAME = 4
        ASSOCSTR_NOOPEN = 5
        ASSOCSTR_SHELLNEWVALUE = 6
        ASSOCSTR_DDECOMMAND = 7
        ASSOCSTR_DDEIFEXEC = 8
        ASSOCSTR_DDEAPPLICATION = 9
        ASSOCSTR_DDETOPIC = 10
        ASSOCSTR_INFOTIP = 11
        ASSOCSTR_QUICKTIP = 12
        ASSOCSTR_TILEINFO = 13
        ASSOCSTR_CONTENTTYPE = 14
        ASSOCSTR_DEFAULTICON = 15
        ASSOCSTR_SHELLEXTENSION = 16
        ASSOCSTR_DROPTARGET = 17
        ASSOCSTR_DELEGATEEXECUTE = 18
        ASSOCSTR_SUPPORTED_URI_PROTOCOLS = 19
        ASSOCSTR_PROGID = 20
        ASSOCSTR_APPID = 21
        ASSOCSTR_APPPUBLISHER = 22
        ASSOCSTR_APPICONREFERENCE = 23
        ASSOCSTR_MAX = 24
    End Enum

    ''' <summary>
    ''' Ored into the SHGetFileInfo flags by GetFileIcon; small is the default there.
    ''' </summary>
    Private Enum IconSize As Integer
        SHGFI_LARGEICON = 0
        SHGFI_SMALLICON = 1
    End Enum

    ''' <summary>
    ''' Field order and the fixed string lengths of 260 and 80 must stay as they are, since
    ''' Marshal.SizeOf of this structure is the size passed to SHGetFileInfo.
    ''' </summary>
    Private Structure SHFILEINFO
        Public hIcon As IntPtr
        Public iIcon As Integer
        Public dwAttributes As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)>
        Public szDisplayName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)>
        Public szTypeName As String
    End Structure
End Class

    Module lib_Shell


        ''' <summary>
        ''' Runs the command line with a normal focused window; on failure, text following
        ''' "-message" in the command is shown, e.g. "tool -message Done" shows " Done", otherwise a
        ''' numbered error text naming the command.
        ''' </summary>
        Sub MyShell(PgmName As String)
            On Error GoTo L0


            Shell(PgmName, AppWinStyle.NormalFocus)
            On Error GoTo 0

            Exit Sub
' Resume clears the error state before the message boxes run, so no later error re-enters L0.
L0:         Resume L1
L1:
            Dim iP As Short
            iP = InStr(PgmName, "-message")
            If iP > 0 Then
                ' The offset 8 skips the eight characters of "-message"; InStr ignores case under
                ' Option Compare Text.
                MsgBox(Mid(PgmName, iP + 8))
            Else
                MsgBox(ClassLibrary1.rr.xrMacro("195_An error occurred while attempting to execute the program, %1.", PgmName), MsgBoxStyle.SystemModal)
            End If

        End Sub

    End Module
End Namespace
