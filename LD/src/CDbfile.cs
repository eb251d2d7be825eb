using System;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Windows.Forms;
using ClassLibrary1;
using MiscZenraraTypes;

namespace LD
{
    /// <summary>
    /// The data files of a model: one CAg per group (ag[1..ngroups]) and a reader that walks the
    /// cases of one group's file at a time. Text files (tab, comma or semicolon delimited, also the
    /// rowtype_/varname_ moments layout) and workbooks are read; other formats need drivers that
    /// are not available, and opening them reports that the file could not be opened.
    /// </summary>
    public class CDbfile : IDisposable
    {
        /// <summary>A distinct value of a variable with its label and frequency.</summary>
        public struct DbValue
        {
            public double d;
            public string S;
            public string Label;
            public int Count;
        }

        public static string TheAmwFileName = "";

        public CAg[] ag = new CAg[1];
        public int ngroups;
        public string dbWorkingFileName = "";
        public string dbDefaultConnect = "";

        private readonly string m_Name;
        private CDataTable m_Table;
        private int m_Row = -1;

        private const double ZenraraMissingValue = PImputerMC.ModGibbs.ZenraraMissingValue;

        public CDbfile(object owner, string name)
        {
            m_Name = name;
        }

        public static double GetZenraraMissingValue()
        {
            return ZenraraMissingValue;
        }

        /// <summary>True when the text is a number equal to the missing value, however it was formatted.</summary>
        public static bool IsMissingValue(string s)
        {
            double x;
            return !string.IsNullOrEmpty(s) && CDataTable.TryNumber(s, out x) && x == ZenraraMissingValue;
        }

        public static string MessageNoDataFile
        {
            get { return Rr.Xr("317_No data file has been specified."); }
        }

        public static string GetErrorMessageCannotReadRFile(string fileName)
        {
            return RReader.GetErrorMessageRNotFound(fileName);
        }

        /// <summary>The file in which the raw data of a group are handed to the imputer.</summary>
        public static string GetZenraraDataFileName()
        {
            return PImputerMC.ModGibbs.ZenraraDataFileName();
        }

        public static string GetConnectionStringFromExtension(string extension)
        {
            return DbfileModuleCommon.ConstructConnect(extension.TrimStart('.'));
        }

        public static CDatabaseFormat ConnectStringNumberFromConnectString(string connect)
        {
            switch ((connect ?? "").ToLower())
            {
                case "text": return CDatabaseFormat.Ascii;
                case "": return CDatabaseFormat.Access;
                case "dbase iii":
                case "dbase iv":
                case "dbase 5.0": return CDatabaseFormat.dBase;
                case "excel 5.0":
                case "excel 8.0":
                case "excel 2007": return CDatabaseFormat.Excel;
                case "foxpro 2.0":
                case "foxpro 2.5":
                case "foxpro 2.6": return CDatabaseFormat.FoxPro;
                case "spss": return CDatabaseFormat.Spss;
                case "rdata": return CDatabaseFormat.RData;
                case "rds": return CDatabaseFormat.Rds;
                case "zenrararecode": return CDatabaseFormat.ZenraraRecode;
                case "odbc": return CDatabaseFormat.Odbc;
                case "exmoments": return CDatabaseFormat.ExMoments;
                default: return CDatabaseFormat.Unknown;
            }
        }

        internal static int DbaseTypeFromConnect(string connect)
        {
            switch (ConnectStringNumberFromConnectString(connect))
            {
                case CDatabaseFormat.Ascii: return VariableDataBaseType.Text;
                case CDatabaseFormat.Access: return VariableDataBaseType.MDB;
                case CDatabaseFormat.dBase: return VariableDataBaseType.DBase;
                case CDatabaseFormat.Excel: return VariableDataBaseType.Excel;
                case CDatabaseFormat.FoxPro: return VariableDataBaseType.FoxPro;
                case CDatabaseFormat.Spss: return VariableDataBaseType.SPSS;
                case CDatabaseFormat.RData:
                case CDatabaseFormat.Rds: return VariableDataBaseType.R;
                default: return VariableDataBaseType.Uninitialized;
            }
        }

        /// <summary>Opens the data viewer (011) on a data file and table.</summary>
        public static void DBFileDataViewer(string fileName, string tableName)
        {
            WellaVik.Formclass_DataViewer2 viewer = new WellaVik.Formclass_DataViewer2();
            viewer.PresetFileAndTable(fileName, tableName);
            viewer.Show();
        }

        #region Model file lock

        private static FileStream s_Lock;
        private static string s_LockedFile;

        /// <summary>
        /// Holds a .ZenraraLock file beside the model file while it is in use. Returns 0 when the
        /// lock is held, 1 when the folder does not allow one (a read-only folder: the model can
        /// still be read), 2 when another program holds it, 3 when it cannot be made otherwise.
        /// </summary>
        public static int LockAmw(string path)
        {
            if (s_Lock != null && string.Equals(s_LockedFile, path, StringComparison.OrdinalIgnoreCase))
            {
                return 0;
            }
            UnlockAmw();
            try
            {
                s_Lock = new FileStream(Path.ChangeExtension(path, "ZenraraLock"), FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None, 1, FileOptions.DeleteOnClose);
                s_LockedFile = path;
                return 0;
            }
            catch (UnauthorizedAccessException)
            {
                return 1;
            }
            catch (IOException)
            {
                return 2;
            }
            catch (Exception)
            {
                return 3;
            }
        }

        public static void UnlockAmw()
        {
            if (s_Lock != null)
            {
                s_Lock.Dispose();
                s_Lock = null;
                s_LockedFile = null;
            }
        }

        #endregion

        #region Groups and their data sources

        /// <summary>Makes sure that groups 1..n exist.</summary>
        public void DbNeed(int n)
        {
            int old = ag.Length;
            if (n + 1 > old)
            {
                Array.Resize(ref ag, n + 1);
                for (int i = Math.Max(old, 1); i <= n; i++)
                {
                    ag[i] = new CAg();
                }
            }
        }

        public void DbClearDbci(CAg g)
        {
            g.Dbci = new CDbci();
        }

        public void DbClearDataDimensions(CAg g)
        {
            g.ObservedVariablesB1 = new CVariableInfoCollection();
            g.DataSetVariableNamesLower.Clear();
            g.DataFileNVariables = 0;
            g.DataFileNCases = 0;
            g.DataFileGroupNCases = 0;
            g.FileHasRawData = false;
        }

        public void DbClearDbciAndDataDimensions(CAg g)
        {
            DbClearDbci(g);
            DbClearDataDimensions(g);
        }

        /// <summary>Nothing pools variables across groups in this reader; kept for a new model.</summary>
        public void PooledVariablesInitialize()
        {
        }

        public void MakeSureDefaultFileSpecified()
        {
            if (string.IsNullOrWhiteSpace(dbWorkingFileName))
            {
                throw new Exception(MessageNoDataFile);
            }
        }

        /// <summary>Asks for a data file for group g and reads its dimensions; a cancelled dialog leaves the file name empty.</summary>
        public void GetTableConnectInfo(OpenFileDialog dialog, CDbfile db, CAg g, int groupNumber)
        {
            WellaVik.DbfileModuleCommonDataViewer.DbfileInitializeConstants();
            string file = WellaVik.DbfileModuleCommonDataViewer.GetDataFileNameDataViewer(dialog, db.dbDefaultConnect);
            if (string.IsNullOrEmpty(file))
            {
                return;
            }
            // The format picked in the dialog, unless the file's extension names one.
            string connect = Module4.GetSet("dbFormat", db.dbDefaultConnect);
            try
            {
                connect = GetConnectionStringFromExtension(Path.GetExtension(file));
            }
            catch (Exception)
            {
            }
            db.dbDefaultConnect = connect;
            X99_GetTableConnectInfoNoPrompt(connect, file, "", g);
        }

        /// <summary>Points group g at a file and table without asking, and reads the file's dimensions.</summary>
        public void X99_GetTableConnectInfoNoPrompt(string connect, string fileName, string tableName, CAg g)
        {
            g.Dbci.Connect = connect ?? "";
            g.Dbci.Connectstringnumber = ConnectStringNumberFromConnectString(g.Dbci.Connect);
            g.Dbci.FileName = fileName ?? "";
            g.Dbci.DataFileSpecified = true;
            g.Dbci.UseDefaultDataFile = false;
            g.Dbci.FillIn(tableName);
            string message = GetDataDimensions(g, true, true);
            if (!string.IsNullOrEmpty(message))
            {
                throw new Exception(message);
            }
        }

        /// <summary>
        /// Reads the variables and the number of cases of group g's file, and the number of cases
        /// in the group. Returns "" or the reason the file could not be read.
        /// </summary>
        public string GetDataDimensions(CAg g, bool reportErrors, bool needWorkingDataFile)
        {
            string file = g.FillInDefaultFileName(this);
            if (string.IsNullOrWhiteSpace(file) || file == "....")
            {
                DbClearDataDimensions(g);
                return needWorkingDataFile ? MessageNoDataFile : "";
            }
            try
            {
                AdbOpenReopen(g);
            }
            catch (Exception e)
            {
                return e.Message;
            }
            DbClearDataDimensions(g);
            for (int j = 0; j < m_Table.Names.Length; j++)
            {
                CVariableInfo v = new CVariableInfo();
                v.Name = m_Table.Names[j];
                v.VType = m_Table.Numeric[j] ? CAg.VtypeEnum.Numeric : Math.Max(1, m_Table.Width[j]);
                g.ObservedVariablesB1.Add(v);
                g.DataSetVariableNamesLower.Add(v.Name.ToLower());
            }
            g.DataFileNVariables = m_Table.Names.Length;
            g.FileHasRawData = !m_Table.IsMoments;
            g.DataFileNCases = m_Table.IsMoments ? m_Table.MomentsSampleSize() : m_Table.Rows.Count;
            g.GroupingVariableIndex = string.IsNullOrEmpty(g.GroupingVariableName) ? g.GroupingVariableIndex : ColumnNumberB1(g.GroupingVariableName);
            g.FileTimeStamp = m_Table.Written.ToString("o", CultureInfo.InvariantCulture);
            g.LastUpdated = DateTime.Now.ToString("o", CultureInfo.InvariantCulture);
            g.DataFileGroupNCases = g.DataFileNCases;
            if (g.GroupingIsActive() && g.FileHasRawData)
            {
                g.DataFileGroupNCases = 0;
                while (AdbReadCaseRecord() == 0)
                {
                    if (CaseRecordIsInGroup(g))
                    {
                        g.DataFileGroupNCases++;
                    }
                }
                m_Row = -1;
            }
            return "";
        }

        public string Adbtablenamefordisplay(CAg g)
        {
            if (g.Dbci.UseDefaultDataFile && string.IsNullOrWhiteSpace(dbWorkingFileName))
            {
                return "";
            }
            string file = Path.GetFileName(g.FillInDefaultFileName(this));
            if (g.Dbci.DbaseType == VariableDataBaseType.Excel || g.Dbci.DbaseType == VariableDataBaseType.MDB || g.Dbci.DbaseType == VariableDataBaseType.R)
            {
                return file + " : " + Su.RemoveAnyTrailingDollars(g.Dbci.TableName);
            }
            return file;
        }

        /// <summary>"cases in group/cases in file", or just the cases in the file when the group takes them all.</summary>
        public string GroupNRatio(CAg g)
        {
            if (!g.GroupingIsActive())
            {
                return g.DataFileNCases.ToString();
            }
            return g.DataFileGroupNCases.ToString() + "/" + g.DataFileNCases.ToString();
        }

        /// <summary>prefix + text, with the middle of text replaced by "..." so that it fits in width pixels of the control's font.</summary>
        public string Ellipsis(string prefix, string text, Control where, int width)
        {
            Font font = where != null ? where.Font : SystemFonts.DefaultFont;
            string s = text ?? "";
            for (int cut = 1; cut < s.Length - 1 && TextRenderer.MeasureText(prefix + s, font).Width > width; cut++)
            {
                int head = (text.Length - cut) / 2;
                s = text.Substring(0, head) + "..." + text.Substring(head + cut);
            }
            return prefix + s;
        }

        #endregion

        #region Reading the cases of the open file

        /// <summary>
        /// Opens group g's file, or rewinds it when it is already open and unchanged, so that the
        /// next AdbReadCaseRecord reads its first case.
        /// </summary>
        public void AdbOpenReopen(CAg g)
        {
            string file = Path.GetFullPath(g.FillInDefaultFileName(this));
            if (m_Table == null || !string.Equals(m_Table.FileName, file, StringComparison.OrdinalIgnoreCase)
                || !string.Equals(Su.RemoveAnyTrailingDollars(m_Table.TableName), Su.RemoveAnyTrailingDollars(g.Dbci.TableName), StringComparison.OrdinalIgnoreCase)
                || File.GetLastWriteTimeUtc(file) != m_Table.Written)
            {
                m_Table = null;
                if (!File.Exists(file))
                {
                    throw new Exception(Rr.XrMacro("12025_The file, %1, could not be opened.", file));
                }
                switch (g.Dbci.DbaseType)
                {
                    case VariableDataBaseType.Text:
                        m_Table = CDataTable.ReadText(file);
                        m_Table.TableName = g.Dbci.TableName;
                        break;
                    case VariableDataBaseType.Excel:
                        m_Table = CDataTable.ReadExcel(file, g.Dbci.TableName);
                        g.Dbci.TableName = m_Table.TableName;
                        break;
                    case VariableDataBaseType.R:
                        m_Table = CDataTable.ReadR(file, g.Dbci.TableName);
                        break;
                    default:
                        throw new Exception(Rr.XrMacro("12025_The file, %1, could not be opened.", file));
                }
            }
            m_Row = -1;
        }

        public void AdbCloseDataFileIfOpen()
        {
            m_Table = null;
            m_Row = -1;
        }

        public void AdoClose()
        {
            AdbCloseDataFileIfOpen();
        }

        /// <summary>Moves to the next case. Returns 0, or -5 past the last case.</summary>
        public int AdbReadCaseRecord()
        {
            if (m_Table == null || m_Row + 1 >= m_Table.Rows.Count)
            {
                return -5;
            }
            m_Row++;
            return 0;
        }

        public int AdbGetNumberOfVariables()
        {
            return m_Table == null ? 0 : m_Table.Names.Length;
        }

        public string AdbGetVariableName(int indexB1)
        {
            return m_Table.Names[indexB1 - 1];
        }

        public VarType AdbGetVariableType(int indexB1)
        {
            return m_Table.Numeric[indexB1 - 1] ? VarType.VDouble : VarType.VString;
        }

        /// <summary>The current case's value of a numeric variable; a blank cell gives the missing value. Returns 0, or 1 for a character variable.</summary>
        public int AdbGetValueNumericByIndexM(int indexB1, ref double value)
        {
            string s = m_Table.Rows[m_Row][indexB1 - 1];
            value = ZenraraMissingValue;
            if (!m_Table.Numeric[indexB1 - 1])
            {
                return 1;
            }
            double x;
            if (s.Trim().Length > 0 && CDataTable.TryNumber(s, out x))
            {
                value = x;
            }
            return 0;
        }

        public int AdbGetValuecharByIndex(int indexB1, ref string value)
        {
            value = m_Table.Rows[m_Row][indexB1 - 1];
            return 0;
        }

        /// <summary>Text and workbook files carry no value labels.</summary>
        public int AdbGetVarNValueLabel(string variableName, double value, ref string label)
        {
            label = "";
            return 0;
        }

        public int AdbGetVarCValueLabel(int vType, string variableName, string value, ref string label)
        {
            label = "";
            return 0;
        }

        /// <summary>
        /// True when the current case belongs to group g: always when g picks no cases by a
        /// grouping variable or the file holds moments (a group's own), otherwise when its value
        /// equals the group's value (character values ignoring case).
        /// </summary>
        public bool CaseRecordIsInGroup(CAg g)
        {
            if (!g.GroupingIsActive() || m_Table.IsMoments)
            {
                return true;
            }
            int k = ColumnNumberB1(g.GroupingVariableName);
            if (k == 0)
            {
                return false;
            }
            if (m_Table.Numeric[k - 1] && g.GroupingVariableType == 0)
            {
                double x = 0;
                AdbGetValueNumericByIndexM(k, ref x);
                return x == g.GroupingValueNumeric;
            }
            return string.Equals(m_Table.Rows[m_Row][k - 1].TrimEnd(' '), (g.GroupingValueChar ?? "").TrimEnd(' '), StringComparison.OrdinalIgnoreCase);
        }

        private int ColumnNumberB1(string name)
        {
            for (int j = 0; j < m_Table.Names.Length; j++)
            {
                if (string.Equals(m_Table.Names[j], name, StringComparison.OrdinalIgnoreCase))
                {
                    return j + 1;
                }
            }
            return 0;
        }

        #endregion

        public void Dispose()
        {
            AdbCloseDataFileIfOpen();
        }
    }
}
