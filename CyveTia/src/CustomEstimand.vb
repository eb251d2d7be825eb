Namespace CyveTia
''' <summary>
''' One estimand of a Bayesian estimand script: the script's DeclareEstimands creates them by name,
''' its CalculateEstimands sets their Value, and the Bayes window reads them by number.
''' </summary>
Public Class CustomEstimand
    Private Shared theEstimands As New List(Of CustomEstimand)

    Public Name As String
    ''' <summary>A Boolean estimand is stored as VB converts it: True is -1, False is 0.</summary>
    Public Value As Double

    Public Sub New(name As String)
        Me.Name = name
        theEstimands.Add(Me)
    End Sub

    Public Shared Sub InitializeCollection()
        theEstimands = New List(Of CustomEstimand)
    End Sub

    Public Shared Function NumberOfEstimands() As Integer
        Return theEstimands.Count
    End Function

    ''' <summary>The estimand declared in place i, counting from 0.</summary>
    Public Shared Function Estimand(i As Integer) As CustomEstimand
        Return theEstimands(i)
    End Function
End Class
End Namespace
