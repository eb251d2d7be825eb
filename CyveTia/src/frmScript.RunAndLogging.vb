' Runs or syntax-checks the script editor's text, and keeps a log of user actions written in a
' chosen scripting language. The menu items and toolbar buttons for run all, run selection and
' syntax check all lead to DoCompileRun, and each one acts only while its toolbar button is
' visible. LogAnAction stores each action in _listOfUserActionsForUndo, and ActionDisplayString
' renders it using the shared _LoggingLanguage field. Because of this, a language change from the
' combo box clears the log and rebuilds it from that list. The editor text starts with a header
' ahead of the first "Partial", which ResetLoggingLanguage rewrites and
' CurrentClassOrMethodInEditorText reads back.
Namespace CyveTia
Partial Public Class FrmScript
    Inherits Form

    ''' <summary>
    ''' Holds only public name lists and a flag, and has no behaviour of its own; the lists stay
    ''' Nothing until a caller assigns them.
    ''' </summary>
    Public Class NameLists
        Public AllowSimple As Boolean
        Public GroupNames As List(Of String)
        Public ParameterNames As List(Of String)
        Public VariableNamesAll As List(Of String)
        Public VariableNamesEndogenous As List(Of String)
        Public variableNamesExogenous As List(Of String)
        Public variableNamesLatent As List(Of String)
        Public variableNamesObserved As List(Of String)
        Public variableNamesUnique As List(Of String)
        Public variableNamesNotUnique As List(Of String)
        Public variableNamesUnobserved As List(Of String)
    End Class 'NameLists



    ''' <summary>
    ''' One logged action, built by GetUserAction and turned into text by ActionDisplayString each
    ''' time the log is rebuilt.
    ''' </summary>
    Public Class UserAction
        ''' <summary>
        ''' Dotted path built from the tokens after the first one, for example "foo.bar.prop.value".
        ''' </summary>
        Friend StringOfClassOrNamespaceDotMethodName As String
        ''' <summary>
        ''' An empty operator makes ActionDisplayString insert nothing between the path and the
        ''' assigned name.
        ''' </summary>
        Friend AssignmentOperator As String
        Friend StringOfAssignedVariableName As String
    End Class 'UserAction
    Public Enum LoggingLanguages
        CSharp
        FSharp
        PowerShell
        Python
        VB
    End Enum 'LoggingLanguages

    Public Delegate Sub CompileClickEventHandler()

    ''' <summary>
    ''' Passed to DoCompileRun to choose between the whole editor text and only the current
    ''' selection.
    ''' </summary>
    Public Enum WhichPartOfEditorTextToRun
        EntireEditorcontents
        Selection
    End Enum
    ''' <summary>
    ''' Sends trace output to the output area of the script editor's form. Messages are dropped
    ''' while ScriptTest.TheScriptEditor is Nothing.
    ''' </summary>
    Private Class ConsoleTraceListener
        Inherits System.Diagnostics.ConsoleTraceListener

        Public Overrides Sub Write(Message As String)
            If ScriptTest.TheScriptEditor IsNot Nothing Then Call ScriptTest.TheScriptEditor.theForm.AppendToOutput(Message)
        End Sub

        ''' <summary>
        ''' Adds the CRLF that AppendToOutput does not add itself.
        ''' </summary>
        Public Overrides Sub WriteLine(Message As String)
            If ScriptTest.TheScriptEditor IsNot Nothing Then Call ScriptTest.TheScriptEditor.theForm.AppendToOutput(Message & vbCrLf)
        End Sub
    End Class

    ''' <summary>
    ''' A fixed-size borderless dialog with no title and a single label inset 5 pixels on every side
    ''' of the client area.
    ''' </summary>
    Private Class CustomAboutDialog
        Inherits Form

        Public Sub New()
            Me.ControlBox = False
            Me.FormBorderStyle = FormBorderStyle.FixedSingle
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.ShowInTaskbar = False
            Me.Size = New Size(450, 105)
            Me.StartPosition = FormStartPosition.CenterScreen
            Me.Text = Nothing

            Dim rc As Rectangle = Me.ClientRectangle
            rc.Inflate(-5, -5)

            Dim l As New Label()
            l.Bounds = rc
            l.Parent = Me
            l.TextAlign = ContentAlignment.MiddleLeft
            l.Text = ClassLibrary1.rr.xr("Here is a long string with information about this addition to Zenrara. You can put whatever other information you want in here, as long as we deem it appropriate. ")
        End Sub
    End Class

    ''' <summary>
    ''' Replaces everything before the first "Partial" with the language name followed by one blank
    ''' line. If the text has no "Partial", the whole text is kept and "Partial " is put in front of
    ''' it. For example, "C#\r\n\r\nPartial Class X" becomes "VB\r\n\r\nPartial Class X".
    ''' </summary>
    Private Sub ResetLoggingLanguage(SelectedLanguage As String)
        ' Worked out before the text is rewritten, so it compares the old header with the new
        ' name, ignoring case.
        Dim languageChanged As Boolean = (SelectedLanguage.ToLower <> CurrentClassOrMethodInEditorText().ToLower)
        Dim a As String = Syntax1.Document.Text
        Dim location As Integer = a.IndexOf("Partial")
        If location = -1 Then
            Syntax1.Document.Text = SelectedLanguage & vbCrLf & vbCrLf & "Partial " & a
        Else
            Syntax1.Document.Text = SelectedLanguage & vbCrLf & vbCrLf & a.Substring(location)
        End If
        ' The log is rebuilt only when the header really changes.
        If languageChanged Then
            ResetLinesForLogging()
        End If

    End Sub 'ResetLoggingLanguage

    Private Function CurrentClassOrMethodInEditorText() As String
        Return CurrentClassOrMethodInEditorText(Syntax1.Document.Text)
    End Function


    ''' <summary>
    ''' Returns the trimmed text before the first "Partial", after the leading comment is removed.
    ''' It returns "" when "Partial" is missing or is the very first thing. For example,
    ''' "VB\r\n\r\nPartial Class X" gives "VB".
    ''' </summary>
    Private Function CurrentClassOrMethodInEditorText(editedText As String) As String
        Dim before As String = RestOfTextThanCommentAtBeginning(editedText)
        Dim location As Integer = before.IndexOf("Partial")
        If location = -1 OrElse location = 0 Then Return ""
        Return before.Substring(0, location).Trim
    End Function 'CurrentClassOrMethodInEditorText

    Public Sub AddLineToLog(s As String)
        TextBoxLogging.AppendText(s & vbCrLf)
    End Sub 'AddLineToLog

    Private Sub MenuItemRunAll_Click(sender As Object, e As EventArgs) Handles MenuItemRunAll.Click
        RunAll()
    End Sub

    Private Sub ToolStripButtonRunAll_Click(sender As Object, e As EventArgs) Handles ToolStripButtonRunAll.Click
        RunAll()
    End Sub

    ''' <summary>
    ''' Also reached from the menu item, so hiding the toolbar button turns off the menu command
    ''' too.
    ''' </summary>
    Private Sub RunAll()
        If ToolStripButtonRunAll.Visible Then
            DoCompileRun(True, WhichPartOfEditorTextToRun.EntireEditorcontents)
            Me.BringToFront()
            Syntax1.Focus()
        End If
    End Sub

    Private Sub MenuItemRunSelection_Click(sender As Object, e As EventArgs) Handles MenuItemRunSelection.Click
        RunSelection()
    End Sub

    Private Sub ToolStripButtonRunSelection_Click(sender As Object, e As EventArgs) Handles ToolStripButtonRunSelection.Click
        RunSelection()
    End Sub

    Private Sub RunSelection()
        If ToolStripButtonRunSelection.Visible Then
            DoCompileRun(True, WhichPartOfEditorTextToRun.Selection)
            Me.BringToFront()
            Syntax1.Focus()
        End If
    End Sub

    Private Sub MenuItemCheckSyntax_Click(sender As Object, e As EventArgs) Handles MenuItemCheckSyntax.Click
        CheckSyntax()
    End Sub

    Private Sub ToolStripButtonCheckSyntax_Click(sender As Object, e As EventArgs) Handles ToolStripButtonCheckSyntax.Click
        CheckSyntax()
    End Sub

    Private Sub CheckSyntax()
        If ToolStripButtonCheckSyntax.Visible Then
            ' Passes False, unlike the two run paths, and always uses the whole editor contents.
            DoCompileRun(False, WhichPartOfEditorTextToRun.EntireEditorcontents)
            Me.BringToFront()
            Syntax1.Focus()
        End If
    End Sub

    ''' <summary>
    ''' The combo text must equal a string from GetLoggingLanguageString exactly, including "Power
    ''' Shell" with its space. Text that matches none of them leaves the language as it was, but the
    ''' log is still rebuilt.
    ''' </summary>
    Private Sub ToolStripComboBoxLanguage_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ToolStripComboBoxLanguage.SelectedIndexChanged
        Dim t2 As String = ToolStripComboBoxLanguage.Text
        If t2 = GetLoggingLanguageString(LoggingLanguages.CSharp) Then
            ResetLoggingLanguageToCSharp()
        ElseIf t2 = GetLoggingLanguageString(LoggingLanguages.FSharp) Then
            ResetLoggingLanguageToFSharp()
        ElseIf t2 = GetLoggingLanguageString(LoggingLanguages.PowerShell) Then
            ResetLoggingLanguageToPowerShell()
        ElseIf t2 = GetLoggingLanguageString(LoggingLanguages.Python) Then
            ResetLoggingLanguageToPython()
        ElseIf t2 = GetLoggingLanguageString(LoggingLanguages.VB) Then
            ResetLoggingLanguageToVB()
        End If
        ResetLinesForLogging()

    End Sub

    ''' <summary>
    ''' Renders the stored actions again with the current language, so every earlier line follows
    ''' the newest language choice.
    ''' </summary>
    Private Sub ResetLinesForLogging()
        TextBoxLogging.Clear()
        For jj As Integer = 0 To _listOfUserActionsForUndo.Count - 1
            TextBoxLogging.AppendText(ActionDisplayString(_listOfUserActionsForUndo(jj)) & vbCrLf)
        Next
    End Sub
    Public Sub LogAnAction(strTokens As String(), finalClassOrNamespace As String, assignmentOperator As String, finalString As String)
        Dim u = GetUserAction(strTokens, finalClassOrNamespace, assignmentOperator, finalString)
        _listOfUserActionsForUndo.Add(u)
        LogAMessage(ActionDisplayString(u))

    End Sub
    ''' <summary>
    ''' Switches to the logging tab and lets pending window messages run, so the new line shows even
    ''' while a long operation is still working.
    ''' </summary>
    Public Sub LogAMessage(message As String)
        AddLineToLog(message)

        Me.TabControl1.SelectedTab = Me.TabPageLogging
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Skips strTokens(0) and joins the rest with dots, so strTokens must have at least two
    ''' elements. For example, tokens {"x","foo","bar","prop"} with finalClassOrNamespace "value"
    ''' give "foo.bar.prop.value". An empty finalClassOrNamespace adds nothing.
    ''' </summary>
    Public Function GetUserAction(strTokens As String(), finalClassOrNamespace As String, assignmentOperator As String, finalString As String) As UserAction
        Dim ua As New UserAction

        Dim sb As New System.Text.StringBuilder
        sb.Append(strTokens(1))
        For jj As Integer = 2 To strTokens.Length() - 1
            sb.Append("." & strTokens(jj)) 'foo.bar.prop.value
        Next jj
        If finalClassOrNamespace <> "" Then sb.Append("." & finalClassOrNamespace)

        ua.StringOfClassOrNamespaceDotMethodName = sb.ToString
        ua.AssignmentOperator = assignmentOperator

        ua.StringOfAssignedVariableName = finalString
        Return ua
    End Function
    ''' <summary>
    ''' Builds the text as path, then the operator part, then the assigned name, then ";" for C#,
    ''' and hands the result to ChangeEndingFromVBToLoggingLanguage.
    ''' </summary>
    Public Function ActionDisplayString(ua As UserAction) As String
        Return ChangeEndingFromVBToLoggingLanguage(ua.StringOfClassOrNamespaceDotMethodName & GetStringOfAssignedVariableNameWithAppropriateQuotationMarks(ua.AssignmentOperator) & ua.StringOfAssignedVariableName & GetTerminalSemicolonIfCSharp())
    End Function
    ''' <summary>
    ''' For VB only, rewrites a trailing "( StringOfAssignedVariable )" or "[
    ''' StringOfAssignedVariable ]" to its "sr." form with no spaces. Because the assigned name
    ''' follows the placeholder in ActionDisplayString, this ending matches only when that name is
    ''' empty.
    ''' </summary>
    Private Function ChangeEndingFromVBToLoggingLanguage(s As String) As String
        If _LoggingLanguage = LoggingLanguages.VB Then
            If s.EndsWith("( StringOfAssignedVariable )") Then
                Return s.Substring(0, s.Length - "( StringOfAssignedVariable )".Length) & "(sr.StringOfAssignedVariable)"
            ElseIf s.EndsWith("[ StringOfAssignedVariable ]") Then
                Return s.Substring(0, s.Length - "[ StringOfAssignedVariable ]".Length) & "[sr.StringOfAssignedVariable]"
            End If
        End If
        Return s
    End Function 'ChangeEndingFromVBToLoggingLanguage

    ''' <summary>
    ''' Receives the action's assignment operator. An empty operator gives "". For F#, the operator
    ''' is wrapped in double quotes. Every other language gets the fixed placeholder that
    ''' ChangeEndingFromVBToLoggingLanguage may rewrite for VB.
    ''' </summary>
    Private Function GetStringOfAssignedVariableNameWithAppropriateQuotationMarks(s As String) As String
        If s = "" Then Return ""
        If _LoggingLanguage = LoggingLanguages.FSharp Then
            Return """" & s & """"
        Else
            Return "( StringOfAssignedVariable )"
        End If
    End Function

    Private Function GetTerminalSemicolonIfCSharp() As String
        If _LoggingLanguage = LoggingLanguages.CSharp Then Return ";"
        Return ""
    End Function 'GetTerminalSemicolonIfCSharp

    ''' <summary>
    ''' These strings are what the language combo box is compared against. A value outside the enum
    ''' gives "".
    ''' </summary>
    Private Function GetLoggingLanguageString(l As LoggingLanguages) As String
        Select Case l
            Case LoggingLanguages.CSharp
                Return "C#"
            Case LoggingLanguages.FSharp
                Return "F#"
            Case LoggingLanguages.PowerShell
                Return "Power Shell"
            Case LoggingLanguages.Python
                Return "Python"
            Case LoggingLanguages.VB
                Return "VB"
        End Select
        Return ""
    End Function 'GetLoggingLanguageString
    Private Sub ResetLoggingLanguageToCSharp()
        _LoggingLanguage = LoggingLanguages.CSharp
    End Sub 'ResetLoggingLanguageToCSharp

    Private Sub ResetLoggingLanguageToFSharp()
        _LoggingLanguage = LoggingLanguages.FSharp
    End Sub 'ResetLoggingLanguageToFSharp


    Private Sub ResetLoggingLanguageToPowerShell()
        _LoggingLanguage = LoggingLanguages.PowerShell
    End Sub

    Private Sub ResetLoggingLanguageToPython()
        _LoggingLanguage = LoggingLanguages.Python
    End Sub 'ResetLoggingLanguageToPython

    Private Sub ResetLoggingLanguageToVB()
        _LoggingLanguage = LoggingLanguages.VB
    End Sub 'ResetLoggingLanguageToVB

    Private Function GetLoggingLanguage() As LoggingLanguages
        Return _LoggingLanguage
    End Function

    ''' <summary>
    ''' Gives " = " for every defined language, and "" only for a value outside the enum.
    ''' </summary>
    Public Function Assignment() As String
        Select Case _LoggingLanguage
            Case LoggingLanguages.CSharp, LoggingLanguages.PowerShell, LoggingLanguages.Python, LoggingLanguages.VB
                Return " = "
            Case LoggingLanguages.FSharp
                Return " = "
        End Select
        Return ""
    End Function 'Assignment

End Class

End Namespace
