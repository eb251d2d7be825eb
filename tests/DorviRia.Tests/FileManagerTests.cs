/*
 * Opens the file manager form on a temporary folder of made-up files and reads its private list,
 * text box and button by reflection. MakeFolder writes the files. Open points the shared viewer
 * path at the folder before the form is made, then shows the form. Field fetches a control by its
 * field name. The Summary text is a data summary that one test lists and the other describes.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

public class FileManagerTests
{
    // A data summary (version 5): data file, table, selection on group = A, variables id and score, times,
    // some missing values, a failed saturated fit and an independence fit of -12.5.
    private const string Summary = "5\npeople.csv\n\n1\ngroup\n1\nA\n2\nid\nscore\n2026-01-01\n2026-01-01\n2\n1\n0\n2\n-12.5\n";

    private static string MakeFolder(params string[] nameAndText)
    {
        // A GUID folder on each call means the list holds only the files written here.
        string dir = Path.Combine(Path.GetTempPath(), "DorviRiaTests_" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(dir);
        // The arguments come in name and text pairs, so i steps by two.
        for (int i = 0; i < nameAndText.Length; i += 2)
        {
            File.WriteAllText(Path.Combine(dir, nameAndText[i]), nameAndText[i + 1]);
        }
        return dir;
    }

    /// <summary>Opens the file manager on the folder, as dorviriacli does, without waiting for it to close.</summary>
    private static Form Open(string dir)
    {
        // The folder is set before the form is created and shown, because Open gives the form no
        // other path.
        ClassLibrary1.CPDViewerPath.SetValue(dir);
        // The form type is found by its full name in the assembly that holds DorviRia.FileManager
        // and is made with its parameterless constructor.
        var form = (Form)Activator.CreateInstance(typeof(DorviRia.FileManager).Assembly.GetType("DorviRia.Formclass_frmFileManager"));
        form.Show();
        // Lets pending window messages run so the list is filled before the test reads it.
        Application.DoEvents();
        return form;
    }

    private static T Field<T>(Form form, string name)
    {
        // Looks up instance fields of either access; a wrong name makes GetField return null, and
        // the GetValue call on it then fails the test.
        return (T)form.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(form);
    }

    [Fact]
    public void ListsOldAndRenamedKindsWithTheirNotes()
    {
        string dir = MakeFolder("people.ZenraraP", Summary, "people.csv", "id,score\n1,2\n",
            "model.amw", "x", "model.ZenraraOutput", "x", "lonely.ZenraraMatrices", "x", "old.amo", "short",
            "old.ZenraraP", "4\n", "notes.txt", "x");
        Form form = Open(dir);
        try
        {
            // Rows are keyed by name and kind and valued by the notes column (SubItems[3]);
            // ToDictionary throws if two rows share a key.
            var rows = Field<ListView>(form, "ListView1").Items.Cast<ListViewItem>()
                .ToDictionary(i => i.Text + "|" + i.SubItems[1].Text, i => i.SubItems[3].Text);

            // The folder holds eight files but the list shows six rows, because people.csv and
            // notes.txt are not listed.
            Assert.Equal(6, rows.Count);
            Assert.Equal("", rows["people|Data Summary"]);
            Assert.Equal("", rows["model|Path Diagram"]);
            Assert.Equal("", rows["model|Text Output"]);
            // No model file of the same name goes with this matrix file.
            Assert.Equal("Orphan", rows["lonely|Matrix Representation"]);
            // old.amo holds only "short", so it is listed as the older text output kind with a
            // format note.
            Assert.Equal("Invalid format", rows["old|Text Output (v4)"]);
            Assert.Equal("Invalid format", rows["old|Data Summary"]);
        }
        finally
        {
            form.Close();
        }
    }

    [Fact]
    public void DescribesTheSelectedDataSummary()
    {
        string dir = MakeFolder("people.ZenraraP", Summary, "people.csv", "id,score\n1,2\n");
        Form form = Open(dir);
        try
        {
            ListView list = Field<ListView>(form, "ListView1");
            // Selecting the only row fills TextDescribe once the pending messages have run.
            list.Items[0].Selected = true;
            Application.DoEvents();
            string text = Field<TextBox>(form, "TextDescribe").Text;

            // The data file named in the summary is taken relative to the folder shown.
            Assert.StartsWith("Statistics calculated from " + dir, text);
            Assert.Contains("people.csv.", text);
            Assert.Contains("cases for which group = A.", text);
            Assert.Contains("following variables: id, score.", text);
            Assert.Contains("There are some missing values.", text);
            Assert.Contains("failed attempt to fit the saturated model", text);
            Assert.Contains("For the independence model, 'Function of log-likelihood' = -12.5", text);
            Assert.True(Field<Button>(form, "cmdOpen").Enabled);
        }
        finally
        {
            form.Close();
        }
    }
}
