using System;
using System.Collections.Generic;
using System.IO;
using ClassLibrary1;
using MiscZenraraTypes;

namespace LD
{
    /// <summary>One variable of a data file. VType is 0 for numeric, otherwise the width of a character variable.</summary>
    public class CVariableInfo
    {
        public enum enumVType
        {
            kNumeric = 0,
            kString = 1
        }

        public string Name = "";
        public string Label = "";
        public int VType;
        public int ModelRole;

        internal CVariableInfo Clone()
        {
            return (CVariableInfo)MemberwiseClone();
        }
    }

    /// <summary>The variables of a data file, numbered from 1.</summary>
    public class CVariableInfoCollection
    {
        private readonly List<CVariableInfo> items = new List<CVariableInfo>();

        public int Count
        {
            get { return items.Count; }
        }

        public CVariableInfo this[int indexB1]
        {
            get { return items[indexB1 - 1]; }
        }

        public void Add(CVariableInfo v)
        {
            items.Add(v);
        }

        public void Clear()
        {
            items.Clear();
        }
    }

    /// <summary>Where a group's data come from: the file, its table and the connect string naming its format.</summary>
    public class CDbci
    {
        public string FileName = "";
        public string TableName = "";
        public string Connect = "";
        public string DbaseName = "";
        public int DbaseType = VariableDataBaseType.Uninitialized;
        public string AmyFileName = "";
        public bool UseDefaultDataFile;
        public bool DataFileSpecified;
        public CDatabaseFormat Connectstringnumber = CDatabaseFormat.Unknown;

        /// <summary>
        /// Completes the description from FileName and Connect: the full path, the kind of file
        /// and the table. A text file's table is the file's name without its extension.
        /// </summary>
        public void FillIn(string tableName)
        {
            TableName = tableName ?? "";
            if (string.IsNullOrWhiteSpace(FileName) || FileName == "....")
            {
                DbaseName = "";
                DbaseType = VariableDataBaseType.Uninitialized;
                return;
            }
            DbaseName = Path.GetFullPath(FileName);
            // The file's extension decides where it has one that names a format (a .txt or .csv
            // file is text whatever connect string the model file stored), otherwise Connect.
            string connect = Connect;
            try
            {
                connect = DbfileModuleCommon.ConstructConnect(Path.GetExtension(FileName).TrimStart('.'));
            }
            catch (Exception)
            {
            }
            DbaseType = CDbfile.DbaseTypeFromConnect(connect);
            if (DbaseType == VariableDataBaseType.Text && string.IsNullOrEmpty(TableName))
            {
                TableName = Path.GetFileNameWithoutExtension(FileName);
            }
        }

        internal CDbci Clone()
        {
            return (CDbci)MemberwiseClone();
        }
    }

    /// <summary>
    /// One group of the model: its data source, the grouping variable and value that pick its
    /// cases, and the dimensions of its data file.
    /// </summary>
    public class CAg
    {
        /// <summary>The VType of a numeric variable.</summary>
        public static class VtypeEnum
        {
            public const int Numeric = 0;
        }

        public CDbci Dbci = new CDbci();
        public string Name = "";
        public CVariableInfoCollection ObservedVariablesB1 = new CVariableInfoCollection();
        public List<string> DataSetVariableNamesLower = new List<string>();
        public int DataFileNVariables;
        public int DataFileNCases;
        public int DataFileGroupNCases;
        public bool FileHasRawData;
        public string LastUpdated = "";
        public string FileTimeStamp = "";

        public string GroupingVariableName = "";
        public int GroupingVariableType;
        public int GroupingVariableIndex;
        public int GroupingValueIndex;
        public double GroupingValueNumeric;
        public string GroupingValueChar = "";

        /// <summary>The main program's own per-group state: the number of diagram objects and the group's syntax text.</summary>
        public int NObjects;
        public string SyntaxText = "";

        /// <summary>Makes this group a copy of another one.</summary>
        public void OpEquals(CAg other)
        {
            Dbci = other.Dbci.Clone();
            Name = other.Name;
            ObservedVariablesB1 = new CVariableInfoCollection();
            for (int i = 1; i <= other.ObservedVariablesB1.Count; i++)
            {
                ObservedVariablesB1.Add(other.ObservedVariablesB1[i].Clone());
            }
            DataSetVariableNamesLower = new List<string>(other.DataSetVariableNamesLower);
            DataFileNVariables = other.DataFileNVariables;
            DataFileNCases = other.DataFileNCases;
            DataFileGroupNCases = other.DataFileGroupNCases;
            FileHasRawData = other.FileHasRawData;
            LastUpdated = other.LastUpdated;
            FileTimeStamp = other.FileTimeStamp;
            GroupingVariableName = other.GroupingVariableName;
            GroupingVariableType = other.GroupingVariableType;
            GroupingVariableIndex = other.GroupingVariableIndex;
            GroupingValueIndex = other.GroupingValueIndex;
            GroupingValueNumeric = other.GroupingValueNumeric;
            GroupingValueChar = other.GroupingValueChar;
        }

        /// <summary>True when the data source or the grouping differs from the other group's.</summary>
        public bool Different(CAg other)
        {
            return !string.Equals(Dbci.FileName, other.Dbci.FileName, StringComparison.OrdinalIgnoreCase)
                || !string.Equals(Dbci.TableName, other.Dbci.TableName, StringComparison.OrdinalIgnoreCase)
                || !string.Equals(Dbci.Connect, other.Dbci.Connect, StringComparison.OrdinalIgnoreCase)
                || Dbci.UseDefaultDataFile != other.Dbci.UseDefaultDataFile
                || !string.Equals(GroupingVariableName, other.GroupingVariableName, StringComparison.OrdinalIgnoreCase)
                || GroupingVariableIndex != other.GroupingVariableIndex
                || GroupingValueIndex != other.GroupingValueIndex
                || GroupingValueNumeric != other.GroupingValueNumeric
                || !string.Equals(GroupingValueChar, other.GroupingValueChar, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>The group's data file, or the working data file when the group uses the default one.</summary>
        public string FillInDefaultFileName(CDbfile db)
        {
            if (Dbci.UseDefaultDataFile && !string.IsNullOrWhiteSpace(db.dbWorkingFileName))
            {
                return db.dbWorkingFileName;
            }
            return Dbci.FileName;
        }

        /// <summary>
        /// The grouping variable picks cases once a value has been chosen for it; value index 0
        /// means all cases, as the Data Files window sets it.
        /// </summary>
        internal bool GroupingIsActive()
        {
            return !string.IsNullOrEmpty(GroupingVariableName) && GroupingValueIndex != 0;
        }
    }
}
