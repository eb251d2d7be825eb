' Drives one shared viewer form: the constructor creates the logging and viewer forms if absent,
' initializes settings, optionally opens a table, then either runs or shows the viewer, and the
' other methods forward to that form.
Option Compare Text
Option Strict On
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ClassLibrary1

Namespace WellaVik

<CLSCompliant(True)>
Public Class DataViewer
    ''' <summary>
    ''' The form is created on demand, so this also works when called before construction, and it is
    ''' shown before the database and table are set.
    ''' </summary>
    Sub OpenFile(ByRef fileName As String, ByRef TableName As String)
        If frmDataViewer Is Nothing Then
            frmDataViewer = New formclass_DataViewer2
        End If
        frmDataViewer.Show()
        frmDataViewer.SetDatabase(fileName, TableName)
    End Sub

    Sub BringToTop(ByRef TF As Boolean)
        su.really_bring_to_top(frmDataViewer, TF)
    End Sub

    Sub Hide()
        frmDataViewer.Hide()
    End Sub

    Sub [Unload]()
        frmDataViewer.Close()
    End Sub


    Private Sub Class_Initialize_Renamed(ByVal standAlone As Boolean, ByVal fileName As String, ByVal tableName As String)
        If frmLogging Is Nothing Then
            frmLogging = New formclass_frmLogging
        End If
        If frmDataViewer Is Nothing Then
            frmDataViewer = New formclass_DataViewer2
        End If
        ' The standalone flag is assigned before any file is opened.
        frmDataViewer.boolGlobalStandAlone = standAlone
        rr.Init("DataViewer")
        DbfileInitializeConstants()
        If fileName <> "" Then
            OpenFile(fileName, tableName)
        End If
        If standAlone Then
            ' This call blocks until the viewer form closes, so in standalone mode the constructor
            ' does not return until then.
            System.Windows.Forms.Application.Run(frmDataViewer)
        Else
            frmDataViewer.Show()
        End If
    End Sub

    Sub New(ByVal standAlone As Boolean, ByVal fileName As String, ByVal tableName As String)
        MyBase.New()
        Class_Initialize_Renamed(standAlone, fileName, tableName)
    End Sub

End Class
End Namespace
