' Defines the row models for two editable lists: a covariance between two variables and a
' regression weight of one variable on another, plus a simple named parameter. Each row copies the
' full variable list into two separate option lists, keeps the chosen pair and a parameter name or
' value, and stores numeric results whose display strings are blank for NaN and otherwise use the
' current language's display format. Each CheckForDuplicate compares its row, by lower-cased name,
' against the rows now bound to the matching main window grid. It returns an empty string when the
' row is acceptable and a message otherwise.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Namespace Zenrara
Public Class CCovariance
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' ThePDElement stays unset and both selections are Nothing, so a selection must be assigned
    ''' before Variable1Name, Variable2Name, CheckForDuplicate or ToString is used.
    ''' </summary>
    Public Sub New()
        Variable1Options = New List(Of CVariable)
        SelectedVariable1 = Nothing
        Variable2Options = New List(Of CVariable)
        SelectedVariable2 = Nothing
        ParameterNameOrValue = ""
    End Sub
    Public Sub New(ByVal aPDElement As PDElement, ByVal variable1 As CVariable, ByVal variable2 As CVariable, variableList As ObservableCollection(Of CVariable))
        ThePDElement = aPDElement
        ' GetRange copies indices 0 through Count - 1 into a new List, so each option list is a
        ' separate snapshot. Later additions to variableList do not show up in it. An empty
        ' variableList gives 0 To -1, which adds nothing.
        Variable1Options = GetRange(0, variableList.Count - 1, variableList)
        SelectedVariable1 = variable1
        Variable2Options = GetRange(0, variableList.Count - 1, variableList)
        SelectedVariable2 = variable2
        ParameterNameOrValue = ""
    end sub
    
    ''' <summary>
    ''' Reads the selection directly, so it throws a NullReferenceException while SelectedVariable1
    ''' is Nothing.
    ''' </summary>
    Public ReadOnly Property Variable1Name() As String
        Get
            Return SelectedVariable1.name
        End Get
    End Property

    Public ReadOnly Property Variable2Name() As String
        Get
            Return SelectedVariable2.Name
        End Get
    End Property

    Public property ThePDElement As PDElement
    Public property SelectedVariable1 As CVariable
    Public property SelectedVariable2 As CVariable

    Public Property Variable1Options As List(Of CVariable)
    Public Property Variable2Options As List(Of CVariable)

    Public Property ParameterNameOrValue As string

    ''' <summary>
    ''' The three results are plain auto-properties that stay 0 until assigned. Changing them raises
    ''' no PropertyChanged, so a bound view shows a new value only when it reads again.
    ''' </summary>
    Public Property CovarianceEstimate As Double
    Public Property CovarianceSe As Double
    Public Property CorrelationEstimate As Double

    ''' <summary>
    ''' NaN becomes an empty string rather than the text "NaN". Any other value, including 0, is
    ''' formatted with the format string from GetFormatForDisplay.
    ''' </summary>
    Public ReadOnly Property CovarianceEstimateForDisplay As String
        Get
            if (Double.IsNaN(CovarianceEstimate)) Then
                Return ""
            Else
                Return string.Format(Language.TheLanguage.GetFormatForDisplay(), CovarianceEstimate)
            End If
        End Get
    End Property
    
    Public ReadOnly Property CovarianceSeForDisplay As String
        Get
            if (Double.IsNaN(CovarianceSe)) Then
                Return ""
            Else
                Return string.Format(Language.TheLanguage.GetFormatForDisplay(), CovarianceSe)
            End If
        End Get
    End Property

    Public ReadOnly Property CorrelationEstimateForDisplay As String
        Get
            if (Double.IsNaN(CorrelationEstimate)) Then
                Return ""
            Else
                Return string.Format(Language.TheLanguage.GetFormatForDisplay(), CorrelationEstimate)
            End If
        End Get
    End Property
    
    ''' <summary>
    ''' Returns "" when the row is acceptable. A variable paired with itself is rejected first, with
    ''' the names compared case-insensitively. The grid's ItemsSource must be an
    ''' ObservableCollection of CCovariance for the assignment below to hold.
    ''' </summary>
    Friend Function CheckForDuplicate() As String
        If Variable1Name.ToLower() = Variable2Name.ToLower()
            Return ClassLibrary1.rr.xrMacro(160111, Variable1Name)
        End If

        Dim theListOfCovariances As ObservableCollection(Of CCovariance) = ApplicationViewModal.TheApplicationViewModal.theMainWindowViewModal.DataGridCovariances.ItemsSource
        
        For I As Integer = 0 To theListOfCovariances.Count - 1
            Dim iCovariance As CCovariance = theListOfCovariances(I)
            ' Reference equality skips this row itself, so a row already in the grid is not
            ' reported as a duplicate of itself.
            If iCovariance Is Me
                Continue For
            End If

            ' Covariance has no direction, so the pair is matched in both orders. For example, an
            ' existing row with Height and Weight rejects a new row with weight and HEIGHT.
            If (iCovariance.Variable1Name.ToLower = Variable1Name.ToLower AndAlso iCovariance.Variable2Name.ToLower = Variable2Name.ToLower) OrElse (iCovariance.Variable1Name.ToLower = Variable2Name.ToLower AndAlso iCovariance.Variable2Name.ToLower = Variable1Name.ToLower) Then
                Return ClassLibrary1.rr.xrMacro2(160431, Variable1Name, Variable2Name)
            End If
        Next
        Return ""
    End Function
    
    ''' <summary>
    ''' Both bounds are inclusive. With a three-item list, the calls above pass 0 and 2 and copy
    ''' items 0, 1 and 2. An endIndex past the last item raises an out-of-range error from the
    ''' collection.
    ''' </summary>
    Private Function GetRange(startIndex As integer, endIndex As integer, xvariableList As ObservableCollection(Of CVariable)) As List(Of CVariable)
        Dim theNewVariableList = New List(Of CVariable)
        For i = startIndex to endIndex
            theNewVariableList.Add(xvariableList(i))
        Next
        Return theNewVariableList
    End Function
    
    Public overrides Function ToString() As String
        ' Puts the second variable first in the text.
        Return "Covariance between " & Me.Variable2Name & " and " & Me.Variable1Name
    End Function

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
End Class
''' <summary>
''' Holds only a name. Its ToString returns that name, so a list of parameters displays the names.
''' The parameterless constructor uses "Unnamed".
''' </summary>
Public Class CParameter
    public sub new(name As String)
        Me.Name = name
    end sub
    public sub new()
        Me.Name = "Unnamed"
    end sub
    Public property Name As string
    Public overrides Function ToString() As String
        Return Me.Name
    End Function
End Class
''' <summary>
''' Follows the same pattern as CCovariance, but here the two variables have roles, dependent and
''' independent, so their order matters when checking for duplicates.
''' </summary>
Public Class CRegressionWeight
    Implements INotifyPropertyChanged

    Public Sub New()
        DependentVariableOptions = New List(Of CVariable)
        SelectedDependentVariable = Nothing
        IndependentVariableOptions = New List(Of CVariable)
        SelectedIndependentVariable = Nothing
        ' Assigning the backing field directly avoids raising PropertyChanged while the object is
        ' being built.
        _ParameterNameOrValue = ""
    End Sub
    Public Sub New(ByVal aPDElement As PDElement, ByVal dependentVariable As CVariable, ByVal independentVariable As CVariable, variableList As ObservableCollection(Of CVariable))
        ThePDElement = aPDElement
        DependentVariableOptions = GetRange(0, variableList.Count - 1, variableList)
        SelectedDependentVariable = dependentVariable
        IndependentVariableOptions = GetRange(0, variableList.Count - 1, variableList)
        SelectedIndependentVariable = independentVariable
        _ParameterNameOrValue = ""
    End Sub

    Public ReadOnly Property DependentVariableName() As String
        Get
            Return SelectedDependentVariable.Name
        End Get
    End Property

    Public ReadOnly Property IndependentVariableName() As String
        Get
            Return SelectedIndependentVariable.Name
        End Get
    End Property

    Public Property ThePDElement As PDElement
    Public Property SelectedDependentVariable As CVariable
    Public Property SelectedIndependentVariable As CVariable
    Public Property DependentVariableOptions As List(Of CVariable)
    Public Property IndependentVariableOptions As List(Of CVariable)
    Public Property RegressionWeightEstimate As Double
    Public Property RegressionWeightSe As Double
    Public Property StandardizedRegressionWeightEstimate As Double

    Public ReadOnly Property RegressionWeightEstimateForDisplay As String
        Get
            if (Double.IsNaN(RegressionWeightEstimate)) Then
                Return ""
            Else
                Return string.Format(Language.TheLanguage.GetFormatForDisplay(), RegressionWeightEstimate)
            End If
        End Get
    End Property

    Public ReadOnly Property RegressionWeightSeForDisplay As String
        Get
            if (Double.IsNaN(RegressionWeightSe)) Then
                Return ""
            Else
                Return string.Format(Language.TheLanguage.GetFormatForDisplay(), RegressionWeightSe)
            End If
        End Get
    End Property

    Public ReadOnly Property StandardizedRegressionWeightEstimateForDisplay As String
        Get
            if (Double.IsNaN(StandardizedRegressionWeightEstimate)) Then
                Return ""
            Else
                Return string.Format(Language.TheLanguage.GetFormatForDisplay(), StandardizedRegressionWeightEstimate)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Of the properties in this class, only this one notifies listeners when set, so a bound cell
    ''' refreshes after an edit.
    ''' </summary>
    Public Property ParameterNameOrValue As String
        Get
            Return _ParameterNameOrValue
        End Get
        Set(value As String)
            _ParameterNameOrValue = value
            RaisePropertyChanged("ParameterNameOrValue")
        End Set
    End Property
    Private _ParameterNameOrValue As string
    
    Private Function GetRange(startIndex As integer, endIndex As integer, xvariableList As ObservableCollection(Of CVariable)) As List(Of CVariable)
        Dim theNewVariableList = New List(Of CVariable)
        For i = startIndex to endIndex
            theNewVariableList.Add(xvariableList(i))
        Next
        Return theNewVariableList
    End Function

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raises the event without a null check, since RaiseEvent does nothing when no handler is
    ''' attached.
    ''' </summary>
    Private Sub RaisePropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Unlike covariance, a match needs the same dependent and the same independent variable. A
    ''' weight of A on B does not clash with a weight of B on A. The message passes the independent
    ''' name before the dependent name.
    ''' </summary>
    Friend Function CheckForDuplicate() As string
        'Return String.Empty for no error or a String explanation of the error.
        If DependentVariableName.ToLower() = IndependentVariableName.ToLower
            Return ClassLibrary1.rr.xrMacro(160668, DependentVariableName)
        End If

        ' Requires the grid's ItemsSource to be an ObservableCollection of CRegressionWeight.
        Dim theListOfRegressionWeights As ObservableCollection(Of CRegressionWeight) = ApplicationViewModal.TheApplicationViewModal.theMainWindowViewModal.DataGridRegressionWeights.ItemsSource
        For I As Integer = 0 To theListOfRegressionWeights.Count - 1
            Dim iRegressionWeight As CRegressionWeight = theListOfRegressionWeights(I)
            If iRegressionWeight Is Me
                Continue For
            End If
            If iRegressionWeight.DependentVariableName.ToLower = DependentVariableName.ToLower AndAlso iRegressionWeight.IndependentVariableName.ToLower = IndependentVariableName.ToLower Then
                Return ClassLibrary1.rr.xrMacro2(160816, IndependentVariableName, DependentVariableName)
            End If
        Next
        Return String.Empty
    End Function

    Public overrides Function ToString() As String
        ' Reads both selections, so it throws while either is Nothing.
        Return "Regression weight of " & IndependentVariableName  & " on " & DependentVariableName
    End Function
End Class
End Namespace
