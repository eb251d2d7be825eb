' Holds one variable's name, label, observed flag, linked PDElement, parameter names, and its
' estimated mean and variance with their standard errors. The constructors fill the
' auto-properties' backing fields; the parameterless one gives blank strings, False and no
' element. The ForDisplay properties turn each estimate into text using getCultureInfoForFile's
' culture. IsEndogenous defers to the linked element.
Namespace Zenrara

Public Class CVariable

    Public Sub New(ByVal aPDElement As PDElement, ByVal name As String, ByVal label As String, ByVal isObserved As Boolean)
        _name = name
        _label = label
        _isObserved = isObserved
        _thePDElement = aPDElement
        _parameterNameMean = ""
        _parameterNameVariance = ""
    End Sub

    Public Sub New()
        _name = ""
        _label = ""
        _isObserved = False
        _thePDElement = Nothing
        _parameterNameMean = ""
        _parameterNameVariance = ""

    End Sub

    Public Property CanBeSelected As Boolean
    Public Property NCurvyArrowsTouching As Integer

    Public Property ThePDElement As PDElement

    Public Property Name As String
    Public Property Label As String
    Public Property IsObserved As Boolean

    Public Property ParameterNameMean As String
    Public Property ParameterNameVariance As String

    ''' <summary>
    ''' Estimates start at the Double default 0, not NaN, so the display properties show "0" rather
    ''' than a blank until NaN or a value is stored.
    ''' </summary>
    Public Property MeanEstimate As Double
    Public Property MeanSe As Double
    Public Property VarianceEstimate As Double
    Public Property VarianceSe As Double

    Public ReadOnly Property MeanEstimateForDisplay As String
        Get
            ' NaN yields an empty string; any other number, say 1.5, is written with the plain
            ' "{0}" pattern, so its decimal separator follows getCultureInfoForFile's culture.
            If Double.IsNaN(MeanEstimate) Then
                Return ""
            Else
                Return String.Format(getCultureInfoForFile(), "{0}", MeanEstimate)
            End If
        End Get
    End Property

    Public ReadOnly Property MeanSeForDisplay As String
        Get
            If Double.IsNaN(MeanSe) Then
                Return ""
            Else
                Return String.Format(getCultureInfoForFile(), "{0}", MeanSe)
            End If
        End Get
    End Property
    Public ReadOnly Property VarianceEstimateForDisplay As String
        Get
            If Double.IsNaN(VarianceEstimate) Then
                Return ""
            Else
                Return String.Format(getCultureInfoForFile(), "{0}", VarianceEstimate)
            End If
        End Get
    End Property

    Public ReadOnly Property VarianceSeForDisplay As String
        Get
            If Double.IsNaN(VarianceSe) Then
                Return ""
            Else
                Return String.Format(getCultureInfoForFile(), "{0}", VarianceSe)
            End If
        End Get
    End Property

    Public ReadOnly Property IsEndogenous As Boolean
        Get
            ' With no element, as after the parameterless constructor, the variable is never
            ' reported endogenous.
            If ThePDElement IsNot Nothing Then
                Return ThePDElement.IsEndogenousVariable()
            End If
            Return False
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Name
    End Function

End Class

End Namespace
