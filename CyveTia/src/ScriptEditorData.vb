Imports ClassLibrary1

Namespace CyveTia
''' <summary>Numbered strings (rr) and the editor kinds that decide which File > New items show.</summary>
Public Class rk
    ''' <summary>A numbered string of a table that does not ship: what an absent table gives.</summary>
    Public Shared Function rr(stringNumber As Integer) As String
        Return ""
    End Function
    ' The editor kinds are the interface type names the editor is opened with.
    Public Const gutsForUserFunctionVB As String = frmScript.InterfaceTypeName_GenericProgram
    Public Const createPluginVB As String = frmScript.InterfaceTypeName_IPluginFullName
    Public Const userVB As String = frmScript.InterfaceTypeName_IUserValueEx
    Public Const bayesVB As String = frmScript.IEstimand
    Public Const estimandVB As String = frmScript.AnyUserDefinedEstimand
    Public Const simpleVB As String = frmScript.Extension_SimpleEstimand
    Public Const simplecs As String = frmScript.Extension_SimpleEstimand
    Public Const codeone As String = frmScript.EditorGeneric
End Class

''' <summary>Registry keys and assembly names used by the editor; cs gives its text as it stands.</summary>
Public Class rs
    Public Shared Function cs(s As String) As String
        Return s
    End Function
    Public Const ApplicationSection As String = "ProgramEditor"
    Public Const UserFunctionEditorFilePath As String = "UserFunctionEditorFilePath"
    Public Const CompilerCachePathExtension As String = "CompilerCache\"
    Public Const SystemAssemblySystem As String = "System"
    Public Const SystemAssemblySystemWindowsForms As String = "System.Windows.Forms"
    Public Const SystemAssemblyMicrosoftVisualBasic As String = "Microsoft.VisualBasic"
    Public Const SystemAssemblySystemDrawing As String = "System.Drawing"
End Class

Public Class ScriptState
    Public CurrentPluginFilename As String
End Class

Public Class ScriptFileInfo
    Public SourceFile As String
End Class

Public Class EstimandSource
    Public Filename As String
End Class

Public Class FromAbsoluteToRelativeFileName
End Class

''' <summary>What the editor keeps between sessions: the file it last had open.</summary>
Public Class ShadowFrmScript
    Public ReadOnly CurrentFilePath As String
    Public Sub New(disablePrefixGeneration As Boolean)
        CurrentFilePath = frmScript.GetUserFunctionEditorFilePath()
    End Sub
End Class

''' <summary>Shown while the editor's languages load.</summary>
Public Class WaitFormSimple
    Inherits Form
    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        Size = New Size(200, 40)
        StartPosition = FormStartPosition.CenterScreen
        Cursor = Cursors.WaitCursor
    End Sub
End Class
End Namespace
