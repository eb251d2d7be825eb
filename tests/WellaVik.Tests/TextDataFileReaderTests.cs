/*
 * Tests the text data reader. The reader guesses the delimiter from the first line, counts columns
 * and rows, marks each column numeric or text, and returns rows through ReadFields until
 * EndOfData. ReadAll reads a reader to the end and closes it.
 */
using System;
using System.IO;
using WellaVik;
using Xunit;

public class TextDataFileReaderTests
{
    private static string WriteData(string name, string text)
    {
        string file = Path.Combine(Path.GetTempPath(), "WellaVikTests_" + name);
        File.WriteAllText(file, text);
        return file;
    }

    private static string[][] ReadAll(TextDataFileReader reader)
    {
        var rows = new System.Collections.Generic.List<string[]>();
        while (!reader.EndOfData())
        {
            rows.Add(reader.ReadFields());
        }
        reader.CloseFile();
        return rows.ToArray();
    }

    [Fact]
    public void CommaFileWithQuotedFieldsGivesNamesRowsAndNumericColumns()
    {
        string file = WriteData("people.csv",
            "id,name,score\n1,\"Smith, Ann\",3.5\n2,\"Carol \"\"C\"\"\",\n3,Dan,-1e2\n");
        var reader = new TextDataFileReader(file);

        Assert.Equal(",", reader.Delimiter);
        Assert.Equal(3, reader.NColumns);
        Assert.Equal(3, reader.NRows);
        Assert.Equal("name", reader.GetVariableName(1));
        // A blank cell leaves a column numeric; one text cell makes it text.
        Assert.Equal(new[] { true, false, true }, reader.TypeNumeric);
        string[][] rows = ReadAll(reader);
        Assert.Equal(new[] { "1", "Smith, Ann", "3.5" }, rows[0]);
        Assert.Equal("Carol \"C\"", rows[1][1]);
        Assert.Equal("", rows[1][2]);
    }

    [Theory]
    [InlineData("a\tb;c,d\n1\t2\n", "\t", 2)]
    [InlineData("a;b,c\n1;2,3\n", ",", 2)]
    [InlineData("a;b;c\n1;2;3\n", ";", 3)]
    public void DelimiterIsGuessedFromTheFirstLineTabThenCommaThenSemicolon(string text, string delimiter, int columns)
    {
        string file = WriteData("delim.txt", text);
        var reader = new TextDataFileReader(file);

        Assert.Equal(delimiter, reader.Delimiter);
        Assert.Equal(columns, reader.NColumns);
        reader.CloseFile();
    }

    [Fact]
    public void MomentsLayoutAllowsShortRowsButOtherFilesMustMatchTheHeader()
    {
        // The moments header (rowtype_, varname_) allows rows shorter than the header, such as
        // cov,x,1 with three fields.
        const string body = "n,,5,5\ncov,x,1\ncov,y,0.5,2\nmean,,0,1\n";
        string moments = WriteData("moments.txt", "rowtype_,varname_,x,y\n" + body);
        var reader = new TextDataFileReader(moments);

        Assert.Equal(4, reader.NRows);
        // The two label columns are text; x and y are numeric.
        Assert.Equal(new[] { false, false, true, true }, reader.TypeNumeric);
        string[][] rows = ReadAll(reader);
        Assert.Equal(new[] { "cov", "x", "1" }, rows[1]);

        string ragged = WriteData("ragged.txt", "group,varname_,x,y\n" + body);
        var error = Assert.Throws<Exception>(() => new TextDataFileReader(ragged));
        Assert.Contains("line 3", error.Message);
    }
}
