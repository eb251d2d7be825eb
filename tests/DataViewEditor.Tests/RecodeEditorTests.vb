Imports System.IO
Imports ClassLibrary1
Imports DataViewEditor
Imports Xunit

''' <summary>
''' The recode editor opened on a small CSV as the main program opens it for a group (see
''' CLocalDataViewEditor): Form1, InitializeDataViewForm, InitializeDataView, SetGroupNumber,
''' PublicOpenSpecifiedRawDataFile. One class, because the editor keeps its data file in module fields.
''' </summary>
Public Class RecodeEditorTests
    ''' <summary>
    ''' Six cases. n is used as a frequency weight in one test. Age 25 appears twice, and case 5 has
    ''' a blank sat cell, which is read as missing.
    ''' </summary>
    Private Const Csv As String =
        "id,sex,age,n,sat" & vbLf &
        "1,f,25,1,1" & vbLf &
        "2,m,30,2,2" & vbLf &
        "3,f,25,1,3" & vbLf &
        "4,m,27,1,4" & vbLf &
        "5,f,10,1," & vbLf &
        "6,m,5,3,2" & vbLf

    ''' <summary>
    ''' DbNeed(1) must come after ngroups = 1 and before any use of ag(1), whose connection info is
    ''' filled from the CSV as a "Text" source. The Form1 calls follow the order the main program
    ''' uses, and SetGroupNumber returns 0 on success.
    ''' </summary>
    Private Shared Function OpenEditor(ByVal csvFile As String) As Form1
        Dim db As New LD.CDbfile(Nothing, "dbGraphics")
        db.ngroups = 1
        db.DbNeed(1)
        db.X99_GetTableConnectInfoNoPrompt("Text", csvFile, "", db.ag(1))
        Dim editor As New Form1()
        editor.InitializeDataViewForm()
        editor.InitializeDataView(db)
        Assert.Equal(0, editor.SetGroupNumber(1))
        editor.PublicOpenSpecifiedRawDataFile(db.ag(1).Dbci.Connect, db.ag(1).Dbci.FileName, db.ag(1).Dbci.TableName)
        Return editor
    End Function

    ''' <summary>
    ''' Each CSV gets its own folder. The file name is always people.csv, so without this a
    ''' .ZenraraRecode file saved next to one test's data would be read back by another test.
    ''' </summary>
    Private Shared Function NewCsv(Optional ByVal text As String = Csv) As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "recode-tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim file As String = Path.Combine(folder, "people.csv")
        System.IO.File.WriteAllText(file, text)
        Return file
    End Function

    ''' <summary>
    ''' Only the first NumberOfTranslations entries are searched. A value with no entry gives
    ''' Nothing, which fails the test's Equal or StartsWith.
    ''' </summary>
    Private Shared Function Translation(ByVal group As CDataView.CVariableGroup, ByVal value As String) As String
        For i As Integer = 0 To group.NumberOfTranslations - 1
            If group.translations(i).untranslated = value Then Return group.translations(i).translated
        Next
        Return Nothing
    End Function

    ''' <summary>The numbers of an interval "a&lt;&lt;b", "&lt;b" or "&gt;a".</summary>
    Private Shared Function Bounds(ByVal s As String) As Double()
        ' "22.5<<27.5" gives {22.5, 27.5}, and "<-0.84" gives {-0.84}. RemoveEmptyEntries drops
        ' the empty piece in front of a leading "<" or ">".
        Return Array.ConvertAll(s.Split({"<<", "<", ">"}, StringSplitOptions.RemoveEmptyEntries), Function(x) Double.Parse(x))
    End Function

    <Fact>
    Public Sub FrequencyDistributionIsSortedByValueAndWeightedByTheFrequencyVariable()
        Using editor As Form1 = OpenEditor(NewCsv())
            Dim frequencies As IntegerDictionaryAndKeyCollection = Nothing
            ' Keys are sorted as numbers, so "5" comes before "10" although it would follow it as
            ' text. Age 25 counts 2, from cases 1 and 3.
            ModDataViewEditor.GetFrequencyDistribution("age", frequencies)
            Assert.Equal({"5", "10", "25", "27", "30"}, frequencies.TheKeys.Cast(Of String)().ToArray())
            Assert.Equal(2, frequencies("25"))

            ' Once n is the frequency variable, each age is weighted by the sum of n over its
            ' cases: 5 → 3 (case 6), 10 → 1, 25 → 1+1 = 2, 27 → 1, 30 → 2.
            editor.GetDataView().AddGenericVariable("n").translationFamily = CDataView.EnumTranslationFamily.kFrequency
            ModDataViewEditor.GetFrequencyDistribution("age", frequencies)
            Assert.Equal({3, 1, 2, 1, 2}, frequencies.TheKeys.Cast(Of String)().Select(Function(k) frequencies(k)).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub TranslationsAreComputedAndTheRecodeFileReopens()
        Dim csvFile As String = NewCsv()
        Using editor As Form1 = OpenEditor(csvFile)
            Dim view As CDataView = editor.GetDataView()
            Dim age As CDataView.CVariableGroup = view.AddGenericVariable("age")
            age.translationFamily = CDataView.EnumTranslationFamily.kRounded
            age.roundingMultiple = 5D
            Dim sat As CDataView.CVariableGroup = view.AddGenericVariable("sat")
            sat.translationFamily = CDataView.EnumTranslationFamily.kOrderedCategorical
            ' This call recomputes the translations of every variable from its family and
            ' settings. It also writes the .ZenraraRecode file checked after the Using block.
            editor.UpdateTranslationTables()

            ' Numeric, rounded to a multiple of 5: the interval the value was rounded from.
            Assert.Equal("2.5<<7.5", Translation(age, "5"))
            ' Age 27 is not a multiple of 5, so it gets the undefined marker and not an interval.
            Assert.Equal("22.5<<27.5", Translation(age, "25"))
            Assert.Equal("[UNDEFINED!!!]", Translation(age, "27"))

            ' Ordered-categorical: responses 1 2 3 4 (counts 1 2 1 1) in 4 categories; the boundaries
            ' are the normal deviates of the cumulative proportions .2 .6 .8; the blank cell is missing.
            Assert.Equal({"1", "2", "3", "4"}, sat.orderedCategoricalResponses)
            ' Φ⁻¹(.2) ≈ −0.8416, Φ⁻¹(.6) ≈ 0.2533 and Φ⁻¹(.8) ≈ 0.8416. Response 1 lies below z0,
            ' 2 lies between z0 and z1, and 4 lies above z2.
            Dim z() As Double = {-0.8416212335729143, 0.2533471031357997, 0.8416212335729143}
            Assert.StartsWith("<", Translation(sat, "1"))
            Assert.Equal(z(0), Bounds(Translation(sat, "1"))(0), 10)
            Assert.Equal(z(0), Bounds(Translation(sat, "2"))(0), 10)
            Assert.Equal(z(1), Bounds(Translation(sat, "2"))(1), 10)
            Assert.StartsWith(">", Translation(sat, "4"))
            Assert.Equal(z(2), Bounds(Translation(sat, "4"))(0), 10)
            ' The missing cell is translated to the missing value itself, written with
            ' Su.StringFromDouble.
            Assert.Equal(Su.StringFromDouble(LD.CDbfile.GetZenraraMissingValue()), Translation(sat, LD.CDbfile.GetZenraraMissingValue().ToString()))

            ' Two boundaries fixed at 0 and 1: the estimated ones are scaled and shifted to meet them.
            sat.orderedCategoricalBoundaries = {"0", "", "1"}
            editor.UpdateTranslationTables()
            Assert.Equal(0, Bounds(Translation(sat, "2"))(0), 10)
            Assert.Equal(0.5 + z(1) / (2 * z(2)), Bounds(Translation(sat, "3"))(0), 10)
            Assert.Equal(1, Bounds(Translation(sat, "4"))(0), 10)
        End Using

        ' UpdateTranslationTables saved the .ZenraraRecode file beside the data; the editor opened
        ' again on the same data reads it back.
        Assert.True(File.Exists(Path.ChangeExtension(csvFile, Nothing) & "_csv.ZenraraRecode"))
        ' A new editor on the same CSV restores the family, the rounding multiple and the
        ' boundaries from that file, without any call to UpdateTranslationTables.
        Using editor As Form1 = OpenEditor(csvFile)
            Dim age As CDataView.CVariableGroup = editor.GetDataView().VariableGroupFromVariableName("age")
            Assert.Equal(CDataView.EnumTranslationFamily.kRounded, age.translationFamily)
            Assert.Equal(5D, age.roundingMultiple)
            Assert.Equal("22.5<<27.5", Translation(age, "25"))
            Dim sat As CDataView.CVariableGroup = editor.GetDataView().VariableGroupFromVariableName("sat")
            Assert.Equal(CDataView.EnumTranslationFamily.kOrderedCategorical, sat.translationFamily)
            Assert.Equal({"0", "", "1"}, sat.orderedCategoricalBoundaries)

            ' Censored below 2: only the response 1 gets an entry, not the blank (missing) cell.
            sat.translationFamily = CDataView.EnumTranslationFamily.kCensored
            sat.censoredLowerBoundary = 2
            editor.UpdateTranslationTables()
            ' Only response 1 is below 2, so there is just one entry. Values at or above the
            ' boundary and the missing cell get none.
            Assert.Equal(1, sat.NumberOfTranslations)
            Assert.Equal("<2", Translation(sat, "1"))
        End Using
    End Sub

    ''' <summary>The counts shown for all values, ordered or not, add up to the number of cases.</summary>
    Private Shared Function CountSum(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid) As Integer
        ' Row 0 is the header, so counting starts at row 1. A cell counts only when it ends in
        ' ")".
        Dim sum As Integer = 0
        For row As Integer = 1 To grid.Rows.Count - 1
            Dim s As String = Convert.ToString(grid(row, 0))
            ' LastIndexOf finds the "(n=" suffix even if the value itself contains "(n=". For
            ' example, "c (n=1)" adds 1.
            If s.EndsWith(")") Then sum += Integer.Parse(s.Substring(s.LastIndexOf("(n=") + 3).TrimEnd(")"c))
        Next
        Return sum
    End Function

    <Fact>
    Public Sub OrderedCategoricalDetailsListsManyUnorderedValuesWithTheirCounts()
        ' Two ordered responses and sixteen other values, one of them the empty string (twice).
        Dim text As String = "id,v" & vbLf
        ' i = 0..16 gives the values "a" to "q", and cases 17 and 18 below have an empty v. That
        ' makes 2 ordered values and 16 others, 15 letters and the empty string, over 19 cases.
        For i As Integer = 0 To 16
            text &= i & "," & Chr(AscW("a"c) + i) & vbLf
        Next
        text &= "17," & vbLf
        Using editor As Form1 = OpenEditor(NewCsv(text & "18," & vbLf)), dialog As New FrmDetailsOrderedCategorical()
            Dim v As CDataView.CVariableGroup = editor.GetDataView().AddGenericVariable("v")
            ' Two responses in two categories need a single boundary between them, which is left
            ' blank.
            v.numberOfOrderedCategoricalResponses = 2
            v.numberOfOrderedCategories = 2
            v.orderedCategoricalResponses = {"a", "b"}
            v.orderedCategoricalCategories = {0, 1}
            v.orderedCategoricalBoundaries = {""}
            dialog.Initialize(v)
            ' 17 rows: the header plus the 16 values that are not ordered.
            Assert.Equal(17, dialog.GridUnordered.Rows.Count)
            ' Checking this adds an "(n=k)" count to the value cells that CountSum reads. Both
            ' grids together must account for all 19 cases.
            dialog.CheckFrequencies.Checked = True
            Assert.Equal(19, CountSum(dialog.Grid1) + CountSum(dialog.GridUnordered))
        End Using
    End Sub

    ''' <summary>
    ''' The subclass only exposes the protected OnKeyPress, so the test can press a key without
    ''' focus or input.
    ''' </summary>
    Private Class RoundingDialog
        Inherits FrmDetailsRoundedTruncated
        Public Sub PressEnter()
            ' ChrW(13) is the carriage return that Enter produces.
            OnKeyPress(New System.Windows.Forms.KeyPressEventArgs(ChrW(13)))
        End Sub
    End Class

    <Fact>
    Public Sub EnterDoesNotAcceptARoundingMultipleThatDisablesOk()
        Using dialog As New RoundingDialog()
            dialog.SetRounded(5D)
            dialog.Show()
            ' "abc" is not a number, so the dialog turns OK off. Enter must then not close the
            ' dialog with OK either.
            dialog.TextBox1.Text = "abc"
            Assert.False(dialog.ButtonOK.Enabled)
            dialog.PressEnter()
            Assert.NotEqual(System.Windows.Forms.DialogResult.OK, dialog.DialogResult)
        End Using
    End Sub
End Class
