/*
 * Reads delimited text data files and helps pick a data file by format. TextDataFileReader first
 * scans the whole file to find the delimiter, the column count, the data row count, the variable
 * names and which columns hold only numeric or empty values. It then reopens the file with a
 * parser placed past the header, so callers pull rows one at a time. GetValue reads from the row
 * last fetched by ReadFields. A static module maps connect strings (format names) to file
 * extensions and back, and builds an open-file dialog whose filter lists the formats on offer.
 * Small helpers show a wait cursor for an object's lifetime and split a string into tokens.
 */
using ClassLibrary1;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.FileIO;
using RDotNet;
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Data;
using System.Drawing;
using System.IO;
using System.Text;
using Font = System.Drawing.Font;

namespace WellaVik
{
	public class TextDataFileReader
	{
		public static TextDataFileReader TheTextDataFileReader;

		/// <summary>
		/// Parser kept open between calls, with the header already consumed by the constructor;
		/// CloseFile sets it to null.
		/// </summary>
		private Microsoft.VisualBasic.FileIO.TextFieldParser afile;

		private readonly string m_delimiter;

		private readonly int m_nColumns;

		private readonly int m_nRows;

		/// <summary>
		/// One flag per header column, true while every nonempty value seen in that column passes
		/// NumericHelper.IsNumeric.
		/// </summary>
		private readonly bool[] m_typeNumeric;

		private readonly string[] variableNames = null;

		/// <summary>
		/// Row most recently returned by ReadFields; it stays null until the first call.
		/// </summary>
		private string[] values = null;

        public TextDataFileReader(string filePath)
        {
            string errorMessage;
            // The first pass fills the readonly fields through ref parameters before any parser is
            // kept; a nonempty message aborts construction, so no open parser is left behind.
            errorMessage = GetTextFileDimensions(filePath, ref m_delimiter, ref m_nColumns, ref m_nRows, ref m_typeNumeric, ref variableNames);
            if (!string.IsNullOrEmpty(errorMessage))
            {
                throw new Exception(errorMessage);
            }

            afile = new Microsoft.VisualBasic.FileIO.TextFieldParser(filePath, System.Text.Encoding.Default, true);
            afile.SetDelimiters(new string[] { Delimiter });
            afile.HasFieldsEnclosedInQuotes = true;
            // Discards the header line so the first ReadFields call returns the first data row.
            afile.ReadFields();
        }

        public string[] ReadFields()
        {
            values = afile.ReadFields();
            return values;
        }

        /// <summary>
        /// index0 is a zero-based column in the last row read; a NullReferenceException follows if
        /// ReadFields has not been called yet.
        /// </summary>
        public string GetValue(int index0)
        {
            return values[index0];
        }

        public bool EndOfData()
        {
            return afile.EndOfData;
        }

        /// <summary>
        /// Zero-based; names are the header cells as written, including rowtype_ and varname_ when
        /// present.
        /// </summary>
        public string GetVariableName(int variableNumber0)
        {
            return variableNames[variableNumber0];
        }

        public string Delimiter
        {
            get { return m_delimiter; }
        }

        public int NColumns
        {
            get { return m_nColumns; }
        }

        public int NRows
        {
            get { return m_nRows; }
        }

        public bool[] TypeNumeric
        {
            get { return m_typeNumeric; }
        }

        /// <summary>
        /// Returns an empty string on success or a localized message on failure, leaving the ref
        /// outputs partly set. Example: a header "a,b" followed by rows "1,x" and "2," gives
        /// nColumns 2, nRows 2 and typeNumeric {true, false}, because "x" clears column 1 and the
        /// empty value leaves it alone.
        /// </summary>
        private string GetTextFileDimensions(string filePath, ref string delimiter, ref int nColumns, ref int nRows, ref  bool[] typeNumeric, ref string[] variableNames)
        {
            // Make a pass over all the non-header rows: count them, note variable names in header, note which variables can't be numeric.
            using (System.IO.StreamReader file3 = new System.IO.StreamReader(filePath, System.Text.Encoding.Default, true))
            {
                string line = file3.ReadLine();
                // The delimiter is detected from the raw first line before any parsing, because
                // the parser needs it set up front.
                delimiter = ClassLibrary1.ModuleSchema.Schema_DelimiterFromFirstLine(line);
            }
            int iRow = 0;
            int nColumns0 = -1;
            // With detectEncoding true, a byte-order mark overrides Encoding.Default.
            using (Microsoft.VisualBasic.FileIO.TextFieldParser aFile = new Microsoft.VisualBasic.FileIO.TextFieldParser(filePath, System.Text.Encoding.Default, true))
            {
                string[] values = null;
                aFile.SetDelimiters(new string[] { delimiter });
                aFile.HasFieldsEnclosedInQuotes = true;
                bool rownameProvided = false;
                // Same as !aFile.EndOfData.
                while (true ^ aFile.EndOfData)
                {
                    try
                    {
                        values = aFile.ReadFields();
                        iRow = System.Convert.ToInt32(checked(iRow + 1));
                        if (iRow == 1)
                        {
                            // Header
                            nColumns0 = values.Length;
                            // A header that starts with rowtype_ and varname_ lets rows differ in
                            // length, so the column-count check below is skipped for such files.
                            rownameProvided = (nColumns0 >= 2 && string.Equals(values[0].ToLower(), "rowtype_", StringComparison.OrdinalIgnoreCase) && string.Equals(values[1].ToLower(), "varname_", StringComparison.OrdinalIgnoreCase));
                            typeNumeric = new bool[nColumns0];
                            variableNames = new string[nColumns0];
                            for (int iCol = 0; iCol <= nColumns0 - 1; iCol = checked(iCol + 1))
                            {
                                typeNumeric[iCol] = true;
                                variableNames[iCol] = values[iCol];
                            }
                        }
                        else
                        {
                            if (!rownameProvided && values.Length != nColumns0)
                            {
                                return ClassLibrary1.Rr.XrMacro2("12148_In the file %1, the number of values in line %2 does not match the number of variable names in line 1.", filePath, iRow.ToString());
                            }
                            // Empty values never clear a flag, so a column that is entirely empty
                            // stays numeric.
                            for (int iCol = 0, loopTo1 = checked(values.Length - 1); iCol <= loopTo1; iCol = checked(iCol + 1))
                            {
                                if (typeNumeric[iCol] && !string.IsNullOrEmpty(values[iCol]) && !NumericHelper.IsNumeric(values[iCol]))
                                {
                                    typeNumeric[iCol] = false;
                                }
                            }
                        }
                    }
                    catch
                    {
                        // Any exception in the loop body ends the scan; ErrorLineNumber reports
                        // the line where the parser last failed.
                        return Rr.XrMacro2("12149_An error occurred while reading line number %1 in the file %2.", System.Convert.ToString(aFile.ErrorLineNumber), filePath);
                    }
                }
            }
            nColumns = nColumns0;
            // The header is not counted; if the parser returns no rows, iRow stays 0, giving nRows
            // -1 and nColumns -1.
            nRows = checked(iRow - 1);
            return "";
        }

		/// <summary>
		/// Releases the parser if CloseFile was not called; when this runs depends on the garbage
		/// collector.
		/// </summary>
		~TextDataFileReader()
		{
			CloseFile();
		}

		public void CloseFile()
		{
			// A second call does nothing, because afile is null after the first.
			if (afile is object)
			{
				afile.Close();
				afile = null;
			}
		}
    }


    [Microsoft.VisualBasic.CompilerServices.StandardModule]
    public static class DbfileModuleCommonDataViewer
    { // Module: DbfileModuleCommonDataViewer

      /// <summary>
      /// Maps connect string to extension. It stays null until DbfileInitializeConstants runs,
      /// which must happen before ExtensionFromConnectString or the file dialog is used. The empty
      /// key stands for the .mdb format that DisplayedConnectString shows as "MS Access".
      /// </summary>
      internal static Dictionary<string, string> ConnectStringToExtensionDictionary;

      public static void DbfileInitializeConstants()
      {
            ConnectStringToExtensionDictionary = new Dictionary<string, string>()
      {
        { "dBase III", "dbf" },
        { "dBase IV", "dbf" },
        { "dBase 5.0", "dbf" },
        { "Excel 5.0", "xls" },
        { "Excel 8.0", "xls" },
        { "Excel 2007", "xlsx" },
        { "Foxpro 2.0", "dbf" },
        { "Foxpro 2.5", "dbf" },
        { "Foxpro 2.6", "dbf" },
        { "RData", "RData" },
        { "Rds", "rds" },
        { "", "mdb" },
        { "SPSS", "sav" },
        { "Text", "txt" },
        { "ZenraraRecode", "amy" },
        { "ODBC", "" },
        { "EXMOMENTS", "" }
      };
      }

      /// <summary>
      /// Unknown connect strings return "", which is the same result as the ODBC and EXMOMENTS
      /// entries.
      /// </summary>
      private static string ExtensionFromConnectString(string connectString)
      {
          if (ConnectStringToExtensionDictionary.ContainsKey(connectString))
          {
              return ConnectStringToExtensionDictionary[connectString];
          }
          return "";
      }

        /// <summary>
        /// Inverse of the dictionary, but many-to-one: dbf always yields "dBase IV", xls yields
        /// "Excel 8.0", and both txt and csv yield "Text". Matching is case-insensitive, so "CSV"
        /// gives "Text"; unknown extensions throw a localized message.
        /// </summary>
        public static string ConstructConnect(string Extension)
        {
            string returnValue;
            switch (Extension.ToLower())
            {
                case "rdata":
                    returnValue = "RData";
                    break;
                case "rds":
                    returnValue = "Rds";
                    break;
                case "sav":
                    returnValue = "SPSS";
                    break;
                case "dbf":
                    returnValue = "dBase IV";
                    break;
                case "txt":
                case "csv":
                    returnValue = "Text";
                    break;
                case "xls":
                    returnValue = "Excel 8.0";
                    break;
                case "xlsx":
                    returnValue = "Excel 2007";
                    break;
                case "mdb":
                    returnValue = "";
                    break;
                case "amy":
                    returnValue = "ZenraraRecode";
                    break;
                default:
                    throw new Exception(ClassLibrary1.Rr.XrMacro("181_'%1' is not a recognized extension for a database file name.",Extension));
            }

            return returnValue;
        }

        /// <summary>
        /// Compares only the last character of s1 with s2. With s1 "C:\dir\" and s2 "\", s1 comes
        /// back unchanged, while "C:\dir" becomes "C:\dir\". An empty s1 throws from Substring(-1).
        /// </summary>
        public static string AppendIfNecessary(ref string s1, ref string s2)
        {
            string returnValue;
            if (string.Equals(s1.Substring(checked(s1.Length - 1)), s2, StringComparison.OrdinalIgnoreCase))
            {
                returnValue = s1;
            }
            else
            {
                returnValue = s1 + s2;
            }

            return returnValue;
        }

        public static void MsgboxAndZorder(ref string Message)
        {
            System.Windows.Forms.MessageBox.Show(Message);
        }

        /// <summary>
        /// Returns the chosen path, or "" on Cancel. The order of ConnectStrings matters because
        /// the 1-based FilterIndex is mapped back into this list. dbfc preselects a filter; an
        /// empty dbfc maps to "mdb" and preselects the Access entry, while an unmapped one falls
        /// back to SPSS.
        /// </summary>
        public static string GetDataFileNameDataViewer(System.Windows.Forms.OpenFileDialog theOpenFileDialog, string dbfc)
      {
         StringCollection ConnectStrings = new StringCollection() { "dBase III", "dBase IV", "dBase 5.0", "Excel 5.0", "Excel 8.0" };
         // Add extra Excel 2007 entry if Microsoft Access OLEDB is installed
         if (ClassLibrary1.Su.IsAccess2007Installed())
         {
            // This allows Excel 2007 in case Access OLEDB is installed.
            // Otherwise, Excel 2007 must be converted to Excel 97 before opening.
            ConnectStrings.Add("Excel 2007");
         }
         ConnectStrings.Add("Foxpro 2.0");
         ConnectStrings.Add("Foxpro 2.5");
         ConnectStrings.Add("Foxpro 2.6");
         // R formats are listed only when GetREngine(false, "") returns an object.
         if (ClassLibrary1.RReader.GetREngine(false, "") is object)
         {
            ConnectStrings.Add("RData");
            ConnectStrings.Add("Rds");
         }

         // The empty entry is the .mdb format, shown as "MS Access".
         ConnectStrings.Add("");
         ConnectStrings.Add("SPSS");
         ConnectStrings.Add("Text");
         if (UsingAmy())
            ConnectStrings.Add("ZenraraRecode");

         System.Windows.Forms.OpenFileDialog ofd = theOpenFileDialog;
            ofd.FileName = "";
         string extension = ExtensionFromConnectString(dbfc);
         if (string.IsNullOrEmpty(extension))
         {
            dbfc = "SPSS";
            extension = ExtensionFromConnectString(dbfc);
         }
            
         // Builds pairs such as "dBase III (*.dbf)|*.dbf"; the Text entry covers both *.txt and
         // *.csv.
         string filt = "";
         var loopTo = checked(ConnectStrings.Count - 1);
         for (var i = 0; i <= loopTo; i++)
         {
            AddToFilter(ref filt, ConnectStrings[i]);
            if (string.Equals(ConnectStrings[i], dbfc, StringComparison.OrdinalIgnoreCase))
               ofd.FilterIndex = checked(i + 1);
         }

         ofd.InitialDirectory = ClassLibrary1.CPDViewerPath.GetValue();
         ofd.DefaultExt = extension;
            ofd.ReadOnlyChecked = true;
            ofd.CheckFileExists = true;
            ofd.CheckPathExists = true;
            ofd.ShowReadOnly = false;
            ofd.Filter = filt;


         var okClicked = ofd.ShowDialog();
         // Only Cancel returns ""; every other result is treated as a confirmed choice.
         if (okClicked == System.Windows.Forms.DialogResult.Cancel)
         {
            return "";
         }
         else
         {
            ClassLibrary1.CPDViewerPath.SetValue(Path.GetDirectoryName(ofd.FileName));
            // The format comes from the selected filter, not the file's extension, and is saved
            // under "dbFormat" for the next call.
            dbfc = ConnectStrings[checked(ofd.FilterIndex - 1)];
            Module4.SaveSet("dbFormat", dbfc);
            return ofd.FileName;
         }
      }

      /// <summary>
      /// Cache for UsingAmy. The first call checks for enable.amy in the client path, and later
      /// calls return that result even if the file changes.
      /// </summary>
      private static bool UsingAmy_BeenHere, UsingAmy_bvalue;

      private static bool UsingAmy()
      {
         if (!UsingAmy_BeenHere)
         {
            UsingAmy_BeenHere = true;
            UsingAmy_bvalue = Su.File_exists(GetPaths.GetClientPath() + "enable.amy");
         }

         return UsingAmy_bvalue;
      }

      /// <summary>
      /// S is extended in place, with "|" placed only between entries.
      /// </summary>
      private static void AddToFilter(ref string S, string ConnectString)
      {
         if (!string.IsNullOrEmpty(S))
            S = S + "|";
         if (string.Equals(ConnectString, "Text", StringComparison.OrdinalIgnoreCase))
         {
            S = S + PublicDbfileModuleCommonDataViewer.DisplayedConnectString(ConnectString) + " (*.txt; *.csv)|*.txt;*.csv";
         }
         else
         {
            string extension = ExtensionFromConnectString(ConnectString);
            S = S + PublicDbfileModuleCommonDataViewer.DisplayedConnectString(ConnectString) + " (*." + extension + ")|*." + extension;
         }
      }

      public static string Unused_RemoveTrailingPunctuation(ref string S)
      {
         // Strips one trailing ":" or "$", so "Name$" gives "Name"; a null S throws.
         if (S.EndsWith(":") | S.EndsWith("$"))
         {
            return S.Substring(0, checked(S.Length - 1));
         }
         else
         {
            return S;
         }
      }
  } // Module DbfileModuleCommonDataViewer   


    public static class PublicDbfileModuleCommonDataViewer
    { // Module: PublicDbfileModuleCommonDataViewer


        /// <summary>
        /// Turns internal connect strings into dialog labels using case-insensitive matching;
        /// strings not listed are returned unchanged, so "dBase IV" is shown as is.
        /// </summary>
        public static string DisplayedConnectString(string TrueConnectString)
        {
            if (string.IsNullOrEmpty(TrueConnectString))
            {
                return "MS Access";
            }
            else if (string.Equals(TrueConnectString, "RData", StringComparison.OrdinalIgnoreCase))
            {
                return "RData";
            }
            else if (string.Equals(TrueConnectString, "Rds", StringComparison.OrdinalIgnoreCase))
            {
                return "Rds";
            }
            else if (string.Equals(TrueConnectString, "Text", StringComparison.OrdinalIgnoreCase))
            {
                return "Text";
            }
            else if (string.Equals(TrueConnectString, "SPSS", StringComparison.OrdinalIgnoreCase))
            {
                return "IBM SPSS Statistics";
            }

            return TrueConnectString;
        }

    }


    /// <summary>
    /// The constructor saves the current cursor and shows the wait cursor; the old cursor returns
    /// only when the finalizer runs.
    /// </summary>
    internal class CHourGlass
   { // Class: CHourGlass

      private System.Windows.Forms.Cursor OldMouseCursor;

      private void Class_Initialize_Renamed() // Class_Initialize_Renamed
         {
         OldMouseCursor = System.Windows.Forms.Cursor.Current;
         System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
      }

      public CHourGlass() // New
         {
         Class_Initialize_Renamed();
      }

      private void Class_Terminate_Renamed() // Class_Terminate_Renamed
         {
         System.Windows.Forms.Cursor.Current = OldMouseCursor;
      }

      ~CHourGlass()
      {
         Class_Terminate_Renamed();
      }

  } // Class CHourGlass


  internal class CTokenParser
    { // Class: CTokenParser

      private string m_Delimiter;
      private VBCollection m_Tokens;

      /// <summary>
      /// Splits on m_Delimiter, which is a tab unless Delimiter was called first. colonAt is the
      /// 1-based position of the delimiter found, or 0 when none remains. Trace "a\tb": IndexOf
      /// gives 1, so colonAt is 2 and "a" is added; the next search from 2 finds nothing and adds
      /// "b". Adjacent delimiters yield empty tokens, and an empty input yields one empty token.
      /// </summary>
      public void Init(ref string StringToParse)
      {
         m_Tokens = new VBCollection();
         short colonAt = 0;
         checked
         {
            while (true)
            {
               short LastColon = colonAt;
               // Positions are held in short inside checked, so offsets past 32767 throw
               // OverflowException.
               colonAt = (short)(StringToParse.IndexOf(m_Delimiter, LastColon) + 1);
               if (colonAt == 0)
               {
                  m_Tokens.Add(StringToParse.Substring(LastColon), null, null, null);
                  break;
               }

               m_Tokens.Add(StringToParse.Substring(LastColon, colonAt - LastColon - 1), null, null, null);
            }
         }
      }

      /// <summary>
      /// Must be called before Init to take effect.
      /// </summary>
      public void Delimiter(ref string NewDelimiter)
      {
         m_Delimiter = NewDelimiter;
      }

      private void Class_Initialize_Renamed() // Class_Initialize_Renamed
         {
         m_Delimiter = "\t";
      }

      public CTokenParser() // New
         {
         Class_Initialize_Renamed();
      }
   
  } // Class CTokenParser

}
