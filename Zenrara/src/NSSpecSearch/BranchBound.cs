/*
 * Searches over a set of optional parameters and then lists the fitted models on the search form's
 * grid. DoBranchBound copies the default settings into the current ones and calls
 * SearchAndDisplay. That method loads the graphics models and then does one of two things: it
 * passes each model to a stepwise routine in ModStepwise, or it walks every subset of optional
 * parameters with the recursive Across. In that walk a visited subset is fitted by the engine
 * gSem. The result is either stored in the 1-based Exhaustive array or ranked in
 * per-parameter-count lists Bestn, which are later copied into Exhaustive. In best-N mode, a
 * subset whose inherited bound already loses to the worst kept entry is skipped. After the search
 * the engine is shut down, and DisplayOnGrid turns Exhaustive into grid rows, including any SS0 to
 * SS4 benchmark entries.
 */
using C1.Win.C1FlexGrid;
using Microsoft.VisualBasic;
using System;
using System.Windows.Forms;

namespace Zenrara.NSSpecSearch
{
    internal static class BranchBound
    {

        public const double HUGEPOSITIVE = 1.0E+307;
        public const double HUGENEGATIVE = -1.0E+307;
        /// <summary>
        /// Status labels are passed through ModSpecSearch.Noxr before DisplayOnGrid writes them
        /// into the note column.
        /// </summary>
        public const string S_ITERATIONLIMIT = "Iteration Limit";
        public const string S_UNIDENTIFIED = "Unidentified";
        public const string S_MINIMIZATIONFAILED = "Minimization Failed";
        public const string S_INADMISSIBLE = "Inadmissible";
        public const string S_UNSTABLE = "Unstable";

        /// <summary>
        /// Created only at the end of a successful SearchAndDisplay, just before DisplayOnGrid;
        /// HaveSaturatedFit returns false while it is null.
        /// </summary>
        public static CBenchmark Benchmark;

        /// <summary>
        /// Spare slots allotted in Exhaustive beyond the projected model count; DisplayOnGrid
        /// recognises five benchmark tags, SS0 to SS4.
        /// </summary>
        public const short NPotentialBenchmarks = 5;
        public static int gNGraphicsModels;
        public static CGraphicsModel[] gGraphicsModels;
        /// <summary>
        /// Index into gGraphicsModels of the model being searched; Across reads its
        /// NonOptionalParameters, and the loops in SearchAndDisplay advance it from 1 to
        /// gNGraphicsModels.
        /// </summary>
        public static int gCurrentGraphicsModel;
        /// <summary>
        /// Checked on every entry to Across, so once set the recursion unwinds without evaluating
        /// further subsets; SearchAndDisplay clears it before a search.
        /// </summary>
        public static bool StopPending;
        public static int g_NEvaluated;
        /// <summary>
        /// Visit counters for Across: NCum counts every call, NDo counts evaluations and NSkip
        /// counts pruned subsets; NDo plus NSkip drives the progress bar.
        /// </summary>
        static int NCum;
        public static int NDo;
        static int NSkip;
        public static SyleLia.ZenraraEngine gSem;

        /// <summary>
        /// Ranked lists indexed [parameters used, rank], with rank 1 the best and slot 0 unused;
        /// NFound holds how many ranks of each row are filled.
        /// </summary>
        static CFunctionValue[,] Bestn;
        static int[] NFound;
        /// <summary>
        /// Models in the order they were added, from index 1 to gNModels; index 0 is never written.
        /// </summary>
        public static CFunctionValue[] Exhaustive;
        public static int gNModels;
        /// <summary>
        /// Set to the form's projected model count before a search; in best-N mode it is replaced
        /// by the number of models actually kept.
        /// </summary>
        public static int gProjectedNmodels;



        /// <summary>
        /// Pre-increments gNModels, so the first model lands at index 1; the caller must have sized
        /// Exhaustive for every model plus the benchmark slots.
        /// </summary>
        public static void AddToExhaustive(CFunctionValue F)
        {
            gNModels = gNModels + 1;
            Exhaustive[gNModels] = F;
        }



        /// <summary>
        /// Starts the walk at depth 0, where x[0] stays 0 because Across only writes x[K+1], so the
        /// first chosen index runs from 1.
        /// </summary>
        public static void AcrossSuper(int[] x, int N, int K)
        {


            CFunctionValue OldLowerBound = new CFunctionValue();
            OldLowerBound.InitAsBest();
            Across(x, N, K, OldLowerBound);
        }






        /// <summary>
        /// Visits the subset x[1..K], a strictly increasing list of optional-parameter indices, and
        /// then recurses into each extension by one larger index. With N = 3 the visit order is {},
        /// {1}, {1,2}, {1,2,3}, {1,3}, {2}, {2,3}, {3}, which is all 2^3 subsets exactly once. The
        /// number of parameters used falls by one for each chosen index.
        /// </summary>
        public static void Across(int[] x, int N, int K, CFunctionValue OldLowerBound)
        {
            if (StopPending)
            {
                return;
            }
            NCum = NCum + 1;
            // For example, with 4 non-optional parameters, 6 optional ones and K = 2, this gives 4
            // + 6 - 2 = 8 parameters used. This value picks the row of Bestn.
            int NParametersUsed = gGraphicsModels[gCurrentGraphicsModel].NonOptionalParameters + ModSpecSearch.NOptional - K;


            // A node that is skipped or filtered out passes its parent's bound on to its children
            // unchanged.
            CFunctionValue LowerBound = OldLowerBound;
            // A MaxOptional of 0 means no limit; otherwise only subsets that leave at most that
            // many optional parameters free are evaluated, though their children are still
            // visited.
            if (ModSpecSearch.Current_MaxOptional == 0 || (ModSpecSearch.NOptional - K) <= ModSpecSearch.Current_MaxOptional)
            {
                if (ModSpecSearch.Current_NBest == 0)
                {
                    CFunctionValue F = new CFunctionValue();
                    F.Evaluate(gSem, x, K);
                    AddToExhaustive(F);
                    NDo = NDo + 1;
                }
                else
                {
                    // Pruning test: the inherited bound must come from a successful fit (status
                    // 0), and the worst kept entry for this parameter count must already beat it.
                    // Subtrees are still walked after a skip.
                    if (OldLowerBound.y_Status == 0 & WorstOfBest(NParametersUsed).BetterThan(OldLowerBound))
                    {
                        NSkip = NSkip + 1;
                    }
                    else
                    {
                        // A fresh object is created instead of reusing OldLowerBound, so the
                        // parent's value, which may already be stored in Bestn, is not
                        // overwritten.
                        LowerBound = new CFunctionValue();
                        LowerBound.Evaluate(gSem, x, K);
                        AddToNBest(LowerBound, NParametersUsed);
                        NDo = NDo + 1;
                    }
                }
                FrmProgress.DefInstance.Flood(NDo + NSkip, gProjectedNmodels);
            }

            // Children take indices above the last chosen one, which keeps each subset in
            // increasing order so none is generated twice.
            int L = x[K];
            int stopPending = N;
            for (int k = L + 1; k <= stopPending; k++)
            {
                x[K + 1] = k;
                Across(x, N, K + 1, LowerBound);
            }
        }







        /// <summary>
        /// Returns the last, worst entry of the sorted best list for this parameter count. If
        /// the list is not yet full it returns a value marked as worst, so the skip test in Across
        /// never fires while the list still has room.
        /// </summary>
        public static CFunctionValue WorstOfBest(int NParametersUsed)
        {
            CFunctionValue WorstOfBest;
            int n = NFound[NParametersUsed];
            if (n > 0 && n >= ModSpecSearch.Current_NBest)
            {
                WorstOfBest = Bestn[NParametersUsed, n];
            }
            else
            {
                WorstOfBest = new CFunctionValue();
                WorstOfBest.InitAsWorst();
            }
            return WorstOfBest;
        }






        /// <summary>
        /// Builds a semicolon-separated list of "name=0" terms, one for each chosen index. For
        /// example, indices 2 and 5 give PseudoValue1(2)=0;PseudoValue1(5)=0, and K = 0 gives an
        /// empty string.
        /// </summary>
        public static void MakeConstraintsFromSubsetList(ref string Constraints, int[] SubsetList, int K)
        {
            Constraints = "";
            string Sep = "";
            int stopPending = K;
            for (int k = 1; k <= stopPending; k++)
            {
                Constraints = Constraints + Sep + ModSpecSearch.PseudoValue1(SubsetList[checked(k)]) + "=0";
                // Every appended term is non-empty, so from the second term on the separator is
                // always ";".
                if (Constraints.Length > 0)
                {
                    Sep = ";";
                }
            }
        }






        /// <summary>
        /// While the row has room, it grows the count and lets ReSort place F in the new last slot.
        /// Once the row is full, F enters only if it beats the current last, and therefore worst,
        /// entry, which ReSort then overwrites.
        /// </summary>
        public static void AddToNBest(CFunctionValue F, int NParametersUsed)
        {

            if (NFound[NParametersUsed] < ModSpecSearch.Current_NBest)
            {
                NFound[NParametersUsed] = NFound[checked(NParametersUsed)] + 1;
                ReSort(F, NParametersUsed);
            }
            else
            {
                if (F.BetterThan(Bestn[NParametersUsed, NFound[NParametersUsed]]))
                {
                    ReSort(F, NParametersUsed);
                }
            }
        }



        /// <summary>
        /// One insertion-sort step. F is written to slot N, and each entry F beats is moved down
        /// one rank until a better entry is found. For example, with a full row [A,B,C] and F
        /// better than B but not A, the row becomes [A,F,B] and C is dropped.
        /// </summary>
        public static void ReSort(CFunctionValue F, int NParametersUsed)
        {

            int N = NFound[NParametersUsed];
            Bestn[NParametersUsed, N] = F;
            int J = N - 1;
            while (J >= 1)
            {
                if (F.BetterThan(Bestn[NParametersUsed, J]))
                {
                    Bestn[NParametersUsed, J + 1] = Bestn[NParametersUsed, J];
                }
                else
                {
                    Bestn[NParametersUsed, J + 1] = F;
                    return;
                }
                J = J - 1;
            }
            // Reached when F beats every earlier entry, so J is 0 and F takes rank 1.
            Bestn[NParametersUsed, J + 1] = F;
        }




        public static void TestOut()
        {

            int NParametersUsed = NFound.GetLowerBound(0);
            while (NParametersUsed <= NFound.GetUpperBound(0))
            {
                int N = NFound[NParametersUsed];
                int stopPending = N;
                for (int K = 1; K <= stopPending; K++)
                {
                }
                NParametersUsed = checked(NParametersUsed + 1);
            }
        }







        /// <summary>
        /// Joins notes with a single space; a null or empty OldS is replaced outright.
        /// </summary>
        public static void AppendToNote(ref string OldS, string NewS)
        {

            if (string.IsNullOrEmpty(OldS))
            {
                OldS = NewS;
            }
            else
            {
                OldS = OldS + " " + NewS;
            }
        }





        /// <summary>
        /// Rebuilds the grid from Exhaustive[1..gNModels] and then sorts it by sortCol. The two
        /// using objects are disposed when the block ends, including on an exception.
        /// </summary>
        public static void DisplayOnGrid(int sortCol)
        {
            string Note;



            using (new
                   CReformatter())
            {
                using (new CRedrawSuppress())
                {
                    FrmSpecSearch.DefInstance.ShowColumns();
                    FrmSpecSearch.DefInstance.ShortOrLongList(0);
                    // Setting the count to 1 first drops every old row except the header. The grid
                    // is then sized for all models and trimmed to the rows actually written once
                    // the loop ends.
                    FrmSpecSearch.DefInstance.Grid1.Rows.Count = 1;
                    FrmSpecSearch.DefInstance.Grid1.Rows.Count = gNModels + 1;
                    int R = 0;
                    string MOD = "";
                    string MODname = "";
                    ModSpecSearch.FSaturated = new CFunctionValue();
                    // This pre-scan sets FSaturated before any row is written, so HaveSaturatedFit
                    // gives the same answer for rows that come before the SS0 entry.
                    for (int s = 1; s <= gNModels; s++)
                    {
                        if ((Exhaustive[s].y_PackedSubset ?? "") == "SS0")
                        {
                            ModSpecSearch.FSaturated = Exhaustive[s];
                        }
                    }
                    int i, stopPending;
                    stopPending = gNModels;
                    for (i = 1; i <= stopPending; i++)
                    {

                        // Packed subsets that do not begin with "ss" (in any case) are searched
                        // models; their Model column shows their Exhaustive index.
                        if (!Exhaustive[i].y_PackedSubset.ToLower().StartsWith("ss"))
                        {
                            R = R + 1;
                            FrmSpecSearch.DefInstance.Grid1[R, Convert.ToInt32(FrmSpecSearch.EnumFitMeasure.colModel)] = i;
                            FrmSpecSearch.DefInstance.Grid1[R, Convert.ToInt32(FrmSpecSearch.EnumFitMeasure.colModelName)] = gGraphicsModels[Exhaustive[i].GraphicsModelNumber].Name;
                        }
                        else
                        {
                            switch (Exhaustive[i].y_PackedSubset ?? "")
                            {
                                case "SS0":
                                    ModSpecSearch.FSaturated = Exhaustive[i];
                                    if (FrmOptions.DefInstance.chkShowSaturated.CheckState != CheckState.Checked)
                                    {
                                        // Skips a benchmark whose option box is unchecked without
                                        // using a row; R has not been increased yet.
                                        continue;
                                    }
                                    MOD = ModSpecSearch.NAME_SATURATED;
                                    MODname = ModSpecSearch.LONGNAME_SATURATED;
                                    break;
                                case "SS1":
                                    ModSpecSearch.FNull1 = Exhaustive[i];
                                    if (FrmOptions.DefInstance.chkShowNull.CheckState != CheckState.Checked)
                                    {
                                        continue;
                                    }
                                    MOD = ModSpecSearch.NAME_NULL1;
                                    MODname = ModSpecSearch.LONGNAME_NULL1;
                                    break;
                                case "SS2":
                                    ModSpecSearch.FNull2 = Exhaustive[i];
                                    if (FrmOptions.DefInstance.chkShowNull.CheckState != CheckState.Checked)
                                    {
                                        continue;
                                    }
                                    MOD = ModSpecSearch.NAME_NULL2;
                                    MODname = ModSpecSearch.LONGNAME_NULL2;
                                    break;
                                case "SS3":
                                    ModSpecSearch.FNull3 = Exhaustive[i];
                                    if (FrmOptions.DefInstance.chkShowNull.CheckState != CheckState.Checked)
                                    {
                                        continue;
                                    }
                                    MOD = ModSpecSearch.NAME_NULL3;
                                    MODname = ModSpecSearch.LONGNAME_NULL3;
                                    break;
                                case "SS4":
                                    ModSpecSearch.FNull4 = Exhaustive[i];
                                    if (FrmOptions.DefInstance.chkShowNull.CheckState != CheckState.Checked)
                                    {
                                        continue;
                                    }
                                    MOD = ModSpecSearch.NAME_NULL4;
                                    MODname = ModSpecSearch.LONGNAME_NULL4;
                                    break;
                            }

                            R = R + 1;
                            FrmSpecSearch.DefInstance.Grid1[R, Convert.ToInt32(FrmSpecSearch.EnumFitMeasure.colModel)] = MOD;
                            FrmSpecSearch.DefInstance.Grid1[R, Convert.ToInt32(FrmSpecSearch.EnumFitMeasure.colModelName)] = MODname;
                            FrmSpecSearch.DefInstance.Grid1.SetCellStyle(R, Convert.ToInt32(FrmSpecSearch.EnumFitMeasure.colModel), FrmSpecSearch.DefInstance.Grid1.Styles["rightalign"]);
                        }

                        FrmSpecSearch.DefInstance.Grid1[R, Convert.ToInt32(FrmSpecSearch.EnumFitMeasure.colParams)] = Exhaustive[i].y_NParameters;

                        // Degrees of freedom are the sample moments minus the estimated
                        // parameters, e.g. 21 - 13 = 8.
                        int DF = ModSpecSearch.gNSampleMoments - Exhaustive[i].y_NParameters;
                        FrmSpecSearch.DefInstance.Grid1[R, Convert.ToInt32(FrmSpecSearch.EnumFitMeasure.colDF)] = DF;

                        Note = "";
                        switch (Exhaustive[i].y_Status)
                        {
                            case 0:
                                // With CMin 12.4 and DF 8, Difference is 4.4 and Ratio is 1.55.
                                FrmSpecSearch.DefInstance.Grid1[R, Convert.ToInt32(FrmSpecSearch.EnumFitMeasure.colCMin)] = Exhaustive[i].y_Value;
                                FrmSpecSearch.DefInstance.Grid1[R, Convert.ToInt32(FrmSpecSearch.EnumFitMeasure.colDifference)] = Exhaustive[i].y_Value - DF;
                                // Ratio and P are filled only when there are no missing values or
                                // a saturated fit exists. The DF > 0 test also keeps the ratio
                                // from dividing by zero.
                                if (!ModSpecSearch.gAnyMissingValues | HaveSaturatedFit())
                                {
                                    if (DF > 0)
                                    {
                                        FrmSpecSearch.DefInstance.Grid1[R, Convert.ToInt32(FrmSpecSearch.EnumFitMeasure.colRatio)] = Exhaustive[i].y_Value / (double)DF;
                                        if (ModSpecSearch.gPValueAvailable)
                                        {
                                            FrmSpecSearch.DefInstance.Grid1[R, Convert.ToInt32(FrmSpecSearch.EnumFitMeasure.colP)] = Exhaustive[i].y_P;
                                        }
                                    }
                                }
                                if (!Exhaustive[i].y_Admissible)
                                {
                                    AppendToNote(ref Note, ModSpecSearch.Noxr(S_INADMISSIBLE));
                                }
                                if (!Exhaustive[i].y_Stable)
                                {
                                    AppendToNote(ref Note, ModSpecSearch.Noxr(S_UNSTABLE));
                                }
                                break;
                            // Failed fits get only a note, so their fit-measure cells stay empty.
                            case -4:
                                Note = ModSpecSearch.Noxr(S_ITERATIONLIMIT);
                                break;
                            case -6:
                                Note = ModSpecSearch.Noxr(S_UNIDENTIFIED);
                                break;
                            default:
                                Note = ModSpecSearch.Noxr(S_MINIMIZATIONFAILED);
                                break;
                        }

                        if ((Note ?? "") != "")
                        {
                            FrmSpecSearch.DefInstance.Grid1[R, Convert.ToInt32(FrmSpecSearch.EnumFitMeasure.colNote)] = Note;
                        }

                    }

                    FrmSpecSearch.DefInstance.Grid1.Rows.Count = R + 1;
                    FrmSpecSearch.DefInstance.MakeSortingColumn();
                    FrmSpecSearch.DefInstance.SortByColumn(sortCol);
                    ModSpecSearch.AppendOrRemoveExtraFitMeasures();
                    if (FrmSpecSearch.DefInstance.WindowState == FormWindowState.Minimized)
                    {
                        FrmSpecSearch.DefInstance.WindowState = FormWindowState.Normal;
                    }
                    if (!ModSpecSearch.StateButton("toolSummary").Checked)
                    {
                        ModSpecSearch.StateButton("toolSummary").Checked = true;
                        FrmSpecSearch.DefInstance.DoToolSummaryClick(true);
                    }
                    else
                    {
                        FrmSpecSearch.DefInstance.NotTooSmall();
                    }
                }
            }
        }




        /// <summary>
        /// For path and covariance elements whose jlaopt property is "t" (compared
        /// case-insensitively), clears Value1. Elements marked InvisibleParameters keep their
        /// value.
        /// </summary>
        static void VisibleAndOptionalMakeFree()
        {

            foreach (PDElement p in Pd.PDElements)
            {
                if (p.IsPath() | p.IsCovariance())
                {
                    if (string.Equals(p.PropertyGet("jlaopt", ""), "t", System.StringComparison.OrdinalIgnoreCase))
                    {
                        if (!p.InvisibleParameters)
                        {
                            p.Value1 = "";
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Both file paths are read before shutdown, because gSem is disposed and set to null
        /// afterwards. A second call returns at once, and a delete that fails is ignored.
        /// </summary>
        public static void TerminateGSem()
        {
            if (gSem == null)
            {
                return;
            }
            SyleLia.EngineProperties enpro = new SyleLia.EngineProperties();
            string y = enpro.GetTempPath() + "yyyyda.tmp";
            string x = gSem.TextOutputFileName();
            enpro = null;
            gSem.Shutdown();
            gSem.Dispose();
            gSem = null;
            try
            {
                System.IO.File.Delete(y);
            }
            catch
            {
            }
            try
            {
                System.IO.File.Delete(x);
            }
            catch
            {
            }
        }

        public static void HideAllFormsButMain()
        {
            if (FrmOptions.DefInstance != null)
            {
                if (FrmOptions.DefInstance.Visible)
                {
                    FrmOptions.DefInstance.MakeInvisible();
                }
            }
            if (FrmPlot.DefInstance != null)
            {
                if (FrmPlot.DefInstance.Visible)
                {
                    FrmPlot.DefInstance.MakeInvisible();
                }
            }
        }


        /// <summary>
        /// Pd.GetModels returns 1-based arrays, so the upper bound is the model count and index 0
        /// is unused.
        /// </summary>
        public static void GetNGraphicsModels()
        {

            string[] ModelIs = null;
            string[] ModelCs = null;
            Pd.GetModels(ref ModelIs, ref ModelCs);
            gNGraphicsModels = ModelIs.GetUpperBound(0);
        }

        public static void GetGraphicsModels()
        {


            string[] ModelIs = null;
            string[] ModelCs = null;
            Pd.GetModels(ref ModelIs, ref ModelCs);
            gNGraphicsModels = ModelIs.GetUpperBound(0);
            // Slot 0 stays null; every loop over models runs from 1 to gNGraphicsModels.
            gGraphicsModels = new CGraphicsModel[gNGraphicsModels + 1];
            for (int i = 1; i <= gNGraphicsModels; i++)
            {
                gGraphicsModels[i] = new CGraphicsModel();
                gGraphicsModels[i].Name = ModelIs[i];
                gGraphicsModels[i].Constraints = ModelCs[i];
            }
            ModelReferences();
        }




        /// <summary>
        /// Marks model i as Refers when another model's name appears as a whole semicolon-separated
        /// item in i's constraints, ignoring case. Padding both strings with ";" turns "a=0;M2"
        /// into ";a=0;M2;", which matches ";M2;" but not a name such as "M".
        /// </summary>
        static void ModelReferences()
        {
            for (int i = 1; i <= gNGraphicsModels; i++)
            {
                for (int j = 1; j <= gNGraphicsModels; j++)
                {
                    if (i != j)
                    {
                        if ((";" + gGraphicsModels[i].Constraints + ";").IndexOf(";" + gGraphicsModels[j].Name + ";", System.StringComparison.CurrentCultureIgnoreCase) + 1 != 0)
                        {
                            gGraphicsModels[i].Refers = true;
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Sizes Bestn so that any parameter count Across can produce fits. The largest count is
        /// the largest non-optional count plus every optional parameter (K = 0), and the extra 1
        /// allows 0-based indexing by that count. The rank dimension is 1-based, up to
        /// Current_NBest. Requires at least one graphics model.
        /// </summary>
        public static void ReDimBestN()
        {
            int MinParams = gGraphicsModels[1].NonOptionalParameters;
            int MaxParams = MinParams;
            for (int i = 2; i <= gNGraphicsModels; i++)
            {
                if (gGraphicsModels[i].NonOptionalParameters < MinParams)
                {
                    MinParams = gGraphicsModels[i].NonOptionalParameters;
                }
                if (gGraphicsModels[i].NonOptionalParameters > MaxParams)
                {
                    MaxParams = gGraphicsModels[i].NonOptionalParameters;
                }
            }
            Bestn = new CFunctionValue[MaxParams + ModSpecSearch.NOptional + 1, ModSpecSearch.Current_NBest + 1];
            NFound = new int[MaxParams + ModSpecSearch.NOptional + 1];
            int stopPending = NFound.GetUpperBound(0);
            for (int i = NFound.GetLowerBound(0); i <= stopPending; i++)
            {
                NFound[i] = 0;
            }
        }


        /// <summary>
        /// The Current_ settings read during the search are reset from the defaults first. Cleanup
        /// after SearchAndDisplay runs whether or not it succeeded, and RunStop(false) undoes the
        /// RunStop(true) set inside it.
        /// </summary>
        public static void DoBranchBound()
        {
            HideAllFormsButMain();

            FrmSpecSearch.DefInstance.ShortOrLongList(0);
            FrmSpecSearch.DefInstance.Grid1.Rows.Count = 1;

            ModSpecSearch.Current_NBest = ModSpecSearch.Default_NBest;
            ModSpecSearch.Current_Algorithm = ModSpecSearch.Default_Algorithm;
            ModSpecSearch.Current_MaxOptional = ModSpecSearch.Default_MaxOptional;

            FrmOptions.DefInstance.FireTimer();

            if (!SearchAndDisplay())
            {
                //This code is executed if there was any immediate problem.
                TerminateGSem();
            }

            VisibleAndOptionalMakeFree();
            FrmSpecSearch.DefInstance.RunStop(false);
            FormFocus(FrmSpecSearch.DefInstance);
            ModSpecSearch.AnalysisCompleted();
        }


        static bool SearchAndDisplay()
        {
            int L;
            int[] x;

            if (ModSpecSearch.Default_Algorithm == 2 && ModSpecSearch.NOptional > 30)
            {
                // The all-subsets walk visits 2^NOptional subsets, so this case is refused up
                // front with a message.
                Interaction.MsgBox(ClassLibrary1.Rr.XrMacro2("11528_Can't perform an all-subsets analysis with %1 optional parameters. There is a limit of %2 optional parameters", ModSpecSearch.NOptional.ToString(), ((short)30).ToString()), MsgBoxStyle.SystemModal);
                return false;
            }

            GetGraphicsModels();
            ModPDStandard.SetPDStandard();
            ModSpecSearch.ProblemConstantsEvaluated = false;

            FrmSpecSearch.DefInstance.RunStop(true);

            // A true result from PrepareForSearch aborts the search; DoBranchBound then shuts the
            // engine down.
            if (FrmSpecSearch.DefInstance.PrepareForSearch())
            {
                return false;
            }

            // Holds x[1..NOptional] for the deepest subset, and x[0] stays 0 as the starting index
            // for Across.
            x = new int[ModSpecSearch.NOptional + 1];

            g_NEvaluated = 0;
            NCum = 0;
            NDo = 0;
            NSkip = 0;
            gProjectedNmodels = FrmSpecSearch.DefInstance.GetProjectedNModels(ModSpecSearch.Current_MaxOptional);

            // A projection of zero means there is nothing to search; this check also avoids
            // allocating for it.
            if (gProjectedNmodels == 0)
            {
                return false;
            }

            gNModels = 0;
            StopPending = false;


            // Codes 0, 1, 3 and 4 are the stepwise-style searches, each run once for every
            // graphics model; any other code uses the subset walk below.
            if (ModSpecSearch.Default_Algorithm == 0 || ModSpecSearch.Default_Algorithm == 1 || ModSpecSearch.Default_Algorithm == 3 || ModSpecSearch.Default_Algorithm == 4)
            {
                Exhaustive = new CFunctionValue[gProjectedNmodels + NPotentialBenchmarks + 1];
                gCurrentGraphicsModel = 1;
                while (gCurrentGraphicsModel <= gNGraphicsModels)
                {
                    switch (ModSpecSearch.Default_Algorithm)
                    {
                        case 0:
                            //Forward
                            ModStepwise.Forward();
                            break;
                        case 1:
                            //Backward
                            ModStepwise.Backward();
                            break;
                        case 3:
                            //Stepwise
                            ModStepwise.Stepwise();
                            break;
                        case 4:
                            //SimulatedAnnealing
                            ModStepwise.SimulatedAnnealing();
                            break;
                    }
                    gCurrentGraphicsModel = gCurrentGraphicsModel + 1;
                }
            }
            else if (ModSpecSearch.Current_NBest > 0)
            {
                // The same Bestn rows are shared by all graphics models, so models with equal
                // parameter counts compete for the same ranks.
                ReDimBestN();

                gCurrentGraphicsModel = 1;
                while (gCurrentGraphicsModel <= gNGraphicsModels)
                {
                    AcrossSuper(x, ModSpecSearch.NOptional, 0);
                    gCurrentGraphicsModel = gCurrentGraphicsModel + 1;
                }

                gProjectedNmodels = 0;
                int stopPending = NFound.GetUpperBound(0);
                // Totals the kept models across all parameter counts, so Exhaustive can be sized
                // exactly, plus the benchmark slots.
                for (int P = NFound.GetLowerBound(0); P <= stopPending; P++)
                {
                    gProjectedNmodels = gProjectedNmodels + NFound[P];
                }

                if (gProjectedNmodels > 0)
                {
                    Exhaustive = new CFunctionValue[gProjectedNmodels + NPotentialBenchmarks + 1];
                }
                else
                {
                    Exhaustive = new CFunctionValue[NPotentialBenchmarks + 1];
                }
                gNModels = 0;

                // Copies the rows in ascending parameter count, each row from best to worst, into
                // Exhaustive starting at index 1.
                L = NFound.GetLowerBound(0);
                stopPending = NFound.GetUpperBound(0);
                while (L <= stopPending)
                {
                    int M = NFound[L];
                    int K = 1;
                    int J = M;
                    for (int i = K; i <= J; i++)
                    {
                        gNModels = gNModels + 1;
                        Exhaustive[gNModels] = Bestn[L, i];
                    }
                    L = L + 1;
                }

                // The ranked lists have been copied, so they are replaced with tiny arrays and the
                // full-size ones are released.
                Bestn = new CFunctionValue[2, 2];
                NFound = new int[2];
            }
            else

            {
                try
                {
                    // This array holds every projected subset, so its allocation is guarded, and
                    // failure ends the search with an out-of-memory message.
                    Exhaustive = new CFunctionValue[gProjectedNmodels + NPotentialBenchmarks + 1];
                }
                catch
                {
                    ClassLibrary1.Rr.XrMsgBox("11496_Out of memory", MsgBoxStyle.SystemModal);
                    return false;
                }

                gCurrentGraphicsModel = 1;
                while (gCurrentGraphicsModel <= gNGraphicsModels)
                {
                    AcrossSuper(x, ModSpecSearch.NOptional, 0);
                    gCurrentGraphicsModel = gCurrentGraphicsModel + 1;
                }
            }

            {
                TerminateGSem();

                // Benchmark is created before DisplayOnGrid so that HaveSaturatedFit can return
                // true while the grid rows are filled.
                Benchmark = new CBenchmark();
                DisplayOnGrid(1);
            }

            return true;
        }


        /// <summary>
        /// Any exception from Activate is swallowed, so a form that cannot take focus does not end
        /// the caller.
        /// </summary>
        public static void FormFocus(Form F)
        {
            try
            {
                F.Activate();
            }
            catch (Exception)
            {
            }
        }





        public static bool HaveSaturatedFit()
        {
            // Returns false until a benchmark exists. After that it relies on FSaturated having
            // been set before the grid rows were filled.
            return Benchmark != null && ModSpecSearch.FSaturated != null ? ModSpecSearch.FSaturated.y_Status == 0 : false;
        }









    }
}
