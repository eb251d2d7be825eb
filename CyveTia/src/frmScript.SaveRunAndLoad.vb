' Saves the editor's script to a user-chosen file, compiles or runs it, and sets up the script
' form when it loads. The script text lives in the three-part ScriptSource tuple of header, body
' and footer. WriteScript saves either all three parts or, for a settings script, only the body.
' For a settings script, DoCompileRun first checks each body line through ValidateSettingLines and
' CheckSettingLine, and AddErrorItem lists the problems in lvwErrors. SaveScriptAs and the Load
' handler both assert m_Initialized, so it must be set before the form is shown or a save is
' requested.
Imports System.IO
Imports ActiproSoftware.SyntaxEditor
Imports ActiproSoftware.SyntaxEditor.Addons.VB

Namespace CyveTia
Partial Public Class FrmScript
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Decides, together with the plugin name and whether this is a settings script, whether
    ''' SetupNameListsAndEditor shows the name-lists panel.
    ''' </summary>
    Friend NameListsEnabled As Boolean
    Private m_Initialized As Boolean
    ''' <summary>
    ''' Registry section from which the Load handler reads the saved window height and width.
    ''' </summary>
    Private m_RegistrySection As String
    Private m_PluginName As String
    ''' <summary>
    ''' Supplies the editor font on load, and receives the saved file path, which it writes back to
    ''' configuration after each successful save.
    ''' </summary>
    Private m_EditorSettings As CConfigGeneral
    ''' <summary>
    ''' Template expanded with PluginFilename to form the heading of every save error message.
    ''' </summary>
    Private m_SaveErrorPreamble As String
    Private m_VBLanguage As VBSyntaxLanguage
    Private m_LoggingLanguage As frmScript.LoggingLanguages

    ''' <summary>
    ''' Returns the dialog's result, or DialogResult.None when opening, wrapping or writing the file
    ''' fails, so a failed save differs from Cancel. If the outer handler runs, nothing is returned
    ''' explicitly and the function yields the enum's default value, which is None. The Finally
    ''' block refreshes the GUI whatever happens.
    ''' </summary>
    Private Function SaveScriptAs(defaultFileName As String) As DialogResult
        Trace.Assert(m_Initialized, "")
        Dim preamble As String = ClassLibrary1.su.Macro(m_SaveErrorPreamble, PluginFilename)
        Try
            ' The Unknown language gets the VB filter; any other enum value leaves the filter as
            ' it was.
            Select Case CustomCode.defaultLanguage
                Case CustomCode.Languages.VB
                    SaveFileDialog1.Filter = FileTypeFilter(TypeOfCodeFilesWeAllowUserToOpenOrSave())
                Case CustomCode.Languages.CSharp
                    SaveFileDialog1.Filter = FileTypeFilterCS(TypeOfCodeFilesWeAllowUserToOpenOrSave())
                Case CustomCode.Languages.Unknown
                    SaveFileDialog1.Filter = FileTypeFilter(TypeOfCodeFilesWeAllowUserToOpenOrSave())
            End Select
            ' An empty initial directory falls back to the process's current directory, but plugin
            ' scripts always start in the plugins folder.
            If SaveFileDialog1.InitialDirectory.Trim() = "" Then
                SaveFileDialog1.InitialDirectory = Directory.GetCurrentDirectory()
            End If
            If IsPluginScript() Then
                SaveFileDialog1.InitialDirectory = ClassLibrary1.GetPaths.Plugins()
            End If
            SaveFileDialog1.FileName = defaultFileName
            Dim result As DialogResult = SaveFileDialog1.ShowDialog()
            If result = DialogResult.OK Then
                Dim fileStream As Stream
                Dim writer As StreamWriter
                Try
                    ' Each stage below closes only what it has already opened before it returns
                    ' None.
                    fileStream = SaveFileDialog1.OpenFile()
                Catch ex As Exception
                    ClassLibrary1.GEHandlerModule.ShowErrorWithPreamble(preamble, ex)
                    Return DialogResult.None
                End Try
                Try
                    ' Encoding.Unicode makes StreamWriter write UTF-16 with a byte order mark.
                    writer = New StreamWriter(fileStream, System.Text.Encoding.Unicode)
                Catch ex As Exception
                    ClassLibrary1.GEHandlerModule.ShowErrorWithPreamble(preamble, ex)
                    ' No writer exists yet, so the raw stream must be closed here or the file
                    ' stays locked.
                    fileStream.Close()
                    Return DialogResult.None
                End Try
                Try
                    WriteScript(writer)
                    ' The path is recorded only after the script is written. A failure in
                    ' WriteConfiguration still returns None, even though the file is already on
                    ' disk.
                    m_EditorSettings.EditorFilePath = SaveFileDialog1.FileName
                    m_EditorSettings.WriteConfiguration()
                Catch ex As Exception
                    ClassLibrary1.GEHandlerModule.ShowErrorWithPreamble(preamble, ex)
                    writer.Close()
                    Return DialogResult.None
                End Try
                writer.Close()
                ' The modified flag and PluginFilename change only after a complete save.
                Syntax1.Document.Modified = False
                PluginFilename = SaveFileDialog1.FileName
            End If
            Return result
        Catch ex As Exception
            ClassLibrary1.GEHandlerModule.GEHandler(ex)
        Finally
            set_filename_estimand_Or_errorMessage_ToGui()
        End Try
    End Function

    ''' <summary>
    ''' A settings script is saved as three empty lines, the trimmed body, a line break and one more
    ''' empty line, and its header and footer are dropped. Any other script is the three parts
    ''' concatenated with no separator, so each part must carry its own line breaks.
    ''' </summary>
    Private Sub WriteScript(writer As StreamWriter)
        If IsSettingsScript() Then
            writer.WriteLine("")
            writer.WriteLine("")
            writer.WriteLine("")
            writer.Write(ScriptSource.Item2.Trim())
            writer.WriteLine()
            writer.WriteLine("")
            Return
        End If
        writer.Write(ScriptSource.Item1)
        writer.Write(ScriptSource.Item2)
        writer.Write(ScriptSource.Item3)
    End Sub

    ''' <summary>
    ''' Returns the error text. An empty result means success and raises CompileClick. A settings
    ''' script with invalid lines returns before ApplySettings or any compile runs.
    ''' </summary>
    Public Function DoCompileRun(showCompileErrors As Boolean, thePartOfTextToRun As frmScript.WhichPartOfEditorTextToRun) As String
        Dim errors As String = ""
        If IsSettingsScript() Then
            errors = ValidateSettingLines()
            If errors <> "" Then
                Return errors
            End If
            ApplySettings()
        End If
        If m_PluginName = "" OrElse (m_PluginName = "" OrElse m_PluginName = "") Then
            PerformCodeCompile(thePartOfTextToRun)
        ElseIf DoCompileGeneric(ConcatenatedScriptSource(), m_PluginName, errors) Is Nothing Then
            If showCompileErrors Then
                If ShouldShowCompileErrorBox() Then
                    ClassLibrary1.su.ErrorMsgBox(errors)
                End If
            End If
        Else
            ' Line number 0 makes AddErrorItem leave the line column blank.
            AddErrorItem(ClassLibrary1.rr.xr(""), 0)
        End If
        If errors = "" Then
            RaiseEvent CompileClick()
        End If
        Return errors
    End Function

    ''' <summary>
    ''' Clears the error list, then checks each line of the body split on line feeds, numbering
    ''' lines from 1 to match the editor.
    ''' </summary>
    Private Function ValidateSettingLines() As String
        lvwErrors.Items.Clear()
        Dim foundError As Boolean = False
        Dim lines() As String = ScriptSource.Item2.Split(New Char() {ControlChars.Lf})
        For k As Integer = 0 To lines.Count() - 1
            Dim message As String = CheckSettingLine(lines(k), k + 1)
            If message <> "" Then
                AddErrorItem(message, k + 1)
                foundError = True
            End If
        Next
        If foundError Then
            Return ""
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Every item gets exactly two columns, the message and the line number. A line number of zero
    ''' or less leaves the second column blank, so all rows have the same shape.
    ''' </summary>
    Private Sub AddErrorItem(message As String, lineNumber As Integer)
        Dim item As New ListViewItem(message)
        If lineNumber > 0 Then
            item.SubItems.Add(lineNumber.ToString())
        Else
            item.SubItems.Add("")
        End If
        lvwErrors.Items.Add(item)
    End Sub

    ''' <summary>
    ''' A line passes if it is blank or only a comment, or if it has exactly one '=' with a valid
    ''' identifier before it. For example, "a = 1" has its first and last '=' at index 2 and passes,
    ''' "a = b = 1" has them at 2 and 6 and fails, and "abc" gives -1 and fails. The third message
    ''' carries the offending name rather than the line number.
    ''' </summary>
    Private Function CheckSettingLine(line As String, lineNumber As Integer) As String
        Dim message As String = ""
        Dim code As String = StripComment(line)
        If code.Trim().Length = 0 Then
            Return message
        End If
        Dim firstEquals As Integer = code.IndexOf("="c)
        Dim lastEquals As Integer = code.LastIndexOf("="c)
        If firstEquals = -1 Then
            message = ClassLibrary1.rr.xrMacro("", lineNumber)
        ElseIf firstEquals <> lastEquals Then
            message = ClassLibrary1.rr.xrMacro("", lineNumber)
        ElseIf Not IsValidIdentifier(GetAssignedName(code)) Then
            message = ClassLibrary1.rr.xrMacro("", GetAssignedName(code))
        End If
        Return message
    End Function

    ''' <summary>
    ''' The first apostrophe anywhere starts the comment, even inside a value, so "title = it's"
    ''' becomes "title = it". TrimEnd then drops the spaces left before the comment.
    ''' </summary>
    Private Function StripComment(line As String) As String
        Dim quotePosition As Integer = line.IndexOf("'"c)
        If quotePosition = -1 Then
            Return line
        Else
            Return line.Substring(0, quotePosition).TrimEnd()
        End If
    End Function

    ''' <summary>
    ''' Looks up the live instance by plugin name and throws when there is none, so callers never
    ''' receive Nothing.
    ''' </summary>
    Public Function GetScriptObject() As Object
        Dim pluginInstance As Object = CustomCode.GetPluginInstance(m_PluginName)
        If pluginInstance Is Nothing Then
            Throw New ClassLibrary1.HideShutdownErrorsException(ClassLibrary1.rr.xrMacro("", PluginFilename))
        End If
        Return pluginInstance
    End Function

    Private Sub frmScript_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Refreshes the file name or error text each time the form regains focus.
        set_filename_estimand_Or_errorMessage_ToGui()
    End Sub

    Private Sub SetupNameListsAndEditor()
        ' The panel is hidden when there is no plugin name, when this is a settings script, or
        ' when name lists are disabled.
        If m_PluginName = "" OrElse (IsSettingsScript() OrElse Not NameListsEnabled) Then
            HideNameListsPanel()
        Else
            ShowNameListsPanel()
        End If
        DirectCast(Syntax1, Control).AllowDrop = True
        Syntax1.IndicatorMarginVisible = False
        Syntax1.PrintSettings.DocumentTitle = ""
    End Sub

    Private Sub CloseNameLists()
        ' Closing and collapsing both end up hiding the same split container.
        CollapseNameLists()
    End Sub

    Private Sub CollapseNameLists()
        HideNameListsPanel()
    End Sub

    Private Sub NameListsChanged()
    End Sub

    Private Sub ShowNameListsPanel()
        SplitContainer1.Visible = True
    End Sub

    Private Sub HideNameListsPanel()
        SplitContainer1.Visible = False
    End Sub

    ''' <summary>
    ''' Runs after initialization, which is asserted, and before the user sees the form.
    ''' </summary>
    Private Sub frmScript_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Trace.Assert(m_Initialized, "")
        If m_PluginName <> "" Then
            ThereIsAProgrammingEditorInstance = True
        End If
        Dim settings As New ClassLibrary1.CRegSettings()
        ' A missing or bad registry value is swallowed, and the current designer size is kept as
        ' the default.
        Try
            Me.Height = settings.GetSettingI(m_RegistrySection, "", Me.Height)
        Catch ex As Exception
        End Try
        Try
            Me.Width = settings.GetSettingI(m_RegistrySection, "", Me.Width)
        Catch ex As Exception
        End Try
        StatusStrip1.Visible = False
        TextBoxDebugOutput.Multiline = True
        TextBoxDebugOutput.ReadOnly = True
        TextBoxDebugOutput.BorderStyle = BorderStyle.None
        TextBoxDebugOutput.ScrollBars = ScrollBars.Both
        TextBoxDebugOutput.Text = ""
        TextBoxDebugOutput.BackColor = SystemColors.Window
        TextBoxLogging.Multiline = True
        TextBoxLogging.ReadOnly = True
        TextBoxLogging.BorderStyle = BorderStyle.None
        TextBoxLogging.ScrollBars = ScrollBars.Both
        TextBoxLogging.Text = ""
        TextBoxLogging.BackColor = SystemColors.Window
        lvwErrors.BorderStyle = BorderStyle.None
        lvwErrors.Scrollable = True
        ' The name-lists strip is made exactly as tall as one combo box.
        SplitContainer1.Height = ComboParameterNames.Height
        SetupNameListsAndEditor()
        lvwErrors.Columns(0).Text = ClassLibrary1.rr.xr("")
        lvwErrors.Columns(1).Text = ClassLibrary1.rr.xr("")
        lvwErrors.GridLines = False
        ' The font is changed only when a font is stored. Otherwise the designer font stays.
        If m_EditorSettings.EditorFont <> "" Then
            SetEditorFont(cstrtofont(m_EditorSettings.EditorFont))
        End If
        LoadNameLists()
        Syntax1.Document.AutoCaseCorrectEnabled = True
        Syntax1.Document.Outlining.Mode = OutliningMode.Automatic
        Syntax1.WordWrap = WordWrapType.Token
        SetupSyntaxLanguage()
        ClassLibrary1.rr.LocalizeControls(Me)
        LocalizeMenuItems()
        ' Buttons with a keyboard shortcut get the shortcut added to their tooltip. The others use
        ' the menu text without its ampersand.
        ToolStripButtonUseThisPlugin.ToolTipText = RemoveAmpersand(MenuItemUseThisPlugin.Text)
        ToolStripButtonFileOpen.ToolTipText = ToolTipWithShortcut(MenuItemFileOpen)
        ToolStripButtonFilePrintPreview.ToolTipText = RemoveAmpersand(MenuItemFilePrintPreview.Text)
        ToolStripButtonFilePrint.ToolTipText = ToolTipWithShortcut(MenuItemFilePrint)
        ToolStripButtonEditCopy.ToolTipText = ToolTipWithShortcut(MenuItemEditCopy)
        ToolStripButtonHelpAbout.ToolTipText = RemoveAmpersand(MenuItemHelpAbout.Text)
        ToolStripButtonHelpContents.ToolTipText = RemoveAmpersand(MenuItemHelpContents.Text)
        ToolStripButtonRunAll.ToolTipText = ToolTipWithShortcut(MenuItemRunAll)
        ToolStripButtonRunSelection.ToolTipText = ToolTipWithShortcut(MenuItemRunSelection)
        ' The menu texts are set before their tooltips are rebuilt. This is why the RunAll tooltip
        ' is computed a second time, after its menu text changes.
        MenuItemCheckSyntax.Text = ClassLibrary1.rr.xr("")
        ToolStripButtonCheckSyntax.ToolTipText = ToolTipWithShortcut(MenuItemCheckSyntax)
        MenuItemRunAll.Text = ClassLibrary1.rr.xr("")
        ToolStripButtonRunAll.ToolTipText = ToolTipWithShortcut(MenuItemRunAll)
        ComboParameterNames.BackColor = Color.Cornsilk
        ComboVariableNames.BackColor = ComboParameterNames.BackColor
        ComboParameterNames.DropDownStyle = ComboBoxStyle.DropDownList
        ComboVariableNames.DropDownStyle = ComboBoxStyle.DropDownList
        set_filename_estimand_Or_errorMessage_ToGui()
        AddHandler vbLanguage.SyntaxEditorIntelliPromptMemberListPreFilter, AddressOf myCodeRepo_SuppressUnsupportedStatementChecks
        If m_PluginName <> "" Then
            If ScriptSource.Item3.Trim() <> "" Then
                If Not ScriptSource.Item3.Contains("") Then
                    ScriptSource = AddNamesToScriptSource(ScriptSource, "")
                    Syntax1.SelectedView.Selection.StartOffset = 1000000
                End If
            End If
        End If
        ' Left to the end, after localization has run.
        FillLanguageCombo()
    End Sub

    ''' <summary>
    ''' One font is shared by the editor, both output boxes and the error list.
    ''' </summary>
    Private Sub SetEditorFont(editorFont As Font)
        Syntax1.Font = editorFont
        TextBoxDebugOutput.Font = editorFont
        TextBoxLogging.Font = editorFont
        lvwErrors.Font = editorFont
    End Sub

    Private Function ToolTipWithShortcut(menuItem As ToolStripMenuItem) As String
        Return RemoveAmpersand(menuItem.Text) & "" & menuItem.ShortcutKeyDisplayString & ""
    End Function

    ''' <summary>
    ''' Adds four fixed languages, then appends the current language as one more entry and selects
    ''' it by the index that Items.Add returns. Each call appends again, so the method is meant to
    ''' run once per form.
    ''' </summary>
    Private Sub FillLanguageCombo()
        ToolStripComboBoxLanguage.Items.Add(ClassLibrary1.rr.xr(GetLoggingLanguageString(frmScript.LoggingLanguages.CSharp)))
        ToolStripComboBoxLanguage.Items.Add(ClassLibrary1.rr.xr(GetLoggingLanguageString(frmScript.LoggingLanguages.FSharp)))
        ToolStripComboBoxLanguage.Items.Add(ClassLibrary1.rr.xr(GetLoggingLanguageString(frmScript.LoggingLanguages.PowerShell)))
        ToolStripComboBoxLanguage.Items.Add(ClassLibrary1.rr.xr(GetLoggingLanguageString(frmScript.LoggingLanguages.Python)))
        Dim selectedIndex As Integer = ToolStripComboBoxLanguage.Items.Add(ClassLibrary1.rr.xr(GetLoggingLanguageString(_loggingLanguage)))
        ToolStripComboBoxLanguage.SelectedIndex = selectedIndex
    End Sub

    ''' <summary>
    ''' Names come from newBody. The header and footer are updated only when they are non-blank, and
    ''' the old body is replaced only when it is blank. A new tuple is returned because tuples are
    ''' immutable.
    ''' </summary>
    Private Function AddNamesToScriptSource(source As Tuple(Of String, String, String), newBody As String) As Tuple(Of String, String, String)
        Dim header As String = source.Item1
        Dim body As String = source.Item2
        Dim footer As String = source.Item3
        Dim names As List(Of String) = ExtractNames(newBody)
        If header.Trim() <> "" Then
            header = AddNamesToHeader(header, names)
        End If
        If body.Trim() = "" Then
            body = newBody
        End If
        If footer.Trim() <> "" Then
            footer = AddNamesToFooter(footer, names)
        End If
        Return Tuple.Create(Of String, String, String)(header, body, footer)
    End Function

    Private ReadOnly Property OpenMarker As String
        Get
            Return ""
        End Get
    End Property

    Private ReadOnly Property CloseMarker As String
        Get
            Return ""
        End Get
    End Property

    Private ReadOnly Property LineMarker As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Linear, case-insensitive search using culture-aware ToLower, so "Alpha" matches "alpha".
    ''' </summary>
    Private Function IsParameterName(name As String) As Boolean
        For Each parameterName As String In _nameLists.ParameterNames
            If parameterName.ToLower() = name.ToLower() Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Same comparison as IsParameterName, but over the full variable name list.
    ''' </summary>
    Private Function IsVariableName(name As String) As Boolean
        For Each variableName As String In _nameLists.VariableNamesAll
            If variableName.ToLower() = name.ToLower() Then
                Return True
            End If
        Next
        Return False
    End Function

End Class
End Namespace
