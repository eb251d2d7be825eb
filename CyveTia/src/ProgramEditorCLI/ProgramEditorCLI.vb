Namespace CyveTia
''' <summary>
''' ProgramEditorCLI.exe "file": the program editor on that file, as Write a Program and the File
''' menu of the main program start it.
''' </summary>
Module ProgramEditorCLI
    Sub Main(args As String())
        Application.EnableVisualStyles()
        Dim fileName = If(args.Length > 0, args(0), "")
        CustomCode.SetDefaultLanguage(fileName)
        ScriptTest.TheScriptEditor = New ScriptTest With {.TheForm = New FrmScript(CustomCode.defaultLanguage,
            FrmScript.InterfaceTypeName_GenericProgram, fileName, True, True, Nothing, "")}
        ScriptTest.TheScriptEditor.TheForm.PrepareToClose()
        Application.Run(ScriptTest.TheScriptEditor.TheForm)
    End Sub
End Module
End Namespace
