' Menu and toolbar events on the script editor form are wired here to editor actions: creating a
' new document from a code template, opening, saving, printing, compiling, toggling the active
' plugin, changing the font, and showing help or the about box. Wherever a menu item and a toolbar
' button do the same thing, both handlers call one private helper so they cannot drift apart. The
' template builders collect generated code text in three StringBuilders and return them as a
' three-string tuple, and the new-document handlers pass it with a language to
' FillSyntaxBufferFromString. State shared across handlers lives in UseVB, DocInfo and
' CurrentEditorFontIsAllChangeable, and status text is refreshed through
' set_filename_estimand_Or_errorMessage_ToGui after a file is opened or a display setting changes.
Imports System.Text
Imports System.IO
Imports ClassLibrary1

Namespace CyveTia
Partial Public Class FrmScript
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set by every new-document handler and by the file-open path: False for the plugin, program
    ''' and Bayes templates, True for the two user-defined estimand templates and for opened files
    ''' ending in .vb or .dll.
    ''' </summary>
    Friend UseVB As Boolean
    ''' <summary>
    ''' Each print, copy, font and second plugin template path passes this flag to Trace.Assert, so
    ''' those paths expect it to be True.
    ''' </summary>
    Private CurrentEditorFontIsAllChangeable As Boolean
    ''' <summary>
    ''' Passed unchanged to HelpHelper.ShowByControl when help is requested.
    ''' </summary>
    Private HelpFileShipped As String
    ''' <summary>
    ''' Holds the editor file path used to seed the open dialog, the stored editor font, and the
    ''' status-bar full-path toggle.
    ''' </summary>
    Private DocInfo As CConfigGeneral

    ''' <summary>
    ''' Writes the value on its own line, indented two tabs and ended with CRLF; its body is
    ''' identical to AppendNameValueWithText.
    ''' </summary>
    Private Sub AppendNameValueWithoutText(ByVal ValueString As String, ByVal sb As StringBuilder)
        sb.Append(vbTab & vbTab & ValueString & vbCrLf)
    End Sub

    Private Sub AppendNameValueWithText(ByVal ValueString As String, ByVal sb As StringBuilder)
        sb.Append(vbTab & vbTab & ValueString & vbCrLf)
    End Sub

    ''' <summary>
    ''' Only b receives text here, so the returned tuple carries empty first and third strings
    ''' around the generated body. Lines go into b in call order, so reordering the calls reorders
    ''' the generated script.
    ''' </summary>
    Public Shared Function TemplateForPluginVB() As Tuple(Of String, String, String)
        Dim a = New StringBuilder()
        Dim b = New StringBuilder() 'body string builder
        Dim c = New StringBuilder() 'additional class code (probably not needed)
        AppendCodeLine("#namespace CyveTia", b)
        AppendCodeLine("#Start Region Script", b)
        AppendCodeLine("'Zenrara script defaults to VB if you have not set a language with language tags (#...#)", b)
        AppendCodeLine("Dim SourcePath as string = System.IO.Path.GetDirectoryName(SourceString)", b)
        AppendCodeLine("Dim Language as string = Therapist.Language 'e.g. ENU, FRA, etc.", b)
        AppendCodeLine("Dim ClientFirstName as string = Client.FirstName 'client in scope", b)
        AppendCodeLine("Dim ClientFirstNameSoundex as string = Client.FirstNameSoundex", b)
        AppendCodeLine("Dim TherapistFirstName as string = Therapist.FirstName", b)
        AppendCodeLine("Dim TherapistUnionID as string = Therapist.UnionID", b)
        AppendCodeLine("Dim TherapistFirmAddress = Therapist.FirmAddress", b)
        AppendCodeLine("Dim TherapistFirmName = Therapist.FirmName", b)
        AppendCodeLine("Dim TherapistFirmPhone = Therapist.FirmPhone.ToDisplay", b)
        AppendComment("'Use the following Code example to run a harcoded program name. If the text", b)
        ' Two RunScript signatures are emitted back to back, each followed by a Dim sReturn line
        ' and an opening Try from AppendFunction.
        AppendFunction("Private Function RunScript(ByVal Vars As IUserVariables, ByVal e As Object, ByVal SourceString As String, ByVal iScriptClass As IScript) As String", b)
        AppendFunction("Private Function RunScript(ByVal Vars As IUserVariables, ByVal SourceString As String, ByVal MachineName As String, ByVal e As DateTime) As String", b)
        AppendSub("Private Sub RunSectionSubCode(ByVal SectionName As String)", b)
        ' Every AppendSectionSubCode call adds its own '#EndSection marker line, so these fifteen
        ' calls produce fifteen section markers, one after each line.
        AppendSectionSubCode("Dim TherapistFirmFax = Therapist.FirmFax", b)
        AppendSectionSubCode("Dim TherapistBusinessAddress = Therapist.BusinessAddress", b)
        AppendSectionSubCode("Dim TherapistBusinessPhone = Therapist.BusinessPhone", b)
        AppendSectionSubCode("Dim TherapistCellPhone = Therapist.CellPhone", b)
        AppendSectionSubCode("Dim TherapistFax = Therapist.Fax", b)
        AppendSectionSubCode("Dim TherapistHomePhone = Therapist.HomePhone", b)
        AppendSectionSubCode("Dim Date1 = DateTime.TODAY", b)
        AppendSectionSubCode("'change allowed field in the text change program is equal to PreFabStd,", b)
        AppendSectionSubCode("'then the program will run replacing its variables with actual values.", b)
        AppendSectionSubCode("'RunProgramFromName(""newsletter.xml"")  'should be in your client's folder.", b)
        AppendSectionSubCode("'When calling RunProgramFromName, you can call an ""embedded resource"" by setting the filename", b)
        AppendSectionSubCode("'that ends with .xml, .rtf, .txt or .htm to ""*filename.ext"" (e.g. ""*prefabstd.xml""). ", b)
        AppendSectionSubCode("'To be strict, ""*filename.ext"" where filename.ext are taken from the embedded resource.)", b)
        AppendSectionSubCode("RunProgramCodeBlock.vb", b)
        AppendSectionSubCode("""This function should return a string indicating whether or not it worked. If it returned nothing then ZENRARA will presume that it worked, but that the user doesn't care."" ", b)
        AppendCodeLine("End Region", b)
        Return Tuple.Create(Of String, String, String)(a.ToString, b.ToString, c.ToString)

    End Function

    ''' <summary>
    ''' Unlike the shared builder above, this is an instance method because it asserts on form
    ''' state. The function header and its variable lines go into a, b stays empty, and c holds the
    ''' class-code marker comments.
    ''' </summary>
    Public Function TemplateForPlugin2VB() As Tuple(Of String, String, String)
        Trace.Assert(CurrentEditorFontIsAllChangeable, "Unexpected editor state")
        Dim a = New StringBuilder()
        Dim b = New StringBuilder() 'body string builder
        Dim c = New StringBuilder() 'additional class code (probably not needed)

        ' None of these Append calls adds a line break, so the fragments in a follow one another
        ' on a single line, separated only by their leading tabs.
        a.Append(vbTab & "Public Function RunScript(Byval Vars as IUserVariables, Byval e as Object, ByVal SourceString AS String, ByVal iScriptClass As IScript) As String")
        a.Append(vbTab & vbTab & "#Text 'Zenrara script defaults to VB if you have not set a language with language tags (#...#)")
        a.Append(vbTab & vbTab & "Dim SourcePath as string = System.IO.Path.GetDirectoryName(SourceString)")
        a.Append(vbTab & vbTab & "Dim Language as string = Therapist.Language 'e.g. ENU, FRA, etc.")
        a.Append(vbTab & vbTab & "Dim ClientFirstName as string = Client.FirstName 'client in scope")
        a.Append(vbTab & vbTab & "Dim TherapistFirstName as string = Therapist.FirstName")
        a.Append(vbTab & vbTab & "Dim TherapistUnionID as string = Therapist.UnionID")
        a.Append(vbTab & vbTab & "Dim TherapistFirmAddress = Therapist.FirmAddress")
        a.Append(vbTab & vbTab & "Dim TherapistFirmName = Therapist.FirmName")
        a.Append(vbTab & vbTab & "Dim TherapistFirmPhone = Therapist.FirmPhone.ToDisplay")
        a.Append(vbTab & vbTab & "Dim TherapistFirmFax = Therapist.FirmFax")
        a.Append(vbTab & vbTab & "#EndText")

        ' The CRLF comes first, so the two marker comments that follow sit together on the next
        ' line with no break between them.
        c.Append(vbCrLf)
        c.Append("'#######Add class code yourself below#####")
        c.Append("'#######Add class code yourself above#####")

        Return Tuple.Create(Of String, String, String)(a.ToString, b.ToString, c.ToString)

    End Function

    ''' <summary>
    ''' Output is the tabbed line followed by a '#EndSection comment line, both CRLF-terminated.
    ''' </summary>
    Private Shared Sub AppendSectionSubCode(ByVal CodeLine As String, ByVal sb As StringBuilder)
        sb.Append(vbTab & CodeLine & vbCrLf)
        sb.Append("'#EndSection" & vbCrLf)
    End Sub

    ''' <summary>
    ''' Adds the signature line, an empty line, then a tabbed Try, leaving the block open for the
    ''' caller's following lines.
    ''' </summary>
    Private Shared Sub AppendSub(ByVal CodeLine As String, ByVal sb As StringBuilder)
        sb.Append(vbTab & CodeLine & vbCrLf)
        sb.Append(vbCrLf & vbTab & "Try" & vbCrLf)
    End Sub

    Private Shared Sub AppendFunction(ByVal CodeLine As String, ByVal sb As StringBuilder)
        sb.Append(vbTab & CodeLine & vbCrLf)
        ' No CRLF follows this Dim, but the next Append starts with one, so the Dim and the Try
        ' still land on separate lines.
        sb.Append(vbTab & "Dim sReturn as String")
        sb.Append(vbCrLf & vbTab & "Try" & vbCrLf)
    End Sub

    Private Sub MenuItemNewBayesEstimandVB_Click(sender As Object, e As EventArgs) Handles MenuItemNewBayesEstimandVB.Click
        UseVB = False
        FillSyntaxBufferFromString(TemplateForBayesEstimandVB(), CustomCode.Languages.VB)
    End Sub

    Private Sub MenuItemNewBayesEstimandCS_Click(sender As Object, e As EventArgs) Handles MenuItemNewBayesEstimandCS.Click
        UseVB = False
        FillSyntaxBufferFromString(TemplateForBayesEstimandCS(), CustomCode.Languages.CSharp)
    End Sub

    Private Sub MenuItemNewVBPlugin_Click(sender As Object, e As EventArgs) Handles MenuItemNewVBPlugin.Click
        UseVB = False
        FillSyntaxBufferFromString(TemplateForPluginVB(), CustomCode.Languages.VB)
    End Sub

    Private Sub MenuItemNewVBProgram_Click(sender As Object, e As EventArgs) Handles MenuItemNewVBProgram.Click
        UseVB = False
        FillSyntaxBufferFromString(TemplateForProgramVB(), CustomCode.Languages.VB)
    End Sub

    Private Sub MenuItemNewSimpleUserDefinedEstimand_Click(sender As Object, e As EventArgs) Handles MenuItemNewSimpleUserDefinedEstimand.Click
        UseVB = False
        ' This variant passes True to the VB template builder, then replaces ScriptSource and
        ' moves the caret; it sets the file type name itself instead of calling
        ' FinalizePreparationOfNewDocument as the other estimand handlers do.
        FillSyntaxBufferFromString(TemplateForIUserValueVB(True), CustomCode.Languages.VB)
        ScriptSource = SetNewScript(ScriptSource, "")
        'move caret to end, 1 million may not be enough for robustness
        Syntax1.SelectedView.Selection.StartOffset = 1000000

        SetFileTypeNameForNewScript()
    End Sub

    Private Sub MenuItemNewUserDefinedEstimandCS_Click(sender As Object, e As EventArgs) Handles MenuItemNewUserDefinedEstimandCS.Click
        UseVB = True
        ' The C# template is passed through PrepareIUserValueCS_From_IUserValueVB before loading,
        ' the same preparation the VB estimand handler applies to its template.
        FillSyntaxBufferFromString(PrepareIUserValueCS_From_IUserValueVB(TemplateForIUserValueCS()), CustomCode.Languages.CSharp)
        FinalizePreparationOfNewDocument()

    End Sub

    Private Sub MenuItemNewUserDefinedEstimandVB_Click(sender As Object, e As EventArgs) Handles MenuItemNewUserDefinedEstimandVB.Click
        UseVB = True
        FillSyntaxBufferFromString(PrepareIUserValueCS_From_IUserValueVB(TemplateForIUserValueVB(False)), CustomCode.Languages.VB)
        FinalizePreparationOfNewDocument()
    End Sub

    Private Sub MenuItemNewCSPlugin_Click(sender As Object, e As EventArgs) Handles MenuItemNewCSPlugin.Click
        UseVB = False
        FillSyntaxBufferFromString(TemplateForPluginCS(), CustomCode.Languages.CSharp)
    End Sub


    Private Sub MenuItemNewCSProgram_Click(sender As Object, e As EventArgs) Handles MenuItemNewCSProgram.Click
        UseVB = False
        FillSyntaxBufferFromString(TemplateForProgramCS(), CustomCode.Languages.CSharp)
    End Sub

    Private Sub MenuItemFileOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemFileOpen.Click
        ShowFileOpenDialog()
    End Sub

    Private Sub ToolStripButtonFileOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonFileOpen.Click
        ShowFileOpenDialog()
    End Sub

    ''' <summary>
    ''' When OKToOverWrite returns True the method leaves without showing the dialog; either way the
    ''' Finally block refreshes the filename/status display, including after an exception has been
    ''' reported through GEHandler.
    ''' </summary>
    Private Sub ShowFileOpenDialog()

        Try


            If OKToOverWrite() Then
                Exit Sub
            Else

                OpenFileDialog1.Filter = FileTypeFilter(TypeOfCodeFilesWeAllowUserToOpenOrSave())

                ' Plugin scripts always start browsing in the plugins folder; other scripts start
                ' in the folder of the current editor file.
                If IsPluginScript() Then
                    OpenFileDialog1.InitialDirectory = ClassLibrary1.GetPaths.Plugins()
                Else
                    Try
                        ' Any exception while deriving the folder, such as a failure reading
                        ' DocInfo.EditorFilePath, falls back to an empty InitialDirectory instead
                        ' of aborting the open.
                        OpenFileDialog1.InitialDirectory = Path.GetDirectoryName(DocInfo.EditorFilePath)
                    Catch ex As Exception
                        OpenFileDialog1.InitialDirectory = "" 'For current directory
                    End Try
                End If


                If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                    Dim FullFilename As String = OpenFileDialog1.FileName
                    Dim SourceFile As String = GetSourceFilespecFromRegularOrReversePath(FullFilename)
                    ' In fixed display mode the chosen file is opened, but DocInfo.EditorFilePath
                    ' and the file type name are left unchanged.
                    If Not IsPluginScript() Then
                        DocInfo.EditorFilePath = FullFilename
                        SetFileTypeName()
                    End If
                    ' The comparison is case-insensitive because of ToLower: "Script.VB" gives
                    ' ".vb" and sets UseVB True, while "Script.cs" sets it False.
                    If Path.GetExtension(FullFilename).ToLower = ".vb" OrElse Path.GetExtension(FullFilename).ToLower = ".dll" Then
                        UseVB = True
                    Else
                        UseVB = False
                    End If
                    ' UseVB is set before FileOpen runs, so FileOpen sees the language flag chosen
                    ' from this file's extension.
                    FileOpen(FullFilename)
                End If
            End If
        Catch ex As Exception
            GEHandler(ex)
            Exit Sub
        Finally
            set_filename_estimand_Or_errorMessage_ToGui()

        End Try
    End Sub


    Private Sub MenuItemFileSave_Click(sender As Object, e As EventArgs) Handles MenuItemFileSave.Click
        ' The save handler calls AskUserToSaveExtensionToDisk and does nothing further with the
        ' dialog result it returns.
        Dim z As DialogResult = AskUserToSaveExtensionToDisk()
    End Sub

    Private Sub MenuItemFileSaveAs_Click(sender As Object, e As EventArgs) Handles MenuItemFileSaveAs.Click
        Dim dresult As DialogResult = SaveScriptAs("")
    End Sub

    Private Sub MenuItemFilePrintPreview_Click(sender As Object, e As EventArgs) Handles MenuItemFilePrintPreview.Click
        PrintPreviewFromText()
    End Sub

    Private Sub ToolStripButtonFilePrintPreview_Click(sender As Object, e As EventArgs) Handles ToolStripButtonFilePrintPreview.Click
        PrintPreviewFromText()
    End Sub

    Private Sub PrintPreviewFromText()
        Trace.Assert(CurrentEditorFontIsAllChangeable, "Unexpected editor state")
        ' setmyname runs before the preview, so whatever it sets is in place when Syntax1 renders
        ' the page; PrintFromText keeps the same order.
        setmyname()
        Syntax1.PrintPreview()
    End Sub

    Private Sub MenuItemFilePrint_Click(sender As Object, e As EventArgs) Handles MenuItemFilePrint.Click
        PrintFromText()
    End Sub

    Private Sub ToolStripButtonFilePrint_Click(sender As Object, e As EventArgs) Handles ToolStripButtonFilePrint.Click
        PrintFromText()
    End Sub

    Private Sub PrintFromText()
        Trace.Assert(CurrentEditorFontIsAllChangeable, "Unexpected editor state")
        setmyname()
        Syntax1.Print(True)
    End Sub

    Private Sub MenuItemRunCompile_Click(sender As Object, e As EventArgs) Handles MenuItemRunCompile.Click
        ' Compiles and runs the whole editor text, not a selection, through DoCompileRun.
        Dim s As String = DoCompileRun(True, frmScript.WhichPartOfEditorTextToRun.EntireEditorcontents)
    End Sub

    Private Sub MenuItemUseThisPlugin_Click(sender As Object, e As EventArgs) Handles MenuItemUseThisPlugin.Click
        ToggleUseThisPlugin()
    End Sub

    Private Sub ToolStripButtonUseThisPlugin_Click(sender As Object, e As EventArgs) Handles ToolStripButtonUseThisPlugin.Click
        ToggleUseThisPlugin()
    End Sub

    ''' <summary>
    ''' The new state is the inverse of the toolbar button's check. The branch then reads the menu
    ''' item's check, so which file becomes active depends on setMenuItemUseThisPlugin having
    ''' updated that item.
    ''' </summary>
    Private Sub ToggleUseThisPlugin()
        setMenuItemUseThisPlugin(Not ToolStripButtonUseThisPlugin.Checked)
        If MenuItemUseThisPlugin.Checked Then
            ' When checked, PluginFilename becomes the active function file; unchecking passes an
            ' empty name instead.
            setActiveFunctionFileToUse(PluginFilename)
        Else
            setActiveFunctionFileToUse("")
        End If
    End Sub

    Private Sub MenuItemFileExit_Click(sender As Object, e As EventArgs) Handles MenuItemFileExit.Click
        ExitForm()
    End Sub

    Private Sub ExitForm()
        ' Close is wrapped so that any exception raised while the form closes is reported through
        ' GEHandler instead of escaping the menu handler.
        Try
            Close()
        Catch ex As Exception
            GEHandler(ex)
        End Try
    End Sub

    Private Sub MenuItemEditCopy_Click(sender As Object, e As EventArgs) Handles MenuItemEditCopy.Click
        CopyFromEditor()
    End Sub

    Private Sub ToolStripButtonEditCopy_Click(sender As Object, e As EventArgs) Handles ToolStripButtonEditCopy.Click
        CopyFromEditor()
    End Sub

    Private Sub CopyFromEditor()
        Trace.Assert(CurrentEditorFontIsAllChangeable, "Unexpected editor state")
        ' The logging box is checked first; if neither it nor the editor has focus, nothing is
        ' copied.
        If TextBoxLogging.Focused Then
            TextBoxLogging.Copy()
        ElseIf Syntax1.Focused Then
            Syntax1.SelectedView.CopyToClipboard()
        End If
    End Sub

    Private Sub MenuItemFont_Click(sender As Object, e As EventArgs) Handles MenuItemFont.Click
        Trace.Assert(CurrentEditorFontIsAllChangeable, "Unexpected editor state")
        FontDialog1.Font = Syntax1.Font
        FontDialog1.ShowEffects = False
        ' The dialog result is not checked, so SetEditorFont always runs; on Cancel the dialog
        ' still holds the font copied from Syntax1 above, so the current font is simply applied
        ' again.
        Dim z As DialogResult = FontDialog1.ShowDialog(Me)
        SetEditorFont(FontDialog1.Font)
        ' The stored value is read back from Syntax1 after SetEditorFont, not from the dialog, so
        ' DocInfo records the font the editor actually holds.
        DocInfo.EditorFont = ccfonttostr(Syntax1.Font)
    End Sub

    Private Sub MenuItemHelpContents_Click(sender As Object, e As EventArgs) Handles MenuItemHelpContents.Click
        ShowHelp()
    End Sub

    Private Sub ToolStripButtonHelpContents_Click(sender As Object, e As EventArgs) Handles ToolStripButtonHelpContents.Click
        ShowHelp()
    End Sub

    Private Sub ShowHelp()
        Try
            ' Any exception from showing help goes to GEHandler, so a help failure does not leave
            ' the handler with an unhandled exception.
            HelpHelper.ShowByControl(Me, HelpFileShipped)
        Catch ex As Exception
            GEHandler(ex)
            Exit Sub
        End Try
    End Sub

    Private Sub MenuItemHelpAbout_Click(sender As Object, e As EventArgs) Handles MenuItemHelpAbout.Click
        ShowAbout()
    End Sub

    Private Sub ToolStripButtonHelpAbout_Click(sender As Object, e As EventArgs) Handles ToolStripButtonHelpAbout.Click
        ShowAbout()
    End Sub

    Private Sub ShowAbout()
        Try
            ' The about box is shown modally with this form as owner, so the editor waits until it
            ' is closed.
            Dim AboutDlg As New formclass_frmAbout()
            AboutDlg.ShowDialog(Me)
        Catch ex As Exception
            GEHandler(ex)
            Exit Sub
        End Try
    End Sub

    Private Sub ToolStripMenuItem_Edit_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem_Edit.Click
        ' The editor file path is set from the "use this" path first, then UserDefinedFunctions.vb
        ' under the program folder is launched as a separate process through its file association.
        SetUserFunctionEditorFilePath(GetUserFunctionEditorUseThisFilePath())
        Dim t As Process = Process.Start(ClassLibrary1.GetPaths.ProgramPath() & "\UserDefinedFunctions.vb")
    End Sub

    Private Sub ToolStripMenuItem_DoNotUse_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem_DoNotUse.Click
        ' Clearing the "use this" path is followed by a display refresh so the status shows the
        ' change at once.
        SetUserFunctionEditorUseThisFilePath("")
        set_filename_estimand_Or_errorMessage_ToGui()
    End Sub

    Private Sub ToolStripMenuItem_DisplayFullPath_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem_DisplayFullPath.Click
        ' Each click flips the full-path setting in DocInfo, and the refresh that follows redraws
        ' the status bar with the new form of the path.
        DocInfo.StatusBarShowFullPath = Not DocInfo.StatusBarShowFullPath
        set_filename_estimand_Or_errorMessage_ToGui()
    End Sub
End Class
End Namespace
