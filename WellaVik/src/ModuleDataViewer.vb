Option Strict On
Option Explicit On

Namespace WellaVik

    ''' <summary>
    ''' The windows that DataViewer shares, and the stand-alone start: DataViewer.exe [file [table]].
    ''' </summary>
    Public Module ModuleDataViewer
        Public frmDataViewer As Formclass_DataViewer2
        Public frmLogging As ClassLibrary1.Formclass_frmLogging

        Public Sub Main(ByVal args As String())
            Dim viewer As New DataViewer(True, If(args.Length > 0, args(0), ""), If(args.Length > 1, args(1), ""))
        End Sub
    End Module

End Namespace
