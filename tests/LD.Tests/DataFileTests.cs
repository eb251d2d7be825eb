/*
 * Exercises CDbfile's reading of a small CSV and related sources: variable discovery, case
 * counting by a grouping value, sequential case reads with missing values, error messages for
 * unreadable or absent files, R data frames read through R, and replacing a recode file with a
 * moments file for one group. Every test writes its inputs to a shared temp folder and then opens
 * data in the same order: DbNeed allocates group slots, X99_GetTableConnectInfoNoPrompt connects a
 * slot, AdbOpenReopen starts a pass, and AdbReadCaseRecord returns 0 for each case.
 */
using System.IO;
using ClassLibrary1;
using LD;
using MiscZenraraTypes;
using Xunit;

public class DataFileTests
{
    /// <summary>
    /// Overwrites the file on each call, so tests reusing a name always read what they just wrote.
    /// </summary>
    private static string Write(string name, string text)
    {
        string dir = Path.Combine(Path.GetTempPath(), "ld-tests");
        Directory.CreateDirectory(dir);
        string path = Path.Combine(dir, name);
        File.WriteAllText(path, text);
        return path;
    }

    private static string Sample()
    {
        // Five cases: boys with x 1.5 and 3, girls with x 2, 4 and 5; the second case leaves y
        // empty, and the quoted header "y, cm" contains a comma.
        return Write("sample.csv", "sex,x,\"y, cm\"\nboy,1.5,10\ngirl,2,\nboy,3,30\n\"girl\",4,40\ngirl,5,50\n");
    }

    [Fact]
    public void CsvGroupsCasesByGroupingValueAndReadsValuesByIndex()
    {
        CDbfile db = new CDbfile(null, "test");
        db.DbNeed(2);
        // Connecting is done on the ag[1] slot, but the whole test works with the slot at index 1
        // that DbNeed(2) made available.
        db.X99_GetTableConnectInfoNoPrompt("Text", Sample(), "", db.ag[1]);
        CAg girls = db.ag[1];
        Assert.Equal(3, girls.DataFileNVariables);
        // The quoted header keeps its comma, so the file still has three variables, not four.
        Assert.Equal("y, cm", girls.ObservedVariablesB1[3].Name);
        // Only the sex column holds text; its type is nonzero while numeric x reports type 0.
        Assert.NotEqual(0, girls.ObservedVariablesB1[1].VType);
        Assert.Equal(0, girls.ObservedVariablesB1[2].VType);

        girls.GroupingVariableName = "sex";
        girls.GroupingVariableType = 4;
        girls.GroupingValueIndex = 2;
        // "GIRL" still selects the lowercase "girl" rows, so grouping values match regardless of
        // case.
        girls.GroupingValueChar = "GIRL";
        // An empty string means the dimensions were read without error.
        Assert.Equal("", db.GetDataDimensions(girls, true, true));
        Assert.Equal(5, girls.DataFileNCases);
        // Three of the five cases are girls; GroupNRatio shows that as "3/5".
        Assert.Equal(3, girls.DataFileGroupNCases);
        Assert.Equal(1, girls.GroupingVariableIndex);
        Assert.Equal("3/5", db.GroupNRatio(girls));

        db.AdbOpenReopen(girls);
        double sum = 0, y = 0;
        string first = "";
        int missing = 0;
        while (db.AdbReadCaseRecord() == 0)
        {
            // Every case is read, so filtering by group is up to the caller.
            if (!db.CaseRecordIsInGroup(girls)) continue;
            db.AdbGetValueNumericByIndexM(2, ref y);
            sum += y;
            db.AdbGetValueNumericByIndexM(3, ref y);
            // The empty y on the first girl's row comes back as a value that IsMissingValue
            // recognizes.
            if (CDbfile.IsMissingValue(y.ToString())) missing++;
            if (first == "") db.AdbGetValuecharByIndex(1, ref first);
        }
        // Girls' x: 2 + 4 + 5 = 11.
        Assert.Equal(11, sum);
        Assert.Equal(1, missing);
        // Quotes around the second girl's value are removed.
        Assert.Equal("girl", first);
        // Reading past the last case returns -5.
        Assert.Equal(-5, db.AdbReadCaseRecord());
        Assert.Equal(VarType.VString, db.AdbGetVariableType(1));
        // Reading the text column as a number returns status 1 rather than a value.
        Assert.Equal(1, db.AdbGetValueNumericByIndexM(1, ref y));
    }

    [Fact]
    public void UnreadableFormatsAndMissingFilesReportThatTheFileCannotBeOpened()
    {
        CDbfile db = new CDbfile(null, "test");
        db.DbNeed(1);
        db.ag[1].Dbci.Connect = "SPSS";
        db.ag[1].Dbci.FileName = Write("sample.sav", "not read");
        // SPSS files are not read here, so only the file's name and format are set before asking
        // for dimensions.
        db.ag[1].Dbci.FillIn("");
        Assert.Contains("could not be opened", db.GetDataDimensions(db.ag[1], true, true));
        // An empty CAg with no file gives the fixed MessageNoDataFile text.
        Assert.Equal(CDbfile.MessageNoDataFile, db.GetDataDimensions(new CAg(), true, true));
    }

    [Fact]
    public void RDataFrameIsReadByRWhereRIsInstalled()
    {
        string rds = Path.Combine(Path.GetTempPath(), "ld-tests", "sample.rds");
        File.Delete(rds);
        RDotNet.REngine r = RDotNet.REngine.GetInstance();
        // When R is present, R itself turns the sample CSV into an .rds file; otherwise an empty
        // file stands in so the failing path can be checked.
        if (r != null) r.Evaluate("saveRDS(read.csv('" + Sample() + "'), '" + rds + "')");
        else File.WriteAllText(rds, "");
        CDbfile db = new CDbfile(null, "test");
        db.DbNeed(1);
        if (r == null)
        {
            System.Exception e = Assert.Throws<System.Exception>(() => db.X99_GetTableConnectInfoNoPrompt("Rds", rds, "", db.ag[1]));
            // Without R, connecting throws with this message instead of returning an error string.
            Assert.Contains("R must be installed to read the file", e.Message);
            return;
        }
        db.X99_GetTableConnectInfoNoPrompt("Rds", rds, "", db.ag[1]);
        Assert.Equal("", db.GetDataDimensions(db.ag[1], true, true));
        Assert.Equal(5, db.ag[1].DataFileNCases);
        db.AdbOpenReopen(db.ag[1]);
        double x = 0, sum = 0;
        int missing = 0;
        while (db.AdbReadCaseRecord() == 0)
        {
            db.AdbGetValueNumericByIndexM(2, ref x);
            sum += x;
            db.AdbGetValueNumericByIndexM(3, ref x);
            if (CDbfile.IsMissingValue(x.ToString())) missing++;
        }
        // All five x values, with no grouping: 1.5 + 2 + 3 + 4 + 5 = 15.5.
        Assert.Equal(15.5, sum);
        Assert.Equal(1, missing);
    }

    [Fact]
    public void RecodeFileIsReplacedByAMomentsFileOfItsGroup()
    {
        CDataView view = new CDataView();
        view.ConnectionString = "Text";
        view.DbaseName = Sample();
        view.FileName = Sample();
        view.TableName = "sample";
        view.AddGenericVariable("x");
        view.AddGenericVariable("y, cm");
        string recode = Path.Combine(Path.GetDirectoryName(Sample()), "sample.ZenraraRecode");
        // DoSerialize returns 0 when the recode file was written.
        Assert.Equal(0, view.DoSerialize(recode));

        string connect = "SPSS";
        string file = recode;
        CDatabaseFormat format = CDatabaseFormat.Unknown;
        CDbci dbci = new CDbci();
        // Asked to open the recode file for grouping value "boy", the call rewrites connect,
        // format and file in place and records the recode path in dbci.
        Assert.True(CAmyFile.SubstituteForAmyFile(ref connect, dbci, ref format, ref file, 2, true, "sex", "boy"));
        Assert.Equal("Text", connect);
        Assert.Equal(CDatabaseFormat.Ascii, format);
        Assert.Equal(recode, dbci.AmyFileName);

        CDbfile db = new CDbfile(null, "test");
        db.DbNeed(1);
        CAg moments = db.ag[1];
        moments.GroupingVariableName = "sex";
        moments.GroupingValueIndex = 1;
        moments.GroupingValueChar = "boy";
        db.X99_GetTableConnectInfoNoPrompt(connect, file, "", moments);
        // The replacement file carries moments rather than raw cases; its case count is still the
        // two boys.
        Assert.False(moments.FileHasRawData);
        Assert.Equal(2, moments.DataFileNCases);
        // A rowtype_ column comes first, and the data variables follow it, so "y, cm" moves to
        // position 4.
        Assert.Equal("rowtype_", moments.ObservedVariablesB1[1].Name);
        Assert.Equal("y, cm", moments.ObservedVariablesB1[4].Name);

        db.AdbOpenReopen(moments);
        string[] rowtypes = new string[5];
        double[] first = new double[5];
        for (int r = 0; db.AdbReadCaseRecord() == 0; r++)
        {
            // Every row of the moments file belongs to the group it was written for.
            Assert.True(db.CaseRecordIsInGroup(moments));
            db.AdbGetValuecharByIndex(1, ref rowtypes[r]);
            db.AdbGetValueNumericByIndexM(3, ref first[r]);
        }
        // Only four rows (n, two cov rows, mean) are read, so the fifth slot keeps its default
        // null and 0.0.
        Assert.Equal(new[] { "n", "cov", "cov", "mean", null }, rowtypes);
        Assert.Equal(new[] { 2.0, 1.0, 0.0, 0.0, 0.0 }, first);
    }
}
