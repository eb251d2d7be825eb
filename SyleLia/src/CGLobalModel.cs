/*
 * Turns a model description given as XML into a sequence of calls on a ZenraraEngine. PutXML
 * parses the same XML twice, once into analysis properties and once into a multigroup model, and
 * keeps the engine in m_Sem for every later method. AnalysisProperties sends the estimation and
 * output options first. ModelSpecification then opens each group on the engine, emits its path
 * diagram through WritePathDiagram, and finishes with WriteModels for the submodel constraints.
 * When clustering is allowed it also fills the static grouping data on PImputerMC.CGibbsGroup
 * before any group is opened.
 */
using ClassLibrary1;
using MiscZenraraTypes;
using PXMLPersist;
using System;
using System.IO;
using System.Linq;

namespace SyleLia
{
    /// <summary>
    /// Keeps no state other than the three fields below, and each PutXML call replaces all of them.
    /// </summary>
    internal class CGLobalModel
    {
        /// <summary>
        /// Set only by PutXML; every other public method writes to it, so calling them before
        /// PutXML throws a NullReferenceException.
        /// </summary>
        private ZenraraEngine m_Sem;
        private CMultigroupModel m_mgm;
        private CAnalysisProperties m_ap;
        /// <summary>
        /// Always returns 0. The one string S must carry both the analysis properties and the
        /// model, because both parsers read it. A parser that reports not Initialized has its part
        /// skipped without error, so XML with options but no model still sets the options and
        /// title.
        /// </summary>
        public int PutXML(string S, ZenraraEngine Sem)
        {
            //'@/ This is the main routine for this class. It gets an XML string and then it sets the
            //'@/ groups, the data, the models, and the analysis properties this way.
            m_Sem = Sem;

            m_ap = new CAnalysisProperties();
            m_ap.InitializeFromXML(S);
            if (m_ap.Initialized)
            {
                AnalysisProperties();
                // The title is sent only when the description holds more than white space.
                if (!string.IsNullOrWhiteSpace(m_ap.DescribeText))
                {
                    m_Sem.Title(m_ap.DescribeText);
                }
            }
            // Parsed after the options have been sent, so every group is opened on an engine that
            // already has its estimation settings.
            m_mgm = new CMultigroupModel();
            m_mgm.InitializeFromXML(S);
            if (m_mgm.Initialized)
            {
                ModelSpecification();
            }
            return 0;
        }
        /// <summary>
        /// Writes one engine group per model group, in group order 1 to Ngroups, and ends with the
        /// submodels.
        /// </summary>
        public void ModelSpecification()
        {
            //'@/ This sets the path diagram through SemObject methods.
            int g;
            // Holds 0 when a group's grouping value is not a string, otherwise the length of that
            // string.
            int groupVariableType;
            CGroup group;
            // These are ref outputs of GetDataTable, reused by both loops below.
            string Edbf = "", Efilename = "", GroupVariableName = "";
            string groupValueString = "";
            double groupValueNumeric = 0;
            object groupingVariableValue = null;
            if (m_mgm.EstimatingMeans)
            {
                m_Sem.ModelMeansAndIntercepts();
            }
            m_Sem.GenerateDefaultCovariances(false);  //'// Every parameter of a path diagram must be listed, even fixed values.
            // Passed by ref, so GetDataTable may change it before it goes on to BeginGroupEx2.
            CDatabaseFormat dbFormat = CDatabaseFormat.DBF_FFREE;

            if (m_mgm.AllowClustering)
            {
                //'@ Get the non-blank grouping variable name and value. They should be the same for every group.
                PImputerMC.CGibbsGroup.NGroups = m_mgm.Ngroups;
                // Both arrays are 0-based while groups are numbered from 1, hence the g - 1 below.
                // Each group fills a slot in only one of the two arrays; its slot in the other
                // stays 0 or null.
                PImputerMC.CGibbsGroup.GroupValuesNumeric = new double[m_mgm.Ngroups];
                PImputerMC.CGibbsGroup.GroupValuesString = new string[m_mgm.Ngroups];
                for (g = 1; g <= m_mgm.Ngroups; g++)
                {
                    group = m_mgm.Group(g);
                    group.DataTable.GetDataTable(ref dbFormat,  ref Edbf, ref Efilename, ref GroupVariableName,ref groupingVariableValue);
                    // A group needs either a database name or a file name; with both empty,
                    // message 317 is thrown and no group is written.
                    if (string.IsNullOrEmpty(Edbf) && string.IsNullOrEmpty(Efilename))
                    {
                        throw new Exception(ClassLibrary1.Rr.Xr("317_No data file has been specified."));
                    }
                    if (string.IsNullOrEmpty(GroupVariableName))
                    {
                        System.Diagnostics.Trace.Assert(!string.IsNullOrEmpty(GroupVariableName), ClassLibrary1.Rr.NoTranslate("Should not occur. There grouping variable name has been specified."));
                    }
                    // Chooses between the string and numeric stores. Example: a value "Boys" gives
                    // type 4 and goes to GroupValuesString, while a value 2.0 gives type 0 and
                    // goes to GroupValuesNumeric.
                    if (groupingVariableValue is string)
                    {
                        groupVariableType = Convert.ToString(groupingVariableValue).Length;
                        groupValueString = groupingVariableValue == null ? "" : Convert.ToString(groupingVariableValue);
                    }
                    else
                    {
                        groupVariableType = 0;
                        groupValueNumeric = Convert.ToDouble(groupingVariableValue);
                    }
                    // The first group sets the name and type that every later group is checked
                    // against.
                    if (g==1)
                    {
                        PImputerMC.CGibbsGroup.GroupingVariableName = GroupVariableName;
                        PImputerMC.CGibbsGroup.GroupingVariableType = groupVariableType;
                    }
                    else
                    {
                        // Names are compared ignoring case, so "Sex" in one group and "SEX" in
                        // another count as the same variable.
                        if (!string.Equals(GroupVariableName, PImputerMC.CGibbsGroup.GroupingVariableName,StringComparison.OrdinalIgnoreCase))
                        {
                            throw new Exception(ClassLibrary1.Rr.Xr("12115_More than one grouping variable has been used. Only one grouping variable may be used. On the Zenrara Graphics menu, click File->Data Files to specify the grouping variable for each group,"));
                        }
                        // Holds when both types are 0 or both are non-zero, so a numeric value in
                        // one group and a string in another fail it, while strings of different
                        // lengths pass.
                        System.Diagnostics.Trace.Assert(!(PImputerMC.CGibbsGroup.GroupingVariableType != 0 || groupVariableType != 0) || PImputerMC.CGibbsGroup.GroupingVariableType != 0 && groupVariableType != 0, ClassLibrary1.Rr.NoTranslate("Different groups have different grouping variable types."));

                    }
                    if (groupVariableType == 0)
                    {
                        PImputerMC.CGibbsGroup.GroupValuesNumeric[g - 1] = groupValueNumeric;
                    }
                    else
                    {
                        PImputerMC.CGibbsGroup.GroupValuesString[g-1] = groupValueString;
                    }
                }
            }

            // Runs whether or not clustering is allowed, reading each group's data table again.
            for (g = 1; g <= m_mgm.Ngroups; g++)
            {
                group = m_mgm.Group(g);
                group.DataTable.GetDataTable(ref dbFormat, ref Edbf, ref Efilename, ref GroupVariableName, ref groupingVariableValue);
                if (string.IsNullOrEmpty(Edbf) && string.IsNullOrEmpty(Efilename))
                {
                    throw new Exception(ClassLibrary1.Rr.Xr("317_No data file has been specified."));
                }
                Efilename = StripTrailingDollar(Efilename);
                // Opens the group; the GroupName call and everything written by WritePathDiagram
                // then belong to this group until the next BeginGroupEx2.
                m_Sem.BeginGroupEx2(m_mgm.UseDataScaleOptions, m_mgm.AllowClustering, dbFormat, Edbf, Efilename, GroupVariableName, groupingVariableValue);
                m_Sem.GroupName(group.Name);

                WritePathDiagram(group, m_mgm.EstimatingMeans);

            }
            // Runs once, after all groups have been written.
            WriteModels();
        }
        /// <summary>
        /// Sends each submodel's name with a one-element array holding its constraints text. A
        /// single submodel with blank constraints writes nothing; otherwise every submodel is
        /// written, including those with blank constraints. With no submodels the loop does
        /// nothing.
        /// </summary>
        public void WriteModels()
        {
            int N, i;
            CSubModel sm;
            N = m_mgm.Nsubmodels;
            if (N == 1)
            {
                if (string.IsNullOrWhiteSpace(m_mgm.Submodel(1).Constraints))
                {
                    return;//With only one submodel, no constraints means no need for submodel constraints statements.
                }
            }
            for (i = 1; i <= N; i++)
            {
                sm = m_mgm.Submodel(i);
                m_Sem.Model(sm.Name, new string[] { sm.Constraints });
            } // i


        }
        /// <summary>
        /// Emits the group's parameters in passes over elements 1 to N: paths and covariances, then
        /// variances, then means and intercepts when estimating means. Type 4 elements become paths
        /// from Index1 to Index2, type 8 elements become covariances. Always returns true.
        /// </summary>
        public bool WritePathDiagram(CGroup group, bool EstimatingMeans)
        {
            //'//============================================
            //'//  All the parameters of the path diagram are
            //'//  generated here in this section.
            //'//============================================
            int N, i, type, j, k;
            // EHasVar[k] is true when element k is the target, Index2, of a type 4 path. Index1
            // and Index2 are element positions, as the group.Element lookups below show, so both
            // arrays are indexed by position.
            bool[] EHasVar;
            // True for both ends of any path or covariance.
            bool[] EHasPathOut;
            N = group.NElements;
            // Sized N + 1 so positions 1 to N can be used directly; slot 0 is unused.
            EHasVar = new bool[(N + 1)];
            EHasPathOut = new bool[(N + 1)];
            //'// Mark all EVars false and EHasPathOut false.
            for (i = 1; i <= N; i++)
            {
                EHasVar[i] = false;
                EHasPathOut[i] = false;
            }
            //'//====================================
            //'//  determine which var have path out
            //'//====================================
            for (j = 1; j <= N; j++)
            {
                CElement se = group.Element(j);
                type = (int)se.O_type;
                if (type == 4 || type == 8)
                {
                    //'// everything involved with a covariation or a path is an exob or an endog
                    EHasPathOut[se.Index1] = true;
                    EHasPathOut[se.Index2] = true;
                    //'// set has EHasVar for all eTo
                    if (type == 4)
                    {
                        k = se.Index2;
                        EHasVar[k] = true;
                    }
                }
            }

            //'//============================================================
            //'//  set all paths and all covs,
            //'//  but NOT vars and means at this stage
            //'//  so that EHasVar for all eTo have already been determined before
            //'//  any Zenrara.EVar or Zenrara.EIntercept statements are processed.
            //'//============================================================
            for (j = 1; j <= N; j++)
            {
                CElement se = group.Element(j);
                type = (int)se.O_type;
                if (type == 4 || type == 8)
                {
                    // Names come from the elements at the two ends, with line breaks made into
                    // underscores so each name stays on one line.
                    string To = ReplaceEveryCrLf_and_Lf(group.Element(se.Index2).NameOrCaption);
                    string From = ReplaceEveryCrLf_and_Lf(group.Element(se.Index1).NameOrCaption);
                    // The first value as text; a missing value stays null.
                    string sv = se.GetValue1AsVariant() == null ? null : Convert.ToString(se.GetValue1AsVariant());
                    if (type == 4)
                    {
                        // Numeric text is sent as a fixed number, any other text as a string.
                        // Example: "1" gives Path(To, From, 1.0), while "b1" gives Path(To, From,
                        // "b1").
                        if (NumericHelper.IsNumeric(sv))
                        {
                            m_Sem.Path(To, From, double.Parse(sv));
                        }
                        else
                        {
                            m_Sem.Path(To, From, sv);
                        }
                    }
                    else
                    {
                        if (NumericHelper.IsNumeric(sv))
                        {
                            m_Sem.Cov(To, From, double.Parse(sv));
                        }
                        else
                        {
                            m_Sem.Cov(To, From, sv);
                        }
                    }
                }
            }
            //'//===========================
            //'//  now set all the variances
            //'//===========================
            for (j = 1; j <= N; j++)
            {
                CElement se = group.Element(j);
                // Only en_evar and en_eobs elements get variances here and means below.
                if (se.O_type == CMultigroupModel.EnumElementType.en_evar || se.O_type == CMultigroupModel.EnumElementType.en_eobs)
                {
                    // An element that receives a path gets no variance statement.
                    if (!EHasVar[j])
                    {
                        string sv = se.GetValue1AsVariant() == null ? null : Convert.ToString(se.GetValue1AsVariant());
                        // A variance is written when the element has a value, or when no path or
                        // covariance touches it, in which case its null or empty text is sent as a
                        // string. Example: an element with value "v1" gives Var(name, "v1"); one
                        // with no value that sends a path gets nothing.
                        if (!string.IsNullOrEmpty(sv) || !EHasPathOut[j])
                        {
                            string s = ReplaceEveryCrLf_and_Lf(se.NameOrCaption);
                            if (NumericHelper.IsNumeric(sv))
                            {
                                m_Sem.Var(s, double.Parse(sv));
                            }
                            else
                            {
                                m_Sem.Var(s, sv);
                            }
                        }
                    }
                }
            }
            //'//============================
            //'//  set any means and intercepts
            //'//============================
            if (EstimatingMeans)
            {
                for (j = 1; j <= N; j++)
                {
                    CElement se = group.Element(j);
                    if (se.O_type == CMultigroupModel.EnumElementType.en_evar || se.O_type == CMultigroupModel.EnumElementType.en_eobs)
                    {
                        string sv = se.GetValue2AsVariant() == null ? null : Convert.ToString(se.GetValue2AsVariant());
                        // Reads the second value, and elements for which Su.IsZero holds get no
                        // statement.
                        if (!Su.IsZero(sv))
                        {
                            string s = ReplaceEveryCrLf_and_Lf(se.NameOrCaption);
                            // Elements that receive a path get an intercept, all others a mean,
                            // with the same numeric or string choice as above.
                            if (EHasVar[j])
                            {
                                if (NumericHelper.IsNumeric(sv))
                                {
                                    m_Sem.Intercept(s, double.Parse(sv));
                                }
                                else
                                {
                                    m_Sem.Intercept(s, sv);
                                }
                            }
                            else
                            {
                                if (NumericHelper.IsNumeric(sv))
                                {
                                    m_Sem.Mean(s, double.Parse(sv));
                                }
                                else
                                {
                                    m_Sem.Mean(s, sv);
                                }
                            }
                        }
                    }
                }
            }
            return true;

        }
        #region Run Zenrara specification

        /// <summary>
        /// Removes at most one trailing dollar sign: "scores.txt$" gives "scores.txt" and "a$$"
        /// gives "a$". An empty string comes back unchanged; a null S throws a
        /// NullReferenceException.
        /// </summary>
        public string StripTrailingDollar(string S)
        {
            //'@/ Strip a trailing dollar sign, "$", from the file name.
            if (S.EndsWith("$"))
            {
                return S.Substring(0, S.Length - 1);
            }
            else
            {
                return S;
            }
        }



        /// <summary>
        /// Makes one engine call per option set in m_ap. Texts read with int.Parse throw a
        /// FormatException when they are not whole numbers.
        /// </summary>
        public void AnalysisProperties()
        {
            //'@ This sets all the analysis properties

            switch (m_ap.DiscrepOption.ToLower())
            {
                // The option is lowercased, so "GLS" matches; "ml" and any value not listed call
                // nothing.
                case "ml":
                    break;
                case "gls":
                    m_Sem.Gls();
                    break;
                case "uls":
                    m_Sem.Uls();
                    break;
                case "sls":
                    m_Sem.Sls();
                    break;
                case "adf":
                    m_Sem.Adf();
                    break;
            }
            if (m_ap.MeansInterceptsCheck)
            {
                m_Sem.ModelMeansAndIntercepts();
            }
            if (m_ap.EmulisrelCheck)
            {
                m_Sem.Emulisrel6();
            }
            if (!string.IsNullOrWhiteSpace(m_ap.ChicorrectText))
            {
                m_Sem.ChiCorrect(int.Parse(m_ap.ChicorrectText));
            }
            if (!string.IsNullOrWhiteSpace(m_ap.Crit1Text))
            {
                m_Sem.Crit1(NumericHelper.Val(m_ap.Crit1Text));
            }
            if (!string.IsNullOrWhiteSpace(m_ap.Crit2Text))
            {
                m_Sem.Crit2(NumericHelper.Val(m_ap.Crit2Text));
            }
            if (!string.IsNullOrWhiteSpace(m_ap.IterationText))
            {
                m_Sem.Iterations(int.Parse(m_ap.IterationText));
            }
            // A Fisher value of "0" is not sent.
            if (!string.IsNullOrWhiteSpace(m_ap.FisherText) && !string.Equals(m_ap.FisherText,"0",StringComparison.OrdinalIgnoreCase))
            {
                m_Sem.Fisher(int.Parse(m_ap.FisherText));
            }
            if (m_ap.NonpositiveCheck)
            {
                m_Sem.NonPositive();
            }
            if (m_ap.UnidentifiedCheck)
            {
                m_Sem.AllowUnidentified();
            }
            // Only "ml", in any case, selects ML moments; any other value, including null or
            // empty, selects unbiased moments. The same rule holds for UseBiasOption below.
            if (string.Equals(m_ap.BiasOption, "ml", StringComparison.OrdinalIgnoreCase))
            {
                m_Sem.InputMLMoments();
            }
            else
            {
                m_Sem.InputUnbiasedMoments();
            }
            if (string.Equals(m_ap.UseBiasOption, "ml", StringComparison.OrdinalIgnoreCase))
            {
                m_Sem.FitMLMoments();
            }
            else
            {
                m_Sem.FitUnbiasedMoments();
            }
            // Texts equal to "80" here, and "66", "3", "8" and "3" below, are not sent. They are
            // compared as strings, so "080" would still be sent.
            if (!string.IsNullOrWhiteSpace(m_ap.LineLengthText) && !string.Equals(m_ap.LineLengthText, "80", StringComparison.OrdinalIgnoreCase))
            {
                m_Sem.LineLength(int.Parse(m_ap.LineLengthText));
            }
            if (!string.IsNullOrWhiteSpace(m_ap.PageLengthText) && !string.Equals(m_ap.PageLengthText, "66", StringComparison.OrdinalIgnoreCase))
            {
                m_Sem.PageLength(int.Parse(m_ap.PageLengthText));
            }
            if (!string.IsNullOrWhiteSpace(m_ap.MinDPCombo) && !string.Equals(m_ap.MinDPCombo, "3", StringComparison.OrdinalIgnoreCase))
            {
                m_Sem.MinDecimalPlaces(int.Parse(m_ap.MinDPCombo));
            }
            if (!string.IsNullOrWhiteSpace(m_ap.MaxDPCombo) && !string.Equals(m_ap.MaxDPCombo, "8", StringComparison.OrdinalIgnoreCase))
            {
                m_Sem.MaxDecimalPlaces(int.Parse(m_ap.MaxDPCombo));
            }
            if (!string.IsNullOrWhiteSpace(m_ap.SignFigCombo) && !string.Equals(m_ap.SignFigCombo, "3", StringComparison.OrdinalIgnoreCase))
            {
                m_Sem.SignificantFigures(int.Parse(m_ap.SignFigCombo));
            }
            if (m_ap.PageNumberCheck)
            {
                m_Sem.Paginate();
            }
            // Technical is sent only to switch it off, with false.
            if (!m_ap.TechnicalCheck)
            {
                m_Sem.Technical(false);
            }
            if (m_ap.StandardizedCheck)
            {
                m_Sem.Standardized();
            }
            if (m_ap.SmcCheck)
            {
                m_Sem.Smc();
            }
            if (m_ap.SampleMomCheck)
            {
                m_Sem.SampleMoments();
            }
            if (m_ap.ImpliedMomCheck)
            {
                m_Sem.ImpliedMoments();
            }
            if (m_ap.AllImpliedMomCheck)
            {
                m_Sem.AllImpliedMoments();
            }
            if (m_ap.ResidualMomCheck)
            {
                m_Sem.ResidualMoments();
            }
            if (m_ap.TotalEffectsCheck)
            {
                m_Sem.TotalEffects();
            }
            if (m_ap.FactorScoresCheck)
            {
                m_Sem.FactorScoreWeights();
            }
            if (m_ap.CovestCheck)
            {
                m_Sem.Covest();
            }
            if (m_ap.CorestCheck)
            {
                m_Sem.Corest();
            }
            if (m_ap.CrdiffCheck)
            {
                m_Sem.Crdiff();
            }
            if (m_ap.NormalityCheckCheck)
            {
                m_Sem.NormalityCheck();
            }
            if (m_ap.ObservedInfoCheck)
            {
                m_Sem.ObservedInfo();
            }
            if (m_ap.ModsCheck)
            {
                // double.Parse throws on text that is not a number, blank included, whenever
                // ModsCheck is set.
                double d = double.Parse(m_ap.ModsText);
                m_Sem.Mods(d);
            }
            // Every bootstrap setting, including the replication count, is ignored unless
            // bootstrapping is checked.
            if (m_ap.DoBootstrapCheck)
            {
                if (!string.IsNullOrWhiteSpace(m_ap.BootstrapText))
                {
                    m_Sem.Bootstrap(int.Parse(m_ap.BootstrapText));
                }
                if (m_ap.BootVerifyCheck)
                {
                    m_Sem.BootVerify();
                }
                if (m_ap.BootNormalCheck)
                {
                    // The normal bootstrap option is sent as MonteCarlo.
                    m_Sem.MonteCarlo();
                }
                if (m_ap.BootADFCheck)
                {
                    m_Sem.BootAdf();
                }
                if (m_ap.BootMLCheck)
                {
                    m_Sem.BootMl();
                }
                if (m_ap.BootGLSCheck)
                {
                    m_Sem.BootGls();
                }
                if (m_ap.BootSLSCheck)
                {
                    m_Sem.BootSls();
                }
                if (m_ap.BootULSCheck)
                {
                    m_Sem.BootUls();
                }
                if (m_ap.BootBSCheck)
                {
                    m_Sem.BootBS();
                }
                if (m_ap.ConfidencePCCheck)
                {
                    m_Sem.ConfidencePC(NumericHelper.Val(m_ap.ConfidencePCText));
                }
                if (m_ap.ConfidenceBCCheck)
                {
                    m_Sem.ConfidenceBC(NumericHelper.Val(m_ap.ConfidenceBCText));
                }
                if (!string.IsNullOrWhiteSpace(m_ap.BootFactorText))
                {
                    m_Sem.BootFactor(int.Parse(m_ap.BootFactorText));
                }
            }
            if (m_ap.DoPermuteCheck)
            {
                if (m_ap.PermuteDetailCheck)
                {
                    m_Sem.PermuteDetail();
                }
                // A random permutation sends the count parsed from PermuteText; otherwise 0 is
                // sent.
                if (m_ap.PermuteRandom)
                {
                    m_Sem.Permute(int.Parse(m_ap.PermuteText));
                }
                else
                {
                    m_Sem.Permute(0);
                }
            }
            // The seed is sent whether or not bootstrapping or permutation is on.
            if (!string.IsNullOrWhiteSpace(m_ap.SeedText))
            {
                m_Sem.Seed(int.Parse(m_ap.SeedText));
            }
            if (m_ap.SpecranCheck)
            {
                m_Sem.Specran();
            }
        }

        /// <summary>
        /// Joins a multi-line label into one line. A null Label throws a NullReferenceException.
        /// </summary>
        public string ReplaceEveryCrLf_and_Lf(string Label)
        {
            //Replace all occurrences of vbcrlf and vblf by an underscore
            string ReplaceEveryCrLf_and_Lf = "";
            string txt03;
            string x ="";
            // IndexOf returns -1 when there is no line feed, so the sum is 0 and the label comes
            // back unchanged, even if it holds a lone carriage return.
            if (Label.IndexOf("\n")+1 == 0)  
            {
                ReplaceEveryCrLf_and_Lf = Label;
                return ReplaceEveryCrLf_and_Lf;
            }
            // Pairs are replaced before single line feeds so each pair becomes one underscore:
            // "a\r\nb\nc" gives "a_b_c", whereas the reverse order would leave "a\r_b_c".
            txt03 = ClassLibrary1.Su.Replace_every_string(Label, "\r\n", "_");

            x = ClassLibrary1.Su.Replace_every_string(txt03, "\n", "_");
            return x;


        }
        #endregion
    }
}
