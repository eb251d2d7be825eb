/*
 * Drives a multiple-group analysis. AcrossGroupMain builds all shared static state, requires at
 * least two groups and a nonzero row count, sizes the gValue1 and gValue2 grids as rows by groups,
 * opens mainForm, enables its eight rows and cuts the model list down. Later,
 * SendConstraintsAllColumns walks the form's eight columns. For each column with a checked row,
 * DoCustom turns those rows into lines of equality constraints through AppendConstraints1 or
 * AppendConstraints2 and passes them, with a name, to Pd.ModelAdd; one simulated button click
 * follows. The other methods read statics that AcrossGroupMain creates, so it must run first.
 */
using Microsoft.VisualBasic;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Zenrara.NSMultipleGroups
{
    using ClassLibrary1;

    /// <summary>
    /// All state is static, so each call to AcrossGroupMain replaces the objects made by the call
    /// before it.
    /// </summary>
    public static class modAcrossGroup
    {
#pragma warning disable CS0169, CS0414, CS0649
        /// <summary>
        /// Created in AcrossGroupMain; its count c234c9cbbaeab88f749f07d0ee88d4f08 is the gValue
        /// grid width and the upper bound of the group loops in AppendConstraints1 and
        /// AppendConstraints2.
        /// </summary>
        internal static A.c351f41a1d3f9421ac77ef2b9b64507b5 groupInfo;
        /// <summary>
        /// Created in AcrossGroupMain; its count c2409aa2aaaf96e2fcaaedeb40e9e9665 sets the gValue
        /// row count and the line loop bound, and its other counts decide which form rows are
        /// enabled.
        /// </summary>
        internal static A.c367802e804374aa291036975256361aa modelInfo;
        /// <summary>
        /// Read with indexes 1 through modelInfo's row count while gValue rows are 0-based, so
        /// entry idxLine pairs with gValue row idxLine - 1.
        /// </summary>
        internal static A.c7903f360abbb71ad322db5137fd8da96[] constraintLines;
        /// <summary>
        /// Cells indexed [row, group], both 0-based; AppendConstraints1 reads it for form rows 0,
        /// 2, 5, 6 and 7 and compares cells without regard to case.
        /// </summary>
        public static string[,] gValue1;
        /// <summary>
        /// Same shape as gValue1, read only by AppendConstraints2, which serves form rows 1, 3 and
        /// 4.
        /// </summary>
        public static string[,] gValue2;
        public static CRegSettings multipleGroupReg;
        /// <summary>
        /// Row indexes 0 to 7 of the form grid, in the order of the EnableRow calls in
        /// AcrossGroupMain and of DoCustom's Boolean parameters.
        /// </summary>
        public const int kMeasurementWeights = 0;
        public const int kMeasurementIntercepts = 1;
        public const int kStructuralWeights = 2;
        public const int kStructuralIntercepts = 3;
        public const int kStructuralMeans = 4;
        public const int kStructuralVarCovariances = 5;
        public const int kStructuralUniqueVarCovariances = 6;
        public const int kMeasurementError = 7;

        /// <summary>
        /// The column loop in SendConstraintsAllColumns uses a literal 7, so changing these alone
        /// does not change how many columns are sent.
        /// </summary>
        public const int gNColumns = 8;
        public const int gNRows = 8;

        public const int gColorColor = 16711680;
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
        /// Codes compared with the constraintLines fields in AppendConstraints1 and
        /// AppendConstraints2 and used as indexes into Prefixes; 0 is left for the empty prefix.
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
        /// Twelve slots so that codes 1 to 11 index it directly; CreatePrefixArray fills it.
        /// </summary>
        public static string[] Prefixes = new string[12];
        public static int[] PrefixCounters = new int[NPREFIXES];
#pragma warning restore
        internal static A.ce9b31c4caf0ec81a5a930a0a443e4073 diagramState;
        public static CContextHelper ContextHelper;
        /// <summary>
        /// Constraint text of the last model defined in default mode; DoCustom skips a column whose
        /// text equals it, and SendConstraintsAllColumns resets it to null so each pass starts
        /// fresh.
        /// </summary>
        private static string lastDefaultConstraints;

        /// <summary>
        /// Returns null until ShowFormAndWait assigns mainForm.
        /// </summary>
        public static MultipleGroupForm2 GetMultipleGroupMainForm() => mainForm;
        /// <summary>
        /// Null until AcrossGroupMain creates it, so the two methods below throw a
        /// NullReferenceException if called before that.
        /// </summary>
        public static HashSet<string> ParameterNamePrefixesUsedByUser;

        public static MultipleGroupForm2 mainForm;

        // records the prefix (the part before the period) of a parameter name given by the user
        //   (stored in lower case)
        public static void AddToParameterNamePrefixesUsedByUser(string parameterName)
        {
            int idx;
            // IndexOf gives -1 when there is no period, so adding 1 maps that case to 0. For
            // Grp.a1 the period is at 3, idx becomes 4 and the first 3 characters are kept,
            // storing grp. A leading period stores an empty string, and the HashSet ignores
            // repeats.
            idx = parameterName.IndexOf(ALib.Constant.Common.PeriodC) + 1;
            if (idx == 0)
            {
                // no period, so no prefix was used
                return;
            }
            string s;
            s = parameterName.Substring(0, idx - 1);

            ParameterNamePrefixesUsedByUser.Add(s.ToLower());
        }

        // Determines whether a user-given parameter name used this prefix
        // prefix is compared case-insensitively
        public static bool IsParameterNamePrefixInUse(string prefix) => ParameterNamePrefixesUsedByUser.Contains(prefix.ToLower());

        /// <summary>
        /// Index k receives the prefix for code k; the texts come from ALib.Constant.Zenrara, not
        /// from the Prefix constants declared above.
        /// </summary>
        public static void CreatePrefixArray()
        {
            Prefixes[0] = "";
            Prefixes[1] = ALib.Constant.Zenrara.PrefixMeasurementWeights;
            Prefixes[2] = ALib.Constant.Zenrara.PrefixMeasurementIntercepts;
            Prefixes[3] = ALib.Constant.Zenrara.PrefixStructuralWeights;
            Prefixes[4] = ALib.Constant.Zenrara.PrefixStructuralIntercepts;
            Prefixes[5] = ALib.Constant.Zenrara.PrefixStructuralMeans;
            Prefixes[6] = ALib.Constant.Zenrara.PrefixStructuralVariances;
            Prefixes[7] = ALib.Constant.Zenrara.PrefixStructuralCovariances;
            Prefixes[8] = ALib.Constant.Zenrara.PrefixUniqueStructuralVariances;
            Prefixes[9] = ALib.Constant.Zenrara.PrefixUniqueStructuralCovariances;
            Prefixes[kPrefixUniqueMeasurementVariances] = ALib.Constant.Zenrara.PrefixUniqueMeasurementVariances;
            Prefixes[11] = ALib.Constant.Zenrara.PrefixUniqueMeasurementCovariances;
        }

        /// <summary>
        /// Show is modeless and returns at once, so this method does not block; mainForm is
        /// assigned before the groupInfo call that follows.
        /// </summary>
        public static void ShowFormAndWait()
        {
            {
                var withBlock = new A.c88e575a5ed29ad53838cce3fb490ccb8();
                mainForm = new MultipleGroupForm2();
                mainForm.Show();
                mainForm.Refresh();
                groupInfo.c513ec0f023e402bc3c044fb1db35ad59();
            }
        }

        /// <summary>
        /// The prefix table, user prefix set and settings object are rebuilt first, and groupInfo
        /// and modelInfo are filled before their counts are checked. The grids are sized only after
        /// every early return, so a rejected start leaves the earlier grids and form as they were.
        /// </summary>
        public static void AcrossGroupMain(string testID)
        {
            Rr.Init(ALib.Constant.Zenrara.ProductNameMultipleGroupAnalysis);
            CreatePrefixArray();
            ParameterNamePrefixesUsedByUser = new HashSet<string>();
            multipleGroupReg = new CRegSettings();

            int iResult;

            diagramState = new A.ce9b31c4caf0ec81a5a930a0a443e4073();
            groupInfo = new A.c351f41a1d3f9421ac77ef2b9b64507b5();
            modelInfo = new A.c367802e804374aa291036975256361aa();

            groupInfo.c521c7c8af23c874bccb5ab3d6bf6304e();
            // The constraint loops compare from the second group on, so fewer than two groups
            // leaves nothing to compare.
            if (groupInfo.c234c9cbbaeab88f749f07d0ee88d4f08 < 2)
            {
                Rr.XrMsgBox(ALib.Constant.Zenrara.MsgTooFewGroupsForMultipleGroupAnalysis, MsgBoxStyle.SystemModal);
                return;
            }
            modelInfo.c521c7c8af23c874bccb5ab3d6bf6304e(1);
            if (((modelInfo.c2409aa2aaaf96e2fcaaedeb40e9e9665 == 0)))
            {
                Rr.XrMsgBox(ALib.Constant.Zenrara.MsgTooFewObservedVariablesForMultipleGroupAnalysis, MsgBoxStyle.SystemModal);
                return;
            }
            // A null or empty testID only asks for confirmation; OK continues, while Cancel stops
            // before the grids and form are made.
            if (string.IsNullOrEmpty(testID))
            {
                iResult = (int)Rr.XrMsgBox(ALib.Constant.Zenrara.MsgTestIdNotSpecifiedForMultipleGroupAnalysis, (MsgBoxStyle.OkCancel | MsgBoxStyle.SystemModal));
                if ((iResult == ((int)MsgBoxResult.Cancel)))
                {
                    return;
                }
            }
            // For 5 rows and 3 groups each grid holds 15 cells, all starting as null.
            gValue1 = new string[modelInfo.c2409aa2aaaf96e2fcaaedeb40e9e9665, groupInfo.c234c9cbbaeab88f749f07d0ee88d4f08];
            gValue2 = new string[modelInfo.c2409aa2aaaf96e2fcaaedeb40e9e9665, groupInfo.c234c9cbbaeab88f749f07d0ee88d4f08];

            ShowFormAndWait();
            Su.Really_bring_to_top(mainForm, true);
            groupInfo.cc4632bcc958f49bfe9581f902dbc0ab7();

            // Each row is enabled only when its modelInfo count is above zero; rows 5, 6 and 7
            // each add two counts.
            mainForm.EnableRow(0, (modelInfo.c44e51365f5dd54ec2f9d86bd9b2e789d > 0));
            mainForm.EnableRow(1, (modelInfo.c6e6edf6dbd01fe2318a3ef03155bcb58 > 0));
            mainForm.EnableRow(2, (modelInfo.c62333cc7f96ed37142ad679819e98c29 > 0));
            mainForm.EnableRow(3, (modelInfo.cabc5cc62b9bc07f92908ef87b4edae91 > 0));
            mainForm.EnableRow(4, (modelInfo.c6de215182239187ede4d2fe204a256c1 > 0));
            mainForm.EnableRow(5, ((modelInfo.c75a6316fa548c424cdb784cb35498ab4 + modelInfo.c0f68707726275f64ce5a9ede37402ff7) > 0));
            mainForm.EnableRow(6, ((modelInfo.c98d93cc055aba257e7d09c6e145b7bf5 + modelInfo.c86aebe1a81953191d12df5788a4fe6d1) > 0));
            mainForm.EnableRow(7, ((modelInfo.c87196eb6f8e418a6134249e902862a4c + modelInfo.c66c66ebc01d8f4e8f527628431fa6a19) > 0));

            // Reduces the model list before the default pattern is created and set on the form.
            LeaveOneModel();
            Pd.PopAllButtons();
            mainForm.CreateDefaultPattern();
            mainForm.SetDefaultPattern();
        }

        /// <summary>
        /// Builds one column's constraint text by appending, in row order, the lines for each
        /// checked row; rows 1, 3 and 4 use AppendConstraints2 and the rest AppendConstraints1.
        /// Each checked row overwrites SModelName, so the last checked row names the model: with
        /// rows 0 and 4 checked the name is labelStructuralMeans.Text.
        /// </summary>
        public static void DoCustom(int Column, bool bMeasurementWeights, bool bMeasurementIntercepts, bool bStructuralWeights, bool bStructuralIntercepts, bool bStructuralMeans, bool bStructuralCovariances, bool bStructuralError, bool bMeasurementError)
        {
            string SModelName;
            string SModelConstraints;
            SModelName = "";
            SModelConstraints = "";

            if (bMeasurementWeights)
            {
                AppendConstraints1(ref SModelConstraints, kPrefixMeasurementWeights);
                SModelName = mainForm.labelMeasurementWeights.Text;
            }

            if (bMeasurementIntercepts)
            {
                AppendConstraints2(ref SModelConstraints, kPrefixMeasurementIntercepts);
                SModelName = mainForm.labelMeasurementIntercepts.Text;
            }

            if (bStructuralWeights)
            {
                AppendConstraints1(ref SModelConstraints, kPrefixStructuralWeights);
                SModelName = mainForm.labelStructuralWeights.Text;
            }

            if (bStructuralIntercepts)
            {
                AppendConstraints2(ref SModelConstraints, kPrefixStructuralIntercepts);
                SModelName = mainForm.labelStructuralIntercepts.Text;
            }

            if (bStructuralMeans)
            {
                AppendConstraints2(ref SModelConstraints, kPrefixStructuralMeans);
                SModelName = mainForm.labelStructuralMeans.Text;
            }

            // Covariance lines come before variance lines here and in the next two blocks, which
            // fixes their order in the model text.
            if (bStructuralCovariances)
            {
                AppendConstraints1(ref SModelConstraints, kPrefixStructuralCovariances);
                AppendConstraints1(ref SModelConstraints, kPrefixStructuralVariances);
                SModelName = mainForm.labelStructuralCovariances.Text;
            }

            if (bStructuralError)
            {
                AppendConstraints1(ref SModelConstraints, kPrefixUniqueStructuralCovariances);
                AppendConstraints1(ref SModelConstraints, kPrefixUniqueStructuralVariances);
                SModelName = mainForm.labelStructuralResiduals.Text;
            }

            if (bMeasurementError)
            {
                AppendConstraints1(ref SModelConstraints, kPrefixUniqueMeasurementCovariances);
                AppendConstraints1(ref SModelConstraints, kPrefixUniqueMeasurementVariances);
                SModelName = mainForm.labelMeasurementResiduals.Text;
            }

            // If we're not using the default constraints then the model name carries a letter
            // derived from the column, so that it is distinct for each column.
            if (!UsingDefaultConstraints())
            {
                // Adds Column to the character code of the base letter and passes that code as an
                // int; if the base letter were A, column 2 would give 67, the code of C.
                SModelName = Rr.XrMacro(ALib.Constant.Zenrara.MacroMeasurementErrorConstraintsWithUniqueColumnNumber, (int)Strings.Chr((Strings.Asc(ALib.Constant.Zenrara.MeasurementErrorConstraintsMacroColumnLetter) + Column)));
            }

            // A column whose text matches the last defined model's text, ignoring case, is
            // skipped, which removes repeats only between consecutive columns. An empty text still
            // defines a model when the previous text differed, including the first column against
            // null.
            if (UsingDefaultConstraints())
            {
                if (!string.Equals(SModelConstraints, lastDefaultConstraints, StringComparison.OrdinalIgnoreCase))
                {
                    DefineNewModel(SModelName, SModelConstraints);
                    lastDefaultConstraints = SModelConstraints;
                }
            }
            else
            {
                // Every column with a checked row defines its own model here, even when two
                // columns give the same text.
                DefineNewModel(SModelName, SModelConstraints);
            }
        }

        /// <summary>
        /// Default mode holds while the form's cmdDefault button is disabled.
        /// </summary>
        public static bool UsingDefaultConstraints()
        {
            return !mainForm.cmdDefault.Enabled;
        }

        public static void LeaveOneModel()
        {
            string[] AvailableModels = null;
            string[] ConstraintDescriptionLines = null;
            // The loop below calls Pd.ModelDelete GetUpperBound(0) - 1 times. An upper bound of 4
            // gives three deletions, and 0 or 1 gives none.
            Pd.GetModels(ref AvailableModels, ref ConstraintDescriptionLines);

            // Delete all models but one.
            for (int i = 1, loopTo = AvailableModels.GetUpperBound(0); i < loopTo; i += 1)
                Pd.ModelDelete();

            Pd.ModelRedefine(1, Rr.Xr(ALib.Constant.Zenrara.ModelConstrainedName), "");
        }

        /// <summary>
        /// A null or empty ExistingString is replaced by S, so the result never begins with a
        /// separator; AppendConstraints1 and AppendConstraints2 repeat this joining inline.
        /// </summary>
        public static void appendstring(ref string ExistingString, string S)
        {
            if (string.IsNullOrEmpty(ExistingString))
            {
                ExistingString = S;
            }
            else
            {
                ExistingString = ExistingString + ALib.Constant.Common.LineSeparator + S;
            }
        }

        public static void DefineNewModel(string ModelName, string ModelConstraints)
        {
            Pd.ModelAdd(ModelName, ModelConstraints);
        }

        /// <summary>
        /// Gives the decimal text of k, so 42 becomes "42" and -7 becomes "-7"; Trim removes any
        /// SpaceC characters at either end.
        /// </summary>
        public static string TrimStr(int k)
        {
            return Convert.ToString(k.ToString()).Trim(ALib.Constant.Common.SpaceC);
        }

        /// <summary>
        /// Each line whose c278c6bde83f46c4979f5396561a4948b field equals kPrefix starts with group
        /// 1's value. A later group's value is appended after EqualsSignWithSpaces when it differs,
        /// ignoring case, from any earlier group's. A line where every group agrees adds nothing.
        /// For a1, a1, a2, a1, group 2 is skipped, group 3 differs from a1 and group 4 differs from
        /// a2, giving a1 = a2 = a1.
        /// </summary>
        public static void AppendConstraints1(ref string ModelConstraints, int kPrefix)
        {
            string Constraint;
            int idxGroup;
            int idxNextVariable;
            bool somethingIsDifferent;
            bool appendThisConstraint;

            for (int idxLine = 1, loopTo = modelInfo.c2409aa2aaaf96e2fcaaedeb40e9e9665; idxLine <= loopTo; idxLine++)
            {
                if ((constraintLines[idxLine].c278c6bde83f46c4979f5396561a4948b == kPrefix))
                {
                    Constraint = gValue1[idxLine - 1, 0];
                    appendThisConstraint = false;
                    for (idxNextVariable = 2; idxNextVariable <= groupInfo.c234c9cbbaeab88f749f07d0ee88d4f08; idxNextVariable++)
                    {
                        somethingIsDifferent = false;
                        for (idxGroup = 1; idxGroup < idxNextVariable; idxGroup++)
                        {
                            if ((!string.Equals(gValue1[idxLine - 1, idxGroup - 1], gValue1[idxLine - 1, idxNextVariable - 1], StringComparison.OrdinalIgnoreCase)))
                            {
                                somethingIsDifferent = true;
                                appendThisConstraint = true;
                            }
                        }

                        if (somethingIsDifferent)
                        {
                            Constraint = Constraint + ALib.Constant.Zenrara.EqualsSignWithSpaces + gValue1[idxLine - 1, idxNextVariable - 1];
                        }
                    }

                    if (appendThisConstraint)
                    {
                        if (string.IsNullOrEmpty(ModelConstraints))
                        {
                            ModelConstraints = Constraint;
                        }
                        else
                        {
                            ModelConstraints = ModelConstraints + ALib.Constant.Common.LineSeparator + Constraint;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Same comparison and joining as AppendConstraints1, but over gValue2 and matched on the
        /// c842814558eb034996550f7041898a8ce field, so one kPrefix code can pick different lines
        /// here than there.
        /// </summary>
        public static void AppendConstraints2(ref string ModelConstraints, int kPrefix)
        {
            string Constraint;
            int idxGroup;
            int idxNextVariable;
            bool somethingIsDifferent;
            bool appendThisConstraint;

            for (int idxLine = 1, loopTo = modelInfo.c2409aa2aaaf96e2fcaaedeb40e9e9665; idxLine <= loopTo; idxLine++)
            {
                if ((constraintLines[idxLine].c842814558eb034996550f7041898a8ce == kPrefix))
                {
                    Constraint = gValue2[idxLine - 1, 0];
                    appendThisConstraint = false;
                    for (idxNextVariable = 2; idxNextVariable <= groupInfo.c234c9cbbaeab88f749f07d0ee88d4f08; idxNextVariable++)
                    {
                        somethingIsDifferent = false;
                        for (idxGroup = 1; idxGroup < idxNextVariable; idxGroup++)
                        {
                            if ((!string.Equals(gValue2[idxLine - 1, idxGroup - 1], gValue2[idxLine - 1, idxNextVariable - 1], StringComparison.OrdinalIgnoreCase)))
                            {
                                somethingIsDifferent = true;
                                appendThisConstraint = true;
                            }
                        }

                        if (somethingIsDifferent)
                        {
                            Constraint = Constraint + ALib.Constant.Zenrara.EqualsSignWithSpaces + gValue2[idxLine - 1, idxNextVariable - 1];
                        }
                    }

                    if (appendThisConstraint)
                    {
                        if (string.IsNullOrEmpty(ModelConstraints))
                        {
                            ModelConstraints = Constraint;
                        }
                        else
                        {
                            ModelConstraints = ModelConstraints + ALib.Constant.Common.LineSeparator + Constraint;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Resets the duplicate check, defines models for columns 0 to 7 in order, then applies
        /// them all with one click.
        /// </summary>
        public static void SendConstraintsAllColumns()
        {
            int Column;
            lastDefaultConstraints = null;
            for (Column = 0; Column <= 7; Column++)
            {
                SendConstraintsOneColumn(Column);
            }
            ApplyConstraints();
        }
        /// <summary>
        /// Calls PerformClick on the button that Pd returns for the given dialog name and button
        /// text, so that button's click handler runs as if pressed.
        /// </summary>
        private static void ApplyConstraints()
        {
            {
                var withBlock = Pd.GetButton(ALib.Constant.Zenrara.ModelFitDialogName, ALib.Constant.Zenrara.ModelFitConstraintsMenuButtonText);
                withBlock.PerformClick();
            }
        }
        /// <summary>
        /// A column with no checked row defines no model; otherwise the eight checked states are
        /// passed in row order, matching DoCustom's parameters.
        /// </summary>
        private static void SendConstraintsOneColumn(int column)
        {
            if (mainForm.Checked(0, column) || mainForm.Checked(1, column) || mainForm.Checked(2, column) || mainForm.Checked(3, column) || mainForm.Checked(4, column) || mainForm.Checked(5, column) || mainForm.Checked(6, column) || mainForm.Checked(7, column))
            {
                {
                    var withBlock = mainForm;
                    DoCustom(column, withBlock.Checked(0, column), withBlock.Checked(1, column), withBlock.Checked(2, column), withBlock.Checked(3, column), withBlock.Checked(4, column), withBlock.Checked(5, column), withBlock.Checked(6, column), withBlock.Checked(7, column));
                }
            }
        }
    }
}
