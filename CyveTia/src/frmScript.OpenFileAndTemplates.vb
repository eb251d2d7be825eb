' Loads script files into the editor form, asks about unsaved changes, handles dropped or pasted
' files, keys and error span markers, and builds code templates. InternalOpenFile picks the
' language from the file extension and reads the text. A PSS file's header lines are checked, and
' its program section is kept as the body. The header and footer are then rebuilt from the current
' language's template, and the joined source is compiled. Most methods first assert mFileOpen. The
' shared state is ScriptSource as a header/body/footer tuple, together with PluginFilename and
' mScriptFile.
Imports System.Text
Imports System.IO
Imports ActiproSoftware.SyntaxEditor
Imports ClassLibrary1

Namespace CyveTia
Partial Public Class FrmScript
    Inherits Form

#Region "Members and file opening and saving"

    ''' <summary>
    ''' Checked through Trace.Assert by the handlers and templates, and required by SpanArea before
    ''' it marks anything.
    ''' </summary>
    Private mFileOpen As Boolean
    Private _helpTopic As String
    ''' <summary>
    ''' Compared with NEWFILEUNSAVEDDOCUMENT to detect an unsaved new document, and passed to
    ''' DoCompileGeneric after a file is opened.
    ''' </summary>
    Private _scriptFunctionName As String
    Private mScriptFile As ScriptFileInfo
    ''' <summary>
    ''' Set by ForceClose so the save prompt in OKToOverWrite offers only Yes and No, with no
    ''' Cancel.
    ''' </summary>
    Private mCancel As Boolean

    ''' <summary>
    ''' Returns empty string if ok. Error string otherwise.
    ''' </summary>
    Private Function InternalOpenFile(file As String) As String

        ' Load from a file
        If Not su.file_exists(file) Then
            Return rr.xrMacro("FileNotFound", file)
        End If
        Dim fs As StreamReader
        Try
            ' The True argument lets a byte order mark override Encoding.Default when the file has
            ' one.
            fs = New StreamReader(file, Encoding.Default, True)
        Catch ex As Exception
            Return rr.xrMacro("UnableToOpenFile", file)
        End Try

        Dim parts = New CPathDivide(file)
        ' The extension decides the language. VB is the fallback for unknown extensions. The
        ' language is switched only when it differs from the current one.
        Select Case parts.Extension.ToLower
            Case C_PSP, ".pspb", C_PSS.ToLower
                If CustomCode.defaultLanguage <> CustomCode.Languages.VB Then set_current_simple_language(CustomCode.Languages.VB)
            Case C_SPPS, C_SPSB.ToLower, C_CS
                If CustomCode.defaultLanguage <> CustomCode.Languages.CSharp Then set_current_simple_language(CustomCode.Languages.CSharp)
            Case Else
                If CustomCode.defaultLanguage <> CustomCode.Languages.VB Then set_current_simple_language(CustomCode.Languages.VB)
        End Select

        Dim s As String = ""
        Try
            s = fs.ReadToEnd
        Catch ex As Exception
            Return rr.xrMacro("UnableToOpenFile", file)
        Finally
            ' The reader is closed on both the success and the failure path of the read.
            fs.Close()
        End Try

        ' From here on, the file counts as loaded even if header parsing or compiling fails later.
        mScriptFile.SourceFile = file

        If (parts.Extension.ToLower = C_PSS.ToLower) Then
            ' Lines are split on LF only, so a CR left on each line is removed by the Trim calls
            ' below.
            Dim slines As String() = s.Split(vbLf)
            If slines.Length < 3 Then Return InvalidPSFile(file)
            Dim slp As Integer = 0
            If slines(slp).Trim <> "RemBINARY" Then Return InvalidPSFile(file)
            slp += 1
            If slines(slp).Trim <> "SCRIPTSOURCE" Then Return InvalidPSFile(file)
            slp += 1
            If slines(slp).Trim = "COMPILEDDEPENDENCIES" Then
                slp += 1
                ' At this point slp is 3, so at least 6 lines are needed: dependencies at index 3,
                ' ENDDEPENDENCIES at 4 and SCRIPT at 5.
                If slines.Length < slp + 3 Then Return InvalidPSFile(file)
                Dim dependencies As String() = slines(slp).Split(Nothing)

                slp += 1
                If slines(slp).Trim <> "ENDDEPENDENCIES" Then Return InvalidPSFile(file)
                slp += 1
            End If
            If slines(slp).Trim() <> "SCRIPT" Then Return InvalidPSFile(file)
            ' Only the section between PROGRAM and ENDPROGRAM becomes the editable body. The
            ' header lines above are dropped.
            Dim t As String = SplitToHereToEnd(s, "PROGRAM", "ENDPROGRAM")
            Dim t2 As Tuple(Of String, String, String) = ApplyTemplate(TemplateForIUserValueVB(True), t)
            ' The body t is kept as the middle item, and the VB template supplies the header and
            ' footer. OpenedDocumentAssignScriptSource replaces these again for the current
            ' language.
            ScriptSource = Tuple.Create(Of String, String, String)(t2.Item1, t, t2.Item3)
        Else
            ' Other files become the whole body with an empty header and footer.
            ' OpenedDocumentAssignScriptSource fills those in next.
            ScriptSource = Tuple.Create(Of String, String, String)("", s, "")
        End If
        PluginFilename = file
        OpenedDocumentAssignScriptSource()
        Dim errorstring As String = ""
        If CompiledLanguage() Then
            ' For compiled languages, a failure here replaces the detailed error with a generic
            ' message that names only the file.
            errorstring = UnableToLoadCodeDLL()
            If errorstring <> "" Then
                errorstring = rr.xrMacro("UnableToLoadCodeDLL", Path.GetFileName(PluginFilename))
                Return errorstring
            End If
        End If
        ' The whole header+body+footer text is compiled. A Nothing result means failure, and the
        ' error text comes back in errorstring.
        Dim result = DoCompileGeneric(ConcatenatedScriptSource(), _scriptFunctionName, errorstring)
        If result Is Nothing Then
            ' Error
            Return errorstring
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Rebuilds the header and footer around the existing body using the template for the current
    ''' language. The body text itself is left unchanged.
    ''' </summary>
    Private Sub OpenedDocumentAssignScriptSource()
        Dim oldmod As Boolean = Syntax1.Document.Modified
        Dim t2 As Tuple(Of String, String, String) = ApplyTemplate(If(CustomCode.defaultLanguage = CustomCode.Languages.CSharp, TemplateForIUserValueCS(), TemplateForIUserValueVB(True)), ScriptSource.Item2)
        ScriptSource = Tuple.Create(Of String, String, String)(t2.Item1, ScriptSource.Item2, t2.Item3)
        ' Restores the Modified flag saved above, so that replacing the template parts is not seen
        ' as a user edit.
        Syntax1.Document.Modified = oldmod
    End Sub

    ''' <summary>
    ''' Every header check in the PSS parsing returns through this method, so they all give the same
    ''' message for the file.
    ''' </summary>
    Private Function InvalidPSFile(file As String) As String
        Return rr.xrMacro("", file)
    End Function

    ''' <summary>
    ''' Asks to save a modified document.
    ''' </summary>
    ''' <returns>True if the pending operation should be cancelled.</returns>
    Private Function OKToOverWrite() As Boolean
        Trace.Assert(mFileOpen, "")
        ' An unsaved new document is never prompted for.
        If _scriptFunctionName = NEWFILEUNSAVEDDOCUMENT Then Return False
        If Syntax1.Document.Modified Then
            ' The loop asks again whenever the save dialog returns something other than OK or
            ' Cancel.
            Do
                Dim s As String
                If PluginFilename <> "" AndAlso PluginFilename <> NEWFILEUNSAVEDDOCUMENT Then
                    s = rr.xrMacro("FileModifiedSaveChanges", Path.GetFileName(PluginFilename))
                Else
                    s = rr.xr("OKToOverwriteDocumentSave")
                End If
                Select Case MsgBox(s, vbSystemModal Or vbQuestion Or If(mCancel, vbYesNo, vbYesNoCancel), "SourceCodeEditor")
                Case MsgBoxResult.Cancel
                    Return True
                Case MsgBoxResult.Yes
                    Select Case AskUserToSaveExtensionToDisk()
                        Case DialogResult.OK
                            Return False
                        Case DialogResult.Cancel
                            Return True
                    End Select
                Case MsgBoxResult.No
                    Return False
                End Select
            Loop
        End If
        Return False
    End Function

#End Region


    ''' <summary>
    ''' Setting mCancel before Close removes the Cancel choice from any save prompt raised while
    ''' closing.
    ''' </summary>
    Public Sub ForceClose()
        mCancel = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Appends text in s to output window.
    ''' </summary>
    ''' <param name="s"></param>
    Public Sub AppendToOutput(s As String)
        ' Placing a zero-length selection at the end and replacing it appends s without
        ' reassigning the whole Text.
        TextBoxDebugOutput.SelectionStart = TextBoxDebugOutput.Text.Length
        TextBoxDebugOutput.SelectionLength = 0
        TextBoxDebugOutput.SelectedText = s
    End Sub

    Private Sub Syntax1_PasteDragDrop(sender As Object, e As PasteDragDropEventArgs) Handles Syntax1.PasteDragDrop
        Trace.Assert(mFileOpen, "")
        Try
            If e.DataObject.GetDataPresent(DataFormats.FileDrop) Then
                Dim filePaths As Object = e.DataObject.GetData(DataFormats.FileDrop)
                If TypeOf filePaths Is Array Then
                    Dim filePathList As String() = CType(filePaths, String())
                    If filePathList.Length > 0 Then
                        ' Only the first path is used when several files are dropped or pasted.
                        Dim filePath As String = filePathList(0).ToString()
                        Select Case e.Source
                            ' A drag-drop never opens the file. For an existing file with the
                            ' C_SPPS or C_PSP extension, the inserted text is replaced with a
                            ' fixed marker string instead.
                            Case PasteDragDropSource.DragDrop
                                ' Handle drag-drop paste
                                Dim fn As New CPathDivide(filePath)
                                If (fn.Extension.ToLower = C_SPPS OrElse fn.Extension.ToLower = C_PSP) AndAlso IO.File.Exists(filePath) Then
                                    e.Text = "DonotDragDropWindows"
                                End If
                                Exit Sub
                            ' Only the clipboard source goes on to the save prompt and the file
                            ' opening below.
                            Case PasteDragDropSource.Clipboard
                            Case Else
                                Exit Sub
                        End Select

                        ' True means the user cancelled the save prompt, so the current document
                        ' stays open.
                        If OKToOverWrite() Then Return
                        Dim s As String = InternalOpenFile(filePath)
                        If s <> "" Then MsgBox(s, vbSystemModal Or vbExclamation, "SourceCodeEditor")
                        ' Only a file whose text was loaded becomes the editor's file, also when it fails to compile.
                        If PluginFilename <> filePath Then Return
                        mScriptFile.SourceFile = filePath
                        PluginFilename = filePath
                        set_filename_estimand_Or_errorMessage_ToGui()

                    End If
                End If
            End If
        Catch ex As Exception
            GEHandler(ex)
        End Try
    End Sub

    Private Sub Syntax1_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' In an unsaved new document, Escape hides the form instead of closing it, and the key is
        ' consumed.
        If _scriptFunctionName = NEWFILEUNSAVEDDOCUMENT Then
            If e.KeyCode = Keys.Escape Then
                Hide()
                e.SuppressKeyPress = True
                e.Handled = True
                Return
            End If
        End If
        ' F5 with no modifiers runs, Alt+Enter stops, and Alt+S saves. Any other key goes to the
        ' help helper.
        If e.KeyCode = Keys.F5 AndAlso Not e.Control AndAlso Not e.Shift AndAlso Not e.Alt Then
            RunAll()
            e.SuppressKeyPress = True
            e.Handled = True
        ElseIf e.KeyCode = Keys.Enter AndAlso Not e.Control AndAlso Not e.Shift AndAlso e.Alt Then
            StopPlayBtn()
            e.SuppressKeyPress = True
            e.Handled = True
        ElseIf e.KeyCode = Keys.S AndAlso e.Alt AndAlso Not e.Shift AndAlso Not e.Control Then
            AskUserToSaveExtensionToDisk()
            e.SuppressKeyPress = True
            e.Handled = True
        Else
            HelpHelper.KeyUpHelpGEHandler(Me, _helpTopic, e)
        End If
    End Sub

#Region "Error Indicators in Text and Line Numbers and Function Name and Scope in Top Right"

    Private Sub SyntaxEditor1_ScopeChanged()
    End Sub

    ''' <summary>
    ''' Marks range with indicator on the named layer. The layer is created with the given z-order
    ''' the first time it is needed. Nothing is marked when no file is open. An empty range shows a
    ''' message instead.
    ''' </summary>
    Private Sub SpanArea(layerName As String, layerZOrder As Integer, indicator As SpanIndicator, range As TextRange)
        If mFileOpen Then
            If range.AbsoluteLength = 0 Then
                Dim s As DialogResult = MessageBox.Show(rr.xr("SyntaxEditorEmptyRange"))
                Return
            End If

            Dim layer As SpanIndicatorLayer = Syntax1.Document.SpanIndicatorLayers(layerName)

            If layer Is Nothing Then

                ' Create the layer with the ZOrder
                layer = New SpanIndicatorLayer(layerName, layerZOrder)

                ' Add the layer to the document's SpanIndicatorLayers collection
                Syntax1.Document.SpanIndicatorLayers.Add(layer)
            End If
            ' Ranges that overlap an indicator already on this layer are skipped, so the first
            ' marker on a span is the one kept.
            If Not layer.OverlapsWith(range) Then
                layer.Add(indicator, range)
            End If

        End If
    End Sub

#End Region

#Region "Script Templates"

    ''' <summary>
    ''' Only the body builder receives text, including the C# language references. The header and
    ''' footer builders are returned exactly as they were created.
    ''' </summary>
    Private Function TemplateForFunctionCS() As Tuple(Of String, String, String)
        Trace.Assert(mFileOpen, "")

        Dim sbHeader As New StringBuilder()
        Dim sb As New StringBuilder()
        Dim sbFooter As New StringBuilder()
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("" & LanguageReferences(CustomCode.Languages.CSharp) & "")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("" & LanguageReferences(CustomCode.Languages.CSharp) & "")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        Return Tuple.Create(Of String, String, String)(sbHeader.ToString(), sb.ToString(), sbFooter.ToString())
    End Function

    ''' <summary>
    ''' Built the same way as the C# function template, but with the VB language references inserted
    ''' twice into the body.
    ''' </summary>
    Private Function TemplateForFunctionVB() As Tuple(Of String, String, String)
        Trace.Assert(mFileOpen, "")

        Dim sbHeader As New StringBuilder()
        Dim sb As New StringBuilder()
        Dim sbFooter As New StringBuilder()
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("" & LanguageReferences(CustomCode.Languages.VB) & "")
        sb.Append("")
        sb.Append("")
        sb.Append("" & LanguageReferences(CustomCode.Languages.VB) & "")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        Return Tuple.Create(Of String, String, String)(sbHeader.ToString(), sb.ToString(), sbFooter.ToString())
    End Function

    ''' <summary>
    ''' Same structure as the function templates, with the C# language references inserted once into
    ''' the body.
    ''' </summary>
    Public Function TemplateForProgramCS() As Tuple(Of String, String, String)
        Trace.Assert(mFileOpen, "")

        Dim sbHeader As New StringBuilder()
        Dim sb As New StringBuilder()
        Dim sbFooter As New StringBuilder()
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("")
        sb.Append("" & LanguageReferences(CustomCode.Languages.CSharp) & "")
        sb.Append("")
        sb.Append("")
        Return Tuple.Create(Of String, String, String)(sbHeader.ToString(), sb.ToString(), sbFooter.ToString())
    End Function

#End Region
End Class
End Namespace
