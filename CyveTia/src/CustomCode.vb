Imports System.CodeDom.Compiler
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports Microsoft.CodeAnalysis
Imports ClassLibrary1

Namespace CyveTia
''' <summary>
''' Compiles VB and C# script text in memory (Roslyn) against the program's assemblies, and hands
''' out instances of the types in the last compiled script.
''' </summary>
Public Class CustomCode

    Public Enum Languages
        Unknown
        VB
        CSharp
        Python
        R
    End Enum

    Public Shared defaultLanguage As Languages = Languages.VB
    ''' <summary>File names, in the program folder, of the assemblies scripts are compiled against.</summary>
    Public Shared ZenraraAssemblies As String()

    Private Shared lastCompilerResults As CompilerResults
    Private Shared codeEditingAllowed As Boolean = True

    Public Shared Sub Initialize()
        lastCompilerResults = Nothing
    End Sub

    Public Shared Sub SetDefaultLanguage(sourceFileName As String)
        Dim language = LanguageFromSourceFileName(sourceFileName)
        If language <> Languages.Unknown Then defaultLanguage = language
    End Sub

    Public Shared Function LanguageFromSourceFileName(fileName As String) As Languages
        Select Case Path.GetExtension(fileName).ToLower
            Case ".vb"
                Return Languages.VB
            Case ".cs"
                Return Languages.CSharp
            Case ".py"
                Return Languages.Python
            Case ".r"
                Return Languages.R
        End Select
        Return Languages.Unknown
    End Function

    ''' <summary>Reads a source file: a byte-order mark decides the encoding, else the ANSI code page.</summary>
    Public Shared Function StringFromFile(fileName As String) As String
        Using reader As New StreamReader(fileName, Encoding.Default, True)
            Return reader.ReadToEnd()
        End Using
    End Function

    Public Shared Function PrependExecutingAssemblyPath(fileName As String) As String
        Return Path.Combine(Path.GetDirectoryName(GetType(CustomCode).Assembly.Location), fileName)
    End Function

    Public Shared Function IsCodeEditingAllowed(showMessage As Boolean) As Boolean
        If Not codeEditingAllowed AndAlso showMessage Then
            MsgBox(Rr.NoTranslate("Programs and plugins cannot be compiled on this computer."), MsgBoxStyle.SystemModal)
        End If
        Return codeEditingAllowed
    End Function

    Public Shared Sub DisallowCodeEditing()
        codeEditingAllowed = False
    End Sub

    Public Shared Sub MsgBoxIfDebugging(message As String)
        If ForTesting.Debugging Then MsgBox(message, MsgBoxStyle.SystemModal)
    End Sub

    ''' <summary>True when a small VB program compiles and loads.</summary>
    Public Shared Function TestCanDoPlugins() As Boolean
        Try
            Dim results = CompileScriptWithReferences("Module TestCanDoPlugins" & vbCrLf & "End Module" & vbCrLf, Languages.VB)
            Return results.Errors.Count = 0 AndAlso results.CompiledAssembly IsNot Nothing
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Compiles the script and keeps the result for GetPluginInstance.</summary>
    Public Shared Function TheCompilerResults(script As String, language As Languages) As CompilerResults
        lastCompilerResults = CompileScriptWithReferences(script, language)
        Return lastCompilerResults
    End Function

    ''' <summary>
    ''' A new instance of the first class of the last compiled script that implements the named
    ''' interface, or Nothing. Only the name after the last dot is compared, so
    ''' "Zenrara.ClassLibrary1.IPlugin" finds the program's Zenrara.IPlugin.
    ''' </summary>
    Public Shared Function GetPluginInstance(interfaceTypeName As String) As Object
        If lastCompilerResults Is Nothing OrElse lastCompilerResults.CompiledAssembly Is Nothing Then Return Nothing
        Dim simpleName = interfaceTypeName.Substring(interfaceTypeName.LastIndexOf("."c) + 1)
        For Each t In lastCompilerResults.CompiledAssembly.GetTypes()
            If t.IsClass AndAlso Not t.IsAbstract AndAlso t.GetInterface(simpleName, True) IsNot Nothing Then
                Return Activator.CreateInstance(t)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Compiles VB or C# source into an assembly in memory, with DEBUG and TRACE defined so that a
    ''' script's Debug and Trace lines reach the editor's output. Compiler errors go to Errors with
    ''' their 1-based line; warnings are left out, so Errors.Count = 0 means the script compiled.
    ''' </summary>
    Public Shared Function CompileScriptWithReferences(script As String, language As Languages) As CompilerResults
        Dim results As New CompilerResults(New TempFileCollection())
        Dim compilation As Compilation
        Dim assemblyName = "Script" & Guid.NewGuid().ToString("N")
        If language = Languages.CSharp Then
            compilation = CSharp.CSharpCompilation.Create(assemblyName,
                {CSharp.CSharpSyntaxTree.ParseText(script, New CSharp.CSharpParseOptions(preprocessorSymbols:={"DEBUG", "TRACE"}))}, References(),
                New CSharp.CSharpCompilationOptions(OutputKind.DynamicallyLinkedLibrary))
        Else
            compilation = VisualBasic.VisualBasicCompilation.Create(assemblyName,
                {VisualBasic.VisualBasicSyntaxTree.ParseText(script, New VisualBasic.VisualBasicParseOptions(preprocessorSymbols:=
                    {New KeyValuePair(Of String, Object)("DEBUG", True), New KeyValuePair(Of String, Object)("TRACE", True)}))}, References(),
                New VisualBasic.VisualBasicCompilationOptions(OutputKind.DynamicallyLinkedLibrary))
        End If
        Using image As New MemoryStream()
            Dim emitted = compilation.Emit(image)
            For Each d In emitted.Diagnostics
                If d.Severity <> DiagnosticSeverity.Error Then Continue For
                Dim position = d.Location.GetLineSpan().StartLinePosition
                results.Errors.Add(New CompilerError("", position.Line + 1, position.Character + 1, d.Id, d.GetMessage()))
            Next
            If emitted.Success Then results.CompiledAssembly = Assembly.Load(image.ToArray())
        End Using
        Return results
    End Function

    Private Shared Function References() As List(Of MetadataReference)
        Dim files As New List(Of String)
        Dim frameworkFolder = Path.GetDirectoryName(GetType(Object).Assembly.Location)
        files.Add(GetType(Object).Assembly.Location)
        For Each name In {"System.dll", "System.Core.dll", "System.Data.dll", "System.Xml.dll", "System.Xml.Linq.dll",
                          "System.Drawing.dll", "System.Windows.Forms.dll", "Microsoft.VisualBasic.dll",
                          "System.ComponentModel.Composition.dll"}
            files.Add(Path.Combine(frameworkFolder, name))
        Next
        If ZenraraAssemblies IsNot Nothing Then
            For Each name In ZenraraAssemblies
                files.Add(PrependExecutingAssemblyPath(name))
            Next
        End If
        Dim program = Assembly.GetEntryAssembly()
        If program IsNot Nothing Then files.Add(program.Location)
        Dim refs As New List(Of MetadataReference)
        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each f In files
            If File.Exists(f) AndAlso seen.Add(Path.GetFileName(f)) Then refs.Add(MetadataReference.CreateFromFile(f))
        Next
        Return refs
    End Function

End Class

''' <summary>Set for debugging sessions: extra message boxes.</summary>
Public Class ForTesting
    Public Shared Debugging As Boolean = False
End Class
End Namespace
