Option Strict On
Option Explicit On

Namespace PAAppViewer3
Friend Partial Class formclass_frmDiagnostic
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Accepts the string S; the empty body means calls change nothing.
    ''' </summary>
    Public Sub Say(ByVal S As String)
    End Sub

End Class
End Namespace
