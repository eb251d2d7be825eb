' Holds shared data-file state and builds value-frequency tables from it. The fields are read here
' but assigned elsewhere, so dbRawExternal, groupExternal and gDataView must be set before any
' call. A frequency request runs through the public overloads into GetFrequencyDistribution_sub1.
' That method opens the data file, lets GetFrequencyDistribution_sub0 read every case in order and
' tally values, then closes the file even on error. The tally is keyed by each value's text and
' its keys are sorted before return.
Imports System.Collections.Specialized
Imports ClassLibrary1


Friend Module ModDataViewEditor
    Friend dbRawExternal As LD.CDbfile
    Friend groupExternal As LD.CAg
    Friend gDataView As ClassLibrary1.CDataView
    Friend RecodeFamilies As CRecodeFamilyCollection

    ''' <summary>
    ''' VB treats Nothing as equal to an empty string, so empty or all-blank input returns False
    ''' before the numeric test.
    ''' </summary>
    Friend Function BoundaryIsConstant(ByVal s As String) As Boolean
        Dim sTrimmed As String

        sTrimmed = s.Trim
        If sTrimmed = Nothing Then
            Return False
        End If


        If NumericHelper.IsNumeric(sTrimmed) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Single-variable form that discards the variable numbers and frequency-variable number the
    ''' full overload reports.
    ''' </summary>
    Friend Sub GetFrequencyDistribution(ByVal variableName As String, ByRef frequencies As ClassLibrary1.IntegerDictionaryAndKeyCollection)
        Dim variableNumbersB1() As Integer
        Dim frequencyVariableNumber As Integer

        GetFrequencyDistribution(New String() {variableName}, variableNumbersB1, frequencies, frequencyVariableNumber)
    End Sub


    ''' <summary>
    ''' Weights cases by the data view's frequency variable, if it names one.
    ''' </summary>
    Friend Sub GetFrequencyDistribution(ByVal variableNames() As String, ByRef variableNumbersB1() As Integer, _
        ByRef frequencies As ClassLibrary1.IntegerDictionaryAndKeyCollection, ByRef frequencyVariableNumber As Integer)

        GetFrequencyDistribution_sub1(variableNames, variableNumbersB1, gDataView.GetFrequencyVariableName, frequencyVariableNumber, frequencies)

    End Sub

    ''' <summary>
    ''' An empty collection counts as all numeric and returns True.
    ''' </summary>
    Private Function AllStringsAreNumeric(ByVal sc As System.Collections.Specialized.StringCollection) As Boolean
        Dim x As Double
        Dim s As String

        For Each s In sc
            If Not IsNumericLocaleAware(s, x) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Reads cases sequentially from the already opened file, so it depends on
    ''' GetFrequencyDistribution_sub1 having reopened it first.
    ''' </summary>
    Private Sub GetFrequencyDistribution_sub0( _
       ByVal variableNames() As String, ByRef variableNumbersB1() As Integer, _
       ByVal frequencyVariableName As String, ByRef frequencyVariableNumber As Integer, _
       ByRef frequencies As ClassLibrary1.IntegerDictionaryAndKeyCollection)

        Dim s As String
        Dim d As Double
        Dim index As Integer
        Dim nVariables As Integer
        Dim frequency As Integer
        Dim frequencyVariableOnly As Boolean
        Dim i, nCases As Integer
        Dim variableNumber As Integer

        s = ""
        d = 0

        nVariables = variableNames.GetUpperBound(0) + 1
        ' The collection is created before the name lookups, so an unknown variable name still
        ' leaves an empty, non-Nothing result.
        frequencies = New ClassLibrary1.IntegerDictionaryAndKeyCollection
        ReDim variableNumbersB1(nVariables - 1)

        frequencyVariableOnly = False
        ' When the only requested variable is the frequency variable itself, each case counts once
        ' instead of being weighted by its own value.
        If nVariables = 1 AndAlso variableNames(0).ToLower = frequencyVariableName.ToLower Then
            frequencyVariableOnly = True
        End If

        For index = 0 To nVariables - 1
            variableNumbersB1(index) = GetVariableNumberB1(variableNames(index))
            If variableNumbersB1(index) = 0 Then
                ' Leaves variableNumbersB1 filled only up to the unknown name; later slots stay 0.
                Exit Sub
            End If
        Next

        frequencyVariableNumber = 0
        If Not String.IsNullOrEmpty(frequencyVariableName) Then
            frequencyVariableNumber = GetVariableNumberB1(gDataView.GetFrequencyVariableName)
        End If


        nCases = groupExternal.DataFileNCases

        ' Every case weighs 1 unless a frequency variable supplies a per-case weight.
        frequency = 1
        For i = 0 To nCases - 1
            dbRawExternal.AdbReadCaseRecord()


            ' With clustering allowed globally, every case is counted regardless of group
            ' membership.
            If (LD.DbfileModuleCommon.global_AllowClustering OrElse dbRawExternal.CaseRecordIsInGroup(groupExternal)) Then
                If frequencyVariableNumber <> 0 AndAlso Not frequencyVariableOnly Then
                    dbRawExternal.AdbGetValueNumericByIndexM(frequencyVariableNumber, d)
                    Try
                        ' Convert.ToInt32 rounds to the nearest integer, so 2.5 gives 2 and 3.5
                        ' gives 4, and it throws on out-of-range values such as the missing-value
                        ' marker.
                        frequency = Convert.ToInt32(d)
                    Catch
                        If d = LD.CDbfile.GetZenraraMissingValue Then
                            Su.WinformsStandardMessageBox(Rr.XrMacro("12068_The value of the frequency variable is missing for case number %1.", (i + 1).ToString))
                        Else
                            Su.WinformsStandardMessageBox(Rr.XrMacro("12069_The value of the frequency variable is invalid for case number %1.", (i + 1).ToString))
                        End If
                        ' Nothing signals failure, so callers must test for it; the file is still
                        ' closed by the caller's Finally.
                        frequencies = Nothing
                        Return
                    End Try
                End If
                ' Values from all requested variables pool into one table; for example, two
                ' variables both holding 3 in a case of weight 2 add 4 to key "3".
                For index = 0 To nVariables - 1
                    variableNumber = variableNumbersB1(index)
                    ' Type 0 is read as numeric and keyed by its current-culture text; other types
                    ' are keyed by their character value.
                    If dbRawExternal.AdbGetVariableType(variableNumber) = 0 Then
                        dbRawExternal.AdbGetValueNumericByIndexM(variableNumber, d)
                        UpdateFrequencyDistribution(frequencies, d.ToString, frequency)
                    Else
                        dbRawExternal.AdbGetValuecharByIndex(variableNumber, s)
                        UpdateFrequencyDistribution(frequencies, s, frequency)
                    End If
                Next
            End If
        Next
        frequencies.TheKeys = SortStringCollection(frequencies.TheKeys)
    End Sub

    Private Sub GetFrequencyDistribution_sub1(ByVal variableNames() As String, ByRef variableNumbersB1() As Integer, _
        ByVal frequencyVariableName As String, ByRef frequencyVariableNumber As Integer, _
        ByRef frequencies As ClassLibrary1.IntegerDictionaryAndKeyCollection)

        dbRawExternal.AdbOpenReopen(groupExternal)
        Try
            GetFrequencyDistribution_sub0(variableNames, variableNumbersB1, frequencyVariableName, frequencyVariableNumber, frequencies)
        Finally
            dbRawExternal.AdbCloseDataFileIfOpen()
        End Try

    End Sub

    ''' <summary>
    ''' Variables are 1-based and names match case-insensitively; the first match wins and 0 means
    ''' not found.
    ''' </summary>
    Private Function GetVariableNumberB1(ByVal variableName As String) As Integer
        Dim i, n As Integer

        n = groupExternal.DataFileNVariables
        For i = 1 To n
            If groupExternal.ObservedVariablesB1(i).Name.ToLower = variableName.ToLower Then
                Return i
            End If
        Next
        Return 0
    End Function

    Private Function IsNumericLocaleAware(ByVal s As String, ByRef x As Double) As Boolean
        Try
            ' Double.Parse uses the current culture, matching how d.ToString formed the numeric
            ' keys.
            x = Double.Parse(s)
            Return True
        Catch
            x = 0
            Return False
        End Try
    End Function


    Private Function SortStringCollection(ByVal sc As System.Collections.Specialized.StringCollection) As System.Collections.Specialized.StringCollection
        Dim nStrings As Integer
        Dim aText() As String
        Dim aValue() As Double
        Dim returnCollection As System.Collections.Specialized.StringCollection

        nStrings = sc.Count
        ReDim aText(nStrings - 1)
        ' Numeric keys sort by value through the parallel arrays, so "10", "2", "9" become 2, 9,
        ' 10 instead of text order 10, 2, 9.
        If AllStringsAreNumeric(sc) Then
            ReDim aValue(nStrings - 1)
            For i As Integer = 0 To nStrings - 1
                aText(i) = sc(i)
                aValue(i) = Double.Parse(aText(i))
            Next
            System.Array.Sort(aValue, aText)
        Else : For i As Integer = 0 To nStrings - 1
                aText(i) = sc(i)
            Next
            System.Array.Sort(aText)
        End If
        returnCollection = New System.Collections.Specialized.StringCollection
        For i As Integer = 0 To nStrings - 1
            returnCollection.Add(aText(i))
        Next
        SortStringCollection = returnCollection
    End Function

    ''' <summary>
    ''' Adds a new key with this weight, or adds the weight to the existing count.
    ''' </summary>
    Private Sub UpdateFrequencyDistribution(ByVal frequencies As ClassLibrary1.IntegerDictionaryAndKeyCollection, ByVal strValue As String, _
            ByVal theFrequency As Integer)

        If frequencies.Contains(strValue) Then
            frequencies.Item(strValue) += theFrequency
        Else
            frequencies.Add(strValue, theFrequency)
        End If
    End Sub

End Module
