Imports System.IO
Imports System.Text
Imports ClassLibrary1

Namespace CyveTia
''' <summary>
''' Members and constants of frmScript that its pieces call and no piece holds.
''' </summary>
Partial Public Class FrmScript
    Inherits Form

    ' Interface type names the editor is opened with (see rk): a program, a plug-in, a bootstrap
    ' estimand. A program has no plug-in name, so it is run rather than instantiated.
    Public Const InterfaceTypeName_IPluginFullName As String = "Zenrara.ClassLibrary1.IPlugin"
    Public Const InterfaceTypeName_IUserValueEx As String = "Zenrara.IUserValueEx"
    Private Const C_PROGRAM_INTERF As String = InterfaceTypeName_GenericProgram
    Private Const C_SIMPLE_INTERF As String = Extension_SimpleEstimand
    ' The class and method a program is started from (the programs Write a Program writes).
    Private Const pCodeRunnerClassNameSpaceDotClassName As String = "MainModule"
    Private Const pCodeRunnerMethodInScriptName As String = "Main"


    ' Extensions (as CPathDivide gives them, without the dot) of the older script layouts.
    Private Const C_PSS As String = "pss"
    Private Const C_PSP As String = "psp"
    Private Const C_SPPS As String = "spps"
    Private Const C_SPSB As String = "spsb"
    Private Const C_CS As String = "cs"
    Private Const NEWFILEUNSAVEDDOCUMENT As String = "<plugin>"
    Private Const EditorConfigFileName As String = "CyveTia.ZenraraConfig2"

    ' Messages whose text is not in the source: what an absent string table gives. Where the name
    ' says the message carries the plug-in file name or a number, that argument is all that shows.
    Private Const AddingExternalReferenceToCodeRepositoryFailedCodeRegion As String = ""
    Private Const AddingExternalReferenceToCodeRepositoryFailedCodeRegion2 As String = ""
    Private Const AddingExternalReferenceToCodeRepositoryFailedCodeRegion3 As String = ""
    Private Const AddingExternalReferenceToCodeRepositoryFailedCodeRegion4 As String = ""
    Private Const BayesEstimandsCodeRegion As String = ""
    Private Const CenterOfMassParametersCodeRegion As String = ""
    Private Const CompilerCacheMsgCodeRegion As String = ""
    Private Const ObservedVariablesCodeRegion As String = ""
    Private Const OpenedCodeRegion As String = ""
    Private Const OpenedCodeRegion2 As String = ""
    Private Const OpenedCodeRegion3 As String = ""
    Private Const PreviousEstimandTypeErrorCodeRegion As String = ""
    Private Const ModelNumberCodeRegion As String = "%1"
    Private Const CustomCodeNoInstan_thePluginFilename As String = "%1"
    Private Const SyntaxErrorsIn_thePluginFilename As String = "%1"
    ''' <summary>The marker that ends the message of an exception a script raises to stop quietly.</summary>
    Private Const ZenraraRedEr57 As String = "ZenraraRedEr57"

    ' Words of the pick lists and of the code generators whose text is not in the source.
    Private Const ScriptEditorLatents As String = ""
    Private Const ScriptEditorReserved1 As String = ""
    Private Const ScriptEditorReserved2 As String = ""
    Private Const ScriptEditorReserved3 As String = ""
    Private Const ScriptEditorReserved4 As String = ""
    Private Const ScriptEditorEndogenous As String = ""
    Private Const ScriptEditorExogenous As String = ""
    Private Const ScriptEditorPath As String = ""
    Private Const ScriptEditorEquation As String = ""
    Private Const ScriptEditorFunction1 As String = ""
    Private Const ScriptEditorFunction2 As String = ""
    Private Const ScriptEditorFunction3 As String = ""
    Private Const ScriptEditorData As String = ""
    Private Const ScriptEditorEstimate As String = ""
    Private Const ScriptEditorSelect As String = ""
    Private Const ScriptEditorPrefix As String = ""
    Private Const ScriptEditorPrefixSeparator As String = ""
    Private Const UserDefinedPrefix As String = ""
    Private Const ScriptEditorDfTitleStartCall As String = ""
    Private Const ScriptEditorDfTitleStopCall As String = ""
    Private Const ScriptEditorDfTitleStatementStart As String = ""
    Private Const ScriptEditorDfTitleRecordReadCall As String = ""
    Private Const ScriptEditorDfTitleRecordWriteCall As String = ""
    Private Const ScriptEditorDfEstimateStatementStart As String = ""
    Private Const ScriptEditorDfEstimateStatementStop As String = ""
    Private Const ScriptEditorDfCallReadCall As String = ""
    Private Const ScriptEditorDfCallWriteCall As String = ""
    Private Const ChooseEstimandStandardFunctionName As String = ""
    Private Const VariablesClassName As String = ""
    Private Const ParametersClassName As String = ""
    Private Const ScriptEditorSeparator As String = ","
    Private Const ScriptEditorSpace As String = " "
    Private Const ScriptEditorOpenCurly As String = "{"
    Private Const ScriptEditorSingleQuotesOpen As String = "'"
    Private Const ScriptEditorSingleQuotesClose As String = "'"
    Private Const BaseValueName As String = "BaseValue"
    ''' <summary>Choosing an estimand file offers estimand files.</summary>
    Private Const ChooseEstimandScripttype As Boolean = True
    Private Const DisablePrefixGeneration As Boolean = False

    Private Shared valueOfUserFunctionEditorUseThisFilePath As String = ""
    Private languageInitialized As Boolean
    Private _ZenraraProgramEditor As Boolean
    Private _showCompileErrorBox As Boolean
    Private currentFilePath As String
    Private shadowScript As ShadowFrmScript
    Private useThisEstimandSourceAndFilePath As Tuple(Of String, String, String)
    Private PreviousOpenedEstimandType As String
    Private listOfCommonVariableNames As List(Of String)
    Private mDockPanel As Control

    ''' <summary>Loads the editor's saved settings (file, font, full-path display).</summary>
    Private Sub SetAppearance()
        DocInfo = CConfigGeneral.GetConfiguration(EditorConfigFileName)
        m_EditorSettings = DocInfo
        acontrol = New EstimandSource
        mScriptFile = New ScriptFileInfo
        mScriptState = New ScriptState
    End Sub

    ''' <summary>
    ''' Sets the editor up for its kind of script, then loads the file (or the template) and lists
    ''' the syntax errors of what was loaded.
    ''' </summary>
    Private Sub ShowSyntaxError(language As CustomCode.Languages, theInterfaceTypeName As String,
                                oldFileName As String, showCompileErrors As Boolean)
        mUsingSyntaxEditor = _useSyntaxEditor
        languageInitialized = _useSyntaxEditor
        IsLoaded = True
        mFileOpen = True
        CurrentEditorFontIsAllChangeable = True
        m_Initialized = True
        _editorLoaded = True
        mInterfaceTypename = theInterfaceTypeName
        mScriptInterfaceTypename = theInterfaceTypeName
        _scriptFunctionName = theInterfaceTypeName
        m_PluginName = If(theInterfaceTypeName = C_PROGRAM_INTERF, "", theInterfaceTypeName)
        m_RegistrySection = _sectionName
        NameListsEnabled = _nameLists IsNot Nothing
        _showCompileErrorBox = showCompileErrors
        ' The caption of save errors: its text is not in the source, so only the file name shows.
        mSaveCaptionFormat = "%1"
        m_SaveErrorPreamble = mSaveCaptionFormat
        ' The languages exist before a file is loaded, which picks one of them.
        cSharpLanguage = New ActiproSoftware.SyntaxEditor.Addons.CSharp.CSharpSyntaxLanguage
        vbLanguage = New ActiproSoftware.SyntaxEditor.Addons.VB.VBSyntaxLanguage
        ' A file named by the caller only lists its errors; the last file or a new one reports them.
        Initialize(language, theInterfaceTypeName, oldFileName, oldFileName = "" OrElse oldFileName = rs.cs("XXXX"))
        ' What was just loaded is not an edit.
        Syntax1.Document.Modified = False
    End Sub

    ''' <summary>Sets the languages up, then gives the editor the language of its script again.</summary>
    Private Sub SetupSyntaxLanguage()
        InitLanguage()
        set_current_simple_language()
    End Sub

    Private Function ShouldShowCompileErrorBox() As Boolean
        Return _showCompileErrorBox
    End Function

    Private Function ShowEditorCommands() As Boolean
        Return NameListsEnabled
    End Function

    ''' <summary>A program always runs; other scripts run when header or footer hold code.</summary>
    Private Sub ShowOrHideCompileMenuAccordingToFooter()
        If m_PluginName = "" OrElse CurrentLanguageIsRunable() Then
            ResetMenusToRun()
        Else
            ResetMenusToCheckSyntax()
        End If
    End Sub

    Private Sub UpdateRunAllEnabled()
        ToolStripButtonRunAll.Enabled = CustomCode.IsCodeEditingAllowed(False)
        MenuItemRunAll.Enabled = ToolStripButtonRunAll.Enabled
    End Sub

    Private Sub UpdateCheckSyntaxEnabled()
        ToolStripButtonCheckSyntax.Enabled = CustomCode.IsCodeEditingAllowed(False)
        MenuItemCheckSyntax.Enabled = ToolStripButtonCheckSyntax.Enabled
    End Sub

    ''' <summary>Puts a template (or any source) into the editor as a new, unnamed script.</summary>
    Private Sub FillSyntaxBufferFromString(template As Tuple(Of String, String, String), language As CustomCode.Languages)
        If OKToOverWrite() Then Return
        set_current_simple_language(language)
        ScriptSource = template
        PluginFilename = ""
        Syntax1.Document.Modified = False
        lvwErrors.Items.Clear()
    End Sub

    Private Sub FinalizePreparationOfNewDocument()
        SetFileTypeNameForNewScript()
    End Sub

    ''' <summary>A new script has no file yet.</summary>
    Private Sub SetFileTypeNameForNewScript()
        DocInfo.EditorFilePath = ""
    End Sub

    ''' <summary>The language follows the extension of the document's file.</summary>
    Private Sub SetFileTypeName()
        CustomCode.SetDefaultLanguage(DocInfo.EditorFilePath)
        set_current_simple_language()
    End Sub

    Private Sub FileSaveToDefault()
        SetFileTypeNameForNewScript()
    End Sub

    Private Function SetNewScript(source As Tuple(Of String, String, String), body As String) As Tuple(Of String, String, String)
        Return Tuple.Create(source.Item1, body, source.Item3)
    End Function

    ''' <summary>
    ''' Header and footer of a template for an opened body: only the editor of simple estimands
    ''' wraps a body that does not hold them already; other files are whole sources.
    ''' </summary>
    Private Function ApplyTemplate(template As Tuple(Of String, String, String), body As String) As Tuple(Of String, String, String)
        If mInterfaceTypename <> C_SIMPLE_INTERF OrElse body.StartsWith(template.Item1) Then Return Tuple.Create("", body, "")
        Return Tuple.Create(template.Item1, body, template.Item3)
    End Function

    ''' <summary>The text between the line that holds only startMarker and the one that holds only endMarker.</summary>
    Private Function SplitToHereToEnd(text As String, startMarker As String, endMarker As String) As String
        Dim lines = text.Split(ControlChars.Lf)
        Dim sb As New StringBuilder
        Dim inside = False
        For Each line In lines
            If inside AndAlso line.Trim = endMarker Then Exit For
            If inside Then sb.Append(line & vbLf)
            If line.Trim = startMarker Then inside = True
        Next
        Return sb.ToString()
    End Function

    Private Function CompiledLanguage() As Boolean
        Return CustomCode.defaultLanguage = CustomCode.Languages.VB OrElse CustomCode.defaultLanguage = CustomCode.Languages.CSharp
    End Function

    ''' <summary>"" when scripts can be compiled here, else the file name.</summary>
    Private Function UnableToLoadCodeDLL() As String
        If CustomCode.IsCodeEditingAllowed(False) Then Return ""
        Return Path.GetFileName(PluginFilename)
    End Function

    Private Function AutoLanguage() As Boolean
        Return CustomCode.defaultLanguage = CustomCode.Languages.Unknown
    End Function

    Private Function IsPluginScript() As Boolean
        Return mInterfaceTypename = InterfaceTypeName_IPluginFullName
    End Function

    ''' <summary>No editor kind opens settings scripts.</summary>
    Private Function IsSettingsScript() As Boolean
        Return False
    End Function

    Private Sub ApplySettings()
    End Sub

    ''' <summary>Estimand editors offer estimand files; the others offer program files.</summary>
    Private Function TypeOfCodeFilesWeAllowUserToOpenOrSave() As Boolean
        Return m_PluginName <> "" AndAlso Not IsPluginScript()
    End Function

    Private Function GetSourceFilespecFromRegularOrReversePath(fileName As String) As String
        Return Path.GetFullPath(fileName)
    End Function

    Private Function GetUserValueSqlTemplate() As Boolean
        Return False
    End Function

    Private Function GetClassName(language As CustomCode.Languages) As String
        Return pCodeRunnerClassNameSpaceDotClassName
    End Function

    Private Function LanguageReferences(language As CustomCode.Languages) As String
        Return String.Join(" ", CustomCode.ZenraraAssemblies)
    End Function

    ''' <summary>The user-defined estimand templates serve both languages as they are.</summary>
    Private Function PrepareIUserValueCS_From_IUserValueVB(template As Tuple(Of String, String, String)) As Tuple(Of String, String, String)
        Return template
    End Function

    Private Function GetAssignedName(code As String) As String
        Return code.Substring(0, code.IndexOf("="c)).Trim()
    End Function

    Private Sub CursorDefault()
        Cursor = Cursors.Default
    End Sub

    ''' <summary>Scripts run on the window's own thread, so no run is left to stop.</summary>
    Private Sub StopPlayBtn()
    End Sub

    ''' <summary>The stand-in editor has no language functions of its own to register.</summary>
    Private Sub SetCustomISyntaxLanguagesFunctions()
    End Sub

    ''' <summary>Fills the name combos from the name lists when the caller has not, and keeps the latent names.</summary>
    Private Sub LoadNameLists()
        mVariableNamesLatent = New List(Of String)
        If _nameLists Is Nothing Then Return
        If _nameLists.variableNamesLatent IsNot Nothing Then mVariableNamesLatent = _nameLists.variableNamesLatent
        If ComboParameterNames.Items.Count = 0 AndAlso _nameLists.ParameterNames IsNot Nothing Then
            PopulateParameterCombo(_nameLists.ParameterNames)
        End If
        If ComboVariableNames.Items.Count = 0 AndAlso _nameLists.VariableNamesAll IsNot Nothing Then
            PopulateVariablesCombo(New List(Of List(Of String)) From {New List(Of String)(_nameLists.VariableNamesAll)})
        End If
    End Sub

    Private Sub LocalizeMenuItems()
        localiseContextMenu()
        For Each menu As ToolStripMenuItem In MenuStrip1.Items
            menu.Text = rr.xr(menu.Text)
            For Each item As ToolStripItem In menu.DropDownItems
                item.Text = rr.xr(item.Text)
            Next
        Next
    End Sub

    Private Shared Function RemoveAmpersand(text As String) As String
        Return text.Replace("&", "")
    End Function

    ''' <summary>The text after the comment lines it starts with.</summary>
    Private Function RestOfTextThanCommentAtBeginning(text As String) As String
        Dim rest = text.TrimStart()
        While rest.StartsWith("'") OrElse rest.StartsWith("//")
            Dim lineEnd = rest.IndexOf(vbLf)
            If lineEnd = -1 Then Return ""
            rest = rest.Substring(lineEnd + 1).TrimStart()
        End While
        Return rest
    End Function

    Private Function VariableNameNeedsDistinctUserDefinedPrefix(variableName As String) As Boolean
        Return isReservedVariableName(variableName)
    End Function

    ''' <summary>A name that is no identifier cannot stand in code as it is.</summary>
    Private Function isReservedVariableName(variableName As String) As Boolean
        Return Not IsValidIdentifier(variableName)
    End Function

    Private Function isReservedParameterName(parameterName As String) As Boolean
        Return Not IsValidIdentifier(parameterName)
    End Function

    Private Function accessModifier() As String
        Return "Public "
    End Function

    Private Function cleanLine(line As String) As String
        Return StripComment(line).Trim()
    End Function

    Private Function convertLine(line As String) As String
        Return line
    End Function

    ''' <summary>The non-blank lines of a body, trimmed.</summary>
    Private Function ExtractNames(body As String) As List(Of String)
        Return body.Split(ControlChars.Lf).Select(Function(l) l.Trim()).Where(Function(l) l <> "").ToList()
    End Function

    Private Function AddNamesToHeader(header As String, names As List(Of String)) As String
        Return header & OpenMarker & String.Concat(names.Select(Function(n) LineMarker & n & vbCrLf)) & CloseMarker
    End Function

    Private Function AddNamesToFooter(footer As String, names As List(Of String)) As String
        Return OpenMarker & String.Concat(names.Select(Function(n) LineMarker & n & vbCrLf)) & CloseMarker & footer
    End Function

    ' Code-generator indents: members one level inside a class, their bodies two.
    Private Shared Sub MemberCodeBlock(ByVal Code0 As String, ByVal c As StringBuilder)
        c.Append(_Section2 & Code0 & vbNewLine)
    End Sub

    Private Shared Sub BodyCodeBlock(ByVal Code0 As String, ByVal c As StringBuilder)
        c.Append(_Section2 & _Section1 & Code0 & vbNewLine)
    End Sub

    Private Shared Sub AppendCodeLine(ByVal CodeLine As String, ByVal sb As StringBuilder)
        sb.Append(CodeLine & vbCrLf)
    End Sub

    Private Shared Sub AppendComment(ByVal CodeLine As String, ByVal sb As StringBuilder)
        sb.Append(CodeLine & vbCrLf)
    End Sub

    ''' <summary>A Bayesian estimand: DeclareEstimands creates CustomEstimand objects, CalculateEstimands sets their values ("" when all went well).</summary>
    Public Function TemplateForBayesEstimandVB() As Tuple(Of String, String, String)
        Dim code As New StringBuilder()
        LineOfCode("Imports System", code)
        LineOfCode("Imports Microsoft.VisualBasic", code)
        LineOfCode("Imports SyleLia", code)
        LineOfCode("Imports CyveTia", code)
        LineOfCode("", code)
        LineOfCode("Public Class BayesEstimands", code)
        CodeBlock("Implements IEstimand", code)
        LineOfCode("", code)
        CodeBlock("Public Sub DeclareEstimands() Implements IEstimand.DeclareEstimands", code)
        CodeBlock("End Sub", code)
        LineOfCode("", code)
        CodeBlock("Public Function CalculateEstimands(sem As ZenraraEngine) As String Implements IEstimand.CalculateEstimands", code)
        MemberCodeBlock("Return """"", code)
        CodeBlock("End Function", code)
        LineOfCode("End Class", code)
        Return Tuple.Create("", code.ToString(), "")
    End Function

    Public Function TemplateForBayesEstimandCS() As Tuple(Of String, String, String)
        Dim code As New StringBuilder()
        LineOfCode("using System;", code)
        LineOfCode("using SyleLia;", code)
        LineOfCode("using CyveTia;", code)
        LineOfCode("", code)
        LineOfCode("public class BayesEstimands : IEstimand", code)
        LineOfCode("{", code)
        CodeBlock("public void DeclareEstimands()", code)
        CodeBlock("{", code)
        CodeBlock("}", code)
        LineOfCode("", code)
        CodeBlock("public string CalculateEstimands(ZenraraEngine sem)", code)
        CodeBlock("{", code)
        MemberCodeBlock("return """";", code)
        CodeBlock("}", code)
        LineOfCode("}", code)
        Return Tuple.Create("", code.ToString(), "")
    End Function

End Class
End Namespace
