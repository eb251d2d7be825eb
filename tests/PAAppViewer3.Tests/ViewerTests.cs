/*
 * Opens generated output documents in the viewer form and checks what a user sees: the model,
 * group and section trees, switching models, exporting to another program, changing decimal
 * places, and splitting wide matrices into column blocks. Open writes the document to a fixed temp
 * file, starts the viewer, and pumps Windows messages until the model tree fills; each test then
 * drives the form's controls and closes the form in finally. Helpers walk the tree recursively and
 * the HTML DOM by its ntype attributes. Tests run one at a time because they share that temp file,
 * the form held by Module1.frmMain, and the static Config.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using mshtml;
using PAAppViewer3;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// The viewer as the main program joins it (CAAViewer3), on a small output document laid out as
/// the packager writes it: a top element, one group, two models with estimates and a matrix of
/// five columns, and the variable labels.
/// </summary>
public class ViewerTests
{
    /// <summary>
    /// Builds a 5×5 matrix whose cell at row r, column c stores x = "r.c45678" and shows "r.c46",
    /// so the tests can tell where each cell sits after repartitioning; for example row 1, column 5
    /// shows "1.546".
    /// </summary>
    private static string Matrix(string model)
    {
        string[] v = { "a", "b", "c", "d", "e" };
        string s = "<div ntype=\"ppml\" nodecaption=\"Implied Covariances\"><h2>Implied Covariances - " + model + "</h2>" +
                   "<table summary=\"x\"><colgroup><col />" + string.Concat(v.Select(c => "<col />")) + "</colgroup>" +
                   "<thead><tr><td></td>" + string.Concat(v.Select(c => "<td><span vname=\"" + c + "\">" + c + "</span></td>")) + "</tr></thead><tbody>";
        for (int r = 0; r < v.Length; r++)
        {
            s += "<tr><td><span vname=\"" + v[r] + "\">" + v[r] + "</span></td>";
            for (int c = 0; c < v.Length; c++) s += "<td x=\"" + (r + 1) + "." + (c + 1) + "45678\">" + (r + 1) + "." + (c + 1) + "46</td>";
            s += "</tr>";
        }
        return s + "</tbody></table></div>";
    }

    private static string Model(string name)
    {
        // One model is nested as model, group, estimates, and then scalars holding a single
        // variance (x = 0.123456 shown as ".123") and matrices holding the matrix above.
        return "<div ntype=\"model\" nodecaption=\"" + name + "\"><h2>" + name + "</h2>" +
               "<div ntype=\"group\" nodecaption=\"Group number 1\">" +
               "<div ntype=\"estimates\" nodecaption=\"Estimates\"><h2>Estimates</h2>" +
               "<div ntype=\"scalars\" nodecaption=\"Scalars\"><div nodecaption=\"Variances\"><h2>Variances</h2>" +
               "<table><colgroup><col /><col /></colgroup><tbody><tr><td>a</td><td x=\"0.123456\">.123</td></tr></tbody></table></div></div>" +
               "<div ntype=\"matrices\" nodecaption=\"Matrices\">" + Matrix(name) + "</div></div></div></div>";
    }

    /// <summary>
    /// The default cell rule has both left and right padding; one test passes a rule with right
    /// padding only.
    /// </summary>
    private static Formclass_frmMain Open(string cellRule = "TD { padding-left: 5pt; padding-right: 5pt; }")
    {
        string file = Path.Combine(Path.GetTempPath(), "viewertest.ZenraraOutput");
        File.WriteAllText(file,
            "<!DOCTYPE html>\n<html lang=\"en\">\n  <head>\n    <meta charset=\"utf-8\" />\n    <title>viewertest</title>\n" +
            "    <style>" + cellRule + "\n.B2 { border-bottom-style: solid; }\ntable { border-style: none; }</style>\n  </head>\n  <body>\n" +
            "    <div nodecaption=\"viewertest.amw\" ntype=\"top\" version=\"10\" decimals=\"3\">\n      <h1>viewertest.amw</h1>\n" +
            "      <div ntype=\"globalsummary\" nodecaption=\"Analysis Summary\"><h2>Analysis Summary</h2></div>\n" +
            "      <div ntype=\"groups\" nodecaption=\"Groups\"><div ntype=\"group\" nodecaption=\"Group number 1\">" +
            "<div nodecaption=\"Notes for Group\"><h2>Notes for Group</h2></div></div></div>\n" +
            "      <div ntype=\"models\" nodecaption=\"Models\">\n        " + Model("Default model") + "\n        " + Model("Model 2") + "\n      </div>\n" +
            "      <span vlc=\"variablelabels\"><span vlc=\"groupvariablelabels\" groupname=\"Group number 1\">" +
            "<varlab vname=\"a\" vlabel=\"Anxiety\" /><varlab vname=\"b\" vlabel=\"Boredom\" /></span></span>\n    </div>\n  </body>\n</html>\n");
        // The viewer fills the shared Module1.frmMain form, which is then read from there.
        new CAAViewer3(false, file);
        Formclass_frmMain f = Module1.frmMain;
        // Waits at most about five seconds (500 × 10 ms) for the model tree to fill, processing
        // messages so the document can load.
        for (int i = 0; i < 500 && f.TreeModels.Nodes.Count == 0; i++)
        {
            Application.DoEvents();
            Thread.Sleep(10);
        }
        Application.DoEvents();
        return f;
    }

    /// <summary>
    /// Depth-first search that returns the first node with the given text at any depth, or null.
    /// </summary>
    private static TreeNode Find(TreeNodeCollection nodes, string text)
    {
        foreach (TreeNode n in nodes)
        {
            if (n.Text == text) return n;
            TreeNode found = Find(n.Nodes, text);
            if (found != null) return found;
        }
        return null;
    }

    /// <summary>
    /// Climbs parentElement until an element has the requested ntype; returns null if no ancestor
    /// has it.
    /// </summary>
    private static IHTMLElement Ancestor(IHTMLElement e, string ntype)
    {
        while (e != null && ModUtilities.GetTheAttribute(e, "ntype") != ntype) e = e.parentElement;
        return e;
    }

    private static IHTMLElement[] Tables(IHTMLElement matrix)
    {
        // Only direct table children count, so nested elements are not picked up as extra blocks.
        return matrix.children.Cast<IHTMLElement>().Where(e => e.tagName.ToLower() == "table").ToArray();
    }

    private static IHTMLElement FirstMatrix(Formclass_frmMain f)
    {
        // The first "ppml" div belongs to the first model, "Default model".
        return f.GetBodyNode().getElementsByTagName("div").Cast<IHTMLElement>().First(e => ModUtilities.GetTheAttribute(e, "ntype") == "ppml");
    }

    [Fact]
    public void TreesAreBuiltAndANodeShowsItsSectionForTheSelectedModel()
    {
        Formclass_frmMain f = Open();
        try
        {
            Assert.Equal(new[] { "Default model", "Model 2" }, f.TreeModels.Nodes.Cast<TreeNode>().Select(n => n.Text));
            Assert.Equal(new[] { "Group number 1" }, f.TreeGroups.Nodes.Cast<TreeNode>().Select(n => n.Text));
            TreeNode root = f.TreeMatrix.Nodes[0];
            Assert.Equal("viewertest.amw", root.Text);
            // The section tree lists Estimates only once, although the document has two models;
            // the model is chosen in TreeModels instead.
            Assert.Equal(new[] { "Analysis Summary", "Notes for Group", "Estimates" }, root.Nodes.Cast<TreeNode>().Select(n => n.Text));
            // The bootstrap tree stays empty for this document.
            Assert.Equal(0, f.TreeBoot.Nodes.Count);

            f.TreeMatrix.SelectedNode = Find(f.TreeMatrix.Nodes, "Implied Covariances");
            // Selecting a section node records the element it shows; its model ancestor says which
            // model is displayed.
            IHTMLElement first = Ancestor(f.gMostRecentlyClickedElement, "model");
            Assert.Equal("Default model", ModUtilities.GetTheAttribute(first, "nodecaption"));
            // Changing the model keeps the same section selected, now inside Model 2.
            f.TreeModels.SelectedNode = f.TreeModels.Nodes[1];
            IHTMLElement second = Ancestor(f.gMostRecentlyClickedElement, "model");
            Assert.Equal("Model 2", ModUtilities.GetTheAttribute(second, "nodecaption"));
            // The other model's content is hidden by inline display, not removed.
            Assert.Equal("none", first.style.display);
            Assert.Equal("", second.style.display);
        }
        finally
        {
            f.Close();
        }
    }

    [Fact]
    public void OpenInAnotherProgramSavesTheWholeOutputWhenTheTreeIsScrolled()
    {
        Formclass_frmMain f = Open();
        try
        {
            f.TreeMatrix.ExpandAll();
            // Scrolling the tree so the document's start is off screen must not shorten what gets
            // exported.
            f.TreeMatrix.TopNode = Find(f.TreeMatrix.Nodes, "Implied Covariances");
            // ButtonOpenGeneric is private, so it is invoked through reflection.
            typeof(Formclass_frmMain).GetMethod("ButtonOpenGeneric", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(f, new object[] { "true" });
            // The export is identified as the most recently written .html file in the temp folder.
            FileInfo saved = new DirectoryInfo(ClassLibrary1.GetPaths.ZenraraTemp()).GetFiles("*.html").OrderBy(x => x.LastWriteTimeUtc).Last();
            string html = File.ReadAllText(saved.FullName);
            Assert.Contains("Analysis Summary", html);
            // No section hidden for the model switch may stay hidden in the exported copy.
            Assert.DoesNotContain("display: none", html);
        }
        finally
        {
            f.Close();
        }
    }

    [Fact]
    public void DecimalsRewriteTheShownNumbersFromX()
    {
        Formclass_frmMain f = Open();
        try
        {
            IHTMLElement cell = f.GetBodyNode().getElementsByTagName("td").Cast<IHTMLElement>().First(e => ModUtilities.GetTheAttribute(e, "x") == "0.123456");
            // Index i shows i + 1 decimals: index 4 rounds x = 0.123456 to five places, ".12346",
            // with the leading zero dropped.
            f.ComboBoxDecimals.SelectedIndex = 4;
            Assert.Equal(".12346", cell.innerText);
            f.ComboBoxDecimals.SelectedIndex = 0;
            // Numbers are rewritten from the stored x value rather than the shown text, so moving
            // to fewer decimals still rounds correctly.
            Assert.Equal(".1", cell.innerText);
            // The chosen decimals are kept in the static Config, shared across forms.
            Assert.Equal(1, Formclass_frmMain.Config.DecimalPlaces);
        }
        finally
        {
            f.Close();
        }
    }

    [Fact]
    public void AWideMatrixIsPartitionedAndJoinedAgain()
    {
        Formclass_frmMain f = Open();
        try
        {
            IHTMLElement matrix = FirstMatrix(f);
            string before = Tables(matrix)[0].innerText;
            // Index 2 allows two data columns per block, so five columns split 2, 2, 1.
            f.ComboBoxColumns.SelectedIndex = 2;
            IHTMLElement[] blocks = Tables(matrix);
            Assert.Equal(3, blocks.Length);
            // Each colgroup also has the row-label column, giving 3, 3 and 2 col elements.
            Assert.Equal(new[] { 3, 3, 2 }, blocks.Select(t => ((IHTMLElement)((IHTMLDOMNode)t).firstChild).children.length));
            Assert.Equal("first", ModUtilities.GetTheAttribute(blocks[0], "partition"));
            Assert.Equal("last", ModUtilities.GetTheAttribute(blocks[2], "partition"));
            // Row item 0 is the header, so item(1) is the first data row, and children item(1) is
            // the block's only data column, column 5: "1.546".
            Assert.Equal("1.546", blocks[2].getElementsByTagName("tr").item(1).children.item(1).innerText);

            // Index 0 joins the blocks back into one table.
            f.ComboBoxColumns.SelectedIndex = 0;
            blocks = Tables(matrix);
            Assert.Single(blocks);
            Assert.Equal("", ModUtilities.GetTheAttribute(blocks[0], "partition"));
            // After rejoining, the table's text is the same as before splitting.
            Assert.Equal(before, blocks[0].innerText);
        }
        finally
        {
            f.Close();
        }
    }

    [Fact]
    public void AReportWhoseCellRuleHasNoLeftPaddingStillLoads()
    {
        // A cell rule without padding-left must not stop the document from loading.
        Formclass_frmMain f = Open("TD { padding-right: 5pt; }");
        try
        {
            Assert.Equal(new[] { "Default model", "Model 2" }, f.TreeModels.Nodes.Cast<TreeNode>().Select(n => n.Text));
            // With padding-left missing, the spacing combo still selects index 5, and table rules
            // stay on.
            Assert.Equal(5, f.ComboBoxSpacing.SelectedIndex);
            Assert.True(f.ButtonTableRules.Checked);
        }
        finally
        {
            f.Close();
        }
    }
}
