' Sets up the script editor form. It picks the default language and loads either a script file or
' a template, configures the syntax editor's .NET code repository with framework and
' program-folder assemblies, and adjusts menus to the kind of file being edited. Initialize is the
' main path: it sets the language and creates the shadow script, then decides which file to open,
' falls back to a template when nothing loads, compiles once and refreshes the GUI. The "use this"
' path lives only in a shared field, while the editor file path is stored through CRegSettings.
' The combo helpers split variable names into those shared by every model and those specific to
' one model.
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.IO

Imports System.Reflection

Imports System.CodeDom.Compiler
Imports ActiproSoftware.SyntaxEditor
Imports ActiproSoftware.SyntaxEditor.Addons
Imports ActiproSoftware.SyntaxEditor.Addons.DotNet.Dom





Imports ClassLibrary1

Namespace CyveTia
Partial Public Class FrmScript
    Inherits Form


    ''' <summary>
    ''' Throws whenever the shared flag ThereIsAProgrammingEditorInstance is true, and returns
    ''' without effect otherwise.
    ''' </summary>
    Public Shared Sub CheckIfInstanceAlreadyExists()
        If ThereIsAProgrammingEditorInstance Then Throw New Exception(rk.rr(1710))
    End Sub


    ''' <summary>
    ''' Uses CustomCode.defaultLanguage, so the result follows whatever default Initialize last set.
    ''' </summary>
    Private Shared Function ConcatenatedCenterOfMassCode() As String
        Return ConcatenatedCenterOfMassCode(CustomCode.defaultLanguage)
    End Function

    ''' <summary>
    ''' VB gets a single leading space and C# gets none. Any other value, such as Unknown, matches
    ''' no Case and keeps the empty prefix. For example, text "X" becomes " X" for VB and "X" for
    ''' C#.
    ''' </summary>
    Private Shared Function ConcatenatedCenterOfMassCode(ByVal language As CustomCode.Languages) As String

        Dim result = rr.xr(BayesEstimandsCodeRegion)

        Dim prefix = ""
        Select Case language
            Case CustomCode.Languages.VB
                prefix = " "
            Case CustomCode.Languages.CSharp
                prefix = ""
        End Select

        Return prefix & result
    End Function

    Public Shared Function FileTypeFilter(ByVal isZenraraEstimand As Boolean) As String
        If isZenraraEstimand Then
            Return rk.rr(1820)
        Else
            Return rk.rr(1883)
        End If
    End Function


    ''' <summary>
    ''' When auto is false, one fixed filter is returned and AutoLanguage is never consulted. When
    ''' auto is true, AutoLanguage() chooses between two other filters.
    ''' </summary>
    Private Function FileTypeFilterCode(ByVal auto As Boolean) As String
        If auto Then
            If AutoLanguage() Then
                Return rk.rr(1899)
            Else
                Return rk.rr(1938)
            End If
        Else
            Return rk.rr(1978)
        End If
    End Function


    Public Shared Function FileTypeFilterCS(ByVal isZenraraEstimand As Boolean) As String
        If isZenraraEstimand Then
            Return rk.rr(1995)
        Else
            Return rk.rr(2018)
        End If
    End Function

    ''' <summary>
    ''' Returns whatever SetUserFunctionEditorUseThisFilePath last stored. The value is kept only in
    ''' the shared field and is not saved between runs.
    ''' </summary>
    Public Shared Function GetUserFunctionEditorUseThisFilePath() As String
        Return valueOfUserFunctionEditorUseThisFilePath
    End Function

    Public Shared Function UserFunctionEditorUseThisFilePathExists() As Boolean
        ' File.Exists returns False for an empty or null path, so an unset path reports False
        ' instead of throwing.
        If File.Exists(GetUserFunctionEditorUseThisFilePath()) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function GetUserFunctionEditorUseThisEstimandName() As String

        ' Path.GetFileName keeps the extension, so "C:\a\b.vb" yields "b.vb".
        Return Path.GetFileName(GetUserFunctionEditorUseThisFilePath())

    End Function

    Public Shared Function GetUserFunctionEditorFilePath() As String
        Dim cr = New ClassLibrary1.CRegSettings
        ' The empty string is the default, returned when no value has been saved.
        Return cr.GetSetting_Renamed(rs.ApplicationSection, rs.UserFunctionEditorFilePath, "")
    End Function


    Public Shared Sub SetUserFunctionEditorFilePath(ByVal newFilePath As String)
        Dim cr = New ClassLibrary1.CRegSettings

        ' The path goes to su.AbsolutePath together with the current directory, and that result,
        ' not newFilePath itself, is what gets stored.
        Dim absoluteFilePath = su.AbsolutePath(newFilePath, CurDir())

        cr.SaveSetting_Renamed(rs.ApplicationSection, rs.UserFunctionEditorFilePath, absoluteFilePath)

    End Sub

    Public Shared Sub SetUserFunctionEditorUseThisFilePath(ByVal newUseThisFilePath As String)
        valueOfUserFunctionEditorUseThisFilePath = newUseThisFilePath
    End Sub


    ''' <summary>
    ''' The bracketed label is always item 0. Because of that, the count check below always passes
    ''' and the selection lands on the label, not on a parameter.
    ''' </summary>
    Public Sub PopulateParameterCombo(ByVal newParameterList As List(Of String))
        ComboParameterNames.Items.Clear()
        Dim parameterNamesLabel = rr.xr(CenterOfMassParametersCodeRegion)

        ComboParameterNames.Items.Add("<" & parameterNamesLabel & ">")
        ToolTip1.SetToolTip(ComboParameterNames, parameterNamesLabel)
        For Each parameter In newParameterList
            ComboParameterNames.Items.Add(parameter)
        Next
        If ComboParameterNames.Items.Count > 0 Then
            ComboParameterNames.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Needs at least one inner list, since listOfVariableNameLists(0) is read unconditionally. The
    ''' caller's inner lists are modified: common names are removed from them.
    ''' </summary>
    Public Sub PopulateVariablesCombo(ByVal listOfVariableNameLists As List(Of List(Of String)))

        listOfCommonVariableNames = New List(Of String)

        ' Keeps the names from the first list that appear in every other list. For example, {a,b}
        ' and {b,c} give the common list {b}.
        For Each svnl In listOfVariableNameLists(0)
            Dim inEach = True
            For i = 1 To listOfVariableNameLists.Count - 1
                If Not (listOfVariableNameLists(i)).Contains(svnl) Then
                    inEach = False
                    Exit For
                End If
            Next
            If inEach Then
                listOfCommonVariableNames.Add(svnl)
            End If
        Next

        ' Removes each common name from every model list, leaving {a} and {c} in the example
        ' above. List.Remove drops only the first occurrence of a name.
        For Each cvn In listOfCommonVariableNames
            For Each lovnl In listOfVariableNameLists
                lovnl.Remove(cvn)
            Next
        Next


        ComboVariableNames.Items.Clear()
        Dim observedVariablesLabel = rr.xr(ObservedVariablesCodeRegion)
        ComboVariableNames.Items.Add("<" & observedVariablesLabel & ">")
        ToolTip1.SetToolTip(ComboVariableNames, observedVariablesLabel)

        ' Common names are listed first without any model suffix.
        For Each scvn In listOfCommonVariableNames
            ComboVariableNames.Items.Add(scvn)
        Next
        ' Each remaining name gets " #" plus the text rr.xrMacro builds from ModelNumberCodeRegion
        ' and the 1-based model index, so the first list passes "1".
        For i = 0 To listOfVariableNameLists.Count - 1
            For Each vn In listOfVariableNameLists(i)
                ComboVariableNames.Items.Add((vn & " #") & rr.xrMacro(ModelNumberCodeRegion, CStr(i + 1)))
            Next
        Next

        If ComboVariableNames.Items.Count > 0 Then
            ComboVariableNames.SelectedIndex = 0
        End If

    End Sub

    Public Event CompileClick As CompileClickEventHandler

    ''' <summary>
    ''' The whole body runs only when languageInitialized is true. Each step must come before the
    ''' next: the reflection-only setting, the parser service start, the cache path and the
    ''' references are all set before the languages are created and attached to the editor document.
    ''' </summary>
    Private Sub InitLanguage()
        If languageInitialized Then
            ' In debugging mode the user chooses whether to turn off reflection-only loading.
            ' Otherwise it is always turned off.
            If ForTesting.Debugging Then
                If MsgBox(CompilerCacheMsgCodeRegion, MsgBoxStyle.YesNo Or MsgBoxStyle.SystemModal) _
                    = MsgBoxResult.Yes Then
                    AssemblyCodeRepository.UseReflectionOnlyLoad = False
                End If
            Else
                AssemblyCodeRepository.UseReflectionOnlyLoad = False
            End If
            SemanticParserService.Start()
            Dim waitScreen As New WaitFormSimple
            waitScreen.Show()
            waitScreen.Refresh()
            _csc.CachePath = su.GetAppDataPath() & rs.CompilerCachePathExtension

            _csc.AddExternalReferenceForMSCorLib()

            _csc.AddExternalReferenceForSystemAssembly(rs.SystemAssemblySystem)
            _csc.AddExternalReferenceForSystemAssembly(rs.SystemAssemblySystemWindowsForms)
            Dim success = _csc.AddExternalReferenceForSystemAssembly(rs.SystemAssemblyMicrosoftVisualBasic)
            Dim success2 = _csc.AddExternalReferenceForSystemAssembly(rs.SystemAssemblySystemDrawing)

            ' Only assemblies found in the executing assembly's folder are added. If one fails,
            ' the messages are shown and the exception ends initialization before the languages
            ' are attached.
            For i As Integer = 0 To CustomCode.ZenraraAssemblies.Length - 1
                Dim fileName = CustomCode.PrependExecutingAssemblyPath(CustomCode.ZenraraAssemblies(i))
                ' Plug-ins that are not installed, and framework assemblies (added above), are not in
                ' the program folder.
                If Not File.Exists(fileName) Then Continue For
                Try
                    Dim result = (_csc.AddExternalReference(fileName))
                Catch ex As Exception
                    Dim response = MsgBox(AddingExternalReferenceToCodeRepositoryFailedCodeRegion & fileName & _
                        AddingExternalReferenceToCodeRepositoryFailedCodeRegion2 & ex.Message, MsgBoxStyle.SystemModal)
                    If ex.InnerException IsNot Nothing Then
                        response = MsgBox(AddingExternalReferenceToCodeRepositoryFailedCodeRegion3 & ex.InnerException.ToString, MsgBoxStyle.SystemModal)
                    End If
                    Throw New Exception(AddingExternalReferenceToCodeRepositoryFailedCodeRegion4)
                End Try
            Next

            SetCustomISyntaxLanguagesFunctions()
            waitScreen.Dispose()

            cSharpLanguage = New CSharp.CSharpSyntaxLanguage
            VBLanguage = New VB.VBSyntaxLanguage

            ' The document always starts in VB, whatever the default language is. Setting
            ' LanguageData to the repository lets the .NET add-on resolve types from the
            ' references added above.
            Syntax1.Document.Language = VBLanguage
            Syntax1.Document.LanguageData = _csc
        End If

    End Sub

    ''' <summary>
    ''' Removes these entries from the IntelliPrompt member list before it is displayed.
    ''' </summary>
    Private Sub myCodeRepo_SuppressUnsupportedStatementChecks(ByVal sender As Object, ByVal e As IntelliPromptMemberListPreFilterEventArgs)
        'Filter out some result items we don't want to be shown
        e.Items.Remove(rs.cs("File"))
        e.Items.Remove(rs.cs("Module"))
        e.Items.Remove("SByte")
        e.Items.Remove(rs.cs("FStream"))
        e.Items.Remove(rs.cs("FileStream"))
    End Sub

    Private Sub InitTraceListener()
        ' Every call adds one more console listener. AutoFlush makes each trace write go out
        ' immediately.
        Dim tl = New ConsoleTraceListener
        tl.Name = rs.cs("tlsynedtab")
        Dim newIndex = Trace.Listeners.Add(tl)
        Trace.AutoFlush = True
    End Sub

    Private Sub Initialize(ByVal newDefaultLanguage As CustomCode.Languages, ByVal newFilePath As String, ByVal newScriptFilePath As String, ByVal isNew As Boolean)
        InitTraceListener()

        CustomCode.Initialize()

        ' Unknown leaves the existing default language unchanged.
        If newDefaultLanguage <> CustomCode.Languages.Unknown Then
            CustomCode.defaultLanguage = newDefaultLanguage
        End If

        Select Case CustomCode.defaultLanguage
            Case CustomCode.Languages.Unknown
                ScriptSource = Tuple.Create("", "", "")
            Case CustomCode.Languages.VB
                ScriptSource = Tuple.Create("", "", "")
            Case CustomCode.Languages.CSharp
                ScriptSource = Tuple.Create("", "", "")
        End Select

        currentFilePath = newFilePath

        ' Must be created before the path is resolved, because its CurrentFilePath is the fallback
        ' used when no script path is given.
        shadowScript = New ShadowFrmScript(DisablePrefixGeneration)

        If languageInitialized Then
            ' Both extensions are lower-cased, so ".VB" and ".vb" set the same editor mode.
            If Path.GetExtension(newScriptFilePath).ToLower = rs.cs(".vb") OrElse Path.GetExtension(newScriptFilePath).ToLower = rs.cs(".cs") Then
                _ZenraraProgramEditor = True
            Else
                _ZenraraProgramEditor = False
            End If

            SetMenuVisibility(newFilePath)

            TabPageSyntaxErrors.Text = rr.xr(OpenedCodeRegion)
            TabPageDebugOutput.Text = rr.xr(OpenedCodeRegion2)
            TabPageLogging.Text = rr.xr(OpenedCodeRegion3)

            ' An empty path, or the one that asks for a new script, leaves the remembered setting.
            If newScriptFilePath <> "" AndAlso newScriptFilePath <> rs.cs("XXXX") Then
                SetUserFunctionEditorFilePath(newScriptFilePath)
            End If
        End If

        ' The sentinel means "new script" and is cleared here, so a template gets loaded. An empty
        ' path instead falls back to the shadow script's last file, if it has one.
        If newScriptFilePath = rs.cs("XXXX") Then
            newScriptFilePath = ""
        ElseIf newScriptFilePath = "" Then
            If shadowScript.CurrentFilePath <> "" Then
                newScriptFilePath = shadowScript.CurrentFilePath
            End If
        End If

        useThisEstimandSourceAndFilePath = Tuple.Create("", "", "")
        If newScriptFilePath <> "" Then

            ' In VB, & binds tighter than =, so the extension is compared with the joined string.
            ' With And, both operands are evaluated. Only when the extension matches and
            ' _nameLists is Nothing is the file skipped in favour of the template.
            If Not (Path.GetExtension(newScriptFilePath).ToLower = rs.cs(".estimand") & rs.cs(".vb").ToLower And _nameLists Is Nothing) Then
                Dim sourceAndFilePathForUseThisEstimand = InternalOpenFile(newScriptFilePath)

                ' A non-empty return is shown through su.ErrorMsgBox only for a new editor.
                ' Otherwise it is ignored here.
                If sourceAndFilePathForUseThisEstimand <> "" Then
                    If isNew Then
                        Dim response = su.ErrorMsgBox(sourceAndFilePathForUseThisEstimand)
                    End If
                End If
                ' Loading may leave no source at all, so the template is used whenever the
                ' concatenated source is still empty.
                If ConcatenatedScriptSource() = "" Then
                    ScriptSource = GetTheTemplate(newFilePath, CustomCode.defaultLanguage)
                    PluginFilename = ""
                End If

            Else
                Dim templateForFilePath = GetTheTemplate(newFilePath, CustomCode.defaultLanguage)
                ScriptSource = templateForFilePath
                PluginFilename = ""
            End If


        Else
            Dim templateForFilePath = GetTheTemplate(newFilePath, CustomCode.defaultLanguage)
            ScriptSource = templateForFilePath
            PluginFilename = ""
        End If

        ' Compiles the concatenated source once with the current default language before the GUI
        ' is updated.
        Dim numErrors = CustomCode.TheCompilerResults(ConcatenatedScriptSource(), CustomCode.defaultLanguage).Errors.Count

        set_filename_estimand_Or_errorMessage_ToGui()

        Syntax1.RefreshOutlining()


        PreviousOpenedEstimandType = rr.xr(PreviousEstimandTypeErrorCodeRegion)

    End Sub


    ''' <summary>
    ''' Hides every optional item first, then reveals only the group that matches newFilePath. The
    ''' whole value is compared with the keys, so only an exact match shows anything.
    ''' </summary>
    Private Sub SetMenuVisibility(ByVal newFilePath As String)
        MenuItemNewVBPlugin.Visible = False
        MenuItemNewCSPlugin.Visible = False
        MenuItemNewVBProgram.Visible = False
        MenuItemNewCSProgram.Visible = False

        MenuItemNewBayesEstimandCS.Visible = False
        MenuItemNewBayesEstimandVB.Visible = False
        MenuItemNewSimpleUserDefinedEstimand.Visible = False
        MenuItemNewUserDefinedEstimandCS.Visible = False
        MenuItemNewUserDefinedEstimandVB.Visible = False

        ToolStripButtonUseThisPlugin.Visible = False
        MenuItemUseThisPlugin.Visible = False

        Dim extension = newFilePath
        Select Case extension
            Case rk.estimandVB
                'don't display new menu items
            Case rk.bayesVB
                MenuItemNewBayesEstimandCS.Visible = True
                MenuItemNewBayesEstimandVB.Visible = True
            Case rk.simpleVB, rk.userVB, rk.simplecs
                MenuItemNewSimpleUserDefinedEstimand.Visible = True
                MenuItemNewUserDefinedEstimandCS.Visible = True
                MenuItemNewUserDefinedEstimandVB.Visible = True

                ' The simple estimand item is shown but enabled only when CanAddSimpleEstimand
                ' allows it.
                MenuItemNewSimpleUserDefinedEstimand.Enabled = CanAddSimpleEstimand()

            Case rk.gutsForUserFunctionVB
                MenuItemNewVBProgram.Visible = True
                MenuItemNewCSProgram.Visible = True
            Case rk.createPluginVB
                MenuItemNewVBPlugin.Visible = True
                MenuItemNewCSPlugin.Visible = True
            ' File open and save items are hidden here but are never made visible again by this
            ' method.
            Case rk.codeone
                MenuItemFileOpen.Visible = False
                MenuItemFileSave.Visible = False
                MenuItemFileSaveAs.Visible = False
        End Select
    End Sub


    Friend Sub SetRunToolStripMenuItemVisibility(ByVal isVisible As Boolean)
        RunToolStripMenuItem.Visible = isVisible
    End Sub

    Friend Sub SetToolStripButtonRunAllVisibility(ByVal isVisible As Boolean)
        ToolStripButtonRunAll.Visible = isVisible
        MenuItemRunAll.Visible = isVisible
        ' The enabled state is refreshed only when the buttons are being shown.
        If isVisible Then
            UpdateRunAllEnabled()
        End If
    End Sub

    Friend Sub SetToolStripButtonRunSelectionVisibility(ByVal isVisible As Boolean)
        ToolStripButtonRunSelection.Visible = isVisible
        MenuItemRunSelection.Visible = isVisible
    End Sub

    Friend Sub SetToolStripButtonCheckSyntaxVisibility(ByVal isVisible As Boolean)
        ToolStripButtonCheckSyntax.Visible = isVisible
        MenuItemCheckSyntax.Visible = isVisible
        If isVisible Then
            UpdateCheckSyntaxEnabled()
        End If
    End Sub

    Private Function CanAddSimpleEstimand() As Boolean
        ' AndAlso short-circuits, so AllowSimple is never read when _nameLists is Nothing, and the
        ' result is False.
        Return _nameLists IsNot Nothing AndAlso _nameLists.AllowSimple
    End Function

End Class
End Namespace
