/*
 * Fills the data viewer's table list, either from a connection's schema or from Excel sheets that
 * have been read into a DataSet. It also adds or strips the trailing '$' or ':' found on provider
 * table names. DisplayListOfTables sets the shared static flags from the first table name, lists
 * every name without its suffix, and selects the requested table or the only one. ExcelSchema
 * turns the DataSet built by ReadExcelSheets into a schema table with the same columns as the
 * provider's.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Windows.Forms;
using ClassLibrary1;
using System.Linq;
using System.Data.OleDb;
using LibraryColorAccess;
using System.Data;


namespace WellaVik
{
  static class Module1
  {
    public static CContextHelper ContextHelper;
    /// <summary>
    /// DisplayListOfTables sets both flags by looking only at the first schema row.
    /// </summary>
    public static bool TableNamesHaveTrailingDollar  = false;
    public static bool TableNamesHaveTrailingColon = false;
    public static CProfile Prof = new CProfile();

    public static Control ThisControl;

    public static string TheFileName;

    public static void DisplayListOfTables(Formclass_DataViewer2 frmDataViewer, OleDbConnection aConnection, string LGivenTableName)
    {
      var List1 = frmDataViewer.List1;
      List1.Items.Clear();
      List1.SelectedIndex = -1;
      string titleTableName = RemoveAnyTrailingDollarOrColon(LGivenTableName);
      // Sheets already read into data1_ExcelSheets are used first; otherwise the list comes from
      // the connection's "tables" schema, which has table_name and TABLE_TYPE columns.
      DataTable dt = frmDataViewer.data1_ExcelSheets != null ? ExcelSchema(frmDataViewer.data1_ExcelSheets) : aConnection.GetSchema("tables"); // as I recall this is some kind of odd way to get the schema of the file
                                                      // anyway, it sets a "table" to the values of the schema
      short iii = checked((short)dt.Rows.Count);

      // The checked cast above throws OverflowException if there are more than 32767 schema rows.
      if (iii == 0)
      {
        MessageBox.Show(Rr.XrMacro("264_Either the file, %1, does not exist or it contains no data tables.", frmDataViewer.data1_DatabaseName));
      }
      else
      {
        // Names ending in either "$" or "$'" count as dollar-suffixed, so both Sheet1$ and
        // 'Sheet1$' match.
        TableNamesHaveTrailingDollar = (dt.Rows[0]["table_name"].ToString().EndsWith("$") || dt.Rows[0]["table_name"].ToString().EndsWith("$'"));
        TableNamesHaveTrailingColon = (dt.Rows[0]["table_name"].ToString().EndsWith(":"));

        for (int i = 0; i < iii; i++)
        {
          // Schema rows of any other type, such as views, are skipped.
          if (string.Equals(Convert.ToString(dt.Rows[i]["TABLE_TYPE"]), "TABLE", StringComparison.OrdinalIgnoreCase))
          {
            string titleTableName1 = RemoveAnyTrailingDollarOrColon(Convert.ToString(dt.Rows[i]["table_name"]));
            List1.Items.Add(titleTableName1);
            // Both names are compared without their suffix and ignoring case, so a request for
            // "sheet1" matches the schema name "Sheet1$".
            if (string.Equals(titleTableName, titleTableName1, StringComparison.OrdinalIgnoreCase))
            {
              List1.SelectedIndex = List1.Items.Count - 1;
            }
          }
        }


        // An empty requested name means no table was asked for, so no message is shown.
        if (List1.SelectedIndex == -1)
        {
          if (!string.IsNullOrEmpty(titleTableName))
          {
            MessageBox.Show(Rr.XrMacro2("265_There is no table called %1 in the file, %2.", titleTableName, frmDataViewer.data1_DatabaseName));
          }
        }


        // When only one table exists it is selected, even if a different name was requested and
        // reported missing.
        if (List1.Items.Count == 1)
        {
          List1.SelectedIndex = 0;
        }
      }
    }
  

  /// <summary>
  /// Reads every sheet of an Excel workbook as the Excel OLE DB provider gives it with HDR=No:
  /// one table per sheet, named "sheet$", columns F1, F2, ..., the sheet's first row as row 0.
  /// </summary>
  public static DataSet ReadExcelSheets(string fileName)
  {
    var sheets = new DataSet();
    using (var stream = System.IO.File.OpenRead(fileName))
    using (var reader = ExcelDataReader.ExcelReaderFactory.CreateReader(stream))
    {
      do
      {
        // The "$" suffix copies the provider's sheet naming, so these names go through the same
        // suffix stripping before display.
        DataTable table = sheets.Tables.Add(reader.Name + "$");
        // Columns are named F1 for index 0, F2 for index 1, and so on, so cell values are placed
        // by position.
        for (int i = 0; i < reader.FieldCount; i++)
        {
          table.Columns.Add("F" + (i + 1), typeof(object));
        }
        while (reader.Read())
        {
          DataRow row = table.NewRow();
          for (int i = 0; i < reader.FieldCount; i++)
          {
            row[i] = reader.GetValue(i) ?? DBNull.Value;
          }
          table.Rows.Add(row);
        }
      } while (reader.NextResult());
    }
    // Marks every row as Unchanged, so the DataSet reports no pending edits.
    sheets.AcceptChanges();
    return sheets;
  }

  /// <summary>
  /// The provider's table list ("tables" schema) for the sheets read by ReadExcelSheets.
  /// </summary>
  private static DataTable ExcelSchema(DataSet sheets)
  {
    var schema = new DataTable();
    schema.Columns.Add("table_name");
    schema.Columns.Add("TABLE_TYPE");
    foreach (DataTable table in sheets.Tables)
    {
      schema.Rows.Add(table.TableName, "TABLE");
    }
    return schema;
  }

  public static string RemoveAnyTrailingDollarOrColon(string sss)
  {
    // Only one character is removed, so "a$$" becomes "a$" and "Sheet1$'" is returned unchanged.
    if (sss.Length == 0)
    {
      return sss;
    }
    if (sss.EndsWith("$") || sss.EndsWith(":"))
    {
      return sss.Substring(0, sss.Length - 1);
    }
    return sss;
  }

  public static string AddTrailingDollarIfNeeded(string S)
  {
    string result;
    if (S.Length == 0)
    {
      result = "$";
    }
    else if (S.EndsWith("$"))
    {
      result = S;
    }
    else if (S.EndsWith("$'"))
    {
      // A name already ending in "$'" is returned unchanged, without a second suffix.
      result = S;
    }
    else
    {
      result = S + "$";
    }
    return result;
  }

  public static string AddTrailingColonIfNeeded(string S)
  {
    string result;
    // Only the last character is checked: "Sheet1" becomes "Sheet1:" and "Sheet1:" stays the same.
    if (string.Equals(S.Substring(S.Length - 1), ":", StringComparison.OrdinalIgnoreCase))
    {
      result = S;
    }
    else
    {
      result = S + ":";
    }
    return result;
  }
}
}
