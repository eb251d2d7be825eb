' Builds starting source text for user scripts in Visual Basic and C#: a program module, a user
' value class, a user table and a plugin entry point. Each template fills up to three
' StringBuilder instances and returns them in order as the first, second and third items of a
' string tuple, so the pieces form one script when joined in that order. Most template methods
' first assert that the form is loaded. LineOfCode and CodeBlock write one line with no indent or
' a four-space indent, and AddNewFunction writes an empty member with braces.
Imports System.Text

Namespace CyveTia
Partial Public Class FrmScript
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Read only by the Trace.Assert guards at the top of the template methods. When it is False,
    ''' those asserts report "Form is not loaded" through the trace listeners, but the method still
    ''' goes on to build and return its text.
    ''' </summary>
    Private IsLoaded As Boolean

    ''' <summary>
    ''' The whole Visual Basic program script goes into the middle tuple item. The first and third
    ''' items come back as empty strings because nothing is appended to code0 or codeend.
    ''' </summary>
    Public Function TemplateForProgramVB() As Tuple(Of String, String, String)

        Trace.Assert(Me.IsLoaded, "Form is not loaded")

        Dim code0 As StringBuilder = New StringBuilder()
        Dim code As StringBuilder = New StringBuilder()
        Dim codeend As StringBuilder = New StringBuilder()

        code.Append("Option Explicit" & vbNewLine)
        code.Append("Imports System" & vbNewLine)
        code.Append("Imports System.Windows.Forms" & vbNewLine)
        code.Append("Imports System.Collections.Generic" & vbNewLine)
        code.Append("Imports System.Drawing" & vbNewLine)
        code.Append("Imports Zenrara" & vbNewLine)
        code.Append(vbNewLine & "Namespace UserScripts" & vbNewLine)
        code.Append("    ' Basic script declaration" & vbNewLine)
        code.Append("    ' This is the key section to initialize your components" & vbNewLine)
        code.Append("    ' #Code" & vbNewLine)
        code.Append("' Module beginning" & vbNewLine)
        code.Append("' Functions" & vbNewLine)
        ' The class takes its name from GetClassName for the VB language, and MainEntry is emitted
        ' with an empty body that has a blank line inside it.
        code.Append("Public Class " & GetClassName(CustomCode.Languages.VB) & vbNewLine)
        code.Append("    Sub MainEntry()" & vbNewLine & vbNewLine & "    End Sub" & vbNewLine)
        code.Append("End Class" & vbNewLine & "End Namespace" & vbNewLine)

        Return Tuple.Create(Of String, String, String)(code0.ToString(), code.ToString(), codeend.ToString())

    End Function

    ''' <summary>
    ''' The text is split across all three items. The first item ends just inside the constructor's
    ''' opening brace, the middle item holds only the line built from GetClassName, and the third
    ''' item closes the constructor, adds empty Load, Save and Refresh methods, and closes the class
    ''' and namespace.
    ''' </summary>
    Public Function TemplateForIUserValueCS() As Tuple(Of String, String, String)

        Trace.Assert(Me.IsLoaded, "Form is not loaded")

        Dim codeusing As StringBuilder = New StringBuilder()
        Dim code As StringBuilder = New StringBuilder()
        Dim codeend As StringBuilder = New StringBuilder()

        ' LineOfCode writes at namespace level and CodeBlock at class level. The three opening
        ' braces written into codeusing are matched only by the three closing braces at the end of
        ' codeend, so the first and third items balance only when they are used together.
        LineOfCode("using Zenrara.Model;", codeusing)
        LineOfCode("using System.Collections.Generic;", codeusing)
        LineOfCode("using System.Drawing;", codeusing)
        LineOfCode("// #Code", codeusing)
        LineOfCode("namespace UserScripts", codeusing)
        LineOfCode("{", codeusing)
        CodeBlock("public class UserValue : BaseValue, IUserValue", codeusing)
        CodeBlock("{", codeusing)
        MemberCodeBlock("public UserValue()", codeusing)
        MemberCodeBlock("{", codeusing)
        BodyCodeBlock("", codeusing)
        ' When the items are joined, the class name from GetClassName lands alone inside the
        ' constructor body.
        BodyCodeBlock(GetClassName(CustomCode.Languages.CSharp), code)
        BodyCodeBlock("", codeend)
        MemberCodeBlock("}", codeend)
        LineOfCode("", codeend)
        MemberCodeBlock("// #userdefined", codeend)
        MemberCodeBlock("public void Load()", codeend)
        MemberCodeBlock("{", codeend)
        BodyCodeBlock("// This is only called once on startup", codeend)
        MemberCodeBlock("}", codeend)
        MemberCodeBlock("public void Save()", codeend)
        MemberCodeBlock("{", codeend)
        MemberCodeBlock("}", codeend)
        MemberCodeBlock("public void Refresh()", codeend)
        MemberCodeBlock("{", codeend)
        MemberCodeBlock("}", codeend)
        MemberCodeBlock("// #Code", codeend)
        CodeBlock("}", codeend)
        LineOfCode("}", codeend)

        Return Tuple.Create(Of String, String, String)(codeusing.ToString(), code.ToString(), codeend.ToString())

    End Function

    ''' <summary>
    ''' This template has no loaded check. The simple flag adds three extra comment lines after the
    ''' header and also decides whether the tuple is returned as built or passed through
    ''' ConcatenateScriptSource.
    ''' </summary>
    Public Function TemplateForIUserValueVB(simple As Boolean) As Tuple(Of String, String, String)

        Dim code As StringBuilder = New StringBuilder()
        Dim codeusing As StringBuilder = New StringBuilder()
        Dim codeend As StringBuilder = New StringBuilder()

        codeusing.Append("Option Explicit" & vbNewLine)
        codeusing.Append("Imports System.Linq" & vbNewLine)
        codeusing.Append("Imports System.Text" & vbNewLine)
        codeusing.Append("Imports System" & vbNewLine)
        codeusing.Append("Imports System.Collections.Generic" & vbNewLine)
        codeusing.Append("Imports System.Drawing" & vbNewLine)
        codeusing.Append("Imports Zenrara.Model" & vbNewLine)
        codeusing.Append(vbNewLine & "Namespace UserScripts" & vbNewLine)
        codeusing.Append("    ' Basic script declaration" & vbNewLine)
        codeusing.Append("    ' This is the key section to initialize your components" & vbNewLine)
        codeusing.Append("    ' #Code" & vbNewLine)
        codeusing.Append("' #Uservalue" & vbNewLine)
        codeusing.Append("' Basic script declaration" & vbNewLine)

        If simple Then

            codeusing.Append("' #Userdefined" & vbNewLine)
            codeusing.Append("' use IUserValue, BaseValue" & vbNewLine)
            ' BaseValueName is inserted into a VB comment line, so its value appears in the
            ' generated script only as comment text.
            codeusing.Append("' or " & BaseValueName & " " & vbNewLine)

        End If

        ' AppendLine adds Environment.NewLine and the next line starts with vbNewLine, so blank
        ' lines precede the class. The middle builder receives nothing and stays empty.
        codeend.AppendLine()
        codeend.Append(vbNewLine & "    '" & vbNewLine)
        codeend.Append("Public Class UserValue" & vbNewLine)
        codeend.Append("    Inherits BaseValue" & vbNewLine)
        codeend.Append("    Implements IUserValue" & vbNewLine)
        codeend.Append("    ' #userdefined" & vbNewLine)
        codeend.Append(vbNewLine & "    '" & vbNewLine)
        codeend.Append("    Public Property Value As Integer = 0" & vbNewLine)
        codeend.Append("    Public Sub New()" & vbNewLine)
        codeend.Append("        ' Constructor" & vbNewLine)
        codeend.Append("    End Sub" & vbNewLine & "End Class" & vbNewLine)
        codeend.Append("    ' #Code" & vbNewLine)
        codeend.Append("End Namespace" & vbNewLine)

        Dim result = Tuple.Create(Of String, String, String)(codeusing.ToString(), code.ToString(), codeend.ToString())

        ' Only the non-simple case reshapes the tuple: whatever ConcatenateScriptSource returns
        ' replaces the result built above.
        If Not simple Then
            result = ConcatenateScriptSource(result)
        End If

        Return result

    End Function

    ''' <summary>
    ''' Returns just a marker comment in the middle item with empty first and third items, so a C#
    ''' table script starts from that single line.
    ''' </summary>
    Public Function TemplateForIUserTableCS() As Tuple(Of String, String, String)
        Trace.Assert(Me.IsLoaded, "Form is not loaded")
        Return Tuple.Create(Of String, String, String)("", "// #Usertable", "")
    End Function

    ''' <summary>
    ''' Every line, including the header and the namespace lines, is written to the middle builder,
    ''' so codeusing and codeend are returned as empty strings.
    ''' </summary>
    Public Function TemplateForIUserTableVB() As Tuple(Of String, String, String)

        Trace.Assert(Me.IsLoaded, "Form is not loaded")

        Dim codeusing As StringBuilder = New StringBuilder()
        Dim code As StringBuilder = New StringBuilder()
        Dim codeend As StringBuilder = New StringBuilder()

        code.Append("Option Explicit" & vbNewLine)
        code.Append("Imports System" & vbNewLine)
        code.Append("Imports System.Collections.Generic" & vbNewLine)
        code.Append("Imports System.Drawing" & vbNewLine)
        code.Append("Imports Zenrara.Model" & vbNewLine)
        code.Append(vbNewLine & "Namespace UserScripts" & vbNewLine)
        code.Append("    ' Basic script declaration" & vbNewLine)
        code.Append("    ' This is the key section to initialize your components" & vbNewLine)
        code.Append("    ' #Code" & vbNewLine)
        code.Append("' #Usertable " & vbNewLine)
        code.Append("' #Userdefined " & vbNewLine)
        ' GetClassName is called three times in this template, and each call emits its own Public
        ' Class declaration with the returned name.
        code.Append("Public Class " & GetClassName(CustomCode.Languages.VB) & vbNewLine)
        code.Append("End Class" & vbNewLine)
        code.Append("Public Class UserValue" & vbNewLine)
        ' The DropDownList attribute is written as plain text; nothing here checks that the name
        ' resolves when the script is compiled.
        code.Append("    <Model.Item.Controls.DropDownList()>" & vbNewLine)
        code.Append("Public Class " & GetClassName(CustomCode.Languages.VB) & vbNewLine)
        code.Append("End Class" & vbNewLine)
        code.Append("    Public Property Property1 As Integer = 0" & vbNewLine)
        code.Append(vbNewLine & "    ' #userdefined" & vbNewLine)
        code.Append("    Public Sub Load()" & vbNewLine)
        code.Append("    End Sub" & vbNewLine)
        code.Append("    Public Sub Save()" & vbNewLine)
        code.Append(vbNewLine & "    ' #userdefined" & vbNewLine)
        code.Append("    End Sub" & vbNewLine)
        code.Append("    Public Sub Refresh()" & vbNewLine)
        code.Append("    End Sub" & vbNewLine)
        code.Append("    Public Sub Clear()" & vbNewLine)
        code.Append(vbNewLine & "    ' #userdefined" & vbNewLine)
        code.Append("    End Sub" & vbNewLine)
        code.Append("    Public Sub Update()" & vbNewLine)
        code.Append("    End Sub" & vbNewLine)
        code.Append("End Class" & vbNewLine)
        code.Append("' #Code" & vbNewLine)
        code.Append("Public Class " & GetClassName(CustomCode.Languages.VB) & vbNewLine)
        code.Append("End Class" & vbNewLine)
        code.Append("    ' #Code" & vbNewLine)
        code.Append("End Namespace" & vbNewLine)

        Return Tuple.Create(Of String, String, String)(codeusing.ToString(), code.ToString(), codeend.ToString())

    End Function

    ''' <summary>
    ''' The C# plugin template goes entirely into the middle item. IEntryPoint.EntryPoint is
    ''' implemented explicitly, so the generated method is callable only through an IEntryPoint
    ''' reference.
    ''' </summary>
    Public Function TemplateForPluginCS() As Tuple(Of String, String, String)

        Trace.Assert(Me.IsLoaded, "Form is not loaded")

        Dim codeusing As StringBuilder = New StringBuilder()
        Dim code As StringBuilder = New StringBuilder()
        Dim codeend As StringBuilder = New StringBuilder()

        code.Append("using Zenrara.Drawing;" & vbNewLine)
        code.Append("using System.ComponentModel.Composition;" & vbNewLine)
        code.Append("using System.ComponentModel.Composition.Hosting;" & vbNewLine)
        code.Append("using System.Reflection;" & vbNewLine)
        code.Append("using Zenrara.Model;" & vbNewLine)
        code.Append("using System.Collections.Generic;" & vbNewLine)
        code.Append("using System.Drawing;" & vbNewLine)
        code.Append("using System.Windows.Forms;" & vbNewLine)
        LineOfCode("namespace UserScripts", code)
        LineOfCode("{", code)
        ' With the Shared creation policy, MEF creates one instance of this part per container and
        ' hands that same instance to every importer.
        CodeBlock("[System.ComponentModel.Composition.PartCreationPolicy(System.ComponentModel.Composition.CreationPolicy.Shared)]", code)
        CodeBlock("public class EntryPoint : Zenrara.Model.IEntryPoint", code)
        CodeBlock("{", code)
        MemberCodeBlock("public EntryPoint()", code)
        MemberCodeBlock("{", code)
        BodyCodeBlock("// Add code here", code)
        MemberCodeBlock("}", code)
        MemberCodeBlock("public void Initialize()", code)
        MemberCodeBlock("{", code)
        BodyCodeBlock("// Add code here", code)
        MemberCodeBlock("}", code)
        MemberCodeBlock("void IEntryPoint.EntryPoint()", code)
        MemberCodeBlock("{", code)
        BodyCodeBlock("// This is only called once on startup", code)
        MemberCodeBlock("}", code)
        ' Each call adds an empty private handler stub with the given signature. The event
        ' argument types named in these signatures must be reachable through the using lines above
        ' for the script to compile.
        AddNewFunction("private void MainMenuItemClicked(object sender, ZenraraMenuItemClickEventArgs e)", code)
        AddNewFunction("private void MenuItemClicked(object sender, ZenraraMenuItemClickEventArgs e)", code)
        AddNewFunction("private void TabViewChanged(object sender, TabViewEventArgs e)", code)
        AddNewFunction("private void ToolBarClicked(object sender, ToolBarClickEventArgs e)", code)
        AddNewFunction("private void ToolBarItemChanged(object sender, ToolBarEventArgs e)", code)
        AddNewFunction("private void LayerManagerEmphasisChange(object sender, ZenraraNodeMouseEventArgs e)", code)
        AddNewFunction("private void LayerManagerMouseDoubleClick(object sender, ZenraraNodeMouseEventArgs e)", code)
        AddNewFunction("private void LayerManagerMouseRightClick(object sender, ZenraraNodeMouseEventArgs e)", code)
        AddNewFunction("private void LayerManagerMouseMiddleClick(object sender, ZenraraNodeMouseEventArgs e)", code)
        AddNewFunction("private void LayerManagerModifiedChanged(object sender, NodeEventArgs e)", code)
        AddNewFunction("private void ActiveSpriteChanged(Item active)", code)
        AddNewFunction("private void DocumentOpened(object sender, EventArgs e)", code)
        AddNewFunction("private void DocumentClosed(object sender, EventArgs e)", code)
        AddNewFunction("private void DocumentSaved(object sender, EventArgs e)", code)
        AddNewFunction("private void ApplicationClosing(object sender, EventArgs e)", code)
        ' Closes the class at the four-space indent and then the namespace at column zero,
        ' matching the CodeBlock and LineOfCode openings written earlier.
        CodeBlock("}", code)
        LineOfCode("}", code)

        Return Tuple.Create(Of String, String, String)(codeusing.ToString(), code.ToString(), codeend.ToString())

    End Function

    ''' <summary>
    ''' Writes the signature, an opening brace and a closing brace as three member-level lines,
    ''' leaving an empty body. All three use MemberCodeBlock, so the braces line up under the
    ''' signature.
    ''' </summary>
    Private Sub AddNewFunction(functionDefinition As String, ByVal c As StringBuilder)
        MemberCodeBlock(functionDefinition, c)
        MemberCodeBlock("{", c)
        MemberCodeBlock("}", c)
    End Sub

    ''' <summary>
    ''' Appends the text followed by vbNewLine (carriage return plus line feed) with no indent, so
    ''' an empty string yields a blank line. It is Shared because it touches only the builder passed
    ''' in.
    ''' </summary>
    Private Shared Sub LineOfCode(ByVal Code0 As String, ByVal c As StringBuilder)
        c.Append(Code0 & vbNewLine)
    End Sub

    ''' <summary>
    ''' Works like LineOfCode but prefixes four spaces, the class-level indent inside a namespace
    ''' used by the C# templates.
    ''' </summary>
    Private Shared Sub CodeBlock(ByVal Code0 As String, ByVal c As StringBuilder)
        c.Append("    " & Code0 & vbNewLine)
    End Sub

End Class
End Namespace
