/*
 * Checks the output comparer on small hand-written output documents. Two files with the same
 * estimate match, and a changed number makes them differ and is named in the mismatch description.
 * A br that wraps text compares equal to an empty br followed by that text.
 */
using System.IO;
using PZenraraOutputComparer;
using Xunit;

public class OutputComparerTests
{
    private static string WriteOutput(string name, string estimate)
    {
        string file = Path.Combine(Path.GetTempPath(), name + ".ZenraraOutput");
        // The estimate appears both as an attribute and as cell text, so a changed number differs
        // in both places.
        File.WriteAllText(file,
            "<html><head><title>" + name + "</title></head><body><div ntype=\"top\" language=\"English\">" +
            "<table><tr><th>Estimate</th><td x=\"" + estimate + "\">" + estimate + "</td></tr></table></div></body></html>");
        return file;
    }

    [Fact]
    public void SameDocumentMatchesAndADifferingNumberDoesNot()
    {
        var comparer = new ComClassZenraraOutputComparer();
        string a = WriteOutput("a", "0.5123");
        string b = WriteOutput("b", "0.5123");
        string c = WriteOutput("c", "0.7123");

        Assert.True(comparer.FilesMatch(a, b));
        Assert.False(comparer.FilesMatch(a, c));
        Assert.Contains("0.7123", comparer.GetMismatchDescription());
    }

    [Fact]
    public void EveryBrWrappingTextComparesLikeAnEmptyBrAndItsText()
    {
        string a = Path.Combine(Path.GetTempPath(), "br1.ZenraraOutput");
        string b = Path.Combine(Path.GetTempPath(), "br2.ZenraraOutput");
        File.WriteAllText(a, "<html><head><title>a</title></head><body><p>x<br>one</br><br>two</br></p></body></html>");
        // In b every br is empty; in a each br wraps the word that follows it.
        File.WriteAllText(b, "<html><head><title>b</title></head><body><p>x<br/>one<br/>two</p></body></html>");

        Assert.True(new ComClassZenraraOutputComparer().FilesMatch(a, b));
    }
}
