Imports ClassLibrary1
Imports LD.DbfileModuleCommon
Imports LD

Module modDataViewEditor
    Friend gDataView As CDataView 'The data view currently being manipulated by DataViewEdit.

    Friend dbRawExternal As CDbfile 'The raw data file for the current external model.
    Friend groupExternal As CAg 'The current external model.

    Friend RecodeFamilies As CRecodeFamilyCollection 'The current recode families, one for each recode redefinition. Only has entries with NewVariableName non-blank.

    ''' <summary>
    ''' Returns a ClassLibrary1.IntegerDictionaryAndKeyCollection object listing the distribution of values.
    ''' E.g. if sex coded 1 = male and 2 = female then the dictionary might contain 1=541, 2=459, obtained 
    ''' from taking a successive number of cases of the data file and counting all the 1's and all the 2's on the
    ''' sex variable ... taking the frequency variable into account if one is specified.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub GetFrequencyDistribution(ByVal variableName As String, ByRef frequencies As ClassLibrary1.IntegerDictionaryAndKeyCollection)
        Dim a_variableNumbersB1() As Integer = Nothing
        Dim FrequencyVariableNumber As Integer = 0
        GetFrequencyDistribution(New String() {variableName}, a_variableNumbersB1, frequencies, FrequencyVariableNumber)
    End Sub

    ''' <summary>
    ''' Returns a ClassLibrary1.IntegerDictionaryAndKeyCollection object listing the distribution of values.
    ''' E.g. if sex coded 1 = male and 2 = female then the dictionary might contain 1=541, 2=459, obtained 
    ''' from taking a successive number of cases of the data file and counting all the 1's and all the 2's on the
    ''' sex variable ... taking the frequency variable into account if one is specified.
    ''' </summary>
    ''' <remarks>Shows an error message if the frequency variable required has missing or invalid values. In this case frequencies is set to nothing.</remarks>
    Friend Sub GetFrequencyDistribution(ByVal variableNames() As String, ByRef variableNumbersB1() As Integer, ByRef frequencies As ClassLibrary1.IntegerDictionaryAndKeyCollection, ByRef frequencyVariableNumber As Integer)
        GetFrequencyDistribution_sub1(variableNames, variableNumbersB1, gDataView.GetFrequencyVariableName, frequencyVariableNumber, frequencies)
    End Sub

    Private Sub GetFrequencyDistribution_sub1(ByVal variableNames() As String, ByRef variableNumbersB1() As Integer, ByVal frequencyVariableName As String, ByRef frequencyVariableNumber As Integer, ByRef frequencies As ClassLibrary1.IntegerDictionaryAndKeyCollection)

        dbRawExternal.adbOpenReopen(groupExternal)
        Try
            GetFrequencyDistribution_sub0(variableNames, variableNumbersB1, frequencyVariableName, frequencyVariableNumber, frequencies)
        Finally
            ' Runs even when sub0 exits early or throws, so the file never stays open.
            dbRawExternal.adbCloseDataFileIfOpen()
        End Try

    End Sub

    Private Sub GetFrequencyDistribution_sub0(ByVal variableNames() As String, ByRef variableNumbersB1() As Integer, ByVal frequencyVariableName As String, ByRef frequencyVariableNumber As Integer, ByRef frequencies As ClassLibrary1.IntegerDictionaryAndKeyCollection)

        Dim sName As String = ""
        Dim d_Value As Double = 0.0
        Dim int_nVariables As Integer = variableNames.GetUpperBound(0) + 1
        Dim errors As New Specialized.StringCollection

        frequencies = New ClassLibrary1.IntegerDictionaryAndKeyCollection
        ReDim variableNumbersB1(int_nVariables - 1)
        Dim string_index As Integer = 0

        Dim SameVar As Boolean = (int_nVariables = 1 AndAlso variableNames(0).ToLower = frequencyVariableName.ToLower)

        For string_index = 0 To int_nVariables - 1
            variableNumbersB1(string_index) = GetVariableNumberB1(variableNames(string_index))
            If variableNumbersB1(string_index) = 0 Then
                ' Leaves frequencies empty, not Nothing. The file is still closed by the caller's
                ' Finally.
                Exit Sub
            End If
        Next

        frequencyVariableNumber = 0
        If Not String.IsNullOrEmpty(frequencyVariableName) Then
            frequencyVariableNumber = GetVariableNumberB1(gDataView.GetFrequencyVariableName)
        End If

        Dim number_of_cases As Integer = groupExternal.DataFileNCases
        Dim var_index As Integer = 0
        Dim varB1 As Integer = 0
        Dim freq As Integer = 1

        For string_index = 0 To number_of_cases - 1
            ' Every record is read, even for cases outside the group, so the loop index stays
            ' equal to the case number shown in messages.
            dbRawExternal.adbReadCaseRecord()

            ' With clustering allowed, every case is counted whatever its group.
            If global_AllowClustering OrElse dbRawExternal.CaseRecordIsInGroup(groupExternal) Then
                ' When the only variable counted is the frequency variable itself, freq stays 1
                ' and each case counts once. freq is never reset, so each weighted case sets its
                ' own value.
                If frequencyVariableNumber <> 0 AndAlso Not SameVar Then
                    dbRawExternal.adbGetValueNumericByIndexM(frequencyVariableNumber, d_Value)
                    Try
                        ' A fractional weight is rounded to the nearest integer, e.g. 2.6 becomes
                        ' 3. A value outside the Int32 range throws and is reported here.
                        freq = Convert.ToInt32(d_Value)
                    Catch ex As Exception
                        If d_Value = CDbfile.GetZenraraMissingValue() Then
                            Su.WinformsStandardMessageBox(rr.xrMacro("12068_The value of the frequency variable is missing for case number %1.", (string_index + 1).ToString))
                        Else
                            Su.WinformsStandardMessageBox(rr.xrMacro("12069_The value of the frequency variable is invalid for case number %1.", (string_index + 1).ToString))
                        End If
                        ' Nothing tells the caller the count was abandoned. When a variable name
                        ' is not found, the result is an empty collection instead.
                        frequencies = Nothing
                        Exit Sub
                    End Try
                End If


                ' Values of all listed variables go into one shared distribution, so equal values
                ' from different variables add together.
                var_index = 0
                Do While var_index < int_nVariables
                    varB1 = variableNumbersB1(var_index)
                    If dbRawExternal.adbGetVariableType(varB1) = 0 Then
                        dbRawExternal.adbGetValueNumericByIndexM(varB1, d_Value)
                        ' Numeric keys use Double.ToString in the current culture, e.g. 2.5 gives
                        ' "2.5". SortStringCollection parses them back with the same culture.
                        UpdateFrequencyDistribution(frequencies, d_Value.ToString, freq)
                    Else
                        dbRawExternal.adbGetValuecharByIndex(varB1, sName)
                        UpdateFrequencyDistribution(frequencies, sName, freq)
                    End If
                    var_index += 1
                Loop
            End If
        Next

        ' Only the key order is replaced. The counts stay attached to their keys.
        frequencies.TheKeys = SortStringCollection(frequencies.TheKeys)
    End Sub

    Private Sub UpdateFrequencyDistribution(ByVal frequencies As ClassLibrary1.IntegerDictionaryAndKeyCollection, ByVal strValue As String, ByVal theFrequency As Integer)
        If frequencies.contains(strValue) Then
            frequencies.item(strValue) += theFrequency
        Else
            frequencies.add(strValue, theFrequency)
        End If
    End Sub

    Private Function SortStringCollection(ByVal sc As Specialized.StringCollection) As Specialized.StringCollection
        Dim n As Integer = sc.Count
        Dim a_s() As String
        Dim i As Integer = 0
        ' With no keys this gives an empty array, and the loops below do nothing.
        ReDim a_s(n - 1)

        If AllStringsAreNumeric(sc) Then
            Dim a_d() As Double
            ReDim a_d(n - 1)

            For i = 0 To n - 1
                a_s(i) = sc(i)
                a_d(i) = Double.Parse(a_s(i))
            Next
            ' Sorts the strings in step with their numeric values, e.g. "10","2","9" become
            ' "2","9","10" rather than text order.
            Array.Sort(a_d, a_s)
        Else

            For i = 0 To n - 1
                a_s(i) = sc(i)
            Next
            ' Used when any key is not numeric. Then "10" sorts before "2".
            Array.Sort(a_s)
        End If

        SortStringCollection = New Specialized.StringCollection

        For i = 0 To n - 1
            SortStringCollection.Add(a_s(i))
        Next
    End Function

    Private Function AllStringsAreNumeric(ByVal sc As Specialized.StringCollection) As Boolean
        Dim x As Double = 0
        Dim s As String

        For Each s In sc
            If Not IsNumericLocaleAware(s, x) Then Return False
        Next
        Return True
    End Function

    Private Function IsNumericLocaleAware(ByVal s As String, ByRef x As Double) As Boolean
        Try
            x = Double.Parse(s)
            Return True
        Catch
            x = 0
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns a 1-based variable index matched without regard to case, or 0 when no variable has
    ''' the name.
    ''' </summary>
    Private Function GetVariableNumberB1(ByVal variableName As String) As Integer
        Dim VariableNumberB1 As Integer = 0

        For VariableNumberB1 = 1 To groupExternal.DataFileNVariables
            If groupExternal.ObservedVariablesB1(VariableNumberB1).Name.ToLower = variableName.ToLower Then
                Return VariableNumberB1
            End If
        Next
        Return 0
    End Function

    Friend Function BoundaryIsConstant(ByVal s As String) As Boolean
        Dim s2 As String = s.Trim
        ' Blank or whitespace-only text is never a constant.
        If String.IsNullOrEmpty(s2) Then Return False
        Return NumericHelper.IsNumeric(s2)
    End Function


End Module
