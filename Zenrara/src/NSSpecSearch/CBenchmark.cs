/*
 * Computes benchmark fits, a saturated model and up to four null models, and adds them to
 * BranchBound's exhaustive list beside the searched models. The constructor does all the work in a
 * fixed order. It stores fresh CFunctionValue objects in ModSpecSearch and reads two option
 * settings once. It then fits each group, adding that group's sums into the shared objects, hands
 * the benchmarks to BranchBound, and finally subtracts the summed saturated value from every
 * successful model. Without missing values the saturated fit is set from a formula instead of
 * being run. With missing values the benchmarks are fitted only when the saturated option is
 * checked and the group has at most MaxObservedForSaturated observed variables.
 */
using ClassLibrary1;
using System;

namespace Zenrara.NSSpecSearch
// keep name as NSSpecSearch so can be deserialized from pack sstore
{
    /// <summary>
    /// Analyze the saturated model and other benchmark models.
    /// </summary>
    internal class CBenchmark
    {
        /// <summary>
        /// In the missing-values branch, a group with more observed variables than this gets no
        /// benchmark fit at all. For example, with 21 variables none of the five totals receives a
        /// contribution from that group.
        /// </summary>
        private const short MaxObservedForSaturated = 20;
        /// <summary>
        /// Read once in Class_Initialize_Renamed. When true, each observed variable gets a mean
        /// intercept M{i}, the saturated parameter count grows by the number of variables, and
        /// Null3 and Null4 are defined.
        /// </summary>
        private bool MeansInterceptsChecked;
        /// <summary>
        /// True when any of the four null check boxes is checked. It decides whether null models
        /// are specified at all and, with missing values, which set of models is defined.
        /// </summary>
        private bool NeedNull;

        /// <summary>
        /// The function values must exist before FitBenchmarkModels adds into them.
        /// SubtractSaturatedFit must run last, because it uses the saturated value summed over all
        /// groups.
        /// </summary>
        private void Class_Initialize_Renamed()
        {
            //Initialize the fit functions
            ModSpecSearch.FSaturated = new CFunctionValue();
            // Assigning new objects replaces whatever ModSpecSearch held from an earlier run, so
            // totals start over for this instance.
            ModSpecSearch.FNull1 = new CFunctionValue();
            ModSpecSearch.FNull2 = new CFunctionValue();
            ModSpecSearch.FNull3 = new CFunctionValue();
            ModSpecSearch.FNull4 = new CFunctionValue();

            // Distinct labels kept in y_PackedSubset, the same field that AmwFileWritten stores
            // for every exhaustive entry.
            ModSpecSearch.FSaturated.y_PackedSubset = "SS0";
            ModSpecSearch.FNull1.y_PackedSubset = "SS1";
            ModSpecSearch.FNull2.y_PackedSubset = "SS2";
            ModSpecSearch.FNull3.y_PackedSubset = "SS3";
            ModSpecSearch.FNull4.y_PackedSubset = "SS4";

            // Captured once, so every group in this run uses the same settings even if the forms
            // change meanwhile.
            MeansInterceptsChecked = Pd.GetCheckBox("AnalysisPropertiesForm", "MeansInterceptsCheck").CheckState == System.Windows.Forms.CheckState.Checked;
            NeedNull = FrmOptions.DefInstance.chkNull1.CheckState == System.Windows.Forms.CheckState.Checked
                || FrmOptions.DefInstance.chkNull2.CheckState == System.Windows.Forms.CheckState.Checked
                || FrmOptions.DefInstance.chkNull3.CheckState == System.Windows.Forms.CheckState.Checked
                || FrmOptions.DefInstance.chkNull4.CheckState == System.Windows.Forms.CheckState.Checked;

            // Groups are numbered from 1. Each call adds that group's Cmin and parameter count to
            // the shared totals. For example, Cmin values of 3.1 and 2.4 in two groups raise
            // y_Value by 5.5 in all.
            for (int g = 1; g <= Pd.NGroups; g++)
            {
                FitBenchmarkModels(g);
            }

            BenchmarksToExhaustive();

            SubtractSaturatedFit();
        }

        public CBenchmark()
        {
            Class_Initialize_Renamed();
        }

        /// <summary>
        /// Passes a benchmark to BranchBound.AddToExhaustive only when its status differs from
        /// -999. The saturated branch and Evaluatex both move the status away from -999 once they
        /// handle it.
        /// </summary>
        private void OneBenchmarkToExhaustive(CFunctionValue F)
        {
            if (F.y_Status != -999)
            {
                BranchBound.AddToExhaustive(F);
            }
        }

        public void BenchmarksToExhaustive()
        {
            OneBenchmarkToExhaustive(ModSpecSearch.FSaturated);
            OneBenchmarkToExhaustive(ModSpecSearch.FNull1);
            OneBenchmarkToExhaustive(ModSpecSearch.FNull2);
            OneBenchmarkToExhaustive(ModSpecSearch.FNull3);
            OneBenchmarkToExhaustive(ModSpecSearch.FNull4);
        }



        /// <summary>
        /// Fits ModelName only while F's status is -999 or 0. Once FitModel returns a nonzero
        /// status, or an exception leaves the -1 in place, later groups skip this benchmark. Value
        /// and parameter count are summed over groups, admissibility and stability must hold in
        /// every group, and y_P keeps only the last group's value.
        /// </summary>
        private void Evaluatex(SyleLia.ZenraraEngine Sem, string ModelName, CFunctionValue F)
        {
            if ((F.y_Status == -999) || (F.y_Status == 0))
            {
                // Marked as failed first, so a fit that throws leaves no partial sums counted as
                // a success.
                F.y_Status = -1;
                // The status returned here replaces the -1. Only a 0 lets the next group be fitted
                // into the same totals.
                F.y_Status = Sem.FitModel(ModelName);
                F.y_Value = F.y_Value + Sem.Cmin();
                F.y_P = Sem.P();
                F.y_Admissible = F.y_Admissible & Sem.Admissible();
                F.y_Stable = F.y_Stable & Sem.Stable();
                F.y_NParameters = F.y_NParameters + Sem.NumberOfParameters();
            }
        }

        /// <summary>
        /// Chains every mean label to zero. For example, N=3 gives "M1=M2=M3=0", and N=0 gives just
        /// "0".
        /// </summary>
        private string ConstrainMeansToZero(int N)
        {
            string Result = "";
            for (int i = 1; i <= N; i++)
            {
                Result = Result + "M" + i + "=";
            }

            Result = Result + "0";

            return Result;
        }

        /// <summary>
        /// Chains the labels C{i}_{j} for every pair with j below i, with i as the outer loop. For
        /// example, N=3 gives "C2_1=C3_1=C3_2" and N=2 gives the single label "C2_1".
        /// </summary>
        private string ConstrainCorrelationsEqual(int N)
        {
            string Result = "";
            for (int i = 1; i <= N; i++)
            {
                for (int j = 1; j <= i - 1; j++)
                {
                    Result = Result + "C" + i + "_" + j + "=";
                }
            }

            // Drops the trailing "=". With N below 2 the string is empty and is left as it is.
            if (Result.Length > 0)
            {
                Result = Result.Substring(0, Result.Length - 1);
            }

            return Result;
        }

        /// <summary>
        /// Builds and fits the benchmark models for one group on a new engine, then disposes it.
        /// The result is always false.
        /// </summary>
        private bool FitBenchmarkModels(int GroupNumber)
        {
            SyleLia.ZenraraEngine Sem = null;
            VBCollection colNames = null;
            CollectObsVariablesInModel(ref colNames, GroupNumber);
            // A group with no observed variables changes no totals, and Sem stays null, so nothing
            // is disposed.
            if (colNames.Count == 0)
            {
                return false;
            }

            //long root --- a kludge to get around the Zenrara restrictions
            string LongRoot = UniqueRoot(colNames);

            // Without missing values the saturated model is never fitted. It is given a fit value
            // of 0 and a parameter count of p(p+1)/2 per group, plus p for means. For example, 4
            // variables add 10, or 14 with means.
            if (!ModSpecSearch.gAnyMissingValues)
            {
                //Saturated has sigma =0, C is unrestricted, M is unrestricted
                if ((ModSpecSearch.FSaturated.y_Status == -999) || (ModSpecSearch.FSaturated.y_Status == 0))
                {
                    ModSpecSearch.FSaturated.y_Status = 0;
                    ModSpecSearch.FSaturated.y_Admissible = true;
                    ModSpecSearch.FSaturated.y_Stable = true;
                    // The product of two consecutive integers is always even, so the integer
                    // division is exact.
                    ModSpecSearch.FSaturated.y_NParameters = ModSpecSearch.FSaturated.y_NParameters + (colNames.Count * (colNames.Count + 1) / 2);
                    if (MeansInterceptsChecked != false)
                    {
                        ModSpecSearch.FSaturated.y_NParameters = ModSpecSearch.FSaturated.y_NParameters + colNames.Count;
                    }

                    ModSpecSearch.FSaturated.y_Value = 0.0;
                }

                // Every observed variable is joined to its own unit-variance variable through two
                // paths that share label P{i}. All covariances share the single label "C", so
                // Null1 forces them all to zero and Null2 lets them be equal but free.
                if (NeedNull)
                {
                    PrepareToSpecifyModel(ref Sem, GroupNumber);
                    //has sigma<>, special, all zero cov
                    string ModelName;
                    for (int i = 1; i <= colNames.Count; i++)
                    {
                        Sem.Path(LongRoot + "X" + i, LongRoot + i, "P" + i);
                        Sem.Path(Convert.ToString(colNames[i]), LongRoot + "X" + i, "P" + i);
                        Sem.Var(LongRoot + i, 1.0);
                        if (MeansInterceptsChecked != false)
                        {
                            Sem.Intercept(Convert.ToString(colNames[i]), "M" + i);
                        }

                        for (int j = 1; j <= i - 1; j++)
                        {
                            Sem.Cov(LongRoot + i, LongRoot + j, "C"); // one name must appear twice
                        }
                    }

                    Sem.Model("Null1", "C=0");
                    Sem.Model("Null2", "");
                    if (MeansInterceptsChecked != false)
                    {
                        // Null3 is Null1 with all means fixed at zero. Null4 fixes only the means
                        // and keeps the common free covariance.
                        Sem.Model("Null3", "C=0;" + ConstrainMeansToZero(colNames.Count));
                        Sem.Model("Null4", ConstrainMeansToZero(colNames.Count));
                    }

                    ModelName = "";
                    // An exception from Null1 skips Null2 for this group, which is why the catch
                    // block marks Null2 as failed. Null3 and Null4 are outside this try, so their
                    // exceptions reach the constructor.
                    try
                    {
                        if (FrmOptions.DefInstance.chkNull1.CheckState == System.Windows.Forms.CheckState.Checked)
                        {
                            ModelName = "Null1";
                            Evaluatex(Sem, ModelName, ModSpecSearch.FNull1);
                        }

                        if (FrmOptions.DefInstance.chkNull2.CheckState == System.Windows.Forms.CheckState.Checked)
                        {
                            ModelName = "Null2";
                            Evaluatex(Sem, ModelName, ModSpecSearch.FNull2);
                        }
                    }
                    catch (Exception)
                    {
                        // Null2 is then skipped for this group, so its sums from earlier groups are no
                        // success either.
                        if (ModelName == "Null1" && ModSpecSearch.FNull2.y_Status == 0)
                        {
                            ModSpecSearch.FNull2.y_Status = -1;
                        }

                        // Reports the failed model and continues with Null3 and Null4.
                        ShowMessageCantFitNullModel(ModelName);
                    }

                    if (MeansInterceptsChecked != false)
                    {
                        if (FrmOptions.DefInstance.chkNull3.CheckState == System.Windows.Forms.CheckState.Checked)
                        {
                            Evaluatex(Sem, "Null3", ModSpecSearch.FNull3);
                        }

                        if (FrmOptions.DefInstance.chkNull4.CheckState == System.Windows.Forms.CheckState.Checked)
                        {
                            Evaluatex(Sem, "Null4", ModSpecSearch.FNull4);
                        }
                    }
                }
            }
            else
            {   // has missing values
                // With missing values each covariance gets its own label C{i}_{j}, so the
                // unconstrained model is the saturated one. The null models are then made by
                // constraining these labels.
                if ((FrmOptions.DefInstance.chkSaturated.CheckState == System.Windows.Forms.CheckState.Checked) && (colNames.Count <= MaxObservedForSaturated))
                {
                    PrepareToSpecifyModel(ref Sem, GroupNumber);
                    //has sigma<>, C is unrestricted

                    for (int i = 1; i <= colNames.Count; i++)
                    {
                        Sem.Path(LongRoot + "X" + i, LongRoot + i, "P" + i);
                        Sem.Path(Convert.ToString(colNames[i]), LongRoot + "X" + i, "P" + i);
                        Sem.Var(LongRoot + i, 1.0);
                        if (MeansInterceptsChecked != false)
                        {
                            Sem.Intercept(Convert.ToString(colNames[i]), "M" + i);
                        }

                        for (int j = 1; j <= i - 1; j++)
                        {
                            Sem.Cov(LongRoot + i, LongRoot + j, "C" + i + "_" + j);
                        }
                    }

                    if (!NeedNull)
                    {
                        Sem.Model(ModSpecSearch.LONGNAME_SATURATED, "");
                        if (FrmOptions.DefInstance.chkSaturated.CheckState == System.Windows.Forms.CheckState.Checked)
                        {
                            Evaluatex(Sem, ModSpecSearch.LONGNAME_SATURATED, ModSpecSearch.FSaturated);
                        }
                    }
                    else
                    {
                        Sem.Model(ModSpecSearch.LONGNAME_SATURATED, "");
                        //C=Are all nulls, C=0 are null1 only
                        string AllEqual = ConstrainCorrelationsEqual(colNames.Count);
                        // AllEqual + "=0" equates every covariance label and sets them to zero.
                        // For example, 3 variables give "C2_1=C3_1=C3_2=0".
                        Sem.Model("Null1", AllEqual + "=0");
                        // With only 2 variables AllEqual is a single label with nothing to equate,
                        // so Null2 would be identical to the saturated model and is not defined.
                        if (colNames.Count > 2)
                        {
                            Sem.Model("Null2", AllEqual);
                        }

                        if (MeansInterceptsChecked != false)
                        {
                            Sem.Model("Null3", AllEqual + "=0;" + ConstrainMeansToZero(colNames.Count));
                            if (colNames.Count > 2)
                            {
                                Sem.Model("Null4", AllEqual + ";" + ConstrainMeansToZero(colNames.Count));
                            }
                            else
                            {
                                // With 2 or fewer variables there is no covariance equality to
                                // add, so Null4 constrains only the means.
                                Sem.Model("Null4", ConstrainMeansToZero(colNames.Count));
                            }
                        }

                        if (FrmOptions.DefInstance.chkSaturated.CheckState == System.Windows.Forms.CheckState.Checked)
                        {
                            Evaluatex(Sem, ModSpecSearch.LONGNAME_SATURATED, ModSpecSearch.FSaturated);
                        }

                        // Uses the same scheme as the no-missing branch, except that Null2 is not
                        // tried when there are 2 or fewer variables.
                        string ModelName = "";
                        try
                        {
                            if (FrmOptions.DefInstance.chkNull1.CheckState == System.Windows.Forms.CheckState.Checked)
                            {
                                ModelName = "Null1";
                                Evaluatex(Sem, ModelName, ModSpecSearch.FNull1);
                            }
                            if (colNames.Count > 2)
                            {
                                if (FrmOptions.DefInstance.chkNull2.CheckState == System.Windows.Forms.CheckState.Checked)
                                {
                                    ModelName = "Null2";
                                    Evaluatex(Sem, "Null2", ModSpecSearch.FNull2);
                                }
                            }
                        }
                        catch (Exception)
                        {
                            // Null2 is then skipped for this group, so its sums from earlier groups are no
                            // success either.
                            if (ModelName == "Null1" && ModSpecSearch.FNull2.y_Status == 0)
                            {
                                ModSpecSearch.FNull2.y_Status = -1;
                            }

                            ShowMessageCantFitNullModel(ModelName);
                        }

                        if (MeansInterceptsChecked != false)
                        {
                            if (FrmOptions.DefInstance.chkNull3.CheckState == System.Windows.Forms.CheckState.Checked)
                            {
                                Evaluatex(Sem, "Null3", ModSpecSearch.FNull3);
                            }

                            if (FrmOptions.DefInstance.chkNull4.CheckState == System.Windows.Forms.CheckState.Checked)
                            {
                                Evaluatex(Sem, "Null4", ModSpecSearch.FNull4);
                            }
                        }
                    }
                }
            }

            // Each group got its own engine from PrepareToSpecifyModel, so it is released here
            // before the next group is fitted.
            if (Sem != null)
            {
                Sem.Dispose();
                Sem = null;
            }
            return false;
        }

        /// <summary>
        /// Shows one message box. After a Null1 failure it adds a second paragraph saying Null2 was
        /// not attempted, which matches the catch blocks skipping Null2.
        /// </summary>
        private void ShowMessageCantFitNullModel(string attemptedModel)
        {
            var s = Rr.XrMacro("12208_The model %1 could not be fitted.", attemptedModel);
            if (attemptedModel == "Null1")
            {
                s += System.Environment.NewLine;
                s += System.Environment.NewLine;
                s += Rr.XrMacro("12209_The model %1 was not attempted.", "Null2");
            }

            Su.WinformsStandardMessageBox(s);
        }

        /// <summary>
        /// Creates a new engine through the ref parameter and configures it: output is suppressed,
        /// display is off, the analysis properties come from the main form and default covariances
        /// are off. It then opens the data file of GroupNumber as the engine's group.
        /// </summary>
        private void PrepareToSpecifyModel(ref SyleLia.ZenraraEngine Sem, int GroupNumber)
        {
            Sem = new SyleLia.ZenraraEngine();
            Sem.Initialize(@"\\\\skipscterm");
            Sem.NewMethod("suppressoutput");

            Sem.EnableDisplay(false);
            bool cgmmrError = FrmSpecSearch.DefInstance.ApplyAnalysisProperties(Sem);

            // Switching default covariances off means the only covariances are those the Cov calls
            // in FitBenchmarkModels add.
            Sem.GenerateDefaultCovariances(false);

            MiscZenraraTypes.CDatabaseFormat DatabaseFormat = default(MiscZenraraTypes.CDatabaseFormat);
            string Name = "";
            string FileName = "";
            string WhichGroup = "";
            object PackedWhichSheet = null;
            Pd.GetDataFile(GroupNumber, ref DatabaseFormat, ref Name, ref FileName, ref WhichGroup, ref PackedWhichSheet);

            Sem.BeginGroupEx(DatabaseFormat, Name, FileName, WhichGroup, PackedWhichSheet);
        }

        /// <summary>
        /// Selects GroupNumber in Pd and collects NameOrCaption of every observed variable. Later
        /// loops read the collection from index 1.
        /// </summary>
        private void CollectObsVariablesInModel(ref VBCollection colNames, int GroupNumber)
        {
            colNames = new VBCollection();
            Pd.GroupSelect(GroupNumber);

            foreach (PDElement pde in Pd.PDElements)
            {
                if (pde.IsObservedVariable())
                {
                    colNames.Add(pde.NameOrCaption);
                }
            }
        }

        /// <summary>
        /// Needs at least one name, because it reads colNames[1]; FitBenchmarkModels returns
        /// earlier for an empty group. Every name built from the root plus a suffix is longer than
        /// every observed name, so none can clash. For example, "x1" and "income" give "AAAAAA".
        /// </summary>
        private string UniqueRoot(VBCollection colNames)
        {
            int lMaxNameLength = Convert.ToString(colNames[1]).Length;
            for (int i = 2; i <= colNames.Count; i++)
            {
                if (Convert.ToString(colNames[i]).Length > lMaxNameLength)
                {
                    lMaxNameLength = Convert.ToString(colNames[i]).Length;
                }
            }
            return new string('A', lMaxNameLength);
        }

        /// <summary>
        /// Re-bases each successful model's value on the saturated one and recomputes P from a
        /// chi-square with degrees of freedom equal to sample moments minus parameters. For
        /// example, a value of 25.3 with a saturated value of 12.1 becomes 13.2; with 20 moments
        /// and 14 parameters the test uses 6 degrees of freedom.
        /// </summary>
        private void SubtractSaturatedFit()
        {
            //lower value best, so subtract it
            if (ModSpecSearch.FSaturated.y_Status != 0)
            {
                return;
            }

            // A zero saturated value, which the no-missing-values branch sets, leaves every value
            // and every existing P unchanged.
            if (ModSpecSearch.FSaturated.y_Value == 0.0)
            {
                return;
            }

            double SaturatedValue = ModSpecSearch.FSaturated.y_Value;
            for (int p = 1; p <= BranchBound.gNModels; p++)
            {
                if (BranchBound.Exhaustive[p].y_Status == 0)
                {
                    BranchBound.Exhaustive[p].y_Value = BranchBound.Exhaustive[p].y_Value - SaturatedValue;
                    double chiDivisor = ModSpecSearch.gNSampleMoments - BranchBound.Exhaustive[p].y_NParameters;
                    // Models with zero or negative degrees of freedom keep their earlier P.
                    if (chiDivisor > 0.5)
                    {
                        BranchBound.Exhaustive[p].y_P = MathLib.ChiSquare(BranchBound.Exhaustive[p].y_Value, chiDivisor);
                    }
                }
            }
        }
    }
}
