Imports System.IO
Imports System.Windows.Forms
Imports CyveTia
Imports Xunit

' The editor tests make windows and share the compiler's last result: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The editor window as the program editor (ProgramEditorCLI) opens it, under a virtual display.</summary>
Public Class FrmScriptTests

    ''' <summary>
    ''' SetDefaultLanguage reads the language from the file's extension before the form is built, so
    ''' a .cs file opens as C#. Storing the form in the shared ScriptTest.TheScriptEditor is why the
    ''' assembly runs one test at a time. PrepareToClose is called before Show.
    ''' </summary>
    Private Shared Function OpenEditor(fileName As String, Optional interfaceTypeName As String = FrmScript.InterfaceTypeName_GenericProgram) As FrmScript
        CustomCode.SetDefaultLanguage(fileName)
        Dim form = New FrmScript(CustomCode.defaultLanguage, interfaceTypeName, fileName, True, True, Nothing, "")
        ScriptTest.TheScriptEditor = New ScriptTest With {.TheForm = form}
        form.PrepareToClose()
        form.Show()
        Return form
    End Function

    ''' <summary>
    ''' Find searches nested controls too, because of the True argument. Indexing (0) throws when no
    ''' control has that name, so a renamed control fails the test at once.
    ''' </summary>
    Private Shared Function Child(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>
    ''' The "N" format gives 32 hex digits without hyphens, so every call gets a new file name. The
    ''' extension picks the editor's language in OpenEditor.
    ''' </summary>
    Private Shared Function TempFile(extension As String, text As String) As String
        Dim fileName = Path.Combine(Path.GetTempPath(), "cyvetia" & Guid.NewGuid().ToString("N") & extension)
        File.WriteAllText(fileName, text)
        Return fileName
    End Function

    <Fact>
    Public Sub ProgramCallingTheEngineRunsAndItsDebugOutputShows()
        ' y on x by least squares: slope 2.625 / 1.25; the regression is saturated (df 0).
        Dim data = TempFile(".csv", "x,y" & vbCrLf & "1,2" & vbCrLf & "2,4" & vbCrLf & "3,7" & vbCrLf & "4,8" & vbCrLf)
        ' The program is written out as a .vb file and run in the editor. It sets up the engine
        ' with an .amw file next to the data, fits y on x and writes the estimate and its degrees
        ' of freedom with Debug.WriteLine.
        Dim form = OpenEditor(TempFile(".vb", "Imports System.Diagnostics" & vbCrLf & "Imports SyleLia" & vbCrLf & "Module MainModule" & vbCrLf &
            "    Public Sub Main()" & vbCrLf & "        Dim sem As New ZenraraEngine" & vbCrLf &
            "        sem.Initialize(""" & Path.ChangeExtension(data, ".amw") & """)" & vbCrLf &
            "        sem.BeginGroup(""" & data & """)" & vbCrLf & "        sem.AStructure(""y = x + (1) e"")" & vbCrLf &
            "        sem.FitModel(1)" & vbCrLf &
            "        Debug.WriteLine(""b = "" & sem.GetEstimate(ZenraraEngine.TMatrixID.PathsMeansIntercepts, ""y"", ""x"").ToString(""F3"") & "", df = "" & sem.ce.DegreesOfFreedom())" & vbCrLf &
            "        sem.Dispose()" & vbCrLf & "    End Sub" & vbCrLf & "End Module" & vbCrLf))
        ' Debug.WriteLine output from the compiled program is caught in TextBoxDebugOutput, which
        ' the next assertion reads.
        form.DoCompileRun(True, FrmScript.WhichPartOfEditorTextToRun.EntireEditorcontents)
        ' Format "F3" prints the slope 2.625 / 1.25 = 2.1 as "2.100".
        Assert.Contains("b = 2.100, df = 0", Child(Of TextBox)(form, "TextBoxDebugOutput").Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub CompileErrorIsListedWithItsLine()
        ' No compile is called here: opening the file alone fills the error list.
        Dim form = OpenEditor(TempFile(".cs", "class C" & vbCrLf & "{" & vbCrLf & "    int x = y;" & vbCrLf & "}" & vbCrLf))
        Dim errors = Child(Of ListView)(form, "lvwErrors")
        Assert.Equal(1, errors.Items.Count)
        Assert.Equal("3", errors.Items(0).SubItems(1).Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub PssFileOpensItsProgramSection()
        ' The expected text uses vbLf line ends and the file gets vbCrLf, so the check below shows
        ' that the editor holds the program with LF line ends.
        Dim program = "Module MainModule" & vbLf & "End Module" & vbLf
        ' A complete .pss has this layout: RemBINARY, SCRIPTSOURCE, COMPILEDDEPENDENCIES, one line
        ' of dependency names, ENDDEPENDENCIES, SCRIPT, then the program between PROGRAM and
        ' ENDPROGRAM. Only that program lands in ScriptSource.Item2.
        Dim form = OpenEditor(TempFile(".pss", "RemBINARY" & vbCrLf & "SCRIPTSOURCE" & vbCrLf & "COMPILEDDEPENDENCIES" & vbCrLf &
            "a.dll b.dll" & vbCrLf & "ENDDEPENDENCIES" & vbCrLf & "SCRIPT" & vbCrLf & "PROGRAM" & vbCrLf & program.Replace(vbLf, vbCrLf) & "ENDPROGRAM" & vbCrLf))
        Assert.Equal(program, form.ScriptSource.Item2)
        form.Close()
        ' Without its markers the file is refused, and the editor holds the program template instead.
        form = OpenEditor(TempFile(".pss", "SCRIPTSOURCE" & vbCrLf & "SCRIPT" & vbCrLf & "PROGRAM" & vbCrLf & program & "ENDPROGRAM" & vbCrLf))
        ' The template is built with vbCrLf, so its line ends are changed to LF before it is
        ' compared with what the editor holds.
        Assert.Equal(form.TemplateForProgramVB().Item2.Replace(vbCrLf, vbLf), form.ScriptSource.Item2)
        form.Close()
        ' So is a file cut short after its markers.
        form = OpenEditor(TempFile(".pss", "RemBINARY" & vbCrLf & "SCRIPTSOURCE" & vbCrLf & "COMPILEDDEPENDENCIES" & vbCrLf))
        Assert.Equal(form.TemplateForProgramVB().Item2.Replace(vbCrLf, vbLf), form.ScriptSource.Item2)
        form.Close()
    End Sub

    <Fact>
    Public Sub CSharpSimpleEstimandIsWrappedInTheCSharpTemplate()
        ' Only the prefix (Item1) and suffix (Item3) are checked. The user's single line goes
        ' between them, and line ends are made the same on both sides.
        Dim form = OpenEditor(TempFile(".cs", "int x = 1;" & vbCrLf), FrmScript.Extension_SimpleEstimand)
        Assert.Equal(form.TemplateForIUserValueCS().Item1.Replace(vbCrLf, vbLf), form.ScriptSource.Item1.Replace(vbCrLf, vbLf))
        Assert.Equal(form.TemplateForIUserValueCS().Item3.Replace(vbCrLf, vbLf), form.ScriptSource.Item3.Replace(vbCrLf, vbLf))
        form.Close()
    End Sub

    <Fact>
    Public Sub ActionIsLoggedAsAScriptLine()
        Dim form = OpenEditor(TempFile(".vb", ""))
        ' The array's last element names the object; the first element does not show in the logged
        ' line. With the default VB the statement ends with no semicolon.
        form.LogAnAction({"Zenrara", "Formclass_frmAbout"}, "Open()", "", "")
        Assert.Equal("Formclass_frmAbout.Open()" & vbCrLf, Child(Of TextBox)(form, "TextBoxLogging").Text)
        ' An assignment with no name yet shows the placeholder of VB once.
        form.LogAnAction({"Zenrara", "Formclass_frmAbout"}, "Caption", " = ", "")
        ' EndsWith is used because the log still holds the line from the first action above.
        Assert.EndsWith("Formclass_frmAbout.Caption(sr.StringOfAssignedVariable)" & vbCrLf, Child(Of TextBox)(form, "TextBoxLogging").Text)
        form.Close()
        ' A language picked before anything is logged holds for the next action.
        form = OpenEditor(TempFile(".vb", ""))
        ' Picking index 0 in the language box changes the syntax of logged lines, as the semicolon
        ' in the next assertion shows.
        CType(Child(Of ToolStrip)(form, "ToolStrip1").Items("ToolStripComboBoxLanguage"), ToolStripComboBox).SelectedIndex = 0
        form.LogAnAction({"Zenrara", "Formclass_frmAbout"}, "Open()", "", "")
        Assert.Equal("Formclass_frmAbout.Open();" & vbCrLf, Child(Of TextBox)(form, "TextBoxLogging").Text)
        form.Close()
    End Sub

End Class
