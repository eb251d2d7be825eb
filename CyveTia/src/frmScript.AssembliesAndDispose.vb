Imports ActiproSoftware.SyntaxEditor
Imports CyveTia.Logic


Namespace CyveTia
Partial Public Class FrmScript
    Inherits Form

#Region " Set Assemblies "

    ''' <summary>
    ''' Chooses which assemblies compiled scripts reference (programs call the engine library,
    ''' Zenrara.EngineLib.dll, and its core Zenrara.cliext.dll for ZenraraEngine.ce). The two lists differ only in that the
    ''' MSI list leaves out Actipro.SyntaxEditor.dll. Only the exact strings "MSI" and
    ''' "MSI.Plugin1.Interface1" select it. Any other value, including Nothing, gets the full list.
    ''' </summary>
    Public Shared Sub SetZenraraAssemblies(theInterfaceTypeName As String)
        ' Static arrays are built once and shared by every call. The assignments below hand
        ' CustomCode the same array instance, not a copy, so any change made to
        ' CustomCode.ZenraraAssemblies carries over to later calls.
        Static zenraraAssemblies As String() = New String() {"Actipro.SyntaxEditor.dll", "Zenrara.ClassLibrary1.dll", "CyveTia.exe", "CyveTia.dll", "Zenrara.Plugin2.dll", "Zenrara.Plugin1.dll", "Zenrara.EngineLib.dll", "Zenrara.cliext.dll", "System.Drawing.dll", "System.Windows.Forms.dll"}
        Static msiAssemblies As String() = New String() {"Zenrara.ClassLibrary1.dll", "CyveTia.exe", "CyveTia.dll", "Zenrara.Plugin2.dll", "Zenrara.Plugin1.dll", "Zenrara.EngineLib.dll", "Zenrara.cliext.dll", "System.Drawing.dll", "System.Windows.Forms.dll"}
        If theInterfaceTypeName = "MSI" OrElse theInterfaceTypeName = "MSI.Plugin1.Interface1" Then
            CustomCode.ZenraraAssemblies = msiAssemblies
        Else
            CustomCode.ZenraraAssemblies = zenraraAssemblies
        End If
    End Sub

#End Region


#Region "  Dispose "

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            ' The null-conditional call lets Dispose run when mDockPanel was never assigned.
            Me.mDockPanel?.Dispose()
        End If
        ' This runs whether or not disposing is True, so the base form always releases its own
        ' resources.
        MyBase.Dispose(disposing)
    End Sub

#End Region


#Region " Components "

#End Region

End Class
End Namespace
