' Lets the user pick names and insert them into the script editor Syntax1, and keeps the function
' name in the editor's header and footer text up to date. Names chosen from the two combo boxes go
' in at the caret with space padding. Typing "(" or "," reads up to six tokens back from the caret
' and fills the IntelliPrompt member list from _nameLists, adding the user-defined prefix where
' needed. ReplaceIntroDF rewrites the text between marker strings in the header and footer, using
' ReplaceBetweenDelimiters. The Count of mVariableNamesLatent decides which variable combo entries
' get a trailing parenthesised part removed.
Imports System.CodeDom.Compiler
Imports ClassLibrary1

Namespace CyveTia
Partial Public Class FrmScript
    Inherits Form


#Region "Variables"

    ' Variable names
    Private mVariableNamesLatent As List(Of String)

#End Region


#Region "Handles"

    ''' <summary>
    ''' The dialog starts in the folder of the stored estimand path, or of the editor file path if
    ''' that is empty. On OK the chosen file is stored and the GUI is refreshed. Any other failure
    ''' goes to GEHandler.
    ''' </summary>
    Private Sub ToolStripMenuItem_SelectEstimand_Click(cSender As Object, e As EventArgs) _
        Handles ToolStripMenuItem_SelectEstimand.Click
        Try
            Dim dlg As New OpenFileDialog With {
                .Filter = FileTypeFilter(ChooseEstimandScripttype)
                }

            Dim tFileName As String = GetUserFunctionEditorUseThisFilePath()

            If tFileName = "" Then
                tFileName = GetUserFunctionEditorFilePath()
            End If

            If tFileName <> "" Then
                Try
                    ' GetDirectoryName throws on a malformed path. That error is dropped so the
                    ' dialog still opens, in its default folder.
                    dlg.InitialDirectory = IO.Path.GetDirectoryName(tFileName)
                Catch ex As Exception

                End Try
            End If
            If dlg.ShowDialog() = DialogResult.OK Then
                SetUserFunctionEditorUseThisFilePath(dlg.FileName)

                set_filename_estimand_Or_errorMessage_ToGui()
            End If

        Catch ex As Exception
            GEHandler(ex)
        End Try
    End Sub

    Private Sub StatusStrip1_Click(cSender As Object, e As EventArgs) Handles StatusStrip1.Click
        ' Opens the context menu at the mouse position rather than at a fixed anchor.
        ContextMenuStrip1.Show(Cursor.Position)
    End Sub

    Private Sub ComboNames_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboVariableNames.SelectedIndexChanged

        ' Entry 0 inserts nothing.
        If ComboVariableNames.SelectedIndex = 0 Then

            Return
        End If

        Dim tNewName As String = ComboVariableNames.SelectedItem.ToString

        ' Entries up to index mVariableNamesLatent.Count are inserted whole. Later entries lose
        ' the text from their last "(" onward and are trimmed. For example, with Count 2, the
        ' entry "age (3)" at index 3 becomes "age". A "(" at position 0 is left alone because the
        ' offset must be above 0.
        If ComboVariableNames.SelectedIndex > mVariableNamesLatent.Count Then

            Dim tOffSet As Integer = tNewName.LastIndexOf("("c)

            If tOffSet > 0 Then
                tNewName = tNewName.Substring(0, tOffSet)
                tNewName = tNewName.Trim()
            End If
        End If

        insertCodeAtCaret(tNewName)

    End Sub

    Private Sub ComboParameterNames_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboParameterNames.SelectedIndexChanged

        If ComboParameterNames.SelectedIndex = 0 Then

            Return
        End If

        Dim tNewName As String = ComboParameterNames.SelectedItem.ToString
        insertCodeAtCaret(tNewName)

    End Sub

    ''' <summary>
    ''' Replaces the selection with newitem. A ScriptEditorSpace is added on each side unless the
    ''' character next to the selection is already that space. The start and end of the document
    ''' count as spaces, so no padding is added there. For example, with "f(|)" the text "f( x )"
    ''' results.
    ''' </summary>
    Private Sub insertCodeAtCaret(ByVal newitem As String)

        Dim tOffsetFirst As Integer = Syntax1.SelectedView.Selection.FirstOffset
        Dim tOffsetLast As Integer = Syntax1.SelectedView.Selection.LastOffset

        Dim tText As String = ScriptEditorSpace
        If tOffsetFirst > 0 Then
            tText = Syntax1.Document.GetSubstring(tOffsetFirst - 1, 1)
        End If

        If tText <> ScriptEditorSpace Then
            newitem = ScriptEditorSpace & newitem
        End If

        tText = ScriptEditorSpace
        If tOffsetLast < Syntax1.Document.Length Then
            tText = Syntax1.Document.GetSubstring(tOffsetLast, 1)
        End If
        If tText <> ScriptEditorSpace Then
            newitem = newitem & ScriptEditorSpace
        End If

        Syntax1.SelectedView.SelectedText = newitem

    End Sub

    Private Sub ComboParameterNames_DropDownClosed(sender As Object, e As EventArgs) Handles ComboParameterNames.DropDownClosed
        ' Gives focus back to the editor so the user can keep typing after choosing from the list;
        ' the Boolean result is not used.
        Dim tResult As Boolean = Syntax1.Focus()
    End Sub

    Private Sub ComboVariableNames_DropDownClosed(sender As Object, e As EventArgs) Handles ComboVariableNames.DropDownClosed
        Dim tResult As Boolean = Syntax1.Focus()
    End Sub

    Private Sub Syntax1_KeyTyped(sender As Object, e As ActiproSoftware.SyntaxEditor.KeyTypedEventArgs) Handles Syntax1.KeyTyped

        ' Lists appear only when editor commands are enabled and the typed key is "(" or ",".
        If Not ShowEditorCommands() Then
            Return
        End If

        If Not e.KeyChar = "("c AndAlso Not e.KeyChar = ","c Then
            Return
        End If

        ' Get the current location in the script
        Dim tStartOffset As Integer = Syntax1.SelectedView.Selection.EndOffset
        ' The stream is positioned at the end of the selection, and tokens are read backwards from
        ' there. tNext1 is the nearest token and tNext4 the fourth.
        Dim tReader As ActiproSoftware.SyntaxEditor.TextStream = Syntax1.Document.GetTextStream(tStartOffset)

        ' tokens x for nth back
        Dim tToken1 As ActiproSoftware.SyntaxEditor.IToken = Nothing
        Dim tToken2 As ActiproSoftware.SyntaxEditor.IToken = Nothing
        Dim tToken3 As ActiproSoftware.SyntaxEditor.IToken = Nothing
        Dim tToken4 As ActiproSoftware.SyntaxEditor.IToken = Nothing

        Dim tNext1 As String = ""
        Dim tNext2 As String = ""
        Dim tNext3 As String = ""
        Dim tNext4 As String = ""

        ShiftPointerOneBackWords(tToken1, tNext1, tReader)
        ShiftPointerOneBackWords(tToken2, tNext2, tReader)
        ShiftPointerOneBackWords(tToken3, tNext3, tReader)
        ShiftPointerOneBackWords(tToken4, tNext4, tReader)

        ' If the nearest token is the separator and tokens 3 and 4 are the prefix separator and
        ' UserDefinedPrefix, two more tokens are read. Slots 3 and 4 then hold the fifth and sixth
        ' tokens back, so a prefixed name does not hide the token used for the "," lookup.
        If tNext1 = ScriptEditorSeparator AndAlso tNext3 = ScriptEditorPrefixSeparator AndAlso tNext4 = UserDefinedPrefix Then
            ShiftPointerOneBackWords(tToken3, tNext3, tReader)
            ShiftPointerOneBackWords(tToken4, tNext4, tReader)
        End If

        Dim PicklistNames = Syntax1.IntelliPrompt.MemberList

        PicklistNames.ImageList = ActiproSoftware.SyntaxEditor.SyntaxEditor.ReflectionImageList

        ' Every list item gets this same image from the reflection image list.
        Dim ImageIndex As Integer = 51

        Select Case e.KeyChar

            Case "("c
                ' After "(" the list depends on the token two back. Keywords the code does not
                ' recognise return without showing a list.
                Select Case tNext2
                    Case ScriptEditorLatents
                        addPicklistItems(ImageIndex, _nameLists.variableNamesLatent)

                    Case ScriptEditorReserved1
                        addPicklistItems(ImageIndex, _nameLists.variableNamesNotUnique)

                    Case ScriptEditorReserved2
                        addPicklistItems(ImageIndex, _nameLists.variableNamesNotUnique)

                    Case ScriptEditorReserved3
                        addPicklistItems(ImageIndex, _nameLists.variableNamesNotUnique)

                    Case ScriptEditorReserved4
                        addPicklistItems(ImageIndex, _nameLists.variableNamesObserved)

                    Case ScriptEditorEndogenous
                        addPicklistItems(ImageIndex, _nameLists.variableNamesObserved)

                    Case ScriptEditorExogenous
                        addPicklistItems(ImageIndex, _nameLists.variableNamesObserved)

                    Case ScriptEditorPath, ScriptEditorEquation
                        addPicklistItems(ImageIndex, _nameLists.VariableNamesEndogenous)

                    Case ScriptEditorFunction1, ScriptEditorFunction2, ScriptEditorFunction3, ScriptEditorData, ScriptEditorEstimate, ScriptEditorSelect
                        addPicklistItems(ImageIndex, _nameLists.VariableNamesEndogenous)

                    Case Else
                        Return

                End Select


            Case ","c
                ' After "," the list depends on the token four back. Cases that pass Nothing clear
                ' the list, so nothing is shown.
                Select Case tNext4
                    Case ScriptEditorLatents
                        addPicklistItems(ImageIndex, _nameLists.variableNamesObserved)

                    Case ScriptEditorReserved1
                        addPicklistItems(ImageIndex, _nameLists.variableNamesNotUnique)

                    Case ScriptEditorReserved2
                        addPicklistItems(ImageIndex, _nameLists.variableNamesNotUnique)

                    Case ScriptEditorReserved3
                        addPicklistItems(ImageIndex, Nothing)

                    Case ScriptEditorReserved4
                        addPicklistItems(ImageIndex, _nameLists.variableNamesObserved)

                    Case ScriptEditorEndogenous
                        addPicklistItems(ImageIndex, _nameLists.variableNamesObserved)

                    Case ScriptEditorExogenous
                        addPicklistItems(ImageIndex, Nothing)

                    Case ScriptEditorPath, ScriptEditorEquation
                        addPicklistItems(ImageIndex, Nothing)

                    Case ScriptEditorFunction1, ScriptEditorFunction2, ScriptEditorFunction3, ScriptEditorData, ScriptEditorEstimate, ScriptEditorSelect
                        addPicklistItems(ImageIndex, _nameLists.variableNamesNotUnique)

                    Case Else
                        Return

                End Select

            Case Else
                Return

        End Select

        ' Show if list items
        If PicklistNames.Count > 0 Then
            ' Show is called only when there are items, so an empty or Nothing list never opens an
            ' empty popup.
            PicklistNames.Show()
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Names flagged by VariableNameNeedsDistinctUserDefinedPrefix come back as UserDefinedPrefix,
    ''' then ScriptEditorPrefixSeparator, then the name. All other names come back unchanged. Every
    ''' member list entry passes through this.
    ''' </summary>
    Public Function PrependVariableNamePrefixIfNecessary(variableName As String) As String

        ' Constructs a variable name with a prefix
        If VariableNameNeedsDistinctUserDefinedPrefix(variableName) Then
            Return UserDefinedPrefix & ScriptEditorPrefixSeparator & variableName
        Else
            Return variableName
        End If

    End Function


    ''' <summary>
    ''' The member list is cleared first so entries from an earlier keystroke do not build up. A
    ''' Nothing list leaves it empty. Items keep the order of the source list.
    ''' </summary>
    Private Sub addPicklistItems(ImageIndex As Integer, list As List(Of String))

        Dim PicklistNames = Syntax1.IntelliPrompt.MemberList

        PicklistNames.Clear()

        If list IsNot Nothing Then

            For element = 0 To list.Count - 1
                PicklistNames.Add(New ActiproSoftware.SyntaxEditor.IntelliPromptMemberListItem(PrependVariableNamePrefixIfNecessary(list(element)), ImageIndex))
            Next
        End If


    End Sub

    ''' <summary>
    ''' Reads one token backwards, and one more if the first is whitespace, so at most one
    ''' whitespace token is skipped. tNext gets the stream's current token text. At the start of the
    ''' document it gets "", which matches no keyword.
    ''' </summary>
    Private Sub ShiftPointerOneBackWords(ByRef token As ActiproSoftware.SyntaxEditor.IToken, ByRef tNext As String, textstream As ActiproSoftware.SyntaxEditor.TextStream)
        token = textstream.ReadTokenReverse()
        If token Is Nothing Then
            tNext = ""
            Return
        End If

        If token.IsWhitespace Then
            token = textstream.ReadTokenReverse()
        End If

        tNext = textstream.TokenText
    End Sub


    Private Function GetPrefix() As String
        Return ScriptEditorPrefix
    End Function

    ''' <summary>
    ''' Runs only when the document has header text and ChooseEstimandStandardFunctionName is a
    ''' valid identifier. Each marker string is built from GetPrefix().
    ''' </summary>
    Private Sub ReplaceIntroDF()

        ' Check if we have a header
        Dim tHeaderText As String = Syntax1.Document.HeaderText
        If tHeaderText Is Nothing Then
            Return
        End If

        'Only do this FOR DFs
        If Not IsValidIdentifier(ChooseEstimandStandardFunctionName) Then
            Return
        End If

        Dim tHeaderCommentStart As String = GetPrefix() & ScriptEditorDfTitleStartCall
        Dim tHeaderCommentStop As String = ScriptEditorOpenCurly & GetPrefix() & ScriptEditorDfTitleStopCall
        Dim tIndexTitleStart As Integer = tHeaderText.IndexOf(tHeaderCommentStart)
        Dim tIndexTitleStop As Integer = tHeaderText.IndexOf(tHeaderCommentStop)

        If tIndexTitleStart <> -1 AndAlso tIndexTitleStop <> -1 AndAlso tIndexTitleStop > tIndexTitleStart Then
            ' Keeps the header up to the end of the start marker plus two more characters, then
            ' inserts the quoted name, then the rest from the stop marker on. For example, if the
            ' start marker ends at index 20, characters 0 to 21 are kept. IndexOf uses the first
            ' match of each marker, and the stop marker must come after the start.
            Syntax1.Document.HeaderText =
                tHeaderText.Substring(0, tIndexTitleStart + tHeaderCommentStart.Length + 2) _
                    & AddSingleQuotes(ChooseEstimandStandardFunctionName) _
                    & tHeaderText.Substring(tIndexTitleStop)
        End If

        Dim tTitleStatement As String = ScriptEditorDfTitleStatementStart & ChooseEstimandStandardFunctionName & ScriptEditorOpenCurly
        ' In the footer, the text between the title read and write markers becomes the title
        ' statement. If either marker is missing, the footer is unchanged.
        Syntax1.Document.FooterText = ReplaceBetweenDelimiters(Syntax1.Document.FooterText,
                                                               GetPrefix() & ScriptEditorDfTitleRecordReadCall,
                                                               GetPrefix() & ScriptEditorDfTitleRecordWriteCall,
                                                               tTitleStatement)

        Dim tEstimateStatement As String = ScriptEditorDfEstimateStatementStart & ChooseEstimandStandardFunctionName & ScriptEditorDfEstimateStatementStop
        ' The same replacement puts the estimate statement between the call read and write
        ' markers.
        Syntax1.Document.FooterText = ReplaceBetweenDelimiters(Syntax1.Document.FooterText,
                                                               GetPrefix() & ScriptEditorDfCallReadCall,
                                                               GetPrefix() & ScriptEditorDfCallWriteCall,
                                                               tEstimateStatement)

    End Sub


    Public Shared Function IsValidIdentifier(s As String) As Boolean
        ' Uses the CodeDom character rules for identifiers that hold across languages; it does not
        ' check any language's keywords.
        Return CodeGenerator.IsValidLanguageIndependentIdentifier(s)
    End Function

    ''' <summary>
    ''' Both delimiters are kept and only the text between them is replaced. For example, "A[x]B"
    ''' with "[" and "]" and replacement "y" gives index1 1 and index2 3; since 3 &gt;= 2, the
    ''' result is "A[y]B". If either delimiter is missing, or the stop delimiter's first match is
    ''' before the end of the start delimiter, the text comes back unchanged.
    ''' </summary>
    Private Function ReplaceBetweenDelimiters(text As String, delimiterstart As String, delimiterstop As String, replacement As String) As String

        Dim index1 As Integer = text.IndexOf(delimiterstart)
        Dim index2 As Integer = text.IndexOf(delimiterstop)

        If index1 <> -1 AndAlso index2 <> -1 AndAlso index2 >= index1 + delimiterstart.Length Then
            Return text.Substring(0, index1 + delimiterstart.Length) & replacement & text.Substring(index2)
        End If

        Return text

    End Function

    ''' <summary>
    ''' Uses the same test as ReplaceBetweenDelimiters but returns the inner text. For example,
    ''' "A[x]B" gives length 3 - 1 - 1 = 1, so "x". If the delimiters are not found, it returns "",
    ''' the same as for an empty inner text.
    ''' </summary>
    Private Function ReturnStringBetweenDelimiters(text As String, delimiterstart As String, delimiterstop As String) As String

        Dim index1 As Integer = text.IndexOf(delimiterstart)
        Dim index2 As Integer = text.IndexOf(delimiterstop)

        If index1 <> -1 AndAlso index2 <> -1 AndAlso index2 >= index1 + delimiterstart.Length Then
            Return text.Substring(index1 + delimiterstart.Length, index2 - index1 - delimiterstart.Length)
        End If

        Return ""

    End Function

    Private Function AddSingleQuotes(argexp As String) As String
        ' Wraps the argument in the editor's open and close single-quote strings; ReplaceIntroDF
        ' uses it for the header name.
        Return ScriptEditorSingleQuotesOpen & argexp & ScriptEditorSingleQuotesClose
    End Function

    Private Sub Syntax1_KeyTyping(sender As Object, e As ActiproSoftware.SyntaxEditor.KeyTypingEventArgs) Handles Syntax1.KeyTyping

        Dim tStartOffset As Integer = Syntax1.SelectedView.Selection.EndOffset

        ' Arrow keys are explicitly left uncancelled so caret movement always reaches the editor;
        ' other keys are not touched here.
        If e.KeyData = Keys.Right OrElse e.KeyData = Keys.Left OrElse e.KeyData = Keys.Up OrElse e.KeyData = Keys.Down Then
            e.Cancel = False
        End If

    End Sub


End Class
End Namespace
