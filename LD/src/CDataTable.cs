/*
 * Loads one table of a text file, a workbook sheet or an R data frame into memory as strings, so
 * that CDbfile can walk its cases by row index. Each reader fills Names from the first row or from
 * the data frame's column names, and appends each case through AddRow. It then calls Finish, which
 * sets the per-column Numeric and Width arrays and records the file's full path and write time.
 * Because AddRow pads short rows and replaces nulls with "", Finish and later lookups can index
 * any column of any row. TryNumber is the one test of whether a cell is a number, here and in
 * CDbfile.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using ClassLibrary1;
using ExcelDataReader;

namespace LD
{
    /// <summary>
    /// The cells of one data table held in memory: names from the first row, then one string array
    /// per case. A column is numeric when every non-blank cell in it is a number.
    /// </summary>
    internal class CDataTable
    {
        /// <summary>
        /// Column position plus 1 is the variable's 1-based index used by CDbfile.
        /// </summary>
        internal string[] Names;
        internal bool[] Numeric;
        /// <summary>
        /// Longest cell length per column, taken from the data rows only, not the name; CDbfile
        /// uses it as a character variable's VType.
        /// </summary>
        internal int[] Width;
        internal List<string[]> Rows = new List<string[]>();
        internal string FileName = "";
        internal string TableName = "";
        /// <summary>
        /// UTC write time taken in Finish; AdbOpenReopen rereads the file when the file's current
        /// time differs from it.
        /// </summary>
        internal DateTime Written;

        /// <summary>True for the moments layout, whose first two columns are rowtype_ and varname_.</summary>
        internal bool IsMoments
        {
            get
            {
                return Names.Length >= 2 && string.Equals(Names[0], "rowtype_", StringComparison.OrdinalIgnoreCase)
                    && string.Equals(Names[1], "varname_", StringComparison.OrdinalIgnoreCase);
            }
        }

        /// <summary>The sample size of a moments file: the first value on its n row.</summary>
        internal int MomentsSampleSize()
        {
            foreach (string[] row in Rows)
            {
                double n;
                // The value sits in column 2 because columns 0 and 1 hold rowtype_ and varname_;
                // the first n row whose value parses wins. Convert.ToInt32 rounds to even, so 2.5
                // gives 2.
                if (string.Equals(row[0], "n", StringComparison.OrdinalIgnoreCase) && row.Length > 2 && TryNumber(row[2], out n))
                {
                    return Convert.ToInt32(n);
                }
            }
            return 0;
        }

        internal static bool TryNumber(string s, out double x)
        {
            // The invariant culture is tried first, so "1.5" parses everywhere. The current
            // culture is tried next, so "1,5" also parses where the comma is the decimal
            // separator.
            return double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out x)
                || double.TryParse(s, NumberStyles.Float, CultureInfo.CurrentCulture, out x);
        }

        /// <summary>Tab, comma or semicolon delimited text (the first line decides), names on the first line, quoted fields allowed.</summary>
        internal static CDataTable ReadText(string path)
        {
            string firstLine;
            // The first line is read on its own, detecting the encoding from any byte order mark,
            // so that the delimiter is known before the parser opens; an empty file gives "".
            using (StreamReader r = new StreamReader(path, System.Text.Encoding.Default, true))
            {
                firstLine = r.ReadLine() ?? "";
            }
            CDataTable t = new CDataTable();
            using (Microsoft.VisualBasic.FileIO.TextFieldParser p = new Microsoft.VisualBasic.FileIO.TextFieldParser(path, System.Text.Encoding.Default, true))
            {
                p.SetDelimiters(ModuleSchema.Schema_DelimiterFromFirstLine(firstLine));
                p.HasFieldsEnclosedInQuotes = true;
                // Counts records with the header as 1, so the number in the mismatch message
                // counts from the names row.
                int line = 0;
                while (!p.EndOfData)
                {
                    string[] fields;
                    try
                    {
                        fields = p.ReadFields();
                    }
                    catch (Exception)
                    {
                        // The parser's own ErrorLineNumber is reported here, since the local count
                        // has not advanced for the failing record.
                        throw new Exception(Rr.XrMacro2("12149_An error occurred while reading line number %1 in the file %2.", p.ErrorLineNumber.ToString(), path));
                    }
                    line++;
                    if (t.Names == null)
                    {
                        t.Names = fields;
                        continue;
                    }
                    // Rows of the moments layout are shorter than the header (lower triangle).
                    if (fields.Length > t.Names.Length || (fields.Length < t.Names.Length && !t.IsMoments))
                    {
                        throw new Exception(Rr.XrMacro2("12148_In the file %1, the number of values in line %2 does not match the number of variable names in line 1.", path, line.ToString()));
                    }
                    // A short moments row, such as the cov row of the first of three variables
                    // under a five-column header, is padded to five cells by AddRow.
                    t.AddRow(fields);
                }
            }
            t.Finish(path);
            return t;
        }

        /// <summary>
        /// One sheet of a workbook, names on its first row. An empty table name takes the first
        /// sheet; sheet names carry a trailing '$', as workbook tables are named elsewhere.
        /// </summary>
        internal static CDataTable ReadExcel(string path, string tableName)
        {
            CDataTable t = new CDataTable();
            // Trailing dollars are stripped so "Sheet1$" matches the reader's "Sheet1".
            string wanted = Su.RemoveAnyTrailingDollars(tableName ?? "");
            using (FileStream stream = File.Open(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            using (IExcelDataReader reader = ExcelReaderFactory.CreateReader(stream))
            {
                do
                {
                    if (wanted.Length > 0 && !string.Equals(reader.Name, wanted, StringComparison.OrdinalIgnoreCase))
                    {
                        // In a do-while, continue jumps to NextResult, moving to the next sheet;
                        // if none matches, Names stays null and the exception below is thrown.
                        continue;
                    }
                    t.TableName = reader.Name + "$";
                    while (reader.Read())
                    {
                        string[] fields = new string[reader.FieldCount];
                        bool empty = true;
                        for (int i = 0; i < fields.Length; i++)
                        {
                            object v = reader.GetValue(i);
                            // Doubles use the "R" format in the invariant culture so TryNumber
                            // reads back the same value.
                            fields[i] = v is double d ? d.ToString("R", CultureInfo.InvariantCulture) : Convert.ToString(v, CultureInfo.InvariantCulture) ?? "";
                            empty &= fields[i].Length == 0;
                        }
                        if (t.Names == null)
                        {
                            // The first row read becomes the names even if its cells are blank.
                            t.Names = fields;
                        }
                        else if (!empty)
                        {
                            // Resizing pads a short row and also drops cells beyond the header,
                            // whereas ReadText throws on a row with too many fields.
                            Array.Resize(ref fields, t.Names.Length);
                            t.AddRow(fields);
                        }
                    }
                    // Only the first matching sheet is read.
                    break;
                } while (reader.NextResult());
            }
            if (t.Names == null)
            {
                throw new Exception(Rr.XrMacro("12025_The file, %1, could not be opened.", path + " : " + wanted));
            }
            t.Finish(path);
            return t;
        }

        /// <summary>
        /// A data frame of an R file, read by R: an .rds file's object, or the object of an .RData
        /// file that the table names (its first object when none is named).
        /// </summary>
        internal static CDataTable ReadR(string path, string tableName)
        {
            RDotNet.REngine re = RReader.GetREngine(false, path);
            if (re == null)
            {
                throw new Exception(RReader.GetErrorMessageRNotFound(path));
            }
            // Backslashes become forward slashes and single quotes are escaped so the path forms a
            // valid quoted R string.
            string file = "'" + path.Replace("\\", "/").Replace("'", "\\'") + "'";
            string name = "'" + Su.RemoveAnyTrailingDollars(tableName ?? "").Replace("'", "\\'") + "'";
            RDotNet.SymbolicExpression x = string.Equals(Path.GetExtension(path), ".rds", StringComparison.OrdinalIgnoreCase)
                ? re.Evaluate("readRDS(" + file + ")")
                : re.Evaluate("local({ n <- load(" + file + "); get(if (nchar(" + name + ") > 0) " + name + " else n[1]) })");
            if (!x.IsDataFrame())
            {
                throw new Exception(Su.Macro(Rr.NoTranslate("%1 does not contain a data frame."), path));
            }
            RDotNet.DataFrame df = x.AsDataFrame();
            CDataTable t = new CDataTable { Names = df.ColumnNames, TableName = tableName ?? "" };
            for (int i = 0; i < df.RowCount; i++)
            {
                string[] fields = new string[df.ColumnCount];
                for (int j = 0; j < fields.Length; j++)
                {
                    object v = df[i, j];
                    // A NaN cell becomes blank, which AdbGetValueNumericByIndexM turns into the
                    // missing value.
                    fields[j] = v is double d ? (double.IsNaN(d) ? "" : d.ToString("R", CultureInfo.InvariantCulture)) : Convert.ToString(v, CultureInfo.InvariantCulture);
                }
                t.AddRow(fields);
            }
            t.Finish(path);
            return t;
        }

        private void AddRow(string[] fields)
        {
            if (fields.Length < Names.Length)
            {
                // Resize fills new cells with null; the loop below turns them into "".
                Array.Resize(ref fields, Names.Length);
            }
            for (int i = 0; i < fields.Length; i++)
            {
                fields[i] = fields[i] ?? "";
            }
            Rows.Add(fields);
        }

        private void Finish(string path)
        {
            // Names is still null for a text file with no records, so the table ends with zero
            // variables and zero cases.
            Names = Names ?? new string[0];
            Numeric = new bool[Names.Length];
            Width = new int[Names.Length];
            for (int j = 0; j < Names.Length; j++)
            {
                // A column starts numeric and turns character at its first non-blank cell that is
                // not a number. For example, "1", "", "x" gives false, while an all-blank column
                // stays numeric.
                Numeric[j] = true;
                foreach (string[] row in Rows)
                {
                    double x;
                    Width[j] = Math.Max(Width[j], row[j].Length);
                    if (row[j].Trim().Length > 0 && !TryNumber(row[j], out x))
                    {
                        Numeric[j] = false;
                    }
                }
            }
            FileName = Path.GetFullPath(path);
            Written = File.GetLastWriteTimeUtc(path);
        }
    }
}
