' Supports the script editor form in three areas: building generated source text from cleaned
' editor lines, deciding how the form closes, and keeping the plugin-file menu, toolbar button and
' status bar in step with the stored function-file path. endLine turns editor text into a list of
' non-blank cleaned lines, which assembleVariablesAndParameters and assembleAST wrap with
' declarations built from _nameLists and accessModifier. Closing a form with no program path only
' hides it unless PrepareToClose ran first. A real close runs SaveChanges and OKToOverWrite, then
' saves settings and clears the instance flag. Language switching waits on _editorLoaded so the
' editor document is set only once it exists.
Imports System.Text
Imports System.ComponentModel
Imports ClassLibrary1
Imports ActiproSoftware.SyntaxEditor
Imports ActiproSoftware.SyntaxEditor.Addons.CSharp
Imports ActiproSoftware.SyntaxEditor.Addons.VB

Namespace CyveTia
Partial Public Class FrmScript
    Inherits Form

    ''' <summary>
    ''' Gates set_current_simple_language and is asserted by both editor event handlers, so it must
    ''' be True before the editor raises language or text events.
    ''' </summary>
    Dim _editorLoaded As Boolean

#Region "Constants"
    ''' <summary>
    ''' Used as the settings key for the saved editor height and width.
    ''' </summary>
    Private _cProgramInWrite As String
    ''' <summary>
    ''' An empty value marks the primary program; closing such a form hides it unless PrepareToClose
    ''' was called.
    ''' </summary>
    Private _cProgramInFullPath As String
#End Region

    Private acontrol As EstimandSource
    Private cSharpLanguage As CSharpSyntaxLanguage
    Private vbLanguage As VBSyntaxLanguage
    ''' <summary>
    ''' Set only by PrepareToClose and never reset here.
    ''' </summary>
    Private ClosedProperly As Boolean

    ''' <summary>
    ''' Declarations go in at the marker position, when the marker is found. Each variable and
    ''' parameter then gets a copy-in line, and each non-reserved name also gets a copy-back line.
    ''' The non-blank entries of coolList come next, each passed through convertLine and framed by
    ''' two accessModifier lines. With three variables, one of them reserved, the first loop adds
    ''' three lines and the second adds two.
    ''' </summary>
    Private Function assembleVariablesAndParameters(ByVal line As String, ByVal coolList As List(Of String)) As String
        Dim code As New StringBuilder(line)
        Dim insertAt As Integer = code.ToString.IndexOf("")
        ' With no marker no declaration block is inserted, but the mapping lines and body are
        ' still appended.
        If insertAt <> -1 Then
            Dim declarations As New StringBuilder
            declarations.AppendLine("" & VariablesClassName)
            For Each variableName As String In _nameLists.VariableNamesAll
                declarations.AppendLine("" & variableName & "")
            Next
            declarations.AppendLine("")
            declarations.AppendLine("" & ParametersClassName)
            For Each parameterName As String In _nameLists.ParameterNames
                declarations.AppendLine("" & parameterName & "")
            Next
            declarations.AppendLine("")
            code.Insert(insertAt, declarations.ToString)
        End If
        For Each variableName As String In _nameLists.VariableNamesAll
            code.AppendLine("" & VariablesClassName & "/" & variableName & "" & variableName & "")
        Next
        code.AppendLine()
        For Each variableName As String In _nameLists.VariableNamesAll
            ' Reserved names get the copy-in line above but are left out of this write-back loop;
            ' parameters below follow the same rule.
            If Not isReservedVariableName(variableName) Then
                code.AppendLine("" & variableName & "" & VariablesClassName & "/" & variableName)
            End If
        Next
        code.AppendLine()
        For Each parameterName As String In _nameLists.ParameterNames
            code.AppendLine("" & ParametersClassName & "/" & parameterName & "" & parameterName & "")
        Next
        code.AppendLine()
        For Each parameterName As String In _nameLists.ParameterNames
            If Not isReservedParameterName(parameterName) Then
                code.AppendLine("" & parameterName & "" & ParametersClassName & "/" & parameterName)
            End If
        Next
        code.AppendLine()
        code.AppendLine(accessModifier() & "")
        For lineNo As Integer = 0 To coolList.Count - 1
            ' Blank entries are skipped, so they produce no converted line.
            If coolList(lineNo) <> "" Then
                code.AppendLine(convertLine(coolList(lineNo)))
            End If
        Next lineNo
        code.AppendLine(accessModifier() & "")
        code.AppendLine()
        Return code.ToString
    End Function

    ''' <summary>
    ''' Builds a node array whose upper bound is the list count minus one. The
    ''' &lt;%Function_This%&gt; placeholder in line is then replaced by the integer-returning This
    ''' function from indBuilder, and the node block is placed in front of the result.
    ''' </summary>
    Private Function assembleAST(ByVal line As String, ByVal coolList As List(Of String)) As String
        Dim nodeBuilder As New System.Text.StringBuilder("")
        nodeBuilder.AppendLine()
        ' VB arrays are declared by upper bound: a three-item list gives _length = 2 and
        ' treeNodes(0) to treeNodes(2), matching the loop indices below; an empty list gives -1
        ' and no assignments.
        nodeBuilder.AppendLine("Const _length As Integer = " & coolList.Count() - 1 & "")

        nodeBuilder.AppendLine(accessModifier() & "treeNodes(_length) As Node")
        For nodeList As Integer = 0 To coolList.Count - 1
            nodeBuilder.AppendLine("treeNodes(" & nodeList & ") = " & coolList(nodeList))
        Next
        nodeBuilder.AppendLine(accessModifier() & "Function This() As Node")
        nodeBuilder.AppendLine("End Function")

        Dim indBuilder As New StringBuilder("")
        indBuilder.AppendLine("Const _length As Integer = " & coolList.Count() - 1 & "")
        indBuilder.AppendLine(accessModifier() & "Function This() As Integer")
        For indList As Integer = 0 To coolList.Count - 1
            indBuilder.AppendLine("treeNodes(" & indList & "" & coolList(indList) & "")
        Next
        indBuilder.AppendLine(accessModifier() & "")
        indBuilder.AppendLine("End Function")
        Dim step1 As String = su.replace_every_string(nodeBuilder.ToString & su.replace_every_string(line, "<%Function_This%>", indBuilder.ToString), "" & accessModifier() & "Function This() As Integer", accessModifier() & "Function This() As Integer")
        Dim step2 As String = su.replace_every_string(step1, "" & accessModifier() & "Function This() As Integer", accessModifier() & "Function This() As Integer")
        Return step2
    End Function

    Private Function endLine(ByVal text As String) As System.Collections.Generic.List(Of String)
        ' Change a string into a list of strings broken correctly into lines.
        Dim lines() As String
        ' Splits on line feed only, so any carriage return stays on each piece when it is handed
        ' to cleanLine.
        lines = text.Split(vbLf)
        Dim coolList As New List(Of String)
        For lineNo As Integer = 0 To lines.Count - 1
            Dim resu As String = cleanLine(lines(lineNo))
            ' Lines that clean to empty are dropped, so list indices need not match editor line
            ' numbers.
            If resu <> "" Then
                coolList.Add(resu)
            End If
        Next lineNo
        Return coolList
    End Function

    ''' <summary>
    ''' Must be called before Close for a form without a program path to close instead of hiding.
    ''' </summary>
    Sub PrepareToClose()
        ClosedProperly = True
    End Sub

    Private Sub frmScript_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If Not ClosedProperly Then
            ' Hiding and cancelling keeps the form alive; nothing below runs, so size is not saved
            ' and the instance flag stays set.
            If _cProgramInFullPath = "" Then
                Me.Hide()
                e.Cancel = True
                Exit Sub
            End If
        End If

        ' Runs before the overwrite check, so the chosen function file is stored even if the close
        ' is then cancelled.
        SaveChanges()

        Dim found As Boolean = OKToOverWrite()
        ' A True result cancels the close before the handler is removed, leaving the editor fully
        ' usable.
        If found Then
            e.Cancel = True
            Exit Sub
        End If

        RemoveHandler vbLanguage.SyntaxEditorIntelliPromptMemberListPreFilter, AddressOf myCodeRepo_SuppressUnsupportedStatementChecks
        Dim settings As New CRegSettings
        settings.SaveSettingD(_cProgramInWrite, "PluginEditorHeight", Height)
        settings.SaveSettingD(_cProgramInWrite, "PluginEditorWidth", Width)

        ' Removed only on a real close, after both cancel checks have passed.
        Trace.Listeners.Remove(rs.cs("tlsynedtab"))

        ' Cleared last, only when the form is really closing.
        ThereIsAProgrammingEditorInstance = False
    End Sub

    Private Sub localiseContextMenu()
        For Each r As ToolStripItem In ContextMenuStrip1.Items
            Dim tooltiplocalised As String = rr.xr(r.Text)
            r.Text = tooltiplocalised
        Next
    End Sub

    ''' <summary>
    ''' After trimming, if the two characters starting four from the end are ")." and the last is
    ''' ")", the last four characters are cut: "a(1).b)" becomes "a(1".
    ''' </summary>
    Private Shared Function de_dim(ByVal text As String) As String
        Dim result As String
        result = text
        result = su.replace_every_string(result, "", "")
        result = result.Trim
        ' The length guard keeps Substring(leng - 4) from starting below zero.
        If result.Length >= 4 Then
            Dim leng As Integer = result.Length
            If result.Substring(leng - 4, 2) = ")." Then
                If result.Substring(leng - 1, 1) = ")" Then
                    result = result.Substring(0, leng - 4)
                    result = result.Trim
                End If
            End If
        End If
        result = su.replace_every_string(result, "", "")
        Return result
    End Function

    ''' <summary>
    ''' Reads text in the format ccfonttostr writes, since both go through the Font type converter;
    ''' the converter throws on text it cannot parse.
    ''' </summary>
    Private Function cstrtofont(ByVal fontText As String) As System.Drawing.Font
        Return CType(TypeDescriptor.GetConverter(GetType(System.Drawing.Font)).ConvertFrom(fontText), System.Drawing.Font)
    End Function

    Private Function ccfonttostr(ByVal aFont As System.Drawing.Font) As String
        Return CType(TypeDescriptor.GetConverter(aFont).ConvertTo(aFont, GetType(String)), String)
    End Function

    ''' <summary>
    ''' Stores the choice first, so a call made before the editor loads is kept and applied by a
    ''' later parameterless call.
    ''' </summary>
    Private Sub set_current_simple_language(ByVal lang1 As CustomCode.Languages)
        CustomCode.defaultLanguage = lang1
        set_current_simple_language()
    End Sub

    Private Sub set_current_simple_language()
        If Not _editorLoaded Then Exit Sub
        Select Case CustomCode.defaultLanguage
            Case CustomCode.Languages.CSharp
                Syntax1.Document.Language = cSharpLanguage
            ' Unknown falls back to the VB language.
            Case CustomCode.Languages.Unknown, CustomCode.Languages.VB
                Syntax1.Document.Language = vbLanguage
        End Select
    End Sub

    Private Sub noOperation()
    End Sub

    Private Sub Syntax1_documentSyntaxLanguageLoaded(ByVal sender As Object, ByVal e As SyntaxLanguageEventArgs) Handles Syntax1.DocumentSyntaxLanguageLoaded
        Trace.Assert(_editorLoaded, "")
        ' Only the language keyed VBScript gets these expansions: typing Then, Do or For adds an
        ' indented empty line and the matching closing keyword.
        If e.Language.Key = "VBScript" Then
            e.Language.AutoReplace.AddRange(New AutoReplaceEntry() {
                New AutoReplaceEntry("Then", vbNewLine & vbTab & vbNewLine & "End If"),
                New AutoReplaceEntry("Do", vbNewLine & vbTab & vbNewLine & "Loop"),
                New AutoReplaceEntry("For", vbNewLine & vbTab & vbNewLine & "Next")})
        End If
        SyntaxLanguage.GetLanguageCollection(e.Language)
    End Sub

    Private Sub syntax1_fileOpened_documentChanged(ByVal sender As Object, ByVal e As DocumentModificationEventArgs) Handles Syntax1.DocumentTextChanged
        Trace.Assert(_editorLoaded, "")
        ' Any text change brings this form to the front.
        Activate()
    End Sub

    Private Sub setmyname()
        Dim myname As String = System.IO.Path.GetFileName(PluginFilename)

        ' An empty PluginFilename yields an empty name, so the print title falls back to a fixed
        ' caption.
        If myname = "" Then
            Syntax1.PrintSettings.DocumentTitle = "Programming Editor"
        Else
            Syntax1.PrintSettings.DocumentTitle = myname
        End If
    End Sub

    Private Function programIsPrimary() As Boolean
        Return _cProgramInFullPath = ""
    End Function

    ''' <summary>
    ''' True exactly when _cProgramInFullPath is not empty, the opposite of programIsPrimary.
    ''' </summary>
    Private Function programIsSecondary() As Boolean
        If _cProgramInFullPath <> "" Then
            If _cProgramInFullPath <> "" Then
                Return _cProgramInFullPath <> ""
            End If
        End If
        Return False
    End Function

    Public Sub FileOpen(fileName As String)
        Dim errorMessage As String = InternalOpenFile(fileName)
        ' The filename is given to acontrol whatever InternalOpenFile returned, and the check mark
        ' is then refreshed.
        acontrol.Filename = fileName
        updateUseThisPluginCheck()
    End Sub

    Private Sub updateUseThisPluginCheck()
        If MenuItemUseThisPlugin.Enabled Then
            ' Checked only when the open plugin is the stored use-this file; a disabled item keeps
            ' its previous check.
            setMenuItemUseThisPlugin(PluginFilename = GetUserFunctionEditorUseThisFilePath())
        End If
    End Sub

    Private Sub SaveChanges()
        ' Only stores the path; unchecking the item does not clear a stored path here.
        If MenuItemUseThisPlugin.Enabled Then
            If MenuItemUseThisPlugin.Checked Then
                setActiveFunctionFileToUse(PluginFilename)
            End If
        End If
    End Sub

    Private Sub setActiveFunctionFileToUse(ByVal filename As String)
        SetUserFunctionEditorUseThisFilePath(filename)
        set_filename_estimand_Or_errorMessage_ToGui()
    End Sub

    Private Sub set_filename_estimand_Or_errorMessage_ToGui()
        ' A path of "/" is handled like no file, disabling both use-this controls.
        Dim userfunctions1 As Boolean = (PluginFilename <> "" AndAlso PluginFilename <> "/")
        setMenuItemUseThisPlugin_Enabled(userfunctions1)
        ToolStripMenuItem_DisplayFullPath.Checked = DocInfo.StatusBarShowFullPath

        Dim estimandSourceFullPath As String = GetUserFunctionEditorUseThisFilePath()
        Dim estimandSourceFilename As String = System.IO.Path.GetFileNameWithoutExtension(estimandSourceFullPath)
        Dim estimandSourceToText As String
        If DocInfo.StatusBarShowFullPath Then
            estimandSourceToText = estimandSourceFullPath
        Else
            estimandSourceToText = estimandSourceFilename
        End If

        ' Runs after the enabled state is set, because updateUseThisPluginCheck does nothing while
        ' the item is disabled.
        updateUseThisPluginCheck()
        ToolStripMenuItem_DisplayFullPath.Text = rr.xr("Display Full Path")
        ToolStripMenuItem_DoNotUse.Text = rr.xr("Do Not Use")
        ' Both display forms derive from the same stored path, so an empty path gives the no-file
        ' branch in either mode.
        If estimandSourceToText = "" Then
            StatusLabelEstimandToEstimate.Text = rr.xr("No File Is Selected")
            ToolStripMenuItem_SelectEstimand.Text = rr.xr("Select Function File")
            ToolStripMenuItem_Edit.Visible = False
            ToolStripMenuItem_DoNotUse.Enabled = False
            ToolStripMenuItem_DisplayFullPath.Enabled = False
        Else
            StatusLabelEstimandToEstimate.Visible = True

            ToolStripMenuItem_SelectEstimand.Text = rr.xr("Select Function File")
            StatusLabelEstimandToEstimate.Text = rr.xrMacro("Filename: %1", estimandSourceToText)
            ToolStripMenuItem_Edit.Text = rr.xrMacro("Edit File: %1", estimandSourceFilename)
            ToolStripMenuItem_Edit.Visible = True
            ToolStripMenuItem_DoNotUse.Enabled = True
            ToolStripMenuItem_DisplayFullPath.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Keeps the toolbar button and the menu item showing the same check state.
    ''' </summary>
    Private Sub setMenuItemUseThisPlugin(ByVal isChecked As Boolean)
        ToolStripButtonUseThisPlugin.Checked = isChecked
        MenuItemUseThisPlugin.Checked = isChecked
    End Sub

    ''' <summary>
    ''' Keeps the toolbar button and the menu item enabled or disabled together.
    ''' </summary>
    Private Sub setMenuItemUseThisPlugin_Enabled(ByVal isEnabled As Boolean)
        ToolStripButtonUseThisPlugin.Enabled = isEnabled
        MenuItemUseThisPlugin.Enabled = isEnabled
    End Sub

End Class
End Namespace
