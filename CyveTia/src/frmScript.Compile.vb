Imports ActiproSoftware.SyntaxEditor
Imports System.IO
Imports System.Reflection
Imports ClassLibrary1
Imports ClassLibrary1.rr
Imports ClassLibrary1.su
Imports ClassLibrary1.GEHandlerModule

Namespace CyveTia
Partial Public Class FrmScript
   Inherits Form

#Region "Properties, variables, enums and Delegates / Handlers / Events"

   ' True when the script is shown in the syntax editor
   Private mUsingSyntaxEditor As Boolean
   ''' <summary>
   ''' Interface type name set by the three ResetTheInterfaceTypename methods: a caller's value,
   ''' C_PROGRAM_INTERF or C_SIMPLE_INTERF.
   ''' </summary>
   Private mInterfaceTypename As String
   ' The interface type of the current script
   Private mScriptInterfaceTypename As String
   ''' <summary>
   ''' Holds CurrentPluginFilename, which ProcessTemplateChoice clears when a new template is
   ''' loaded.
   ''' </summary>
   Private mScriptState As ScriptState
   ''' <summary>
   ''' Shared, so every FrmScript instance reads and writes the same plugin filename through
   ''' PluginFilename.
   ''' </summary>
   Private Shared msPluginFilename As String
   ' Format of the caption for errors while saving
   Private mSaveCaptionFormat As String
   ' Used when no syntax editor in operation
   Private mScriptSource As Tuple(Of String, String, String)

#End Region

#Region "Public and private Methods"
   ''' <summary>
   ''' Picks a header/body/footer template by interface type name; in every case a C# language gives
   ''' the C# variant and any other language, Unknown included, gives the VB one. Names not listed
   ''' fall back to the program template, as do "Zenrara.rGenerateCode" and C_PROGRAM_INTERF.
   ''' </summary>
   Public Function GetTheTemplate(
                theInterfaceTypename As String,
                language As CustomCode.Languages) _
                As Tuple(Of String, String, String)

      Select Case theInterfaceTypename
         Case "Zenrara.rGenerateCode"
            If language = CustomCode.Languages.CSharp Then
               Return TemplateForProgramCS()
            End If
            Return TemplateForProgramVB()
         Case "Zenrara.IUserTableEx"
            If language = CustomCode.Languages.CSharp Then
               Return TemplateForIUserTableCS()
            End If
            Return TemplateForIUserTableVB()
         Case "Zenrara.IUserValueEx",
           "Zenrara.TestCases.Interfaces.IU"
            If language = CustomCode.Languages.CSharp Then
               Return TemplateForIUserValueCS()
            End If
            ' Only the VB user-value template is built around the SQL template; the C# one takes
            ' no argument.
            Return TemplateForIUserValueVB(GetUserValueSqlTemplate())
         Case C_PROGRAM_INTERF
            If language = CustomCode.Languages.CSharp Then
               Return TemplateForProgramCS()
            End If
            Return TemplateForProgramVB()
         Case IEstimand
            If language = CustomCode.Languages.CSharp Then
               Return TemplateForBayesEstimandCS()
            End If
            Return TemplateForBayesEstimandVB()
         Case "Zenrara.ClassLibrary1.IPlugin",
           "Zenrara.TestCases.Interfaces.I"
            If language = CustomCode.Languages.CSharp Then
               Return TemplateForPluginCS()
            End If
            Return TemplateForPluginVB()
         Case "Zenrara.ClassLibrary1.IPlugin2"
            If language = CustomCode.Languages.CSharp Then
               ' There is no separate C# IPlugin2 template, so C# gets the ordinary plugin
               ' template while VB gets the IPlugin2 one.
               Return TemplateForPluginCS()
            End If
            Return TemplateForPlugin2VB()
         Case Else
            If language = CustomCode.Languages.CSharp Then
               Return TemplateForProgramCS()
            End If
            Return TemplateForProgramVB()
      End Select

   End Function

   Friend Sub ResetTheInterfaceTypename(str As String)
      mInterfaceTypename = str
   End Sub
   Friend Sub ResetTheInterfaceTypenameToSame()
      mInterfaceTypename = C_PROGRAM_INTERF
   End Sub
   Private Sub ResetTheInterfaceTypenameToUnknown()
      mInterfaceTypename = C_SIMPLE_INTERF
   End Sub

   ''' <summary>
   ''' Puts the menus into run mode: the run items show, check-syntax hides, and the combined item
   ''' is relabelled with F5 as its shortcut.
   ''' </summary>
   Private Sub ResetMenusToRun()
      ShowMenusForScript(True)
      MenuItemRunCompile.Text = rr.xr("txt_Run")
      MenuItemRunCompile.ShortcutKeys = Keys.F5
   End Sub

   ''' <summary>
   ''' Check-syntax mode is the mirror of ResetMenusToRun, with Alt+S as the shortcut of the
   ''' combined item.
   ''' </summary>
   Private Sub ResetMenusToCheckSyntax()
      ShowMenusForScript(False)
      MenuItemRunCompile.Text = rr.xr("txt_check_syntax")
      MenuItemRunCompile.ShortcutKeys = Keys.S Or Keys.Alt
   End Sub

   Private Sub ShowMenusForScript(showRunCode As Boolean)
      MenuItemRunAll.Visible = showRunCode
      MenuItemRunSelection.Visible = showRunCode
      MenuItemCheckSyntax.Visible = Not showRunCode

      ToolStripButtonRunAll.Visible = showRunCode
      ToolStripButtonRunSelection.Visible = showRunCode
      ToolStripButtonCheckSyntax.Visible = Not showRunCode
   End Sub

   ''' <summary>
   ''' Reads the menu state back from visibility: True exactly when ShowMenusForScript(True) was the
   ''' last call, because only that hides MenuItemCheckSyntax.
   ''' </summary>
   Private Function MenuIsCSyntax() As Boolean
      Return Not MenuItemCheckSyntax.Visible
   End Function

#End Region

#Region "Properties"
   ''' <summary>
   ''' Setting the name also sets the caption. Empty or "&lt;plugin&gt;" counts as no file and shows
   ''' the language caption; any other value shows the path itself.
   ''' </summary>
   Public Property PluginFilename As String
      Get
         Return msPluginFilename
      End Get
      Set(thename As String)
         msPluginFilename = thename
         If msPluginFilename = "" OrElse msPluginFilename = "<plugin>" Then
            Me.Text = FormCaption()
         Else
            Me.Text = msPluginFilename
            ' The file the editor now holds is the one the main window takes up when it closes.
            SetUserFunctionEditorFilePath(msPluginFilename)
         End If
      End Set
   End Property

   Private Function FormCaption() As String
      Dim caption = rr.xr("txt_Script")
      ' VB and Unknown share the VB caption; any other language value leaves the caption empty.
      Select Case CustomCode.defaultLanguage
         Case CustomCode.Languages.CSharp
            Return caption + " C#"
         Case CustomCode.Languages.VB, CustomCode.Languages.Unknown
            Return caption + " VB"
         Case Else
            Return ""
      End Select
   End Function

   ''' <summary>
   ''' With the editor, each get builds a new tuple from the document's three parts, so later edits
   ''' are not reflected in a tuple already read.
   ''' </summary>
   Public Property ScriptSource As Tuple(Of String, String, String)
      Get
         If mUsingSyntaxEditor Then
            Return Tuple.Create(Syntax1.Document.HeaderText,
                          Syntax1.Document.Text,
                          Syntax1.Document.FooterText)
         End If
         Return mScriptSource
      End Get
      Set(value As Tuple(Of String, String, String))
         If mUsingSyntaxEditor Then
            Syntax1.Document.HeaderText = value.Item1
            Syntax1.Document.Text = value.Item2
            Syntax1.Document.FooterText = value.Item3
            ' Runs after all three parts are written, so the compile menu follows the new footer.
            ShowOrHideCompileMenuAccordingToFooter()
         Else
            mScriptSource = value
         End If
      End Set
   End Property

   ''' <summary>
   ''' A script counts as runnable only when its body is wrapped, meaning a non-blank header or
   ''' footer. In editor mode IPlugin2 scripts are never runnable; without the editor mScriptSource
   ''' must already be set.
   ''' </summary>
   Private Function CurrentLanguageIsRunable() As Boolean
      If mUsingSyntaxEditor Then
         Return mScriptInterfaceTypename <> "Zenrara.ClassLibrary1.IPlugin2" AndAlso
            (
            Syntax1.Document.HeaderText.Trim <> "" OrElse
            Syntax1.Document.FooterText.Trim <> ""
            )
      End If
      Return mScriptSource.Item1.Trim <> "" OrElse
            mScriptSource.Item3.Trim <> ""

   End Function

#End Region

#Region "Utilities for handling source code"

   Function ConcatenatedScriptSource() As String
      Return ScriptSource.Item1 + ScriptSource.Item2 + ScriptSource.Item3
   End Function
   Private Function ConcatenateScriptSource(theTuple As Tuple(Of String, String, String)) _
      As Tuple(Of String, String, String)

      ' Folds the whole script into the body, e.g. ("A","B","C") becomes ("", "ABC", "").
      Return Tuple.Create("", theTuple.Item1 + theTuple.Item2 + theTuple.Item3, "")

   End Function

   Private Function GetTheSourceCodeToRun(
               partToRun As WhichPartOfEditorTextToRun) _
               As String

      ' Offsets are read before the branch on partToRun, so the selection is captured even when
      ' the whole contents run.
      Dim selectionstartoffset = Syntax1.SelectedView.Selection.StartOffset
      Dim selectionendoffset = Syntax1.SelectedView.Selection.EndOffset

      Dim selectionstartPos = Syntax1.Document.OffsetToPosition(selectionstartoffset)
      Dim selectionendPold = Syntax1.Document.OffsetToPosition(selectionendoffset)
      Dim selectionstartLineNumber = selectionstartPos.Line

      If partToRun = WhichPartOfEditorTextToRun.EntireEditorcontents Then
         Return ScriptSource.Item1 +
                ScriptSource.Item2 +
                ScriptSource.Item3

      End If

      Dim selectionendlinenumber As Integer
      ' Both positions come from the same offset here, so the line check below guards against the
      ' caret position spanning lines.
      If selectionstartoffset = selectionendoffset Then
         ' Didn't select anything - assume they want to run the line on which the cursor is

         selectionstartLineNumber = selectionstartPos.Line
         selectionendlinenumber = selectionendPold.Line

         If selectionstartLineNumber <> selectionendlinenumber Then
            StdMsgBox(rr.xr("txt_command_cant_go_over_multiple_lines"))
            Return ("")
         End If
         ' Moves the caret past the run line: to its end and then one step right onto the next
         ' line. At the very end of the document there is no next line, so a line break is
         ' appended instead.
         Syntax1.SelectedView.Selection.MoveToLineEnd()
         If Syntax1.Document.Length = Syntax1.SelectedView.Selection.EndOffset Then
            Syntax1.Document.AppendText(vbCrLf)
         Else
            Syntax1.SelectedView.Selection.MoveRight()
         End If

         ' Only the body goes through CompilableSource; the editor's document lines index the
         ' body, while header and footer are stored separately and stay untouched.
         Return ScriptSource.Item1 + CompilableSource(ScriptSource.Item2,
                                                      selectionstartLineNumber,
                                                      selectionendlinenumber) +
             ScriptSource.Item3
      End If
      ' Selected some text to run
      selectionstartLineNumber = selectionstartPos.Line
      ' Run to the end of the previous line if the selection ends at the start of a line
      ' so omits that line
      If selectionendPold.Character > 0 Then
         selectionendlinenumber = selectionendPold.Line
      Else
         selectionendlinenumber = selectionendPold.Line - 1
      End If
      Return ScriptSource.Item1 + CompilableSource(ScriptSource.Item2,
                                                   selectionstartLineNumber,
                                                   selectionendlinenumber) +
       ScriptSource.Item3

   End Function

   ' Comments out every line outside the selected lines
   ' Line numbers start at 0, i.e. they are document lines - must be one less than Syntax editor lines
   Private Function CompilableSource(
                    theScript As String,
                    fromSelectedLineNumber As Integer,
                    toSelectedLineNumber As Integer) As String
      ' Splits on line feed only, so a CR from a CRLF ending stays at the end of its piece.
      Dim newlineString = New Char() {ChrW(10)}
      Dim stringArray = theScript.Split(newlineString, StringSplitOptions.None)
      Dim sb As System.Text.StringBuilder
      Dim ctr As Integer
      ' Put the comment start at the beginning of every line that is not
      ' selected. Leave the selected lines alone.
      For ctr = 0 To stringArray.Count - 1
         ' The range is inclusive; with from = 1 and to = 1, "a\nb\nc" gives "'a", "b", "'c", the
         ' apostrophe being the VB comment start.
         If ctr < fromSelectedLineNumber OrElse ctr > toSelectedLineNumber Then
            stringArray(ctr) = "'" + stringArray(ctr)
         End If
      Next
      ' Recreate the script
      sb = New System.Text.StringBuilder
      For ctr = 0 To stringArray.Count - 1
         ' Each line ends with a line terminator. A line that ends
         ' with the comment start gets a marker after it
         If stringArray(ctr).EndsWith("'") Then
            ' E.g. a blank line outside the selection becomes "'" and is written as "'@@EndIGN".
            sb.AppendLine(stringArray(ctr) + "@@EndIGN")
         Else
            sb.AppendLine((stringArray(ctr)))
         End If
      Next
      Return sb.ToString
   End Function
#End Region

#Region "Main working bit "
   ''' <summary>
   ''' Compiles the chosen text with the default language. On success it finds the runner class and
   ''' method by name and invokes them; on failure it shows the errors.
   ''' </summary>
   Private Sub PerformCodeCompile(partToRun As WhichPartOfEditorTextToRun)

      ' Compile the code and, if there are no errors, run it
      CleanTheSyntaxHighlighting()
      Dim theScript As String
      Dim compilerResults As CodeDom.Compiler.CompilerResults

      Try
         Cursor = Cursors.WaitCursor
         lvwErrors.Items.Clear()
         theScript = GetTheSourceCodeToRun(partToRun)
         ' An empty script is an abort already reported to the user; Exit Sub still passes through
         ' Finally, so the cursor is restored.
         If theScript = "" Then
            Exit Sub
         End If
         compilerResults = CustomCode.TheCompilerResults(theScript, CustomCode.defaultLanguage)
         If compilerResults.Errors.Count = 0 Then
            ' Tab 1 is selected on a clean compile and tab 0 when there are errors.
            TabControl1.SelectedIndex = 1
            ' GetType with throwOnError False and ignoreCase True gives Nothing instead of an
            ' exception when the class is absent.
            Dim theType = compilerResults.CompiledAssembly.GetType(pCodeRunnerClassNameSpaceDotClassName, False, True)
            If theType Is Nothing Then
               MsgBox(rr.xr("msgbox_script_error_ZenraraWindowsExtensionsProgramClassNot_theVerb_the_script"))
            Else
               ' The lookup accepts any visibility, static or instance, and ignores case.
               Dim methodRun = theType.GetMethod(pCodeRunnerMethodInScriptName,
                                             BindingFlags.Public _
                                             Or BindingFlags.NonPublic _
                                             Or BindingFlags.Static _
                                             Or BindingFlags.Instance _
                                             Or BindingFlags.IgnoreCase)
               If methodRun Is Nothing Then
                  MsgBox(rr.xr("msgbox_script_error_TheProgramClassWith_methodname_theScript"))
               Else
                  ' Invoked with no target and no arguments, so it works for a static
                  ' parameterless method; the return value is not used.
                  Dim retval = methodRun.Invoke(Nothing, Nothing)
               End If
            End If
         Else
            TabControl1.SelectedIndex = 0
            SyntaxErrors(compilerResults)
         End If
      Catch ex As Exception
         ' Exceptions raised inside the script arrive wrapped in TargetInvocationException. The
         ' inner exception is shown in non-technical form, and one whose message ends with the
         ' ZenraraRedEr57 text is dropped silently.
         If TypeOf ex Is Reflection.TargetInvocationException Then
            If Not ex.InnerException Is Nothing Then
               If ex.InnerException.Message.EndsWith(rr.NoTranslate(ZenraraRedEr57)) Then Return
               ShowErrorNonTechnical(ex.InnerException)
               Exit Sub
            End If
         End If
         ' Any other failure, including a TargetInvocationException without an inner exception,
         ' goes to the general handler.
         GEHandler(ex)
      Finally
         Cursor = Cursors.Default
      End Try

   End Sub

   ''' <summary>
   ''' Clears the error markers left by an earlier compile; it does nothing when there is no syntax
   ''' editor.
   ''' </summary>
   Private Sub CleanTheSyntaxHighlighting()
      If mUsingSyntaxEditor Then
         ' Reset formatting of line showing error to normal format
         Syntax1.Document.LineIndicators.Clear()
         ' Clear indicators showing underlined errors
         For Each errorLayer As SpanIndicatorLayer In Syntax1.Document.SpanIndicatorLayers
            errorLayer.Clear()
         Next
      End If
   End Sub

   ''' <summary>
   ''' Compiles the given text rather than the editor contents. For C_PROGRAM_INTERF it returns
   ''' Nothing with an empty errorMessage; otherwise it returns the plugin instance or Nothing plus
   ''' a message. Callers tell success from failure through errorMessage, which is reset first.
   ''' </summary>
   Public Function DoCompileGeneric(
                TheScript As String,
                theInterfaceTypeName As String,
                ByRef errorMessage As String) As Object

      errorMessage = ""
      Dim compilerResults As CodeDom.Compiler.CompilerResults
      Dim returnValue As Object = Nothing

      CleanTheSyntaxHighlighting()

      Try
         Cursor = Cursors.WaitCursor

         lvwErrors.Items.Clear()

         compilerResults = CustomCode.TheCompilerResults(TheScript, CustomCode.defaultLanguage)
         If compilerResults.Errors.Count = 0 Then
            If theInterfaceTypeName = C_PROGRAM_INTERF Then
               returnValue = Nothing
            Else
               returnValue = CustomCode.GetPluginInstance(theInterfaceTypeName)
               If returnValue Is Nothing Then
                  errorMessage = rr.xrMacro(CustomCodeNoInstan_thePluginFilename, PluginFilename)
               End If
            End If
         Else
            ' The message names only the file name, not its directory.
            errorMessage = rr.xrMacro(SyntaxErrorsIn_thePluginFilename, Path.GetFileName(PluginFilename))
            If mUsingSyntaxEditor Then
               ' In editor mode the errors are listed and underlined and the method still returns
               ' Nothing with the message set.
               SyntaxErrors(compilerResults)
            Else
               ' otherwise the compiler errors are put in the errorMessage as a simple string
               Throw New HideShutdownErrorsException(errorMessage)
            End If
         End If

      Catch ex As Exception
         Throw ex
      Finally
         ' Runs on every path, including the HideShutdownErrorsException thrown just above.
         Cursor = Cursors.Default
      End Try
      Return returnValue
   End Function

   ''' <summary>
   ''' Lists every compiler error and underlines its line in the editor. Without the editor it
   ''' throws instead, so the list and the document are never touched.
   ''' </summary>
   Private Sub SyntaxErrors(compilerResults As System.CodeDom.Compiler.CompilerResults)

      If Not mUsingSyntaxEditor Then
         Throw New HideShutdownErrorsException(rr.xrMacro(SyntaxErrorsIn_thePluginFilename, Path.GetFileName(PluginFilename)))
      End If

      ' Work out how many lines to subtract because the script is wrapped in a header
      Dim noOfLinesToSubtractFromError = NoOfLinesInText(ScriptSource.Item1)
      For Each err As CodeDom.Compiler.CompilerError In compilerResults.Errors
         Dim errorLine = err.Line - noOfLinesToSubtractFromError
         AddErrorItem(err.ErrorText, errorLine)
         ' Errors inside the header give zero or less; they are listed but not underlined.
         If errorLine > 0 Then
            ' Only lines below the document's line count get an indicator.
            If errorLine >=
                                       Syntax1.Document.Lines.Count Then Continue For
            Dim start As Integer = Syntax1.Document.Lines(errorLine - 1).StartOffset
            Dim theLength As Integer = Syntax1.Document.Lines(errorLine - 1).Length
            Dim theIndicator = New SyntaxErrorSpanIndicator()
            Try ' Don't crash if the indicator can't be added
               ' Steps past leading tabs and spaces so the underline starts at the first visible
               ' character; the length shrinks by the same amount.
               While Syntax1.Document.GetSubstring(start, 1) = vbTab OrElse
                Syntax1.Document.GetSubstring(start, 1) = " "
                  start += 1
                  theLength -= 1
               End While
               SpanArea(SpanIndicatorLayer.SyntaxErrorKey, 900, theIndicator,
                                   New TextRange(start, start + theLength))
            Catch ex As Exception

            End Try
         End If
      Next
   End Sub

   ''' <summary>
   ''' Counts line feeds: "a\nb\n" splits into 3 pieces and gives 2, and an empty string gives 0.
   ''' </summary>
   Private Function NoOfLinesInText(theScript As String) As Integer
      Dim newlineString = New Char() {ChrW(10)}
      Dim stringArray = theScript.Split(newlineString)
      Return stringArray.Length - 1
   End Function

   Private Sub lvwErrors_ItemActivate(sender As Object, e As EventArgs) Handles lvwErrors.ItemActivate
      Trace.Assert(mUsingSyntaxEditor, "The syntax editor is not in use")
      Try
         Dim lineNumber As Integer
         ' Reads the line number from the second column; text that is not an integer throws and
         ' reaches GEHandler.
         lineNumber = Convert.ToInt32(lvwErrors.SelectedItems(0).SubItems(1).Text)
         ' A zero line number converts to False, so those entries skip the jump.
         If lineNumber Then ' Don't do it if parse error
            ' Subtracts one, matching the Lines(errorLine - 1) indexing in SyntaxErrors.
            Syntax1.Views(0).GoToLine(lineNumber - 1)
         End If
         Syntax1.Focus()
      Catch ex As Exception
         GEHandler(ex)
      End Try

   End Sub

#End Region

#Region "Menu selection handlers"

   ''' <summary>
   ''' Loads the C# user-table template through ProcessTemplateChoice.
   ''' </summary>
   Private Sub TemplateMenu_CS_Click(sender As Object, e As EventArgs)
      ProcessTemplateChoice(TemplateForIUserTableCS(), CustomCode.Languages.CSharp)
   End Sub

   ''' <summary>
   ''' Replaces the script with a template in a fixed order: language, source, GUI, then the
   ''' filename cleared and a save to the default location. The save therefore happens with no
   ''' plugin name set.
   ''' </summary>
   Private Sub ProcessTemplateChoice(
                  template As Tuple(Of String, String, String),
                  language As CustomCode.Languages)

      Try

         ' The method stops without changes when OKToOverWrite returns True.
         If OKToOverWrite() Then Exit Sub
         set_current_simple_language(language)
         ScriptSource = template
         set_filename_estimand_Or_errorMessage_ToGui()
         ' An empty name resets the caption and skips passing a path to the main window.
         PluginFilename = ""
         ' remove current version of script name
         mScriptState.CurrentPluginFilename = ""
         FileSaveToDefault()
         lvwErrors.Items.Clear()
      Catch ex As Exception
         GEHandler(ex)
      Finally
         CursorDefault()
      End Try
   End Sub

   ' Save the script under the existing name
   Private Function AskUserToSaveExtensionToDisk() As DialogResult
      ' Returns OK after writing in place and None when opening or writing fails. With no real
      ' filename, or after a confirmed copy into the plugins folder, it returns whatever
      ' SaveScriptAs returns.
      Trace.Assert(mUsingSyntaxEditor, "The syntax editor is not in use")

      Dim errorCaption = Macro(mSaveCaptionFormat, PluginFilename)

      Try
         If PluginFilename <> "" AndAlso
            PluginFilename <> "<plugin>" Then
            ' If the current plugin was opened outside the plugins directory, then offer the choice
            ' to save it to the plugins directory with the same name
            Dim savedGridFilename = Path.GetFileName(PluginFilename)
            Dim savedGridFiledir = Path.GetDirectoryName(PluginFilename).ToLower
            ' Both sides are lower-cased and the directory gets a separator appended, so the
            ' comparison ignores case and the form of the trailing separator.
            If append_separator(savedGridFiledir) _
               <> GetPaths.Plugins.ToLower Then
               ' The copy-to-plugins offer only applies to IPlugin scripts whose file exists; in
               ' every other case the file is overwritten where it is.
               If mScriptInterfaceTypename = "Zenrara.ClassLibrary1.IPlugin" Then
                  If File.Exists(PluginFilename) Then
                     If StdMsgBoxYesNo(rr.xrMacro2("msgbox_question_AreYouSure_Save", savedGridFilename,
                                                                          savedGridFiledir)) =
                  MsgBoxResult.Yes Then
                        ' Save it in the plugins directory with the same name
                        Return SaveScriptAs(savedGridFilename)
                     End If
                  End If
               End If
            End If
         Else
            Return SaveScriptAs("")
         End If
         Dim theStream As FileStream
         Dim theWriter As StreamWriter
         Try
            ' FileMode.Create makes a new file or truncates an existing one, so a failed write
            ' afterwards can leave the file empty.
            theStream = New FileStream(PluginFilename, FileMode.Create)
         Catch ex As Exception
            ShowErrorWithPreamble(errorCaption, ex)
            Return DialogResult.None
         End Try
         Try
            ' Writes UTF-16 text, since Encoding.Unicode is UTF-16 little-endian.
            theWriter = New StreamWriter(theStream, System.Text.Encoding.Unicode)
         Catch ex As Exception
            ShowErrorWithPreamble(errorCaption, ex)
            theStream.Close()
            Return DialogResult.None
         End Try
         Try
            WriteScript(theWriter)
         Catch ex As Exception
            ShowErrorWithPreamble(errorCaption, ex)
            theWriter.Close()
            Return DialogResult.None
         End Try
         theWriter.Close()
         ' Modified is cleared only after the writer has closed without error.
         Syntax1.Document.Modified = False
         Return DialogResult.OK
      Catch ex As Exception
         ' After GEHandler the function falls through and returns the default DialogResult, which
         ' is None.
         GEHandler(ex)
      Finally
         CursorDefault()
      End Try

   End Function

   ''' <summary>
   ''' Loads the VB user-table template through ProcessTemplateChoice.
   ''' </summary>
   Private Sub TemplateMenu_VB_Click(sender As Object, e As EventArgs)
      ProcessTemplateChoice(TemplateForIUserTableVB(), CustomCode.Languages.VB)
   End Sub

#End Region

End Class
End Namespace
