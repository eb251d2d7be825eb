/*
 * Keeps the state of a Bayesian sampling session in static fields, with helpers that read and show
 * it. The sampler's counters feed GetAcceptanceRate and GetOvershootRate. ShowMoments reads
 * XArchiveTpose0, gNSnapshot and the configured burn-in, and fills a FrmMultivariate grid with
 * correlations, means, standard deviations, medians and 90% intervals. ModuleInitialize sets each
 * field it lists back to its default. Assigning GImputerMC moves the posterior-predictive handler
 * from the old imputer to the new one. Other helpers convert between zero-based and one-based
 * arrays, fill lists with parameter names, set toolbar states without raising events, and choose
 * between a custom prior and a prefab prior.
 */
using System;

namespace Zenrara.NSBayes
{
    static class Module1
    {
        public static System.Windows.Forms.Form theActiveForm = null;
        static public string gTestID = "";

        /// <summary>
        /// Returns Environment.TickCount, the milliseconds since system start; it wraps to negative
        /// after about 24.9 days, so only the difference between two calls means anything.
        /// </summary>
        static public int TimeGetTime()
        {
            return Environment.TickCount;
        }
        // Input is taken as always pending, so callers let the windows process their messages.
        static public int GetInputState()
        {
            return 1;
        }
        // Window redrawing is not locked; callers lock it only to avoid flicker.
        static public int LockWindowUpdate(int hwndLock)
        {
            return 0;
        }


        public static FrmMain gMainForm = null;

        public static FrmPriors gPriorForm = null;

        public static FrmCustomEstimands gCustomEstimandsForm = null;

        public static CEmAccumulator gEmAccumulator = null;

        public static bool pass_DoYouWantToReset = false;

        public static CMetropolis gMetro = null;


        /// <summary>
        /// Close to the lowest finite double (about -1.797E+308) but still inside the range.
        /// </summary>
        public const double HUGE_NEGATIVE = -1.79E+308;



        /// <summary>
        /// Close to the highest finite double but still inside the range.
        /// </summary>
        public const double HUGE_POSITIVE = 1.79E+308;



        public static int MouseoverColor = 0;



        public static Infragistics.Win.UltraWinToolbars.StateButtonTool gToolEditCopy = null;



        /// <summary>
        /// Backing field for GImputerMC; assign through the property so the event subscription
        /// follows the instance.
        /// </summary>
        private static PImputerMC.CImputerMC _gImputerMC = null;

        public static PImputerMC.CImputerMC GImputerMC
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _gImputerMC;
            }

            // Synchronized, so two threads setting the imputer cannot interleave the detach and
            // attach steps.
            [System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                // The handler is detached from the previous imputer first, so a replaced imputer
                // can no longer untick the pause tool. Assigning null, as ModuleInitialize does,
                // only detaches.
                if (_gImputerMC != null)
                {
                    _gImputerMC.PosteriorPredictiveRequested -= GImputerMC_PosteriorPredictiveRequested;
                }
                _gImputerMC = value;
                if (value != null)
                {
                    _gImputerMC.PosteriorPredictiveRequested += GImputerMC_PosteriorPredictiveRequested;
                }
            }
        }


        public static bool gbImpute = false;


        public static Zenrara.NSBayes.CVariablePermuter[] VariablePermuter = null;

        public static CPosteriorSummaryForOneDerivedMatrix[,] gDerivedMatricesB1 = null;





        public static ZenvoNix.CZenraraRanGen ARand = null;

        public static Zenrara.NSBayes.CCustomBayes gCustom = null;
        public static string gTitle = "";
        public static string gDescription = "";
        public static int gSeed = 0;
        public static string gPictureFile = "";
        public static Zenrara.NSBayes.CBayesPersist Persist = null;


        public const double OdometerOffset = 1000000000000.0;






        public static bool gWasReset = false;


        /// <summary>
        /// Hamiltonian counts read by GetOvershootRate: out of the steps that either reached the
        /// maximum or overshot, the share that overshot.
        /// </summary>
        public static int gCurrentThinningRatio = 0;
        public static int gNHamiltonianReachedMax = 0;
        public static int gNHamiltonianOvershot = 0;

        public static int gNCompleted = 0;

        public static int gNAccepted = 0;

        /// <summary>
        /// Held as long. GetAcceptanceRate adds it to gNAccepted, so that sum is computed in long
        /// arithmetic.
        /// </summary>
        public static long gNRejected = 0;

        public static int gNSnapshot = 0;




        /// <summary>
        /// Indexed from 1. FillCombo, FillListbox and ShowMoments read entries 1..gNParam or
        /// 1..gNParamPlus. The Dirichlet parameter of group g sits at gNParam + g.
        /// </summary>
        public static Zenrara.NSBayes.CParameter[] Parameters = null;



        public static SyleLia.ZenraraEngine gSem = null;


        /// <summary>
        /// Rows are snapshots and columns are parameters, with parameter i in zero-based column
        /// i-1. ShowMoments reads rows BurnIn through gNSnapshot-1.
        /// </summary>
        public static float[,] XArchiveTpose0 = null;

        public static float[,] AuxiliaryArchive = null;

        public static int gNAuxiliaryValues = 0;



        /// <summary>
        /// Passed to ImputeGroupMembership when clustering is on.
        /// </summary>
        internal static double[] gProbabilitiesOfGroupMembership = null;



        public static int gNParam = 0;



        public static int gNumberOfGroups = 0;


        /// <summary>
        /// ShowMoments sizes its grid and its moment arrays by this count, not by gNParam.
        /// </summary>
        public static int gNParamPlus = 0;



        public static int LSamplesWithBurnin = 0;


        public static bool ShutDownRequested = false;



        public static int gNewMaxRetain = 0;



        public static double[] gBaselineSigmaZero = null;
        public static double[] gBaselineSqrtSigmaZero = null;
        public static double gBaselineDetOfSigma = 0.0;
        public static double[] gBaselineMeanVecZero = null;

        public static string gCustomEstimandSourceFileName = "";


        /// <summary>
        /// Starts at 0. Prior sets it to 1 to keep using gCustom.Prior, or to 2 to use the prior
        /// form's prefab prior. ModuleInitialize does not reset it, so the choice outlasts a
        /// reinitialisation.
        /// </summary>
        private static int Prior_ExternalPrior = 0;



        /// <summary>
        /// Sets each listed field back to its declared default. GImputerMC goes through its
        /// property, so any current imputer loses the event handler. The GetFormat cache and
        /// Prior_ExternalPrior keep their values.
        /// </summary>
        internal static void ModuleInitialize()
        {
            Module1.gTestID = "";
            Module1.theActiveForm = null;
            Module1.gMainForm = null;
            Module1.gPriorForm = null;
            Module1.gCustomEstimandsForm = null;
            Module1.gEmAccumulator = null;
            Module1.pass_DoYouWantToReset = false;
            Module1.gMetro = null;
            Module1.MouseoverColor = 0;
            Module1.GImputerMC = null;

            Module1.gToolEditCopy = null;
            Module1.gbImpute = false;

            Module1.VariablePermuter = null;
            Module1.gDerivedMatricesB1 = null;

            Module1.ARand = null;
            Module1.gCustom = null;
            Module1.gTitle = "";
            Module1.gDescription = "";
            Module1.gSeed = 0;
            Module1.gPictureFile = "";
            Module1.Persist = null;
            Module1.gWasReset = false;

            Module1.gCurrentThinningRatio = 0;
            Module1.gNHamiltonianReachedMax = 0;
            Module1.gNHamiltonianOvershot = 0;

            Module1.gNCompleted = 0;

            Module1.gNAccepted = 0;

            Module1.gNRejected = 0L;

            Module1.gNSnapshot = 0;
            Module1.Parameters = null;
            Module1.gSem = null;

            Module1.XArchiveTpose0 = null;
            Module1.AuxiliaryArchive = null;

            Module1.gNAuxiliaryValues = 0;


            Module1.gProbabilitiesOfGroupMembership = null;

            Module1.gNParam = 0;


            Module1.gNumberOfGroups = 0;

            Module1.gNParamPlus = 0;


            Module1.LSamplesWithBurnin = 0;

            Module1.ShutDownRequested = false;

            Module1.gNewMaxRetain = 0;


            Module1.gBaselineSigmaZero = null;
            Module1.gBaselineSqrtSigmaZero = null;
            Module1.gBaselineDetOfSigma = 0.0;
            Module1.gBaselineMeanVecZero = null;

            Module1.gCustomEstimandSourceFileName = "";
        }


        /// <summary>
        /// Returns overshoots / (reached max + overshoots). For example, 3 reached max and 1
        /// overshot gives 1/4 = 0.25. It returns 0 when both counts are zero, so it never divides
        /// by zero. The checked sum throws if the int total overflows.
        /// </summary>
        internal static double GetOvershootRate()
        {
            if (checked(gNHamiltonianReachedMax + gNHamiltonianOvershot) == 0)
            {
                return 0.0;
            }
            else
            {
                return ((double)gNHamiltonianOvershot) / ((double)checked(gNHamiltonianReachedMax + gNHamiltonianOvershot));
            }
        }
        /// <summary>
        /// Returns accepted / (accepted + rejected). For example, 30 accepted and 70 rejected gives
        /// 0.3. A zero accepted count returns 0 early, which also covers the case where both counts
        /// are zero.
        /// </summary>
        internal static double GetAcceptanceRate()
        {
            if (gNAccepted == 0)
            {
                return 0.0;
            }
            else
            {
                return ((double)gNAccepted) / ((double)checked(gNAccepted + gNRejected));
            }
        }

        internal static int MinimumForMaxRetain()
        {
            return 1000;
        }
        internal static int MinimumForBurnin()
        {
            return 0;
        }
        /// <summary>
        /// Burn-in is capped at a quarter of MaxRetain by integer division. For example, MaxRetain
        /// 5000 gives 1250, and 1003 gives 250.
        /// </summary>
        internal static int MaximumForBurnin()
        {
            return Zenrara.NSBayes.CConfig.BayesConfiguration.MaxRetain / 4;
        }

        internal static decimal MinimumProposalScale()
        {
            return (decimal)0.0;
        }
        internal static decimal MaximumProposalScale()
        {
            return new decimal(2000.0);
        }
        internal static decimal MinimumConfidenceLevel()
        {
            return new decimal(50.0);
        }
        internal static decimal MaximumConfidenceLevel()
        {
            return new decimal(99.0);
        }


        /// <summary>
        /// Row labels. ShowMoments uses the mean, S.D. and median ones.
        /// </summary>
        public static string STR_MEAN()
        {
            return ClassLibrary1.Rr.Xr("11817_Mean");
        }

        public static string STR_SE()
        {
            return ClassLibrary1.Rr.Xr("11818_S.E.");
        }


        public static string STR_SD()
        {
            return ClassLibrary1.Rr.Xr("11819_S.D.");
        }


        public static string STR_CS()
        {
            return ClassLibrary1.Rr.Xr("11820_C.S.");
        }



        public static string STR_SKEWNESS()
        {
            return ClassLibrary1.Rr.Xr("11821_Skewness");
        }


        public static string STR_KURTOSIS()
        {
            return ClassLibrary1.Rr.Xr("11822_Kurtosis");
        }


        public static string STR_MIN()
        {
            return ClassLibrary1.Rr.Xr("11823_Min");
        }


        public static string STR_MAX()
        {
            return ClassLibrary1.Rr.Xr("11824_Max");
        }


        public static string STR_MEDIAN()
        {
            return ClassLibrary1.Rr.Xr("11825_Median");
        }


        public static string STR_LOWERBOUND()
        {
            return ClassLibrary1.Rr.Xr("11826_%1% Lower bound");
        }


        public static string STR_UPPERBOUND()
        {
            return ClassLibrary1.Rr.Xr("11827_%1% Upper bound");
        }


        public static string ReplaceSpaceWithCrLf(string s)
        {
            return ClassLibrary1.Su.Replace_every_string(s, " ", "\r\n");
        }


        /// <summary>
        /// Builds a one-group model on the engine: one structural equation for recall2 and named
        /// variances for other and recall1.
        /// </summary>
        public static void Unused_SmallModel(SyleLia.ZenraraEngine sem)
        {
            sem.BeginGroup("c:\\program files\\zenrara 4\\examples\\attg_old.sav");
            sem.AStructure("recall2 = ()recall1 + (1)other");
            sem.Var("other", "OVariance");
            sem.Var("recall1", "RVariance");
        }
        /// <summary>
        /// Builds a two-factor model after calling Standardized and Smc. Six observed variables
        /// each load on spatial or verbal, with the first loading of each factor fixed to 1. It
        /// adds a named error variance for each variable, the two factor variances, and their
        /// covariance.
        /// </summary>
        public static void Unused_ex08(SyleLia.ZenraraEngine sem)
        {
            sem.Standardized();
            sem.Smc();
            sem.BeginGroup("c:\\program files\\zenrara 4\\examples\\userguide.xls", "grnt_fem");
            sem.AStructure("visperc   = (1) spatial + (1) err_v");
            sem.AStructure("cubes     = (wcubes)    spatial + (1) err_c");
            sem.AStructure("lozenges  = (wlozenges)    spatial + (1) err_l");
            sem.AStructure("paragraph = (1) verbal  + (1) err_p");
            sem.AStructure("sentence  = (wsentence)    verbal  + (1) err_s");
            sem.AStructure("wordmean  = (wwordmean)    verbal  + (1) err_w");
            sem.Var("err_v", "EVarVisperc");
            sem.Var("err_c", "EVarCubes");
            sem.Var("err_l", "EVarLozenges");
            sem.Var("err_p", "EVarParagraph");
            sem.Var("err_s", "EVarSentence");
            sem.Var("err_w", "EVarWordmean");
            sem.Var("verbal", "VarVerbal");
            sem.Var("spatial", "VarSpatial");
            sem.Cov("spatial", "verbal", "Covariance");
        }

        /// <summary>
        /// Uses the same two-factor layout as Unused_ex08, but with only two indicators per factor
        /// and no Standardized or Smc calls.
        /// </summary>
        public static void Unused_Heywood(SyleLia.ZenraraEngine sem)
        {
            sem.BeginGroup("c:\\program files\\zenrara 4\\examples\\grnt_fem_22a.csv");
            sem.AStructure("visperc   = (1) spatial + (1) err_v");
            sem.AStructure("lozenges  = (wlozenges)    spatial + (1) err_l");
            sem.AStructure("paragraph = (1) verbal  + (1) err_p");
            sem.AStructure("wordmean  = (wwordmean)    verbal  + (1) err_w");
            sem.Var("err_v", "EVarVisperc");
            sem.Var("err_l", "EVarLozenges");
            sem.Var("err_p", "EVarParagraph");
            sem.Var("err_w", "EVarWordmean");

            sem.Var("verbal", "VarVerbal");
            sem.Var("spatial", "VarSpatial");

            sem.Cov("spatial", "verbal", "Covariance");
        }





        /// <summary>
        /// Opens a new owned multivariate window and fills it at once. If sampling is still within
        /// burn-in, the grid stays empty until UpdateAllForms refreshes it.
        /// </summary>
        public static void ShowMultivariate()
        {
            FrmMultivariate fm = null;
            fm = LoadNewMultivariate();
            fm.Text = "Multivariate";
            ShowMoments(fm);
        }


        /// <summary>
        /// Grid layout for n = gNParamPlus. Row 1 and column 1 hold parameter names, and
        /// rows/columns 2..n+1 hold the lower triangle of correlations. Rows n+3, n+4 and n+6 hold
        /// mean, S.D. and median, and rows n+8 and n+9 hold the 90% bounds. For n = 3 the grid is 5
        /// columns by 13 rows.
        /// </summary>
        public static void ShowMoments(FrmMultivariate fm)
        {
            C1.Win.C1FlexGrid.C1FlexGrid g = null;
            g = fm.multiGrid1;

            // Row 0 and column 0 are hidden, so the visible headers are row 1 and column 1.
            g.Cols[0].Visible = false;
            g.Rows[0].Visible = false;



            //in burnin
            if (checked(gNSnapshot - CConfig.BayesConfiguration.BurnIn) < 3)
            {
                // At least 3 post-burn-in snapshots are needed. For example, BurnIn 500 with
                // gNSnapshot 502 leaves 2, so the grid keeps its old contents.
                return;
            }

            double[] Average = new double[gNParamPlus];
            // StdDev is indexed from 1, hence the extra slot.
            double[] StdDev = new double[checked(gNParamPlus + 1)];
            // Length of a packed lower triangle, n(n+1)/2. For example, n = 3 gives 6.
            int NVector = System.Convert.ToInt32(checked(gNParamPlus * (gNParamPlus + 1)) / 2d);
            double[] Corr = new double[NVector];



            g.Cols.Count = checked(gNParamPlus + 2);
            g.Rows.Count = checked(gNParamPlus + 10);
            g.Rows.Fixed = 2;
            g.Cols.Fixed = 2;

            for (int i = 1; i <= gNParamPlus; i = checked(i + 1))
            {


                g[1, checked(i + 1)] = Parameters[i].NameOrFabricatedName();
                g[checked(i + 1), 1] = Parameters[i].NameOrFabricatedName();



            }

            int ret;
            // The code below reads Corr as packed lower-triangle covariances: it takes square
            // roots of the diagonal and later divides by products of standard deviations. Average
            // is zero-based.
            ret = Bayes2.Bayes2Class.SampleMomentsFromArray(CConfig.BayesConfiguration.BurnIn,

                checked(gNSnapshot - CConfig.BayesConfiguration.BurnIn),
                gNParamPlus,

                XArchiveTpose0, Corr, Average);



            if (ret != 0)
            {
                throw new ClassLibrary1.Su.ExceptionOldVB(1, "The routine for computing sample moments failed.");
            }



            g[checked(gNParamPlus + 3), 1] = STR_MEAN();
            for (int i = 1; i <= gNParamPlus; i = checked(i + 1))
            {

                checked
                {
                    g[gNParamPlus + 3, i + 1] = Average[i - 1];
                }
            }

            g[checked(gNParamPlus + 4), 1] = STR_SD();
            for (int i = 1; i <= gNParamPlus; i = checked(i + 1))
            {
                // The diagonal of parameter i sits at packed index i(i+1)/2 - 1. For example, i =
                // 1, 2, 3 map to 0, 2, 5.
                StdDev[i] = System.Math.Sqrt(Corr[checked(System.Convert.ToInt32((i * (i + 1)) / 2d) - 1)]);
                checked
                {
                    g[gNParamPlus + 4, i + 1] = StdDev[i];
                }
            }

            g[checked(gNParamPlus + 6), 1] = STR_MEDIAN();
            for (int i = 1; i <= gNParamPlus; i = checked(i + 1))
            {
                checked
                {
                    // The median of column i-1 is taken over the post-burn-in rows.
                    g[gNParamPlus + 6, i + 1] = ModuleMedianPinterval.NewMedian(XArchiveTpose0, CConfig.BayesConfiguration.BurnIn, i - 1, gNSnapshot - CConfig.BayesConfiguration.BurnIn);
                }
            }

            g[checked(gNParamPlus + 8), 1] = ClassLibrary1.Rr.Xr("11828_Lower 90%");
            g[checked(gNParamPlus + 9), 1] = ClassLibrary1.Rr.Xr("11829_Upper 90%");
            float x1 = 0;
            float x2 = 0;
            for (int i = 1; i <= gNParamPlus; i = checked(i + 1))
            {
                checked
                {
                    // Central 90% interval. x1 and x2 are overwritten on each pass, so each value
                    // goes into the grid straight away.
                    ModuleMedianPinterval.NewPinterval(0.9, XArchiveTpose0, CConfig.BayesConfiguration.BurnIn, i - 1, gNSnapshot - CConfig.BayesConfiguration.BurnIn, ref x1, ref x2);
                }
                checked
                {
                    g[gNParamPlus + 8, i + 1] = x1;
                }
                checked
                {
                    g[gNParamPlus + 9, i + 1] = x2;
                }
            }



            // Turns the covariances into correlations in place. This must follow the S.D. pass,
            // because it overwrites the diagonal entries that pass read. A zero standard deviation
            // gives a correlation of 0 instead of a division by zero.
            int cnt = 0;
            for (int i = 1; i <= gNParamPlus; i = checked(i + 1))
            {
                for (int j = 1; j <= i; j = checked(j + 1))
                {
                    cnt = checked(cnt + 1);
                    if (StdDev[i] == 0 || StdDev[j] == 0)
                    {
                        Corr[checked(cnt - 1)] = 0.0;
                    }
                    else
                    {
                        checked
                        {
                            Corr[cnt - 1] = Corr[cnt - 1] / (StdDev[i] * StdDev[j]);
                        }
                    }
                }
            }



            // Walks the same packing order again, putting pair (i, j) at grid cell (i+1, j+1).
            // Only the lower triangle and the diagonal are filled.
            cnt = 0;
            for (int i = 1; i <= gNParamPlus; i = checked(i + 1))
            {
                for (int j = 1; j <= i; j = checked(j + 1))
                {
                    cnt = checked(cnt + 1);
                    checked
                    {
                        g[i + 1, j + 1] = Corr[cnt - 1];
                    }
                }
            }

        }


        public static void PrintVector(double[] x)
        {
            for (int i = x.GetLowerBound(0); i <= x.GetUpperBound(0); i = checked(i + 1))
            {
            }
        }


        /// <summary>
        /// Evaluates the engine with mode 0 and prints the returned G11 as a symmetric matrix.
        /// </summary>
        public static void Unused_ShowFunctionAndDerivatives(double[] x)
        {
            int mode = 0;
            double fnew = 0.0;
            double[] x1 = null;
            double[] G11 = null;
            gSem.Evaluate2e(ref mode, ref fnew, ref x1, ref G11);



            ModuleMatrixPrint.MPrintSymmetric(ClassLibrary1.Rr.NoTranslate("ML parameter covariance matrix"), G11);
        }




        public static FrmMultivariate LoadNewMultivariate()
        {
            // Setting Owner to gMainForm keeps the window above the main form and closes it along
            // with the main form.
            FrmMultivariate f = new FrmMultivariate() { Owner =gMainForm };
            f.Show();;
            return f;
        }




        public static double MaxOf(double A, double b)
        {
            return A > b ? A : b;
        }
        public static double MinOf(double A, double b)
        {
            return A < b ? A : b;
        }




        /// <summary>
        /// Adds the names of parameters 1..gNParam without clearing existing items, and leaves
        /// nothing selected.
        /// </summary>
        public static void FillCombo(System.Windows.Forms.ComboBox Combo1)
        {

            for (int i = 1; i <= gNParam; i = checked(i + 1))
            {
                Combo1.Items.Add(Parameters[i].name);
            }
            Combo1.SelectedIndex = -1;
        }



        /// <summary>
        /// Clears the list first, then selects the first entry. This expects gNParam to be at least
        /// 1.
        /// </summary>
        public static void FillListbox(System.Windows.Forms.ListBox LB)
        {
            LB.Items.Clear();
            for (int i = 1; i <= gNParam; i = checked(i + 1))
            {


                LB.Items.Add(Parameters[i].name);
            }
            LB.SelectedIndex = 0;
        }



        /// <summary>
        /// Places the form at the top-left corner with a fixed 266 by 200 size.
        /// </summary>
        public static void SetChildSize(System.Windows.Forms.Form F)
        {
            F.SetBounds(0, 0, 266, 200);
        }


        public static bool TestInstalled()
        {
            return false;
        }


        /// <summary>
        /// Focus errors are swallowed, so a control that cannot take focus is left as it is.
        /// </summary>
        public static void Set_focus(System.Windows.Forms.Control C)
        {
            try
            {
                C.Focus();
            }
            catch
            {
            }
        }

        /// <summary>
        /// Refreshes every multivariate window among the main form's descendant forms with the
        /// current archive. Other form types are skipped.
        /// </summary>
        public static void UpdateAllForms()
        {
            foreach (System.Windows.Forms.Form f in gMainForm.GetDescendantForms())
            {

                FrmMultivariate fm = f as FrmMultivariate;
                if (fm != null)
                {
                    Module1.ShowMoments(fm);
                }

            }
        }




        /// <summary>
        /// Turns a one-based array into a zero-based one, dropping element 0. For example, {_, a,
        /// b, c} becomes {a, b, c}.
        /// </summary>
        public static double[] ShiftDown(double[] x)
        {
            int n = x.GetUpperBound(0);
            double[] y = new double[n];
            for (int i = 1; i <= n; i = checked(i + 1))
            {
                y[checked(i - 1)] = x[i];
            }
            return y;
        }




        /// <summary>
        /// Inverse of ShiftDown: {a, b, c} becomes {0, a, b, c}, with element 0 left at the default
        /// 0.
        /// </summary>
        public static double[] ShiftUp(double[] xB0)
        {
            int n = checked(xB0.GetUpperBound(0) + 1);
            double[] y = new double[checked(n + 1)];
            for (int i = 1; i <= n; i = checked(i + 1))
            {
                y[i] = xB0[checked(i - 1)];
            }
            return y;
        }



        /// <summary>
        /// Copies x[1..n] into x[0..n-1] in ascending order, so each value is read before it is
        /// overwritten. The last slot keeps its old value: {0, a, b, c} becomes {a, b, c, c}.
        /// </summary>
        public static void ShiftDownInPlace(double[] x)
        {
            for (int i = x.GetUpperBound(0), ii = 1; ii <= i; ii = checked(ii + 1))
            {
             x[checked(ii - 1)] = x[ii];
            }
        }

        /// <summary>
        /// Runs from the top down so that no value is overwritten before it is copied. x[0] keeps
        /// its value: {a, b, c, c} becomes {a, a, b, c}.
        /// </summary>
        public static void ShiftUpInPlace(double[] x)
        {
            int n = x.GetUpperBound(0);
            for (int i = n; i >= 1; i = checked(i - 1))
            {
                x[i] = x[checked(i - 1)];
            }
        }



        public static Infragistics.Win.UltraWinToolbars.StateButtonTool StateButton( string Key)
        {
            return StateButton(gMainForm.UBar1.Tools[Key]);
        }

        /// <summary>
        /// Returns null when the tool is not a state button, so callers can pass the result
        /// straight to SetCheckedState, which ignores null.
        /// </summary>
        public static Infragistics.Win.UltraWinToolbars.StateButtonTool StateButton( Infragistics.Win.UltraWinToolbars.ToolBase t)
        {
            Infragistics.Win.UltraWinToolbars.StateButtonTool x = t as Infragistics.Win.UltraWinToolbars.StateButtonTool;
            if (x != null)
            {
                return x;
            }
            else
            {
                return null;
            }
        }


        public static Infragistics.Win.UltraWinToolbars.LabelTool LabelTool(string Key)
        {
            return LabelTool(gMainForm.UBar1.Tools[Key]);
        }
        /// <summary>
        /// Returns null when the tool is not a label tool.
        /// </summary>
        public static Infragistics.Win.UltraWinToolbars.LabelTool LabelTool(Infragistics.Win.UltraWinToolbars.ToolBase t)
        {
            Infragistics.Win.UltraWinToolbars.LabelTool x = t as Infragistics.Win.UltraWinToolbars.LabelTool;
            if (x != null)
            {
                return x;
            }
            else
            {
                return null;
            }
        }




        /// <summary>
        /// Does nothing for null or when the state already matches. ToolValueChanged events are
        /// turned off around the change, so a checked state set from code does not run the
        /// toolbar's value-changed handlers.
        /// </summary>
        public static void SetCheckedState(Infragistics.Win.UltraWinToolbars.StateButtonTool t, bool TF)
        {
            if (t != null)
            {
                if ( t.Checked != TF)
                {
                    gMainForm.UBar1.EventManager.SetEnabled(Infragistics.Win.UltraWinToolbars.ToolbarEventIds.ToolValueChanged, false);
                    t.Checked = TF;
                    gMainForm.UBar1.EventManager.SetEnabled(Infragistics.Win.UltraWinToolbars.ToolbarEventIds.ToolValueChanged, true);
                }
            }
        }


        public static int SleepMilliseconds()
        {
            return 1;
        }



        public static void ShowAboutBox()
        {
            // Shown modally. Close runs only after the user dismisses it.
            ClassLibrary1.Formclass_frmAbout gDlgAbout = new ClassLibrary1.Formclass_frmAbout();
                gDlgAbout.ShowDialog();
            gDlgAbout.Close();
        }




        /// <summary>
        /// Points the main form's print dialog at this grid's print document before showing it.
        /// </summary>
        public static void GridPrintSetup( C1.Win.C1FlexGrid.C1FlexGrid g)
        {
            gMainForm.PrintDialog1.Document = g.PrintParameters.PrintDocument;
            gMainForm.PrintDialog1.ShowDialog();
        }




        /// <summary>
        /// Stops users from customizing, hiding or dragging the toolbars.
        /// </summary>
        public static void ToolBarNoCustomize( Infragistics.Win.UltraWinToolbars.UltraToolbarsManager ubar1)
        {
            ubar1.RuntimeCustomizationOptions = Infragistics.Win.UltraWinToolbars.RuntimeCustomizationOptions.None;
            ubar1.ToolbarSettings.AllowCustomize = Infragistics.Win.DefaultableBoolean.False;
            ubar1.ToolbarSettings.AllowHiding = Infragistics.Win.DefaultableBoolean.False;
            ubar1.ToolbarSettings.GrabHandleStyle = Infragistics.Win.UltraWinToolbars.GrabHandleStyle.None;
        }





        /// <summary>
        /// Puts the whole grid on the clipboard as both HTML and plain text, so the paste target
        /// can pick a format.
        /// </summary>
        public static void GridEditCopy( C1.Win.C1FlexGrid.C1FlexGrid g)
        {
        string OurHtmlStringForClipboard = "";
            string plainText = "";

            ModFlexGridHTML.TextAndHtmlFromC1FlexGrid(g, ref plainText, ref OurHtmlStringForClipboard);
            ModClipboardHTML.PutHTMLClipboard(OurHtmlStringForClipboard, plainText);
        }




        public static void GridEditCopySelection(C1.Win.C1FlexGrid.C1FlexGrid g)
        {
            // Copies only the selected cells as text. The second argument keeps the data on the
            // clipboard after the application exits.
            System.Windows.Forms.Clipboard.SetDataObject(g.Selection.Clip, true);
        }


        /// <summary>
        /// Recurses through owned forms. An owned form with a blank Name is skipped, and so are the
        /// forms it owns.
        /// </summary>
        internal static void EnableFormAndDescendants(System.Windows.Forms.Form f, bool enable)
        {
            f.Enabled = enable;
            foreach (System.Windows.Forms.Form ff in f.OwnedForms)
            {
                if (!(string.IsNullOrWhiteSpace(ff.Name)))
                {
                    EnableFormAndDescendants(ff, enable);
                }
            }
        }


        /// <summary>
        /// Opens the help page named HelpPrefix + tool key + ".html" for the tool under the mouse
        /// pointer. It returns false when the pointer is over no tool.
        /// </summary>
        internal static bool UltraToolbarShowWhatsThis( System.Windows.Forms.Form aForm, Infragistics.Win.UltraWinToolbars.UltraToolbarsManager UBar1, string HelpPrefix)
        {

            Infragistics.Win.UltraWinToolbars.ToolBase c = null;
            c = UBar1.ToolFromPoint(System.Windows.Forms.Cursor.Position);
            if (c != null)
            {
                ClassLibrary1.Su.ShowHelpByFileName(HelpPrefix + c.Key + ".html");
                aForm.BringToFront();
                return true;
            }
            return false;
        }


        /// <summary>
        /// Rebuilds the cached format only when DecimalPlaces changes. The starting value 999999
        /// forces a build on the first call. For example, 3 places gives "0.000" and 0 gives "0".
        /// </summary>
        internal static string GetFormat()
        {
            if (GetFormat_previousDecimalPlaces != PImputerMC.FrmPosterior.Persist.DecimalPlaces)
            {
                GetFormat_previousDecimalPlaces = PImputerMC.FrmPosterior.Persist.DecimalPlaces;
                GetFormat_previousFormat = GetFormat0("0", new string('0', GetFormat_previousDecimalPlaces));
            }
            return GetFormat_previousFormat;
        }
        static int GetFormat_previousDecimalPlaces = 999999;
        static string GetFormat_previousFormat;


        /// <summary>
        /// An empty After gives Before alone, so no trailing decimal point is produced.
        /// </summary>
        private static string GetFormat0( string Before, string After)
        {
            if (string.IsNullOrEmpty(After))
            {
                return Before;
            }
            else
            {
                return Before + "." + After;
            }
        }


        /// <summary>
        /// Returns moments3 / sd^3 * n / ((n-2)(n-1)). For example, moments3 16, sd 2 and n 10 give
        /// 2 * 10/72 ≈ 0.278. It needs n ≥ 3 (fn &lt; 2.5 is rejected) and a nonzero sd; otherwise
        /// it returns NaN.
        /// </summary>
        public static double GetSkewness(double moments3, double sd, double fn)
        {
            try
            {
                checked
                {
                    if (sd == 0 || fn < 2.5)
                    {
                        return double.NaN;
                    }
                    else
                    {
                        return
                            (moments3 / System.Math.Pow(sd, 3)) * (fn / ((fn - 2) * (fn - 1)));
                    }
                }
            }
            catch (Exception)
            {
                return double.NaN;
            }
        }

        /// <summary>
        /// Returns m4/((n-1)sd^4) * n(n+1)/((n-2)(n-3)) - 3(n-1)^2/((n-2)(n-3)). For example, m4
        /// 27, sd 1 and n 10 give 3 * 110/56 - 243/56 ≈ 1.554. It needs n ≥ 4 and a nonzero sd;
        /// otherwise it returns NaN.
        /// </summary>
        public static double GetKurtosis(double moments4, double sd, double fn)
        {
            try
            {
                checked
                {
                    if (sd == 0 || fn < 3.5)
                    {
                        return double.NaN;
                    }
                    else
                    {
                        double x = 0;
                        x = moments4 / ((fn - 1) * System.Math.Pow(sd, 4));
                        x = x * (fn * (fn + 1)) / ((fn - 2) * (fn - 3));
                        x = x - 3 * ((fn - 1) * (fn - 1)) / ((fn - 2) * (fn - 3));
                        return x;
                    }
                }
            }
            catch (Exception)
            {
                return double.NaN;
            }
        }



        /// <summary>
        /// A cell that cannot be converted to an int gives 0. An empty cell also gives 0, since
        /// Convert.ToInt32 of null is 0.
        /// </summary>
        public static int EstimandNumberFromGridRow(C1.Win.C1FlexGrid.C1FlexGrid grid, int row, int column)
        {
        int s = 0;
            try
            {
                s = System.Convert.ToInt32(grid.GetData(row, column));
            }
            catch (Exception)
            {
                s = 0;
            }

            return s;
        }


        public static double GetConvergenceStatistic(double SE, double SD)
        {
            // Returns sqrt(1 + (SE/SD)^2). For example, SE 0.3 and SD 0.4 give sqrt(1.5625) =
            // 1.25. In double arithmetic an SD of 0 gives infinity, or NaN when SE is also 0,
            // rather than an exception.
            return System.Math.Sqrt(1 + System.Math.Pow((SE / SD), 2));
        }


        internal static double Prior(double[] XB1, int NParam)
        {
            double customPrior;
            // The first call probes the custom prior. A return of exactly -1.0 switches every
            // later call to the prior form's prefab prior; any other value keeps the custom prior.
            // When the custom prior is kept, this first call evaluates it twice.
            if (Prior_ExternalPrior == 0)
            {
                customPrior = gCustom.Prior(XB1);
                if (customPrior == -1.0)
                {
                    Prior_ExternalPrior = 2;
                }
                else
                {
                    Prior_ExternalPrior = 1;
                }
            }
            double result;
            if (Prior_ExternalPrior == 2)
            {
                result = gPriorForm.PrefabPrior(XB1, NParam);
            }
            else
            {
                customPrior = gCustom.Prior(XB1);
                result = customPrior;
            }
            return result;
        }


        private static double PriorDiffuse_UNTESTED(double[] XB1, int N)
        {
            double result = 1.0;
            for (int groupNumber = 1; groupNumber <= gSem.NumberOfGroups(); groupNumber = checked(groupNumber + 1))
            {
                result = result * PriorDiffuseForOneGroup_UNTESTED(groupNumber);
            }
            return result;
        }


        private static double PriorDiffuseForOneGroup_UNTESTED(int GroupNumber)
        {
            double[] covariances = null;
            int rank = 0;
            double sqrtDet = 0.0;
            int nObserved = 0;
            GetCovariancesAsVector(ref nObserved, ref covariances, GroupNumber);
            ShiftDownInPlace(covariances);
            ARand.InstantSqrt(nObserved, covariances, ref rank, ref sqrtDet);
            ShiftUpInPlace(covariances);
            // A rank below the number of observed variables gives a prior of 0. Otherwise the
            // result is 1 / sqrtDet^(p+1): for example, p = 2 and sqrtDet 2 give 1/8.
            if (rank < nObserved)
            {
                return 0.0;
            }
            else
            {
                return 1.0 / System.Math.Pow(sqrtDet, (double)checked(nObserved + 1));
            }
        }


        /// <summary>
        /// Packs the lower triangle of group GroupNumber's implied covariance matrix row by row
        /// from index 0. For n = 3 the order is (0,0), (1,0), (1,1), (2,0), (2,1), (2,2).
        /// </summary>
        private static void GetCovariancesAsVector(ref int NObservedVariables, ref double[] TheMatrixZero, int GroupNumber)
        {
            double[,] matrix = null;
            gSem.GetEstimates(SyleLia.ZenraraEngine.TMatrixID.ImpliedCovariances, ref matrix, GroupNumber);
            NObservedVariables = checked(matrix.GetUpperBound(0) - matrix.GetLowerBound(0) + 1);
            int n = NObservedVariables;
            TheMatrixZero = new double[checked(n * (n + 1)) / 2];
            int cnt = 0;
            for (int i = 0; i < n; i = checked(i + 1))
            {
                for (int j = 0; j <= i; j = checked(j + 1))
                {
                    TheMatrixZero[cnt] = matrix[i, j];
                    cnt = checked(cnt + 1);
                }
            }
        }


        /// <summary>
        /// Computes floor(u * (High - Low + 1)) + Low. For example, Low 1, High 6 and u 0.5 give 4.
        /// The loop draws again only if the result exceeds High, which guards against a uniform
        /// draw of exactly 1.
        /// </summary>
        internal static int RandomInt(int Low, int High, ZenvoNix.CZenraraRanGen ARand)
        {
            int result;
            do
            {
                result = checked(System.Convert.ToInt32(System.Math.Floor(ARand.NextUniform() * (High - Low + 1))) + Low);
            }
            while (result > High);
            return result;
        }


        /// <summary>
        /// When the imputer asks for a posterior predictive, the pause tool is unticked through
        /// SetCheckedState, so its value-changed handlers do not fire.
        /// </summary>
        private static void GImputerMC_PosteriorPredictiveRequested()
        {
            SetCheckedState(gMainForm.ToolPauseSampling, false);
        }


        /// <summary>
        /// Dirichlet parameters come after the model parameters. For example, with gNParam 10,
        /// group 2 uses parameter 12.
        /// </summary>
        internal static int DirichletParameterNumberFromGroupNumber(int groupNumber)
        {
            return checked(gNParam + groupNumber);
        }

        private static CParameter DirichletParameterFromGroupNumber(int groupNumber)
        {
            return Parameters[DirichletParameterNumberFromGroupNumber(groupNumber)];
        }


        /// <summary>
        /// Groups are numbered from 1, and estimatedMeans and estimatedCov are indexed from 0 by
        /// group. With clustering on, memberships are redrawn from the Dirichlet parameters. Each
        /// group's new sample size then goes to the engine before that group's data are imputed.
        /// </summary>
        public static void ImputeGroupMembershipAndData(double[][] estimatedMeans, double[][] estimatedCov)
        {
            int nGroups = gSem.NumberOfGroups();
            if (PImputerMC.CGibbsGroup.FlagClustering)
            {
                double[] dirichletParameters = new double[nGroups];
                for (int i = 1; i <= nGroups; i = checked(i + 1))
                {
                    dirichletParameters[checked(i - 1)] = DirichletParameterFromGroupNumber(i).DirichletParameter;
                }
                PImputerMC.CGibbsGroup.ImputeGroupMembership(dirichletParameters, gProbabilitiesOfGroupMembership, estimatedMeans, estimatedCov, ARand);
                for (int i = 1; i <= nGroups; i = checked(i + 1))
                {
                    int sampleSize = PImputerMC.CGibbsGroup.GetGibbsGroupB1(i).GetSampleSize();
                    gSem.SetNewSampleSize(sampleSize, i);
                }
            }
            for (int i = 1; i <= nGroups; i = checked(i + 1))
            {
                checked
                {
                    PImputerMC.CGibbsGroup.GetGibbsGroupB1(i).Impute_B0(i, estimatedMeans[i - 1], estimatedCov[i - 1], ARand);
                }
            }
        }


    }
}
