Namespace CyveTia
''' <summary>
''' The program's script editor: one window for plug-ins and programs, kept while the program runs
''' (closing only hides it), into which the macro recorder writes its lines.
''' </summary>
Public Class ScriptTest
    Public Shared TheScriptEditor As ScriptTest
    Public TheForm As frmScript

    ''' <summary>
    ''' Shows the editor on a file: "" reopens the last file, "." starts a new plug-in from its template.
    ''' </summary>
    Public Shared Sub RunIDE(fileName As String, owner As Form)
        If fileName = "." Then fileName = rs.cs("XXXX")
        If TheScriptEditor Is Nothing OrElse TheScriptEditor.TheForm Is Nothing OrElse TheScriptEditor.TheForm.IsDisposed Then
            CustomCode.SetDefaultLanguage(fileName)
            TheScriptEditor = New ScriptTest With {.TheForm = New frmScript(CustomCode.defaultLanguage,
                frmScript.InterfaceTypeName_IPluginFullName, fileName, True, True, Nothing, frmScript.EditorForPlugins)}
        ElseIf fileName <> "" AndAlso fileName <> rs.cs("XXXX") Then
            TheScriptEditor.TheForm.FileOpen(fileName)
        End If
        If TheScriptEditor.TheForm.Visible Then
            TheScriptEditor.TheForm.Activate()
        Else
            TheScriptEditor.TheForm.Show(owner)
        End If
    End Sub
End Class

''' <summary>The editor of user-defined (bootstrap) estimands, shown modally by the main window.</summary>
Public Class EditorForBootstrapEstimands
    Public TheForm As frmScript

    ''' <summary>"." or "" starts a new estimand from its template.</summary>
    Public Sub New(filePath As String, theNameLists As frmScript.NameLists)
        If filePath = "." OrElse filePath = "" Then filePath = rs.cs("XXXX")
        CustomCode.SetDefaultLanguage(filePath)
        TheForm = New frmScript(CustomCode.defaultLanguage, frmScript.InterfaceTypeName_IUserValueEx, filePath,
                                True, True, theNameLists, frmScript.EditorForBootstrapEstimands)
        TheForm.PrepareToClose()
    End Sub
End Class

''' <summary>The editor of Bayesian estimands, owned by the Bayes window, which follows its events.</summary>
Public Class EditorForBayesEstimands
    Public TheForm As frmScript
    Public Event Closing As System.ComponentModel.CancelEventHandler
    Public Event Closed As EventHandler
    Public Event CompileClick As frmScript.CompileClickEventHandler

    Public Sub New(theNameLists As frmScript.NameLists)
        TheForm = New frmScript(CustomCode.defaultLanguage, frmScript.IEstimand, rs.cs("XXXX"),
                                True, True, theNameLists, frmScript.EditorForBayesEstimands)
        TheForm.PrepareToClose()
        AddHandler TheForm.Closing, Sub(sender, e) RaiseEvent Closing(sender, e)
        AddHandler TheForm.Closed, Sub(sender, e) RaiseEvent Closed(sender, e)
        AddHandler TheForm.CompileClick, Sub() RaiseEvent CompileClick()
    End Sub
End Class
End Namespace
