/*
 * Opens the data viewer form on a preset comma file and reads its private grid by reflection. It
 * checks the window title, the row count, the column names, a quoted cell that contains a comma,
 * and right alignment for the numeric id column against left alignment for text.
 */
using System.IO;
using System.Windows.Forms;
using WellaVik;
using Xunit;

public class DataViewerTests
{
    [Fact]
    public void PresetTextFileIsShownInTheGridWithNumbersToTheRight()
    {
        string file = Path.Combine(Path.GetTempPath(), "WellaVikTests_grid.csv");
        File.WriteAllText(file, "id,name\n1,\"Smith, Ann\"\n2,Bob\n");
        var viewer = new Formclass_DataViewer2();
        viewer.PresetFileAndTable(file, "");
        viewer.Show();
        try
        {
            // The grid is a private field, so reflection is the only way to reach it.
            var grid = (DataGridView)typeof(Formclass_DataViewer2).GetField("DataGridView1", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).GetValue(viewer);
            Assert.Equal("WellaVikTests_grid.csv", viewer.Text);
            Assert.Equal(2, grid.RowCount);
            Assert.Equal("name", grid.Columns[1].Name);
            Assert.Equal("Smith, Ann", grid[1, 0].Value);
            Assert.Equal(DataGridViewContentAlignment.MiddleRight, grid.Columns[0].DefaultCellStyle.Alignment);
            Assert.Equal(DataGridViewContentAlignment.MiddleLeft, grid.Columns[1].DefaultCellStyle.Alignment);
        }
        finally
        {
            viewer.Close();
        }
    }
}
