using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Text;
using System.Windows.Forms;
using ClassLibrary1;

namespace LD
{
    /// <summary>Data-file options of the model, the file formats and their connect strings, and message helpers.</summary>
    public static class DbfileModuleCommon
    {
        public static bool global_UseDataScalingOptions;
        public static bool global_AllowClustering;

        /// <summary>The connect string of a file extension (without the dot); an unknown extension throws.</summary>
        public static string ConstructConnect(string extension)
        {
            // Recode files also carry the renamed extension; the data viewer's table knows the others.
            if (string.Equals(extension, "zenrararecode", StringComparison.OrdinalIgnoreCase)) return "ZenraraRecode";
            return WellaVik.DbfileModuleCommonDataViewer.ConstructConnect(extension);
        }

        public static void MsgboxAndZorder(string message)
        {
            MessageBox.Show(message, Su.MsgBoxTitle);
        }

        public static void MsgboxandzorderExclamation(string message)
        {
            MessageBox.Show(message, Su.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        }

        /// <summary>Shows the message with %1 replaced by the argument.</summary>
        public static void Msgfill(string message, string argument)
        {
            MsgboxAndZorder(Su.Macro(message, argument));
        }

        /// <summary>Drops one trailing ':' or '$', as table names of workbooks and databases carry them.</summary>
        public static string RemoveTrailingPunctuation(string s)
        {
            if (s.EndsWith(":") || s.EndsWith("$"))
            {
                return s.Substring(0, s.Length - 1);
            }
            return s;
        }
    }

    /// <summary>Recoded values and the hand-over of a group's raw data to the imputer.</summary>
    public static class DbfileModule2
    {
        /// <summary>How a missing value is shown in the recode editor; text holding '[' counts as missing there.</summary>
        public static string MissingDisplayString()
        {
            return "[" + Rr.Xr("151_missing") + "]";
        }

        /// <summary>The recoded value of an original value; a value without a translation keeps its own text.</summary>
        public static string TranslatedValue(CDataView.CVariableGroup variableGroup, string untranslated)
        {
            for (int i = 0; i < variableGroup.NumberOfTranslations; i++)
            {
                if (string.Equals(variableGroup.translations[i].untranslated, untranslated, StringComparison.OrdinalIgnoreCase))
                {
                    return variableGroup.translations[i].translated;
                }
            }
            return untranslated;
        }

        /// <summary>
        /// Writes the raw data behind group g's recode file (its AmyFileName) to the imputer's data
        /// file: "cases TAB variables", the variable names, then one line per case of the group
        /// (every case when clustering is allowed). Missing numbers are written as the missing
        /// value.
        /// </summary>
        public static void WriteZenraraZ(CAg g)
        {
            CDataView dataView = CDataView.DoDeserialize(g.Dbci.AmyFileName);
            if (dataView == null)
            {
                throw new Exception(Rr.XrMacro("414_An error occurred while attempting to read the file, %1.", g.Dbci.AmyFileName));
            }
            using (CDbfile db = new CDbfile(null, "dbRaw in WriteZenraraZ"))
            {
                CAg raw = new CAg();
                db.X99_GetTableConnectInfoNoPrompt(dataView.ConnectionString, dataView.FileName, dataView.TableName, raw);
                raw.GroupingVariableName = g.GroupingVariableName;
                raw.GroupingVariableType = g.GroupingVariableType;
                raw.GroupingValueIndex = g.GroupingValueIndex;
                raw.GroupingValueNumeric = g.GroupingValueNumeric;
                raw.GroupingValueChar = g.GroupingValueChar;
                db.AdbOpenReopen(raw);
                StringBuilder body = new StringBuilder();
                int nCases = 0;
                int nVariables = db.AdbGetNumberOfVariables();
                while (db.AdbReadCaseRecord() == 0)
                {
                    if (!DbfileModuleCommon.global_AllowClustering && !db.CaseRecordIsInGroup(raw))
                    {
                        continue;
                    }
                    nCases++;
                    for (int j = 1; j <= nVariables; j++)
                    {
                        string s = "";
                        if (db.AdbGetVariableType(j) == VarType.VDouble)
                        {
                            double x = 0;
                            db.AdbGetValueNumericByIndexM(j, ref x);
                            s = Su.StringFromDouble(x);
                        }
                        else
                        {
                            db.AdbGetValuecharByIndex(j, ref s);
                        }
                        body.Append(j > 1 ? "\t" : "").Append(s.Replace('\t', ' '));
                    }
                    body.AppendLine();
                }
                using (StreamWriter w = new StreamWriter(CDbfile.GetZenraraDataFileName(), false, Encoding.Unicode))
                {
                    w.WriteLine(nCases.ToString() + "\t" + nVariables.ToString());
                    for (int j = 1; j <= nVariables; j++)
                    {
                        w.Write((j > 1 ? "\t" : "") + db.AdbGetVariableName(j));
                    }
                    w.WriteLine();
                    w.Write(body.ToString());
                }
            }
        }
    }
}
