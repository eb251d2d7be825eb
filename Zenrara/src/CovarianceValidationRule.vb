' Validates a binding group by calling validate on its first item, a CCovariance; an empty
' returned message means valid, and any other text becomes the error.
Imports System.Windows.Controls
Imports System.Windows
Imports System.Globalization
Imports System.Windows.Data

Namespace Zenrara
Public Class CovarianceValidationRule
    Inherits ValidationRule

    Public Overrides Function Validate(ByVal value As Object, ByVal cultureInfo As CultureInfo) As ValidationResult

        Try
            Dim aCCovariance As CCovariance = DirectCast(DirectCast(value, BindingGroup).Items(0), CCovariance)

            Dim errorMessage = aCCovariance.validate

            If errorMessage = "" Then
                Return ValidationResult.ValidResult
            Else
                Return New ValidationResult(False, errorMessage)
            End If

        Catch ex As Exception
            ' A failed cast, an empty group or a throw inside validate becomes an invalid result,
            ' its message prefixed with UCLCSR(161090) text.
            Dim msg As String = UCLCSR(161090) + ex.Message
            Return New ValidationResult(False, msg)
        End Try
    End Function
End Class
End Namespace
