/*
 * Writes analysis properties and a multigroup model (groups, where their data are, diagram
 * elements and submodels) to XML strings and reads them back into the same objects.
 * CAnalysisProperties does this by reflection over its settings, while CMultigroupModel writes its
 * own attributes and hands each group to CGroup.ToXml and CGroup.FromXml. Reading goes through
 * XmlText.Find, so an object's element is found whether it is the root or nested anywhere below
 * it. When the element is absent, InitializeFromXML changes nothing and leaves Initialized as it
 * was. After all of a group's elements are read, the links between elements are rebuilt from their
 * stored indexes.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;
using MiscZenraraTypes;

// The model of a path diagram and its analysis properties as XML: the main program writes them
// (CGlobalModel), and the engine library (CGLobalModel.PutXML), Write a Program and the Bayesian
// tool read them. Each class writes one element; InitializeFromXML finds its element in any XML
// text that holds it, so both can travel in one document.
namespace PXMLPersist
{
    internal static class XmlText
    {
        /// <summary>
        /// Returns null for null or blank text, but XElement.Parse throws on text that is not
        /// well-formed XML. The root is checked first, then the first descendant in document order,
        /// so a nested element is found and a second one of the same name is ignored.
        /// </summary>
        internal static XElement Find(string xml, string name)
        {
            if (string.IsNullOrWhiteSpace(xml)) return null;
            XElement root = XElement.Parse(xml);
            return root.Name == name ? root : root.Descendants(name).FirstOrDefault();
        }

        internal static string Text(object value)
        {
            // Doubles use the round-trip "R" format with the invariant culture, so 0.1 reads back
            // bit for bit and a comma-decimal culture cannot turn 1.5 into "1,5". Other values go
            // through Convert.ToString with the invariant culture; a null value becomes the empty
            // string, and bools become "True" or "False", which bool.Parse accepts.
            return value is double d ? d.ToString("R", CultureInfo.InvariantCulture) : Convert.ToString(value, CultureInfo.InvariantCulture);
        }
    }

    /// <summary>Analysis properties: every public property is one attribute.</summary>
    public class CAnalysisProperties
    {
        /// <summary>
        /// Its setter is private, so Settings leaves it out: it is never written as an attribute
        /// and only reading sets it.
        /// </summary>
        public bool Initialized { get; private set; }
        public string DiscrepOption { get; set; } = "Ml";
        public bool MeansInterceptsCheck { get; set; }
        public bool EmulisrelCheck { get; set; }
        public string ChicorrectText { get; set; } = "";
        public string OptionIncompleteData { get; set; } = "0";
        public string Crit1Text { get; set; } = "";
        public string Crit2Text { get; set; } = "";
        public string IterationText { get; set; } = "";
        public string FisherText { get; set; } = "";
        public bool NonpositiveCheck { get; set; }
        public bool UnidentifiedCheck { get; set; }
        public string BiasOption { get; set; } = "unbiased";
        public string UseBiasOption { get; set; } = "ML";
        public string LineLengthText { get; set; } = "";
        public string PageLengthText { get; set; } = "";
        public string MinDPCombo { get; set; } = "";
        public string MaxDPCombo { get; set; } = "";
        public string SignFigCombo { get; set; } = "";
        public bool PageNumberCheck { get; set; }
        public bool TechnicalCheck { get; set; } = true;
        public bool StandardizedCheck { get; set; }
        public bool SmcCheck { get; set; }
        public bool SampleMomCheck { get; set; }
        public bool DSeparationCheck { get; set; }
        public bool ImpliedMomCheck { get; set; }
        public bool AllImpliedMomCheck { get; set; }
        public bool ResidualMomCheck { get; set; }
        public bool TotalEffectsCheck { get; set; }
        public bool FactorScoresCheck { get; set; }
        public bool CovestCheck { get; set; }
        public bool CorestCheck { get; set; }
        public bool CrdiffCheck { get; set; }
        public bool NormalityCheckCheck { get; set; }
        public bool ObservedInfoCheck { get; set; }
        public bool ModsCheck { get; set; }
        public string ModsText { get; set; } = "4";
        public bool DoBootstrapCheck { get; set; }
        public string BootstrapText { get; set; } = "";
        public bool BootVerifyCheck { get; set; }
        public bool BootNormalCheck { get; set; }
        public bool BootADFCheck { get; set; }
        public bool BootMLCheck { get; set; }
        public bool BootGLSCheck { get; set; }
        public bool BootSLSCheck { get; set; }
        public bool BootULSCheck { get; set; }
        public bool BootBSCheck { get; set; }
        public bool ConfidencePCCheck { get; set; }
        public string ConfidencePCText { get; set; } = "90";
        public bool ConfidenceBCCheck { get; set; }
        public string ConfidenceBCText { get; set; } = "90";
        public string BootFactorText { get; set; } = "";
        public bool DoPermuteCheck { get; set; }
        public bool PermuteDetailCheck { get; set; }
        public bool PermuteRandom { get; set; }
        public string PermuteText { get; set; } = "";
        public string SeedText { get; set; } = "";
        public bool SpecranCheck { get; set; }
        public string DescribeText { get; set; } = "";

        private IEnumerable<PropertyInfo> Settings()
        {
            // Keeps only properties with a public setter (GetSetMethod() without arguments returns
            // public setters only), so every string and bool setting below is written and read,
            // and Initialized is not.
            return GetType().GetProperties().Where(p => p.CanWrite && p.GetSetMethod() != null);
        }

        public string GetXML()
        {
            // Each setting becomes one attribute named after its property, for example
            // EmulisrelCheck="False" or ModsText="4".
            return new XElement("AnalysisProperties", Settings().Select(p => new XAttribute(p.Name, XmlText.Text(p.GetValue(this))))).ToString();
        }

        public void InitializeFromXML(string xml)
        {
            XElement e = XmlText.Find(xml, "AnalysisProperties");
            if (e == null) return;
            foreach (PropertyInfo p in Settings())
            {
                XAttribute a = e.Attribute(p.Name);
                // A missing attribute keeps the current value, so a property added later keeps its
                // default when older XML is read. Bools are parsed with bool.Parse, which throws
                // on text other than true or false in any letter case; every other setting is a
                // string and takes the raw text.
                if (a != null) p.SetValue(this, p.PropertyType == typeof(bool) ? (object)bool.Parse(a.Value) : a.Value);
            }
            Initialized = true;
        }
    }

    /// <summary>The groups (diagram elements and data) and submodels of a path diagram.</summary>
    public class CMultigroupModel
    {
        /// <summary>Kinds of element; the two names of each kind are the diagram's and the model's.</summary>
        public enum EnumElementType
        {
            /// <summary>
            /// Each kind has two names for one value and the values are powers of two; CGroup
            /// writes the numeric value, so both names read back the same.
            /// </summary>
            OBS_VAR = 1, en_eobs = 1,
            CTRL_VAR = 2, en_evar = 2,
            PATH_REG = 4, en_epath = 4,
            COVARIANCE = 8, en_ecov = 8,
            CAPTION = 16, en_ecaption = 16,
        }

        /// <summary>
        /// Kept 0-based here but exposed 1-based through Group, Submodel and the counts.
        /// </summary>
        private readonly List<CGroup> groups = new List<CGroup>();
        private readonly List<CSubModel> submodels = new List<CSubModel>();

        public bool Initialized { get; private set; }
        public string AmwFileAbsolute { get; set; } = "";
        public string AmwFileRelative { get; set; } = "";
        public bool EstimatingMeans { get; set; }
        public bool UseDataScaleOptions { get; set; }
        public bool AllowClustering { get; set; }
        public int SelectedSubmodel { get; set; } = 1;
        public int Ngroups { get { return groups.Count; } }
        public int Nsubmodels { get { return submodels.Count; } }

        /// <summary>
        /// Numbers run from 1 to Ngroups; 0 or anything past the end throws
        /// ArgumentOutOfRangeException from the list.
        /// </summary>
        public CGroup Group(int g) { return groups[g - 1]; }
        public CSubModel Submodel(int m) { return submodels[m - 1]; }

        /// <summary>
        /// The new group's number is Ngroups after the call; the caller fills it in.
        /// </summary>
        public CGroup AddGroup()
        {
            CGroup g = new CGroup();
            groups.Add(g);
            return g;
        }

        public CSubModel AddSubmodel()
        {
            CSubModel s = new CSubModel();
            submodels.Add(s);
            return s;
        }

        public string GetXML()
        {
            // Null strings are written as empty, so each attribute is always present; groups
            // follow as Group children and submodels as Submodel children in list order, and that
            // order gives their numbers on reading.
            return new XElement("MultigroupModel",
                new XAttribute("AmwFileAbsolute", AmwFileAbsolute ?? ""), new XAttribute("AmwFileRelative", AmwFileRelative ?? ""),
                new XAttribute("EstimatingMeans", EstimatingMeans), new XAttribute("UseDataScaleOptions", UseDataScaleOptions),
                new XAttribute("AllowClustering", AllowClustering), new XAttribute("SelectedSubmodel", SelectedSubmodel),
                groups.Select(g => g.ToXml()), submodels.Select(s => new XElement("Submodel", new XAttribute("Name", s.Name ?? ""), new XAttribute("Constraints", s.Constraints ?? "")))).ToString();
        }

        public void InitializeFromXML(string xml)
        {
            XElement e = XmlText.Find(xml, "MultigroupModel");
            if (e == null) return;
            AmwFileAbsolute = (string)e.Attribute("AmwFileAbsolute") ?? "";
            AmwFileRelative = (string)e.Attribute("AmwFileRelative") ?? "";
            // A missing attribute falls back to the default, but text that cannot be converted,
            // such as EstimatingMeans="yes", throws FormatException.
            EstimatingMeans = (bool?)e.Attribute("EstimatingMeans") ?? false;
            UseDataScaleOptions = (bool?)e.Attribute("UseDataScaleOptions") ?? false;
            AllowClustering = (bool?)e.Attribute("AllowClustering") ?? false;
            SelectedSubmodel = (int?)e.Attribute("SelectedSubmodel") ?? 1;
            // Clearing first means a second read replaces the groups and submodels instead of
            // appending to them.
            groups.Clear();
            foreach (XElement g in e.Elements("Group")) AddGroup().FromXml(g);
            submodels.Clear();
            foreach (XElement s in e.Elements("Submodel"))
            {
                CSubModel m = AddSubmodel();
                // Without a Name or Constraints attribute these become null, not empty.
                m.Name = (string)s.Attribute("Name");
                m.Constraints = (string)s.Attribute("Constraints");
            }
            Initialized = true;
        }
    }

    /// <summary>A group: its name, data and diagram elements (numbered from 1).</summary>
    public class CGroup
    {
        private readonly List<CElement> elements = new List<CElement>();

        public string Name { get; set; } = "";
        public CGroupDataTable DataTable { get; } = new CGroupDataTable();
        public int NElements { get { return elements.Count; } }

        public CElement Element(int i) { return elements[i - 1]; }

        private CElement Add(CMultigroupModel.EnumElementType type)
        {
            // MyIndex starts as the element's 1-based position, so the third element added gets 3.
            CElement e = new CElement { O_type = type, MyIndex = elements.Count + 1 };
            elements.Add(e);
            return e;
        }

        public CElement AddObserved() { return Add(CMultigroupModel.EnumElementType.OBS_VAR); }
        public CElement AddUnobserved() { return Add(CMultigroupModel.EnumElementType.CTRL_VAR); }
        public CElement AddCaption() { return Add(CMultigroupModel.EnumElementType.CAPTION); }
        public CElement AddPath() { return Add(CMultigroupModel.EnumElementType.PATH_REG); }
        public CElement AddCovariance() { return Add(CMultigroupModel.EnumElementType.COVARIANCE); }

        internal XElement ToXml()
        {
            CGroupDataTable d = DataTable;
            // Format is written by name, and GroupingValueIsText records whether the grouping
            // value was a string. A value that is not a string is marked as a number, so FromXml
            // reads it back as a double, and an int 2 returns as 2.0.
            return new XElement("Group", new XAttribute("Name", Name ?? ""),
                new XAttribute("Format", d.Format), new XAttribute("DataFile", d.DataFileName ?? ""), new XAttribute("Table", d.TableName ?? ""),
                new XAttribute("GroupingVariable", d.GroupingVariable ?? ""), new XAttribute("GroupingValue", XmlText.Text(d.GroupingValue) ?? ""),
                new XAttribute("GroupingValueIsText", d.GroupingValue is string),
                elements.Select(e => new XElement("Element", new XAttribute("Type", (int)e.O_type), new XAttribute("MyIndex", e.MyIndex),
                    new XAttribute("NameOrCaption", e.NameOrCaption ?? ""), new XAttribute("LongLabel", e.LongLabel ?? ""),
                    new XAttribute("Index1", e.Index1), new XAttribute("Index2", e.Index2),
                    new XAttribute("Value1", e.Value1 ?? ""), new XAttribute("Value2", e.Value2 ?? ""))));
        }

        /// <summary>
        /// Elements are appended without clearing, so this expects an empty group such as the one
        /// AddGroup returns.
        /// </summary>
        internal void FromXml(XElement x)
        {
            Name = (string)x.Attribute("Name") ?? "";
            CGroupDataTable d = DataTable;
            // Enum.Parse accepts the written name (or a number); an unknown name throws.
            d.Format = (CDatabaseFormat)Enum.Parse(typeof(CDatabaseFormat), (string)x.Attribute("Format") ?? "Unknown");
            d.DataFileName = (string)x.Attribute("DataFile") ?? "";
            d.TableName = (string)x.Attribute("Table") ?? "";
            d.GroupingVariable = (string)x.Attribute("GroupingVariable") ?? "";
            string value = (string)x.Attribute("GroupingValue") ?? "";
            // When the flag is missing the value stays text; when it says number, text that is not
            // a number throws FormatException.
            d.GroupingValue = ((bool?)x.Attribute("GroupingValueIsText") ?? true) ? (object)value : double.Parse(value, CultureInfo.InvariantCulture);
            foreach (XElement e in x.Elements("Element"))
            {
                // Type, MyIndex, Index1 and Index2 are required: converting a missing attribute to
                // int throws. MyIndex is then replaced by the stored value.
                CElement el = Add((CMultigroupModel.EnumElementType)(int)e.Attribute("Type"));
                el.MyIndex = (int)e.Attribute("MyIndex");
                el.NameOrCaption = (string)e.Attribute("NameOrCaption");
                el.LongLabel = (string)e.Attribute("LongLabel");
                el.Index1 = (int)e.Attribute("Index1");
                el.Index2 = (int)e.Attribute("Index2");
                el.Value1 = (string)e.Attribute("Value1");
                el.Value2 = (string)e.Attribute("Value2");
            }
            // Links are set in a second pass so that an element can refer to one listed after it.
            // Index1 and Index2 are 1-based positions in this group, not MyIndex values, and a
            // value past the end throws. Elements with a 0 index, such as variables and captions,
            // keep null links.
            foreach (CElement el in elements.Where(e => e.Index1 > 0 && e.Index2 > 0))
            {
                el.Variable1 = Element(el.Index1);
                el.Variable2 = Element(el.Index2);
            }
        }
    }

    /// <summary>Where a group's data are: format, data file, table, grouping variable and value.</summary>
    public class CGroupDataTable
    {
        /// <summary>
        /// Public fields, so callers can set them directly as well as through SetDataTable.
        /// </summary>
        public CDatabaseFormat Format = CDatabaseFormat.Unknown;
        public string DataFileName = "";
        public string TableName = "";
        public string GroupingVariable = "";
        public object GroupingValue = "";

        /// <summary>
        /// Copies all five fields out through the ref parameters; the grouping value is the stored
        /// object itself.
        /// </summary>
        public void GetDataTable(ref CDatabaseFormat format, ref string dataFileName, ref string tableName, ref string groupingVariable, ref object groupingValue)
        {
            format = Format;
            dataFileName = DataFileName;
            tableName = TableName;
            groupingVariable = GroupingVariable;
            groupingValue = GroupingValue;
        }

        public void SetDataTable(ref CDatabaseFormat format, ref string dataFileName, ref string tableName, ref string groupingVariable, ref object groupingValue)
        {
            Format = format;
            DataFileName = dataFileName;
            TableName = tableName;
            GroupingVariable = groupingVariable;
            // A null grouping value is stored as "", so ToXml always has a value and writes it as
            // text.
            GroupingValue = groupingValue ?? "";
        }
    }

    /// <summary>
    /// An element of a diagram: a variable (name, label, variance or mean in Value1 and Value2),
    /// a caption, or a path or covariance from element Index1 to element Index2 (value in Value1).
    /// A value is blank (free), a number (fixed) or a parameter name.
    /// </summary>
    public class CElement
    {
        public CMultigroupModel.EnumElementType O_type { get; set; }
        public int MyIndex { get; set; }
        public int Index1 { get; set; }
        public int Index2 { get; set; }
        public string NameOrCaption { get; set; } = "";
        public string LongLabel { get; set; } = "";
        public CElement Variable1 { get; set; }
        public CElement Variable2 { get; set; }
        /// <summary>
        /// The raw text; the Put methods turn null into "", and the GetValue methods interpret the
        /// text through AsVariant.
        /// </summary>
        internal string Value1 = "", Value2 = "";

        public void PutValue1NonNumericString(string s) { Value1 = s ?? ""; }
        public void PutValue2NonNumericString(string s) { Value2 = s ?? ""; }
        public object GetValue1AsVariant() { return AsVariant(Value1); }
        public object GetValue2AsVariant() { return AsVariant(Value2); }

        /// <summary>Null when blank, a double when the text is a number, else the text.</summary>
        private static object AsVariant(string s)
        {
            if (string.IsNullOrWhiteSpace(s)) return null;
            double x;
            // NumberStyles.Float allows a sign, decimal point and exponent but no thousands
            // separator. For example, "1.5" gives 1.5, "1e3" gives 1000.0, "b1" stays the text
            // "b1", and "1,5" stays text. Blank or whitespace-only text gives null.
            return double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out x) ? (object)x : s;
        }
    }

    /// <summary>A submodel: its name and constraints (one per line).</summary>
    public class CSubModel
    {
        public string Name { get; set; } = "";
        public string Constraints { get; set; } = "";
    }
}
