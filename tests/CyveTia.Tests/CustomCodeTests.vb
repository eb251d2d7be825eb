Imports CyveTia
Imports Xunit

''' <summary>
''' Each test hands CustomCode a whole source text and checks the result it reports: the error
''' count, the compiled assembly, and the members reached in that assembly by reflection.
''' </summary>
Public Class CustomCodeTests

    <Fact>
    Public Sub VBProgramCompilesAndRuns()
        ' Main is a Function that returns a String, so the test can read its result back through
        ' Invoke.
        Dim source = "Imports System" & vbCrLf &
                     "Module MainModule" & vbCrLf &
                     "    Public Function Main() As String" & vbCrLf &
                     "        Return ""vb "" & (6 * 7).ToString()" & vbCrLf &
                     "    End Function" & vbCrLf &
                     "End Module" & vbCrLf
        Dim results = CustomCode.TheCompilerResults(source, CustomCode.Languages.VB)
        Assert.Equal(0, results.Errors.Count)
        ' GetType is asked with throwOnError False and ignoreCase True, so a missing type gives
        ' Nothing and the GetMethod call then fails the test.
        Dim main = results.CompiledAssembly.GetType("MainModule", False, True).GetMethod("Main")
        ' Module members are Shared, so Invoke needs no target and no arguments; "vb " & 42 gives
        ' "vb 42".
        Assert.Equal("vb 42", main.Invoke(Nothing, Nothing))
    End Sub

    <Fact>
    Public Sub CSharpPluginIsFoundByItsInterface()
        Dim source = "public interface IGreeter { string Greet(); }" & vbCrLf &
                     "public class Greeter : IGreeter { public string Greet() { return ""cs "" + (6 * 7); } }" & vbCrLf
        Dim results = CustomCode.TheCompilerResults(source, CustomCode.Languages.CSharp)
        Assert.Equal(0, results.Errors.Count)
        ' No assembly is passed here: the instance is found by interface name among what the
        ' compile above produced, and Greet is called by reflection because Greeter is unknown to
        ' the test at compile time.
        Dim instance = CustomCode.GetPluginInstance("Zenrara.IGreeter")
        Assert.Equal("cs 42", instance.GetType().GetMethod("Greet").Invoke(instance, Nothing))
    End Sub

    <Fact>
    Public Sub CompileErrorIsReportedWithItsLine()
        Dim source = "Module MainModule" & vbCrLf &
                     "    Sub Main()" & vbCrLf &
                     "        Dim x As Integer = UndefinedName" & vbCrLf &
                     "    End Sub" & vbCrLf &
                     "End Module" & vbCrLf
        Dim results = CustomCode.CompileScriptWithReferences(source, CustomCode.Languages.VB)
        Assert.Equal(1, results.Errors.Count)
        Assert.Equal(3, results.Errors(0).Line)
        Assert.Contains("UndefinedName", results.Errors(0).ErrorText)
        Assert.Null(results.CompiledAssembly)
    End Sub

End Class
