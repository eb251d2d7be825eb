/*
 * Sets up a multiple-group analysis for the path diagram and turns the form's checked grid into
 * constrained models. AcrossGroupMain rebuilds the shared static state and checks that the diagram
 * has at least two groups and some objects. It then sizes the label tables gValue1 and gValue2 as
 * objects by groups, opens MultipleGroupForm2 and cuts the diagram's model list back to one
 * unconstrained model. Later, SendConstraintsAllColumns visits the form's columns, and each column
 * with a checked row goes to DoCustom, which joins the equality lines built by AppendConstraints1
 * or AppendConstraints2 and adds them as a new model. All state is static, so AcrossGroupMain has
 * to run before the constraint methods.
 */
using System;
using ClassLibrary1;
using Microsoft.VisualBasic;

namespace Zenrara.NSMultipleGroups;

public static class ModAcrossGroup
{
    /// <summary>
    /// Model read from the path diagram; its NGroups sizes the group dimension of both label tables
    /// and bounds every group loop here.
    /// </summary>
    internal static CSemModel SemModel;

    /// <summary>
    /// Group 1 as read from the diagram; its NObjects sizes the object dimension of the label
    /// tables, and its per-kind counts decide which form rows are enabled.
    /// </summary>
    internal static CSemGroup SG;

    /// <summary>
    /// Read 1-based by object number in AppendConstraints1 and AppendConstraints2, where each
    /// element's kPrefix1 or kPrefix2 is compared with a kPrefix code to choose the objects a
    /// parameter kind covers.
    /// </summary>
    internal static CSemElement[] m_Elements;

    /// <summary>
    /// Labels indexed [object - 1, group - 1], read through kPrefix1 by AppendConstraints1 and
    /// compared ignoring case.
    /// </summary>
    public static string[,] gValue1;

    public static string[,] gValue2;

    /// <summary>
    /// Twelve slots, so the kPrefix codes 1 to 11 index it directly; CreatePrefixArray leaves slot
    /// 0 as the empty string.
    /// </summary>
    public static string[] Prefixes = new string[12];

    public static int[] PrefixCounters = new int[11];

    public static MultipleGroupForm2 mainForm;

    /// <summary>
    /// The variance and covariance prefixes nest: "vvv" and "vv" both begin with "v", and "ccc" and
    /// "cc" begin with "c", so a name can match more than one of them by its start.
    /// </summary>
    public const string PrefixMeasurementWeights = "a";

    public const string PrefixMeasurementIntercepts = "i";

    public const string PrefixStructuralWeights = "b";

    public const string PrefixStructuralIntercepts = "j";

    public const string PrefixStructuralMeans = "m";

    public const string PrefixStructuralVariances = "vvv";

    public const string PrefixStructuralCovariances = "ccc";

    public const string PrefixUniqueStructuralVariances = "vv";

    public const string PrefixUniqueStructuralCovariances = "cc";

    public const string PrefixUniqueMeasurementVariances = "v";

    public const string PrefixUniqueMeasurementCovariances = "c";

    /// <summary>
    /// Each code is the index of its prefix in Prefixes, e.g. kPrefixStructuralVariances = 6 and
    /// Prefixes[6] = "vvv"; DoCustom passes these codes to the append methods.
    /// </summary>
    public const int kPrefixMeasurementWeights = 1;

    public const int kPrefixMeasurementIntercepts = 2;

    public const int kPrefixStructuralWeights = 3;

    public const int kPrefixStructuralIntercepts = 4;

    public const int kPrefixStructuralMeans = 5;

    public const int kPrefixStructuralVariances = 6;

    public const int kPrefixStructuralCovariances = 7;

    public const int kPrefixUniqueStructuralVariances = 8;

    public const int kPrefixUniqueStructuralCovariances = 9;

    public const int kPrefixUniqueMeasurementVariances = 10;

    public const int kPrefixUniqueMeasurementCovariances = 11;

    public const int NPREFIXES = 11;

    /// <summary>
    /// Holds the lower-cased text before the first underscore of names passed to
    /// AddToParameterNamePrefixesUsedByUser; AcrossGroupMain replaces it with an empty set on each
    /// run.
    /// </summary>
    public static System.Collections.Generic.HashSet<string> ParameterNamePrefixesUsedByUser;

    /// <summary>
    /// Row indices of the form's grid, in the order AcrossGroupMain enables rows and
    /// SendConstraintsOneColumn reads Checked(row, column).
    /// </summary>
    public const int kMeasurementWeights = 0;

    public const int kMeasurementIntercepts = 1;

    public const int kStructuralWeights = 2;

    public const int kStructuralIntercepts = 3;

    public const int kStructuralMeans = 4;

    public const int kStructuralVarCovariances = 5;

    public const int kStructuralUniqueVarCovariances = 6;

    public const int kMeasurementError = 7;

    public const int gNColumns = 8;

    public const int gNRows = 8;

    public const int gColorColor = 16711680;

    internal static CParamColorer ParamColorer;

    public static CContextHelper ContextHelper;

    /// <summary>
    /// Text of the last model DoCustom added under default constraints; SendConstraintsAllColumns
    /// sets it to null, so the first column's text, even when empty, never matches it.
    /// </summary>
    private static string DoCustom_PreviousModelConstraints;

    public static MultipleGroupForm2 GetMultipleGroupMainForm()
    {
        return mainForm;
    }

    /// <summary>
    /// IndexOf gives -1 when there is no underscore, so position is 0 and nothing is added. For
    /// "A1_x" the underscore is at 2, position is 3 and "a1" is stored; a leading underscore stores
    /// the empty string.
    /// </summary>
    public static void AddToParameterNamePrefixesUsedByUser(string parameterName)
    {
        int position = checked(parameterName.IndexOf("_") + 1);
        if (position != 0)
        {
            string item = parameterName.Substring(0, checked(position - 1)).ToLower();
            ParameterNamePrefixesUsedByUser.Add(item);
        }
    }

    /// <summary>
    /// Lower-casing both here and on insert makes the lookup case-insensitive; the set must already
    /// exist, which AcrossGroupMain ensures.
    /// </summary>
    public static bool IsParameterNamePrefixInUse(string prefix)
    {
        return ParameterNamePrefixesUsedByUser.Contains(prefix.ToLower());
    }

    public static void CreatePrefixArray()
    {
        Prefixes[0] = "";
        Prefixes[1] = "a";
        Prefixes[2] = "i";
        Prefixes[3] = "b";
        Prefixes[4] = "j";
        Prefixes[5] = "m";
        Prefixes[6] = "vvv";
        Prefixes[7] = "ccc";
        Prefixes[8] = "vv";
        Prefixes[9] = "cc";
        Prefixes[10] = "v";
        Prefixes[11] = "c";
    }

    public static void ShowFormAndWait()
    {
        CMultipleGroupHourGlass cMultipleGroupHourGlass = new CMultipleGroupHourGlass();
        mainForm = new MultipleGroupForm2();
        mainForm.Show();
        mainForm.UpdateLayout();
        // Labels are pulled from the diagram only after the form has been shown and laid out.
        SemModel.GetLabelsFromPathDiagrammer();
    }

    public static void AcrossGroupMain(string testID)
    {
        Rr.Init("Multiple-Group Analysis");
        CreatePrefixArray();
        ParameterNamePrefixesUsedByUser = new System.Collections.Generic.HashSet<string>();
        ParamColorer = new CParamColorer();
        SemModel = new CSemModel();
        SG = new CSemGroup();
        SemModel.InitFromPathDiagrammer();
        // A single group gives nothing to compare, so the run ends before any form opens.
        if (SemModel.NGroups < 2)
        {
            Rr.XrMsgBox("11021_Only one group has been specified in Zenrara Graphics. To specify additional groups, select Analyze and then Manage Models from the Zenrara Graphics menu.", MsgBoxStyle.SystemModal);
            return;
        }
        // Only group 1 is read, and its object count is used for every group's column in the label
        // tables.
        SG.InitFromPathDiagrammer(1);
        if (SG.NObjects == 0)
        {
            Rr.XrMsgBox("11023_The path diagram is empty. Please draw a path diagram before performing a multiple-group analysis.", MsgBoxStyle.SystemModal);
            return;
        }
        // The warning appears only when testID is null or empty, so any test id skips it. Choosing
        // Cancel ends the run before the models or constraints change.
        if (string.IsNullOrEmpty(testID) && Rr.XrMsgBox("11020_The program will remove any models that you have added to the list of models at the left-hand side of the path diagram. It may also modify your parameter constraints.", MsgBoxStyle.OkCancel | MsgBoxStyle.SystemModal) == MsgBoxResult.Cancel)
        {
            return;
        }
        gValue1 = new string[SG.NObjects, SemModel.NGroups];
        gValue2 = new string[SG.NObjects, SemModel.NGroups];
        ShowFormAndWait();
        // Setting Topmost and clearing it again brings the form to the front without leaving it
        // pinned above other windows.
        mainForm.Topmost = true;
        mainForm.Activate();
        mainForm.Topmost = false;
        SemModel.NameParameters();
        // A row is enabled only when group 1 has at least one parameter of that kind; rows 5 to 7
        // count variances and covariances together.
        mainForm.EnableRow(0, SG.NMeasurementWeights > 0);
        mainForm.EnableRow(1, SG.NMeasurementIntercepts > 0);
        mainForm.EnableRow(2, SG.NStructuralWeights > 0);
        mainForm.EnableRow(3, SG.NStructuralIntercepts > 0);
        mainForm.EnableRow(4, SG.NStructuralMeans > 0);
        mainForm.EnableRow(5, checked(SG.NStructuralVariances + SG.NStructuralCovariances) > 0);
        mainForm.EnableRow(6, checked(SG.NStructuralUniqueVariances + SG.NStructuralUniqueCovariances) > 0);
        mainForm.EnableRow(7, checked(SG.NMeasurementUniqueVariances + SG.NMeasurementUniqueCovariances) > 0);
        LeaveOneModel();
        Pd.PopAllButtons();
        mainForm.CreateDefaultPattern();
        mainForm.SetDefaultPattern();
    }

    /// <summary>
    /// Weights, covariances and error terms read gValue1 through AppendConstraints1, while
    /// intercepts and means read gValue2 through AppendConstraints2. Item keeps the label of the
    /// last checked kind, so a column with measurement weights and structural means checked is
    /// named after the structural means label.
    /// </summary>
    public static void DoCustom(int Column, bool bMeasurementWeights, bool bMeasurementIntercepts, bool bStructuralWeights, bool bStructuralIntercepts, bool bStructuralMeans, bool bStructuralCovariances, bool bStructuralError, bool bMeasurementError)
    {
        string Item = "";
        string ModelConstraints = "";
        if (bMeasurementWeights)
        {
            AppendConstraints1(ref ModelConstraints, 1);
            Item = mainForm.labelMeasurementWeights.Text;
        }
        if (bMeasurementIntercepts)
        {
            AppendConstraints2(ref ModelConstraints, 2);
            Item = mainForm.labelMeasurementIntercepts.Text;
        }
        if (bStructuralWeights)
        {
            AppendConstraints1(ref ModelConstraints, 3);
            Item = mainForm.labelStructuralWeights.Text;
        }
        if (bStructuralIntercepts)
        {
            AppendConstraints2(ref ModelConstraints, 4);
            Item = mainForm.labelStructuralIntercepts.Text;
        }
        if (bStructuralMeans)
        {
            AppendConstraints2(ref ModelConstraints, 5);
            Item = mainForm.labelStructuralMeans.Text;
        }
        if (bStructuralCovariances)
        {
            // Covariance lines go before variance lines here, and likewise in the two error blocks
            // below (9 before 8, 11 before 10).
            AppendConstraints1(ref ModelConstraints, 7);
            AppendConstraints1(ref ModelConstraints, 6);
            Item = mainForm.labelStructuralCovariances.Text;
        }
        if (bStructuralError)
        {
            AppendConstraints1(ref ModelConstraints, 9);
            AppendConstraints1(ref ModelConstraints, 8);
            Item = mainForm.labelStructuralResiduals.Text;
        }
        if (bMeasurementError)
        {
            AppendConstraints1(ref ModelConstraints, 11);
            AppendConstraints1(ref ModelConstraints, 10);
            Item = mainForm.labelMeasurementResiduals.Text;
        }
        // In custom mode the model is named by its column instead: Column 0 gives the character
        // "1" and Column 2 gives "3", which fill the "Model %1" text.
        if (!UsingDefaultConstraints())
        {
            Item = Rr.XrMacro("11024_Model %1", Strings.Chr(checked(Strings.Asc("1") + Column)).ToString());
        }
        // With default constraints a model is added only when its text differs from the previous
        // call's, case ignored, so identical consecutive columns don't create duplicate models.
        if (UsingDefaultConstraints())
        {
            if (!string.Equals(ModelConstraints, DoCustom_PreviousModelConstraints, StringComparison.OrdinalIgnoreCase))
            {
                DefineNewModel(Item, ModelConstraints);
                DoCustom_PreviousModelConstraints = ModelConstraints;
            }
        }
        else
        {
            // Custom mode adds a model for every column that reaches here, even when its text
            // repeats the previous one.
            DefineNewModel(Item, ModelConstraints);
        }
    }

    /// <summary>
    /// True whenever the form's Default button is disabled.
    /// </summary>
    public static bool UsingDefaultConstraints()
    {
        return !mainForm.cmdDefault.IsEnabled;
    }

    /// <summary>
    /// Reads the model list and calls ModelDelete upperBound - 1 times, so an upper bound of 3
    /// gives two deletions. It then redefines model 1 as the unconstrained model with empty
    /// constraint text.
    /// </summary>
    public static void LeaveOneModel()
    {
        string[] Names = null;
        string[] Descriptions = null;
        Pd.GetModels(ref Names, ref Descriptions);
        int upperBound = Names.GetUpperBound(0);
        for (int i = 1; i < upperBound; i = checked(i + 1))
        {
            Pd.ModelDelete();
        }
        Pd.ModelRedefine(1, Rr.Xr("11022_Unconstrained"), "");
    }

    /// <summary>
    /// A null or empty start takes S as it is; otherwise a CRLF joins the two, so "a=b" followed by
    /// "c=d" gives two lines.
    /// </summary>
    public static void Appendstring(ref string ExistingString, string S)
    {
        if (string.IsNullOrEmpty(ExistingString))
        {
            ExistingString = S;
        }
        else
        {
            ExistingString = ExistingString + "\r\n" + S;
        }
    }

    public static void DefineNewModel(string ModelName, string ModelConstraints)
    {
        Pd.ModelAdd(ModelName, ModelConstraints);
    }

    public static string TrimStr(int k)
    {
        return Convert.ToString(k.ToString()).Trim();
    }

    /// <summary>
    /// For each object whose kPrefix1 equals kPrefix, starts a chain with group 1's label and
    /// appends the label of each later group that differs, ignoring case, from at least one earlier
    /// group. A line is added only if some group differed, and lines are joined with CRLF. Three
    /// groups labelled a1, a1, a2 give "a1=a2", while a1, A1, a1 give no line.
    /// </summary>
    public static void AppendConstraints1(ref string ModelConstraints, int kPrefix)
    {
        for (int element = 1; element <= SG.NObjects; element = checked(element + 1))
        {
            if (m_Elements[element].kPrefix1 == kPrefix)
            {
                // Objects are 1-based in m_Elements but 0-based in gValue1, hence element - 1.
                string text = gValue1[checked(element - 1), 0];
                bool anyDifferent = false;
                for (int group = 2; group <= SemModel.NGroups; group = checked(group + 1))
                {
                    bool differs = false;
                    for (int earlier = 1; earlier < group; earlier = checked(earlier + 1))
                    {
                        if (!string.Equals(gValue1[checked(element - 1), checked(earlier - 1)], gValue1[checked(element - 1), checked(group - 1)], StringComparison.OrdinalIgnoreCase))
                        {
                            differs = true;
                            anyDifferent = true;
                        }
                    }
                    if (differs)
                    {
                        text = text + "=" + gValue1[checked(element - 1), checked(group - 1)];
                    }
                }
                if (anyDifferent)
                {
                    if (string.IsNullOrEmpty(ModelConstraints))
                    {
                        ModelConstraints = text;
                    }
                    else
                    {
                        ModelConstraints = ModelConstraints + "\r\n" + text;
                    }
                }
            }
        }
    }

    /// <summary>
    /// Builds chains the same way as AppendConstraints1, but for objects whose kPrefix2 matches and
    /// from the labels in gValue2.
    /// </summary>
    public static void AppendConstraints2(ref string ModelConstraints, int kPrefix)
    {
        for (int element = 1; element <= SG.NObjects; element = checked(element + 1))
        {
            if (m_Elements[element].kPrefix2 == kPrefix)
            {
                string text = gValue2[checked(element - 1), 0];
                bool anyDifferent = false;
                for (int group = 2; group <= SemModel.NGroups; group = checked(group + 1))
                {
                    bool differs = false;
                    for (int earlier = 1; earlier < group; earlier = checked(earlier + 1))
                    {
                        if (!string.Equals(gValue2[checked(element - 1), checked(earlier - 1)], gValue2[checked(element - 1), checked(group - 1)], StringComparison.OrdinalIgnoreCase))
                        {
                            differs = true;
                            anyDifferent = true;
                        }
                    }
                    if (differs)
                    {
                        text = text + "=" + gValue2[checked(element - 1), checked(group - 1)];
                    }
                }
                if (anyDifferent)
                {
                    if (string.IsNullOrEmpty(ModelConstraints))
                    {
                        ModelConstraints = text;
                    }
                    else
                    {
                        ModelConstraints = ModelConstraints + "\r\n" + text;
                    }
                }
            }
        }
    }

    /// <summary>
    /// Clearing the repeat check first makes each run independent of the last. Columns 0 to 7 are
    /// sent in order, so under default constraints a column is skipped when its text equals that of
    /// the last column that added a model.
    /// </summary>
    public static void SendConstraintsAllColumns()
    {
        DoCustom_PreviousModelConstraints = null;
        for (int column = 0; column < 8; column = checked(column + 1))
        {
            SendConstraintsOneColumn(column);
        }
    }

    private static void SendConstraintsOneColumn(int Column)
    {
        // A column with no checked row adds no model and leaves DoCustom_PreviousModelConstraints
        // as it was.
        if (!mainForm.Checked(0, Column) && !mainForm.Checked(1, Column) && !mainForm.Checked(2, Column) && !mainForm.Checked(3, Column) && !mainForm.Checked(4, Column) && !mainForm.Checked(5, Column) && !mainForm.Checked(6, Column) && !mainForm.Checked(7, Column))
        {
            return;
        }
        // Rows map onto DoCustom's flags in the order of the row codes, kMeasurementWeights to
        // kMeasurementError.
        bool measurementWeights = mainForm.Checked(0, Column);
        bool measurementIntercepts = mainForm.Checked(1, Column);
        bool structuralWeights = mainForm.Checked(2, Column);
        bool structuralIntercepts = mainForm.Checked(3, Column);
        bool structuralMeans = mainForm.Checked(4, Column);
        bool structuralCovariances = mainForm.Checked(5, Column);
        bool structuralError = mainForm.Checked(6, Column);
        bool measurementError = mainForm.Checked(7, Column);
        DoCustom(Column, measurementWeights, measurementIntercepts, structuralWeights, structuralIntercepts, structuralMeans, structuralCovariances, structuralError, measurementError);
    }
}
