namespace LD
{
    public partial class CDbfile
    {
        /// <summary>Opens the data viewer (011) on a data file and table.</summary>
        public static void DBFileDataViewer(string fileName, string tableName)
        {
            WellaVik.Formclass_DataViewer2 viewer = new WellaVik.Formclass_DataViewer2();
            viewer.PresetFileAndTable(fileName, tableName);
            viewer.Show();
        }
    }
}
