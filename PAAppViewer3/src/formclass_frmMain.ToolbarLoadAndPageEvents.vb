' Runs the main viewer window: toolbar and keyboard commands, startup and shutdown, and the
' handlers for mouse and key events in the HTML document shown in the embedded browser. Clicks are
' traced from the clicked element up to the nearest ancestor carrying a nodecaption attribute,
' which is highlighted and drives the shared popup held in gClickedElement. Table look is changed
' by editing rules in the document's first style sheet in place, and each edit is then written to
' a CSS file by SaveStylesheet. MyInitialize clears bFinishedLoading, and frmMain_Load sets it
' once the external viewer buttons have been configured.
Option Compare Text
Option Strict Off
Option Explicit On

Imports ClassLibrary1.Su
Imports ClassLibrary1


Namespace PAAppViewer3
Partial Friend Class formclass_frmMain
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Appends to eParent1 a deep copy of eParent2's first child, then moves up to N more nodes out
    ''' of eParent2. Each move removes the node at index 1, so the next one slides into place. For
    ''' example, with N = 3 and five children, eParent2 keeps children 0 and 4. N is capped at the
    ''' last index. eParent2 must have at least one child node.
    ''' </summary>
    Private Sub MoveChildren(ByVal eParent1 As mshtml.IHTMLElement, ByVal eParent2 As mshtml.IHTMLElement, ByVal N As Integer)
        Dim i As Integer
        Dim n2 As Integer
        n2 = N
        If n2 > eParent2.childNodes.length - 1 Then
            n2 = eParent2.childNodes.length - 1
        End If
        eParent1.appendChild(eParent2.firstChild.cloneNode(True))
        For i = 1 To n2
            eParent1.appendChild(eParent2.childNodes(1))
        Next i
    End Sub

    '------------------------------------------------------------------
    '   popup menu commands that aren't tied to octree
    '------------------------------------------------------------------
    Private Sub DoVariableID()
        ' The options form is created once and reused, so settings already made in it carry over.
        If frmOptions Is Nothing Then
            frmOptions = New formclass_frmOptions()
        End If
        frmOptions.Show((Me))
        ' Opens straight to the second tab (index 1).
        frmOptions.TabControl1.SelectTab(1)
    End Sub
    Private Sub SelectMostRecentlyClickedElement()
        Dim newRange As mshtml.IHTMLTxtRange
        ' Any failure, such as no element having been clicked yet, leaves the selection unchanged
        ' with no message.
        On Error GoTo justexit
        newRange = hbody.createTextRange
        newRange.moveToElementText(gMostRecentlyClickedElement)
        newRange.select()
justexit:
        Exit Sub
    End Sub
    Private Sub SelectAnElement(ByVal e As mshtml.IHTMLElement)
        Dim newRange As mshtml.IHTMLTxtRange
        On Error GoTo justexit
        newRange = hbody.createTextRange
        newRange.moveToElementText(e)
        newRange.select()
justexit:
        Exit Sub
    End Sub
    ''' <summary>
    ''' A single handler serves every toolbar button and picks the action by checking which button
    ''' raised the event. Any button added to the Handles list also needs a branch here, or it
    ''' reaches the assert.
    ''' </summary>
    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPrint.Click, ButtonPrintPreview.Click, ButtonPageSetup.Click, ButtonCopy.Click, ButtonHelpAbout.Click, ButtonHelpContents.Click, ButtonOpen.Click, ButtonTableColor.Click, ButtonTableHeadingColor.Click, ButtonTableBorder.Click, ButtonTableRules.Click, ButtonOptions.Click
        Dim t As System.Windows.Forms.ToolStripButton
        t = CType(sender, System.Windows.Forms.ToolStripButton)
        If t Is ButtonCopy Then
            DoEditCopy()
        ElseIf t Is ButtonHelpAbout Then
            DoHelpAbout()
        ElseIf t Is ButtonHelpContents Then
            DoHelpContents()
        ElseIf t Is ButtonOpen Then
            DoOpenHtml()
        ElseIf t Is ButtonOptions Then
            If frmOptions Is Nothing Then
                frmOptions = New formclass_frmOptions()
            End If
            frmOptions.Show((Me))
        ElseIf t Is ButtonPageSetup Then
            DoPageSetup()
        ElseIf t Is ButtonPrint Then
            DoPrint()
        ElseIf t Is ButtonPrintPreview Then
            PreviewPage()
        ElseIf t Is ButtonTableBorder Then
            ' The border and rules buttons act as toggles: the new checked state is the value that
            ' gets applied to the style sheet.
            t.Checked = Not t.Checked
            ShowOrHideTableBorder((t.Checked))
        ElseIf t Is ButtonTableColor Then
            ChangeTableBackground("table")
        ElseIf t Is ButtonTableHeadingColor Then
            ChangeTableBackground("thead")
        ElseIf t Is ButtonTableRules Then
            t.Checked = Not t.Checked
            ShowOrHideTableRules((t.Checked))
        Else
            System.Diagnostics.Trace.Assert((False), "Should never occur in " & System.Reflection.MethodInfo.GetCurrentMethod().Name)
        End If

    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim processed As Boolean

        Select Case keyData
            'ctrl-o
            Case System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O
                DoOpenHtml()
                'ctrl-p
            Case System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P
                DoPrint()
                'ctrl-v
            Case System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V
                Call PreviewPage()
            Case Else
        End Select

        ' Shortcuts are handled here and then still passed on to the base class, and its return
        ' value is returned. So the key is not marked as consumed, and other handlers still see
        ' it.
        processed = MyBase.ProcessCmdKey(msg, keyData)
        Return processed

    End Function

    Private Sub HelpOnPopupMenu()
    End Sub
    ''' <summary>
    ''' Builds an XPath-like string for the document's active element and shows it in a new path
    ''' window. It selects the element's text so the user can see which element the path describes.
    ''' </summary>
    Private Sub DoShowXPath()
        Dim eCurrent, eParent As mshtml.IHTMLElement
        Dim s As String
        Dim sThisBit As String

        s = ""
        eCurrent = hdoc.activeElement

        If eCurrent Is Nothing Then Exit Sub

        ' Nothing is shown when the active element is itself the ntype="top" container.
        If GetTheAttribute(eCurrent, "ntype") = "top" Then Exit Sub
        SelectAnElement(eCurrent)
        ' Climbs from the element toward the root, adding one step per level in front of the
        ' string. It stops at the first element whose ntype is "top", and that element contributes
        ' no step of its own. The fixed "body/div" prefix then stands in for the levels above it.
        Do
            eParent = eCurrent.parentElement
            If eParent Is Nothing Then
                Exit Do
            End If
            If GetTheAttribute(eCurrent, "ntype") = "top" Then Exit Do
            sThisBit = XPathFromParentToChild(eParent, eCurrent)
            s = "/" & sThisBit & s
            eCurrent = eParent
        Loop
        s = "body/div" & s

        frmXPath = New formclass_frmXPath
        frmXPath.Rich1.Text = s
        frmXPath.Show((Me))
        SafeSetFocus((Me))
    End Sub
    ''' <summary>
    ''' Returns one path step that picks eChild out of eParent's children. It matches on ntype if
    ''' the child has one, otherwise on nodecaption, otherwise on tag name. Because the child always
    ''' matches itself, nTypes is at least 1 whenever ntype is set, so the caption branch only runs
    ''' for children without an ntype.
    ''' </summary>
    Private Function XPathFromParentToChild(ByVal eParent As mshtml.IHTMLElement, ByVal eChild As mshtml.IHTMLElement) As String
        Dim eLevelPlus2 As mshtml.IHTMLElement
        Dim tagname As String
        Dim ntype As String
        Dim s As String
        Dim i As Integer
        Dim n As Integer
        Dim nTagnames As Integer
        Dim iTagname As Integer
        Dim nTypes As Integer
        Dim iThisType As Integer
        Dim nCaptions As Integer
        Dim iCaption As Integer

        tagname = LCase(eChild.tagName)
        ntype = GetTheAttribute(eChild, "ntype")
        n = eParent.children.length
        For i = 0 To n - 1
            eLevelPlus2 = eParent.children(i)
            ' Option Compare Text makes this tag-name comparison case-insensitive.
            If eLevelPlus2.tagName = eChild.tagName Then
                nTagnames = nTagnames + 1
                If eLevelPlus2 Is eChild Then
                    iTagname = nTagnames
                End If
            End If
            If ntype <> "" Then
                If GetTheAttribute(eLevelPlus2, "ntype") = ntype Then
                    nTypes = nTypes + 1
                    If eLevelPlus2 Is eChild Then
                        iThisType = nTypes
                    End If
                End If
            End If
            If GetTheAttribute(eChild, "nodecaption") <> "" Then
                If GetTheAttribute(eLevelPlus2, "nodecaption") = GetTheAttribute(eChild, "nodecaption") Then
                    nCaptions = nCaptions + 1
                    If eLevelPlus2 Is eChild Then
                        iCaption = nCaptions
                    End If
                End If
            End If
        Next i

        If nTypes > 0 Then
            s = tagname & "[@ntype='" & ntype & "']"
            ' A position is added when siblings share the key, and always for "group" and "model".
            ' For example, the second of two div children with ntype="group" gives
            ' div[@ntype='group'][position() = 2].
            If nTypes > 1 Or ntype = "group" Or ntype = "model" Then
                s = s & "[position() = " & iThisType & "]"
            End If
        ElseIf nCaptions > 0 Then
            s = tagname & "[@nodecaption='" & GetTheAttribute(eChild, "nodecaption") & "']"
            If nCaptions > 1 Then
                s = s & "[position() = " & iCaption & "]"
            End If
        ElseIf nTagnames > 0 Then
            s = tagname
            If nTagnames > 1 Then
                s = s & "[position() = " & iTagname & "]"
            End If
        Else
            ' An empty step means eChild was not found among eParent's children.
            s = ""
        End If
        XPathFromParentToChild = s
    End Function
    ''' <summary>
    ''' Rules are drawn by the .B1 class (bottom and right borders), .B2 (bottom only) and .B3
    ''' (right only). Any class missing from the style sheet is skipped, and the sheet is saved
    ''' anyway.
    ''' </summary>
    Private Sub ShowOrHideTableRules(ByVal ShowRules As Boolean)
        Dim s As mshtml.IHTMLRuleStyle
        Dim sAction As String

        If ShowRules Then
            sAction = "solid"
        Else
            sAction = "none"
        End If
        s = StyleFromSelector(".B1")
        If Not s Is Nothing Then s.borderBottomStyle = sAction
        If Not s Is Nothing Then s.borderRightStyle = sAction
        s = StyleFromSelector(".B2")
        If Not s Is Nothing Then s.borderBottomStyle = sAction
        s = StyleFromSelector(".B3")
        If Not s Is Nothing Then s.borderRightStyle = sAction
        SaveStylesheet()
    End Sub
    Private Sub ShowOrHideTableBorder(ByVal ShowBorder As Boolean)
        Dim s As mshtml.IHTMLRuleStyle
        s = StyleFromSelector("table")
        If s Is Nothing Then Exit Sub

        If ShowBorder Then
            s.borderStyle = "solid"
        Else
            s.borderStyle = "none"
        End If
        SaveStylesheet()
    End Sub
    ''' <summary>
    ''' Searches only the first style sheet. If several rules share the selector, the last one wins.
    ''' Any COM error returns whatever was found so far, which may be Nothing, so callers must check
    ''' for Nothing.
    ''' </summary>
    Private Function StyleFromSelector(ByVal Selector As String) As mshtml.IHTMLRuleStyle
        Dim ss As mshtml.HTMLStyleSheetsCollection
        Dim sst As mshtml.IHTMLStyleSheet
        Dim r As mshtml.HTMLStyleSheetRule
        Dim ir As Integer
        Dim s As mshtml.IHTMLRuleStyle

        On Error GoTo justexit
        ss = hdoc.styleSheets
        sst = ss.item(0)  ' the whole collection of style rules
        s = Nothing
        For ir = 0 To sst.rules.length - 1
            r = sst.rules.item(ir)
            ' Under Option Compare Text, selector matching ignores case.
            If r.selectorText = Selector Then
                s = r.style
            End If
        Next ir

justexit:
        StyleFromSelector = s
    End Function
    Private Sub SetTableBackground(ByVal Selector As String, ByVal sColor As String)

        Dim s As mshtml.IHTMLRuleStyle

        s = StyleFromSelector(Selector)
        If s Is Nothing Then Exit Sub

        ' A rejected color value or a failed save is swallowed, so the user gets no message from
        ' this routine.
        On Error GoTo justexit
        s.background = sColor

        SaveStylesheet()
        On Error GoTo 0
        Exit Sub
justexit:
    End Sub
    Private Sub ChangeTableBackground(ByVal Selector As String)
        Dim s As mshtml.IHTMLRuleStyle
        Dim sColor As String

        ' Only tables whose selector has a rule in the first style sheet can be recolored.
        ' Otherwise the dialog never opens.
        s = StyleFromSelector(Selector)
        If s Is Nothing Then Exit Sub

        ' TryToInitializeColor is empty, so the dialog opens with the color it last held rather
        ' than the table's current one.
        TryToInitializeColor(s.background)
        If cmdlg1Color.ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then Exit Sub
        ' ToOle returns the color as an integer with red in the low byte. Its hex form is passed
        ' through RGBReverse and then prefixed with "#" to form a CSS color.
        sColor = "#" & RGBReverse(Hex(System.Drawing.ColorTranslator.ToOle(cmdlg1Color.Color)))
        SetTableBackground(Selector, sColor)

    End Sub
    Private Sub TryToInitializeColor(ByVal OriginalBackgroundColor As String)
    End Sub
    Public Sub DoExperimental()
    End Sub
    ''' <summary>
    ''' Overwrites test.htm in the application folder with the markup of the first element in the
    ''' document's element collection.
    ''' </summary>
    Public Sub TestOutput()
        Dim i As Short

        i = FreeFile()
        FileOpen(i, My.Application.Info.DirectoryPath & "\test.htm", OpenMode.Output)
        Print(i, hdoc.all.item(0).outerHTML)
        FileClose(i)
    End Sub

    Private Sub ColoredHtmlObject_onmouseup()

        On Error GoTo ErrorHandler
        ' In the browser's event object, button 2 is the right mouse button. The built-in browser
        ' menu is turned off in MyInitialize, so this menu appears instead.
        If hdoc.parentWindow.event.button = 2 Then
            ContextMenuStrip1.Show(System.Windows.Forms.Cursor.Position)
        End If
        Exit Sub
ErrorHandler:
        GEErrorHandler(Me.Name, "ColoredHtmlObject_onmouseup")
    End Sub
    Private Sub frmMain_KeyPress(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' The typed character's code is sent to GotKeyPress and then written back into the event.
        ' A code of 0 marks the keystroke as handled so the form does not process it further.
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)

        On Error GoTo ErrorHandler
        GotKeyPress((KeyAscii))
        GoTo EventExitSub
ErrorHandler:
        GEErrorHandler(Me.Name, "Form_KeyPress")
EventExitSub:
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Any exception stops the remaining setup steps and is passed to GEHandler, so later controls
    ''' may stay uninitialized.
    ''' </summary>
    Private Sub MyInitialize()
        Try

            VariableLabeler = New CVariableLabeler

            ContextHelper = New ClassLibrary1.CContextHelper()
            ContextHelper.SetParentWindow(Me.Handle.ToInt32, Me)
            ContextHelper.GetContextIDs("ZenraraReference")
            bFinishedLoading = False
            wb1.AllowWebBrowserDrop() = False
            wb1.IsWebBrowserContextMenuEnabled() = False

            InitTree(TreeModels)
            InitTree(TreeGroups)
            InitTree(TreeBoot)
            InitTree(TreeMatrix)

            hk.Init(Me, Persist.ThisSection)

            gPersistNamesLabels = Persist.GetSetting_Renamed("NamesLabels", "0")
            gPersistCase = Persist.GetSetting_Renamed("Case", "0")

            frmAbout = New ClassLibrary1.formclass_frmAbout()

            ComboBoxSpacing.DropDownStyle = ComboBoxStyle.DropDownList
            ComboBoxDecimals.DropDownStyle = ComboBoxStyle.DropDownList
            ComboBoxColumns.DropDownStyle = ComboBoxStyle.DropDownList

            Dim i As Integer
            ' The decimals list holds "1" to "18". The spacing list holds "0" to "12" and starts
            ' with nothing selected. The column list holds "0" to "25" and starts at "0".
            For i = 0 To 17
                ComboBoxDecimals.Items.Add(CStr(i + 1))
            Next i
            For i = 0 To 12
                ComboBoxSpacing.Items.Add(CStr(i))
            Next i
            ComboBoxSpacing.SelectedIndex = -1
            For i = 0 To 25
                ComboBoxColumns.Items.Add(CStr(i))
            Next i
            ComboBoxColumns.SelectedIndex = 0

            InitialURL1 = GetAppDataPath() & InitialURLFileName1
            AbsoluteInitialURL1 = InitialURL1

            InitializeToolbar()
            InitializeContextMenu()
            LocalizeControls(Me)
            TranslatePopupHelp()

            frmPopup = New formclass_frmPopup

            frmPopup.Initialize()

        Catch ex As Exception
            GEHandler(ex)
        End Try


    End Sub
    Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Try
            WordProgramPath = FindOtherViewer(".docx", ButtonOpenInWord)
            ExcelProgramPath = FindOtherViewer(".xlsx", ButtonOpenInExcel)
            BrowserProgramPath = FindOtherViewer(".htm", ButtonOpenInBrowser)

            bFinishedLoading = True

        Catch ex As Exception
            GEHandler(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the program registered for the extension, or an empty string. A program is accepted
    ''' only when both a file icon and an executable are found. The button gets that icon, and it is
    ''' enabled only when a program was accepted.
    ''' </summary>
    Private Function FindOtherViewer(ByVal extension As String, ByVal aToolStripButton As System.Windows.Forms.ToolStripButton) As String
        Dim bm As Bitmap
        Dim sProg As String
        Dim s As String

        s = ""
        Try
            bm = GetFileIcon(extension, IconSize.SHGFI_LARGEICON)
            If bm IsNot Nothing Then
                sProg = GetExeFromDocumentExtension(extension)
                If sProg <> "" Then
                    aToolStripButton.Image = bm
                    s = sProg
                End If
            End If

            If s <> "" Then
                LogWriter.WriteLog("Program for opening " & extension & " files is " & s & ".")
            Else
                LogWriter.WriteLog("No program found for opening " & extension & " files.")
            End If
            ' WordPad is found but rejected, so its button stays disabled.
            If System.IO.Path.GetFileName(s).ToLower = "wordpad.exe" Then
                LogWriter.WriteLog(s & " will not be used.")
                s = ""
            End If
        Catch
            LogWriter.WriteLog("An exception occurred in FindOtherViewer")
            s = ""
        End Try
        aToolStripButton.Enabled = (s <> "")
        FindOtherViewer = s
    End Function
    Private Sub TranslatePopupHelp()
    End Sub
    Private Sub InitializeToolStripItem(ByVal aToolStripItem As System.Windows.Forms.ToolStripItem, ByVal Caption As String)
        ' The tooltip is the text returned by xr with every ampersand removed, so menu mnemonic
        ' markers such as the one in "&Print" do not show up.
        aToolStripItem.ToolTipText = RemoveAmpersand(xr(Caption))
    End Sub

    Private Function RemoveAmpersand(ByVal s As String) As String
        RemoveAmpersand = Replace_every_String(s, "&", "")
    End Function
    Private Sub InitializeToolbar()
        'The tool tip text won't start with an ampersand.
        InitializeToolStripItem(ButtonPrintPreview, "11211_Print Preview")
        InitializeToolStripItem(ButtonPrint, "11212_&Print")
        InitializeToolStripItem(ButtonPageSetup, "11214_Pa&ge Setup")
        InitializeToolStripItem(ButtonOpen, "11215_Open")
        InitializeToolStripItem(ButtonCopy, "11217_C&opy to Clipboard")
        InitializeToolStripItem(ButtonOptions, "11218_Options")
        InitializeToolStripItem(ComboBoxDecimals, "11219_Decimals")
        InitializeToolStripItem(ComboBoxSpacing, "11220_Column Spacing")
        InitializeToolStripItem(ComboBoxColumns, "11231_Maximum number of table columns")
        InitializeToolStripItem(ButtonTableRules, "11221_Table Rules")
        InitializeToolStripItem(ButtonTableBorder, "11222_Table Border")
        InitializeToolStripItem(ButtonTableColor, "11223_Table Color")
        InitializeToolStripItem(ButtonTableHeadingColor, "11224_Table Heading Color")
        InitializeToolStripItem(ButtonOpenInWord, "11232_Microsoft Word")
        InitializeToolStripItem(ButtonOpenInExcel, "11233_Microsoft Excel")
        InitializeToolStripItem(ButtonOpenInBrowser, "11234_Web Browser")
        InitializeToolStripItem(ButtonHelpAbout, "11225_About this Application")
        InitializeToolStripItem(ButtonHelpContents, "11226_Help Contents")
    End Sub
    ''' <summary>
    ''' The order of these calls sets the positions of Select, Copy and Show Path in the context
    ''' menu.
    ''' </summary>
    Private Sub InitializeContextMenu()
        AddContextMenuItem("11227_&Select")
        AddContextMenuItem("11228_C&opy")
        AddContextMenuItem("11229_Show Path")
    End Sub
    Private Sub AddContextMenuItem(ByVal untranslatedText As String)
        ContextMenuStrip1.Items.Add(xr(untranslatedText))
    End Sub

    Private Sub InitTree(ByVal TreeView1 As System.Windows.Forms.TreeView)

        TreeView1.Indent = 8
        TreeView1.LabelEdit = False
        TreeView1.HideSelection = False
        TreeView1.FullRowSelect = False
        TreeView1.HotTracking = True

    End Sub
    ''' <summary>
    ''' The popup is hidden on every close. When the user closes the window and the application is
    ''' not running stand-alone, the close is cancelled and the window and options form are only
    ''' hidden. Any other close reason proceeds normally.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason

        On Error GoTo ErrorHandler
        gClickedElement.HidePopup()
        If UnloadMode = CloseReason.UserClosing Then
            If Not bGlobalStandAlone Then
                If frmOptions IsNot Nothing Then
                    frmOptions.Hide()
                End If
                Me.Hide()
                eventArgs.Cancel = True
            End If
        End If
        Exit Sub

ErrorHandler:
        GEErrorHandler(Me.Name, System.Reflection.MethodInfo.GetCurrentMethod().Name)
    End Sub
    Private Sub hbody_onkeyup()
        On Error GoTo Justexit
        ' The key code from the browser event goes to the same routine as form key presses, so
        ' Escape hides the popup in both places.
        GotKeyPress(hdoc.parentWindow.event.keyCode)
        Exit Sub
Justexit:

    End Sub
    Private Sub GotKeyPress(ByVal KeyCode As Integer)
        ' Key code 27 is Escape.
        If KeyCode = 27 Then
            gClickedElement.HidePopup()
        End If
    End Sub
    Private Sub TopElement_onmouseover()
        On Error GoTo ErrorHandler

        frmPopup.MainFormOnMouseover()
        GoTo EventExitSub
ErrorHandler:
        ' Error 70 (permission denied) returns quietly. Other errors are reported.
        If Err.Number = 70 Then ' Permission denied
            ' frame isn't ready yet
            Exit Sub
        End If
        GEErrorHandler(Me.Name, "hdoc_onmouseover")
EventExitSub:
    End Sub
    ''' <summary>
    ''' The return value is never assigned, so it is always False.
    ''' </summary>
    Private Function hbody_onclick() As Boolean

        On Error GoTo ErrorHandler
        ClickOrMouseup()
        Exit Function
ErrorHandler:
        If (Err.Number = 70) Then ' Permission denied
            Exit Function
        Else
            GEErrorHandler(Me.Name, "hbody_onclick")
        End If
    End Function

    ''' <summary>
    ''' Hides any open popup, shows the ancestors of the clicked element, and ignores clicks on
    ''' elements whose text is blank. It then walks up from the clicked element, including the
    ''' element itself, to the first one with a nodecaption attribute and highlights it. If no such
    ''' element exists, gMostRecentlyClickedElement ends as the topmost ancestor reached. If there
    ''' is no source element, reading its text raises an error, which goes to the caller's handler.
    ''' </summary>
    Private Sub ClickOrMouseup()
        Dim StartingElement As mshtml.IHTMLElement
        Dim e As mshtml.IHTMLEventObj

        gClickedElement.HidePopup()
        e = hdoc.parentWindow.event
        DisplayAncestors(e.srcElement)
        e = Nothing
        StartingElement = hdoc.parentWindow.event.srcElement

        If Trim(StartingElement.innerText) = "" Then Exit Sub

        gHighlightedElement.ee = StartingElement
        gClickedElement.ee = StartingElement
        Do While Not StartingElement Is Nothing
            gMostRecentlyClickedElement = StartingElement
            If GetTheAttribute(StartingElement, "nodecaption") <> "" Then
                HighlightOneElement(StartingElement, False)
                Exit Do
            End If
            StartingElement = StartingElement.parentElement
        Loop
        gClickedElement.ShowPopup()

    End Sub
    ''' <summary>
    ''' Rewrites every td and span under the element that has an x attribute, formatting that value
    ''' with gFormatString. The raw number stays in x, so the numbers can be reformatted again
    ''' whenever the format changes. For example, x="3.14159" with format "0.00" shows 3.14. CDbl
    ''' uses the current culture, and a value it cannot convert is passed to GERaiseHandler.
    ''' </summary>
    Private Sub ReFormatNumbers(ByVal StartingElement As mshtml.IHTMLElement)
        Dim ehl As mshtml.IHTMLElement
        Dim ehc As mshtml.IHTMLElementCollection
        Dim eh As mshtml.IHTMLElement

        On Error GoTo ErrorHandler
        If StartingElement Is Nothing Then Exit Sub
        ehl = StartingElement
        ehc = ehl.getElementsByTagName("td")
        For Each eh In ehc
            If GetTheAttribute(eh, "x") <> "" Then
                eh.innerText = Format(CDbl(GetTheAttribute(eh, "x")), gFormatString)
            End If
        Next
        ehc = ehl.getElementsByTagName("span")
        For Each eh In ehc
            If GetTheAttribute(eh, "x") <> "" Then
                eh.innerText = Format(CDbl(GetTheAttribute(eh, "x")), gFormatString)
            End If
        Next
        AdjustColumnWidths()
        Exit Sub
ErrorHandler:
        GERaiseHandler(Me.Name, "ReFormat")
    End Sub
    ''' <summary>
    ''' Does the same rewrite as ReFormatNumbers, but over a whole document body.
    ''' </summary>
    Private Sub ReFormatNumbersBody(ByVal StartingElement As mshtml.HTMLBody)
        Dim ehl As mshtml.HTMLBody
        Dim ehc As mshtml.IHTMLElementCollection
        Dim eh As mshtml.IHTMLElement

        On Error GoTo ErrorHandler
        If StartingElement Is Nothing Then Exit Sub
        ehl = StartingElement
        ehc = ehl.getElementsByTagName("td")
        For Each eh In ehc
            If GetTheAttribute(eh, "x") <> "" Then
                eh.innerText = Format(CDbl(GetTheAttribute(eh, "x")), gFormatString)
            End If
        Next
        ehc = ehl.getElementsByTagName("span")
        For Each eh In ehc
            If GetTheAttribute(eh, "x") <> "" Then
                eh.innerText = Format(CDbl(GetTheAttribute(eh, "x")), gFormatString)
            End If
        Next
        AdjustColumnWidths()
        Exit Sub
ErrorHandler:
        GERaiseHandler(Me.Name, "ReFormat")
    End Sub
    Private Sub AdjustColumnWidths()
    End Sub


    Private Sub frmMain_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim i As Integer

        On Error GoTo ErrorHandler

        ' Shuts down hk before settings are saved.
        hk.Term()

        ' Saves the two persisted globals that MyInitialize reads back at startup, each with a
        ' default of "0".
        Persist.SaveSetting_Renamed("NamesLabels", CStr(gPersistNamesLabels))
        Persist.SaveSetting_Renamed("Case", CStr(gPersistCase))
        For i = System.Windows.Forms.Application.OpenForms.Count - 1 To 0 Step -1
            If System.Windows.Forms.Application.OpenForms.Item(i).Name <> "frmMain" Then
            End If
        Next i
        SaveLayout()

        Exit Sub
ErrorHandler:
        GEErrorHandler(Me.Name, "Form_Unload")
    End Sub
    ''' <summary>
    ''' Saves the first style sheet's full CSS text to ZenraraOutput.css in the app data folder. A
    ''' write failure shows a message and is not raised to the caller.
    ''' </summary>
    Public Sub SaveStylesheet()
        Dim ss As mshtml.HTMLStyleSheetsCollection
        Dim sst As mshtml.IHTMLStyleSheet

        ss = hdoc.styleSheets
        ' This is the same first style sheet that StyleFromSelector edits, so the edits made there
        ' are what gets written out.
        sst = ss.item(0)

        Try
            WriteStringToFile((sst.cssText), GetAppDataPath() & "ZenraraOutput.css")
        Catch
            MsgBox("Cannot save modified style sheet.", MsgBoxStyle.SystemModal)
        End Try
    End Sub
    Private Sub SaveLayout()
        Dim bAlreadyExecuted As Boolean

        bAlreadyExecuted = False
        Exit Sub
        On Error Resume Next
    End Sub
    ''' <summary>
    ''' Reads a persisted setting and returns DefValue when the key is not stored.
    ''' </summary>
    Private Function GS( _
                ByVal key As String, _
                ByVal DefValue As String) _
                As String
        GS = Persist.GetSetting_Renamed(key, DefValue)
    End Function
    ''' <summary>
    ''' Stores a persisted setting under key.
    ''' </summary>
    Private Sub PT( _
                ByVal key As String, _
                ByVal Setting As String)
        Persist.SaveSetting_Renamed(key, Setting)
    End Sub

End Class
End Namespace
