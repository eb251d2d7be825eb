/*
 * Supports a Bayesian structural-model sampling run, using shared state in Module1 (gNParam, gSem,
 * the sample archives, gNCompleted) and in CConfig.BayesConfiguration. Parameter values and packed
 * symmetric covariances are summed across calls and averaged on request. The sampler variant and
 * its step count are fixed from configuration and priors. An imputation run gets its burn-in and
 * retention length, and its retained samples are judged by their autocorrelation. Per-sample
 * copies of a derived matrix are stored, summarised cell by cell, plotted and written to a grid.
 * RequireUncorrelatedSamples must run before TestCriterion, and CopyMatrix with CaseNo 1 must come
 * before plotting, SummaryOfDerived and then MatrixToGrid.
 */
using System;
using System.Diagnostics;
using System.Drawing.Design;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Forms;
using Zenrara.NSBayes;
using SyleLia;
using static SyleLia.ZenraraEngine;
using Bayes2;
using ClassLibrary1;
using MathNet.Numerics.Statistics;
using Microsoft.VisualBasic.CompilerServices;
using Conversions = Microsoft.VisualBasic.CompilerServices.Conversions;

namespace Zenrara.NSBayes
{
    /// <summary>
    /// Carries no message or data of its own, so code that catches it can tell it apart only by its
    /// type.
    /// </summary>
    internal class ExceptionProgressCancel : Exception
    {
    }

    /// <summary>
    /// Message is overridden, so every instance reports the same text from Rr.Xr whatever the rest
    /// of the exception holds.
    /// </summary>
    internal class ExceptionInitialEM : Exception
    {
        public override string Message
        {
            get
            {
                return Rr.Xr("12119_The EM algorithm failed.");
            }
        }
    }

    /// <summary>
    /// Keeps running sums of the parameter values and of a packed lower-triangular symmetric
    /// matrix. Entry (r, c) with r &gt;= c sits at r*(r+1)/2 + c. Averages divide the sums by the
    /// number of Accumulate calls.
    /// </summary>
    public class CEmAccumulator
    {
        public CEmAccumulator()
        {
            this.cumParameterValues = new double[Module1.gNParam];

            // A packed lower triangle including the diagonal needs n(n+1)/2 slots. For example,
            // gNParam = 3 gives 6 entries: (0,0), (1,0), (1,1), (2,0), (2,1), (2,2).
            var sigmaCount = checked(Module1.gNParam * (Module1.gNParam + 1)) / 2;
            this.cumSigmaZero = new double[sigmaCount];

            checked
            {
                for (var j = 0; j < Module1.gNParam; j++)
                {
                    this.cumParameterValues[j] = 0.0;
                }

                var num = Module1.gNParam * (Module1.gNParam + 1) / 2 - 1;
                for (var k = 0; k <= num; k++)
                {
                    this.cumSigmaZero[k] = 0.0;
                }

                // The averaging getters divide by this count, so at least one Accumulate call must
                // come before them.
                this.NAccumulated = 0;
            }
        }

        /// <summary>
        /// Each call samples whatever state Module1.gSem holds at that moment, so callers invoke it
        /// once per draw they want included in the average.
        /// </summary>
        public void Accumulate()
        {
            checked
            {
                this.NAccumulated++;
                var num = 0;
                var num2 = 0.0;
                var array = new double[Module1.gNParam + 1];
                // EvaluateEx2a fills the packed covariances from index 0, as for CPoint.
                var array2 = new double[checked(Convert.ToInt32(Module1.gNParam* (Module1.gNParam + 1)) / 2) + 1];
                // Of the four outputs filled here, only array2 is read below.
                Module1.gSem.EvaluateEx2a(ref num, ref num2, ref array, ref array2);

                var num3 = Module1.gNParam - 1;
                for (var i = 0; i <= num3; i++)
                {
                    // ParameterValue is numbered from 1, while the sum array is zero-based, hence
                    // the i + 1.
                    this.cumParameterValues[i] += Module1.gSem.ParameterValue(i + 1);
                }

                var num4 = Module1.gNParam * (Module1.gNParam + 1) / 2 - 1;
                for (var j = 0; j <= num4; j++)
                {
                    // Only the first n(n+1)/2 packed entries are added, so the extra trailing slot
                    // of array2 never reaches the sums.
                    this.cumSigmaZero[j] += array2[j];
                }
            }
        }

        public int GetNAccumulated()
        {
            return this.NAccumulated;
        }

        /// <summary>
        /// A fresh array replaces whatever the caller passed in, so the caller's original array is
        /// not written to.
        /// </summary>
        public void GetAverageParameters(ref double[] averageParameters)
        {
            averageParameters = new double[Module1.gNParam];

            checked
            {
                // checked applies only to integer arithmetic. With NAccumulated at zero this
                // floating division gives infinity, and each average becomes NaN rather than
                // throwing.
                var num = 1.0 / this.NAccumulated;
                var num2 = Module1.gNParam - 1;
                for (var i = 0; i <= num2; i++)
                {
                    averageParameters[i] = this.cumParameterValues[i] * num;
                }
            }
        }

        public void GetAverageParameterCovariances(ref double[] averageParameterCovariances)
        {
            averageParameterCovariances = new double[checked(Module1.gNParam * (Module1.gNParam + 1)) / 2];

            checked
            {
                var num = 1.0 / this.NAccumulated;
                var num2 = Module1.gNParam * (Module1.gNParam + 1) / 2 - 1;
                for (var i = 0; i <= num2; i++)
                {
                    averageParameterCovariances[i] = this.cumSigmaZero[i] * num;
                }
            }
        }

        /// <summary>
        /// Indices are zero-based and their order does not matter, because both orders map to the
        /// same packed slot. For example, (1, 2) gives max 2 and min 1, so the slot is 2*3/2 + 1 =
        /// 4, which is entry (2,1).
        /// </summary>
        public double GetAverageParameterCovariance(int rowB0, int columnB0)
        {
            checked
            {
                var num = Math.Max(rowB0, columnB0);
                var num2 = Math.Min(rowB0, columnB0);
                var num3 = num * (num + 1) / 2 + num2;
                return this.cumSigmaZero[num3] / this.NAccumulated;
            }
        }

        private readonly double[] cumParameterValues;

        private readonly double[] cumSigmaZero;

        private int NAccumulated;
    }

    /// <summary>
    /// Caches the sampler choice in static fields. The two getters return whatever the last
    /// SetFinalChoiceForAlgorithm call stored, and the enum and integer defaults before any call.
    /// </summary>
    internal class CMetropolisAlgorithmChooser
    {
        internal static CBayesPersist.ALG FinalChoiceForAlgorithm()
        {
            return CMetropolisAlgorithmChooser.m_FinalChoiceForAlgorithm;
        }

        internal static int FinalChoiceForMetropolisSteps()
        {
            return CMetropolisAlgorithmChooser.m_FinalChoiceForMetropolisSteps;
        }

        internal static void SetFinalChoiceForAlgorithm()
        {
            // The Hamiltonian variants stay allowed only while neither admissibility nor stability
            // checking is on and, as the loop below checks, every parameter has its default prior.
            var Condition = !CConfig.BayesConfiguration.CheckAdmissibility&& !CConfig.BayesConfiguration.CheckStability;

            checked
            {
                var num = Module1.gNParam;
                // Parameters are numbered from 1 to gNParam. The first non-default prior clears
                // the condition and ends the scan.
                for (var i = 1; i <= num; i++)
                {
                    var cParameter = Module1.Parameters[i];
                    if (cParameter.IsDefaultPrior())
                    {
                        continue;
                    }

                    Condition = false;
                    break;
                }

                CMetropolisAlgorithmChooser.m_FinalChoiceForAlgorithm =
                    CConfig.BayesConfiguration.MetropolisAlgorithm;
            }

            // The fallback replaces a Hamiltonian choice with RandomWalk. For example, Hamiltonian
            // with admissibility checking on is stored as RandomWalk.
            if (CConfig.BayesConfiguration.MetropolisAlgorithm == CBayesPersist.ALG.Hamiltonian
                || CConfig.BayesConfiguration.MetropolisAlgorithm == CBayesPersist.ALG.HamiltonianR)
            {
                if (!Condition)
                {
                    CMetropolisAlgorithmChooser.m_FinalChoiceForAlgorithm = CBayesPersist.ALG.RandomWalk;
                }
            }

            // The step count is chosen from the configured algorithm, not the possibly downgraded
            // one. The two shrink variants always get a single step; every other algorithm uses
            // MetropolisSteps.
            var metropolisAlgorithm = CConfig.BayesConfiguration.MetropolisAlgorithm;
            switch (metropolisAlgorithm)
            {
                case CBayesPersist.ALG.ShrinkFromMean:
                case CBayesPersist.ALG.ShrinkFromMLE:
                    CMetropolisAlgorithmChooser.m_FinalChoiceForMetropolisSteps = 1;
                    break;
                default:
                    CMetropolisAlgorithmChooser.m_FinalChoiceForMetropolisSteps =
                        CConfig.BayesConfiguration.MetropolisSteps;
                    break;
            }

            Trace.WriteLine("Final Metropolis algorithm = "
                            + CMetropolisAlgorithmChooser.m_FinalChoiceForAlgorithm);
            Trace.WriteLine("Parameters: " + CConfig.BayesConfiguration.ProposalScale.ToString()
                                           + " "
                                           + CConfig.BayesConfiguration.HamiltonianEpsilon.ToString() + " "
                                           + CConfig.BayesConfiguration.HamiltonianSteps.ToString());
            Trace.WriteLine("Final Metropolissteps = "
                            + CMetropolisAlgorithmChooser.m_FinalChoiceForMetropolisSteps);
        }

        private static CBayesPersist.ALG m_FinalChoiceForAlgorithm;

        private static int m_FinalChoiceForMetropolisSteps;
    }

    /// <summary>
    /// Sizes an imputation run so that it retains enough samples for a requested number of roughly
    /// uncorrelated draws. Afterwards it judges the archived samples with autocorrelation tests,
    /// and a FrmWhatNext window reports the outcome and collects the user's choice.
    /// </summary>
    internal class CImputationConvergenceTester
    {
        public int GetLagForZeroCorrelation()
        {
            return this.m_LagForZeroCorrelation;
        }

        public int GetNUncorrelatedSamples()
        {
            return this.m_NUncorrelatedSamples;
        }

        /// <summary>
        /// The flag is stored on the FrmWhatNext instance, so the form's Stop button and this class
        /// share it.
        /// </summary>
        public bool StopWasClicked
        {
            get => this.fWhatNext.StopWasClicked;
            set => this.fWhatNext.StopWasClicked = value;
        }

        /// <summary>
        /// Rounds MinRunLength / NUncorrelatedSamples with Conversions.ToInteger, then raises the
        /// lag until lag * NUncorrelatedSamples reaches MinRunLength. For example, 1000 / 30 rounds
        /// to 33, 990 &lt; 1000, so the lag becomes 34 and retention 1020. Burn-in starts at 6 and
        /// grows by one when burn-in plus retention would be odd: 1025 retained gives 7 + 1025 =
        /// 1032.
        /// </summary>
        public int RequireUncorrelatedSamples(CZenraraBayes ab, int NUncorrelatedSamples, int MinRunLength, int MinReversals, int MaxThin, double rMax, double tuningParameter)
        {
            checked
            {
                var num = 6;
                this.m_PerformingBayesForImputation = true;
                this.m_MinReversals = MinReversals;
                this.m_NUncorrelatedSamples = NUncorrelatedSamples;
                this.m_LagForZeroCorrelation = Conversions.ToInteger(MinRunLength / (double)NUncorrelatedSamples);
                this.m_MaxThin = MaxThin;
                this.m_rMax = rMax;
                var num2 = this.m_LagForZeroCorrelation * NUncorrelatedSamples;
                while (num2 < MinRunLength)
                {
                    this.m_LagForZeroCorrelation++;
                    num2 = this.m_LagForZeroCorrelation * NUncorrelatedSamples;
                }

                if (!this.IsEven(num + num2))
                {
                    num++;
                }

                ab.Persist().BurnIn = num;
                ab.Persist().MaxRetain = num + num2;
                // Archive rows are sized from CConfig.BayesConfiguration.MaxRetain, not from the
                // value just written through ab.Persist(). The sizes agree only if both name the
                // same configuration.
                Module1.XArchiveTpose0 = new float[CConfig.BayesConfiguration.MaxRetain, Module1.gNParamPlus];
                Module1.AuxiliaryArchive = new float[CConfig.BayesConfiguration.MaxRetain, Module1.gNAuxiliaryValues];
                // Thinning ratio 1, the given proposal scale and RandomWalk are forced. The
                // chooser then reruns, but it reads CConfig.BayesConfiguration.
                ab.Persist().InitialThinningRatio = 1;
                ab.Persist().ProposalScale = tuningParameter;
                ab.Persist().MetropolisAlgorithm = CBayesPersist.ALG.RandomWalk;
                CMetropolisAlgorithmChooser.SetFinalChoiceForAlgorithm();
                // The form is shown modelessly and owned by the main form. The method returns 0 on
                // every path that completes.
                this.fWhatNext.Show();
                var form = (Form)Module1.gMainForm;
                this.fWhatNext.Owner = form;
                return 0;
            }
        }

        private bool IsEven(int i)
        {
            return i % 2 == 0;
        }

        /// <summary>
        /// A judgment is made only once gNCompleted equals MaxRetain. Before that the answer is
        /// Stop if the flag is set and Continue otherwise. At that point a snapshot is taken, and
        /// lags 1 through m_LagForZeroCorrelation are tested with threshold m_rMax.
        /// </summary>
        public FrmWhatNext.WhatNextButton TestCriterion()
        {
            checked
            {
                if (Module1.gNCompleted == CConfig.BayesConfiguration.MaxRetain)
                {
                    Module1.gMainForm.DoSnapshot();
                    if (this.UncorrelatedEnough_v2(this.m_rMax, 1, this.m_LagForZeroCorrelation))
                    {
                        this.fWhatNext.ShowHappyPicture();
                        // A non-empty gTestID returns OK at once instead of waiting for the user's
                        // choice on the form.
                        if (!string.IsNullOrEmpty(Module1.gTestID))
                        {
                            return FrmWhatNext.WhatNextButton.enumOK;
                        }

                        return this.fWhatNext.GetResult();
                    }

                    // After a failed test the Stop flag is cleared before asking the user. Without
                    // Stop the run continues.
                    if (this.StopWasClicked)
                    {
                        this.StopWasClicked = false;
                        this.fWhatNext.ShowSadPicture();
                        return this.fWhatNext.GetResult();
                    }
                }
                else
                {
                    if (this.StopWasClicked)
                    {
                        return FrmWhatNext.WhatNextButton.enumStop;
                    }

                    return FrmWhatNext.WhatNextButton.enumContinue;
                }

                return FrmWhatNext.WhatNextButton.enumContinue;
            }
        }

        /// <summary>
        /// Strict test: every column from 1 to gNParamPlus must keep |r| &lt;= rmax at every lag
        /// from Lag1 to Lag2. y is lag-indexed from 0, so y[0] holds lag 1 and Lag1 must be at
        /// least 1. The series starts at the BurnIn row and runs for LSamplesWithBurnin - BurnIn
        /// samples.
        /// </summary>
        public bool UncorrelatedEnough_v1(double rmax, int Lag1, int Lag2)
        {
            checked
            {
                var y = new double[Lag2];
                var num = Module1.gNParamPlus;
                for (var i = 1; i <= num; i++)
                {
                    Bayes2Class.Autocorrelation(Module1.LSamplesWithBurnin - CConfig.BayesConfiguration.BurnIn, Lag2, Su.ExtractVector(Module1.XArchiveTpose0, CConfig.BayesConfiguration.BurnIn, i - 1), y);
                    var num2 = Lag1;
                    while (num2 <= Lag2)
                    {
                        if (Math.Abs(y[num2 - 1]) > rmax)
                        {
                            return false;
                        }

                        num2++;
                    }
                }

                return true;
            }
        }

        /// <summary>
        /// Lenient test: each column needs only one lag between Lag1 and Lag2 with |r| &lt; rmax.
        /// For example, with rmax 0.1 and lag values 0.5, 0.3, 0.05, the column passes at lag 3. A
        /// single column with no such lag fails the whole test.
        /// </summary>
        public bool UncorrelatedEnough_v2(double rmax, int Lag1, int Lag2)
        {
            checked
            {
                var y = new double[Lag2];
                var num = Module1.gNParamPlus;
                for (var i = 1; i <= num; i++)
                {
                    var flag = false;
                    Bayes2Class.Autocorrelation(Module1.LSamplesWithBurnin - CConfig.BayesConfiguration.BurnIn, Lag2, Su.ExtractVector(Module1.XArchiveTpose0, CConfig.BayesConfiguration.BurnIn, i - 1), y);
                    var num2 = Lag1;
                    while (num2 <= Lag2)
                    {
                        if (Math.Abs(y[num2 - 1]) < rmax)
                        {
                            flag = true;
                            break;
                        }

                        num2++;
                    }

                    if (!flag)
                    {
                        return false;
                    }
                }

                return true;
            }
        }

        /// <summary>
        /// Counts sign reversals in the differences of paired autocorrelations for each column. Any
        /// column with fewer than m_MinReversals reversals makes the result false. WorstParameterNo
        /// reports the 1-based column with the fewest reversals, and ties keep the earlier column.
        /// Unlike the other tests, this one uses gNCompleted - BurnIn samples.
        /// </summary>
        public bool UncorrelatedEnough_v3(int NLags, ref int WorstParameterNo)
        {
            var num = 999999;
            WorstParameterNo = 1;
            var result = true;
            checked
            {
                // With no reversals required, the result is true and WorstParameterNo stays 1.
                if (this.m_MinReversals == 0)
                {
                    return result;
                }

                var num2 = NLags;
                // NLags is made even so that lags pair up exactly. For example, 21 becomes 20.
                if (!this.IsEven(num2))
                {
                    num2--;
                }

                var y = new double[num2];
                var num3 = num2 / 2;
                var num4 = num3 - 1;
                var num5 = Module1.gNParamPlus;
                for (var i = 1; i <= num5; i++)
                {
                    Bayes2Class.Autocorrelation(Module1.gNCompleted - CConfig.BayesConfiguration.BurnIn, num2, Su.ExtractVector(Module1.XArchiveTpose0, CConfig.BayesConfiguration.BurnIn, i - 1), y);
                    var num6 = 1;
                    while (num6 <= num3)
                    {
                        // Sums lags 2k-1 and 2k into slot k-1. The slots read, 2k-2 and 2k-1, are
                        // never below k-1, so the in-place overwrite never reads an already
                        // replaced value.
                        y[num6 - 1] = y[num6 * 2 - 1] + y[num6 * 2 - 1 - 1];
                        num6++;
                    }

                    var num7 = 1;
                    while (num7 <= num4)
                    {
                        // Replaces pair sum k with sum k+1 minus sum k, leaving num4 differences.
                        // Slot k is read before it is overwritten.
                        y[num7 - 1] = y[num7 + 1 - 1] - y[num7 - 1];
                        num7++;
                    }

                    var num8 = 0;
                    var num9 = 2;
                    // Compares adjacent differences for sign changes. With NLags = 10 there are 5
                    // pair sums and 4 differences, so at most 3 reversals can be counted.
                    while (num9 <= num4)
                    {
                        if (y[num9 - 1 - 1] * y[num9 - 1] < 0.0)
                        {
                            num8++;
                        }

                        num9++;
                    }

                    if (num8 < this.m_MinReversals)
                    {
                        result = false;
                    }

                    if (num8 < num)
                    {
                        num = num8;
                        WorstParameterNo = i;
                    }
                }

                return result;
            }
        }

        private void Class_Initialize_Renamed()
        {
            this.m_PerformingBayesForImputation = false;
            // Each tester owns its own window, created centered on screen when the tester is
            // constructed.
            this.fWhatNext = new FrmWhatNext { StartPosition = FormStartPosition.CenterScreen };
        }

        public CImputationConvergenceTester()
        {
            this.Class_Initialize_Renamed();
        }

        /// <summary>
        /// Nothing in this class sets the flag back to false after RequireUncorrelatedSamples sets
        /// it.
        /// </summary>
        public bool PerformingBayesForImputation
        {
            get
            {
                return this.m_PerformingBayesForImputation;
            }
        }

        private bool m_PerformingBayesForImputation;

        private int m_MinReversals;

        /// <summary>
        /// Upper lag used by TestCriterion. After RequireUncorrelatedSamples it satisfies lag *
        /// m_NUncorrelatedSamples &gt;= MinRunLength.
        /// </summary>
        private int m_LagForZeroCorrelation;

        private int m_NUncorrelatedSamples;

        private int m_MaxThin;

        private double m_rMax;

        private FrmWhatNext fWhatNext;
    }

    /// <summary>
    /// Holds one float copy of a derived matrix per retained sample. Per-cell posterior statistics
    /// are computed from those copies, then plotted or shown in FrmDerived's grid.
    /// </summary>
    internal class CPosteriorSummaryForOneDerivedMatrix
    {
        /// <summary>
        /// After this call, CopyMatrix with CaseNo 1 must refill the store before any plotting or
        /// summary.
        /// </summary>
        public void EraseY()
        {
            this.yyy_base0 = null;
        }

        /// <summary>
        /// CaseNo is 1-based. Case 1 fixes the row and column counts from the matrix bounds and
        /// allocates room for gNSnapshot - BurnIn cases, for example 1000 - 500 = 500 cases of 3x2.
        /// Later calls must pass the same shape and a CaseNo no larger than NCases. Values are
        /// narrowed to float.
        /// </summary>
        public void CopyMatrix(int CaseNo, double[,] TheMatrixBase0)
        {
            checked
            {
                if (CaseNo == 1)
                {
                    this.NRows = TheMatrixBase0.GetUpperBound(0) + 1;
                    this.NCols = TheMatrixBase0.GetUpperBound(1) + 1;
                    this.NCases = Module1.gNSnapshot - CConfig.BayesConfiguration.BurnIn;
                    this.yyy_base0 = new float[this.NCases, this.NRows, this.NCols];
                }

                var nRows = this.NRows;
                for (var i = 1; i <= nRows; i++)
                {
                    var nCols = this.NCols;
                    for (var j = 1; j <= nCols; j++)
                    {
                        this.yyy_base0[CaseNo - 1, i - 1, j - 1] = (float)TheMatrixBase0[i - 1, j - 1];
                    }
                }
            }
        }

        /// <summary>
        /// Row and column are 1-based. The plot is labelled "matrix (row, column)" from the
        /// FrmDerived lists, and the window is owned by FrmDerived.
        /// </summary>
        public void PlotPosteriorUnivariate(int rowB1, int columnB1)
        {
            Module1.gMainForm.ObtainAPlotter();
            if (FrmDerived.DefInstance.ListGroups.SelectedItem != null)
            {
                Module1.gMainForm.theParameterPlotter.SetGroupName(
                    Conversions.ToString(FrmDerived.DefInstance.ListGroups.SelectedItem));
            }
            else
            {
                Module1.gMainForm.theParameterPlotter.SetGroupName(null);
            }

            Module1.gMainForm.theParameterPlotter.GetPlotForm().Show();
            Module1.gMainForm.theParameterPlotter.GetPlotForm().Owner = null;
            var defInstance = FrmDerived.DefInstance;
            var form = (Form)defInstance;
            Module1.gMainForm.theParameterPlotter.GetPlotForm().Owner = form;
            Module1.gMainForm.theParameterPlotter.SetParameter1Number(1);
            string name;
            if (FrmDerived.DefInstance.ListMatrices.SelectedItem != null)
            {
                name = Conversions.ToString(FrmDerived.DefInstance.ListMatrices.SelectedItem) + " ("
                       + FrmDerived.DefInstance.RowName(rowB1) + ", "
                       + FrmDerived.DefInstance.ColumnName(columnB1) + ")";
            }
            else
            {
                // Concatenating null with a string gives just the string, so this label starts
                // with " (".
                name = null + " ("
                       + FrmDerived.DefInstance.RowName(rowB1) + ", "
                       + FrmDerived.DefInstance.ColumnName(columnB1) + ")";
            }

            Module1.gMainForm.theParameterPlotter.InitUnivariate(name, false);
            // One column holds the chosen cell's value for each case, in case order.
            var array = new float[checked(this.NCases - 1 + 1), 0 + 1];
            var num = this.NCases - 1;
            checked
            {
                for (var i = 0; i <= num; i++)
                {
                    array[i, 0] = this.yyy_base0[i, rowB1 - 1, columnB1 - 1];
                }

                Module1.gMainForm.theParameterPlotter.PlotIt(array, 1, this.NCases);
            }
        }

        /// <summary>
        /// Takes two cells of the same matrix, both 1-based. They go into columns 0 and 1 of the
        /// plotted array and are labelled the same way as in the univariate plot.
        /// </summary>
        public void PlotPosteriorBivariate(int row1B1, int column1B1, int row2B1, int column2B1)
        {
            string name1;
            string name2;
            Module1.gMainForm.ObtainAPlotter();
            if (FrmDerived.DefInstance.ListGroups.SelectedItem != null)
            {
                Module1.gMainForm.theParameterPlotter.SetGroupName(
                    Conversions.ToString(FrmDerived.DefInstance.ListGroups.SelectedItem));
            }
            else
            {
                Module1.gMainForm.theParameterPlotter.SetGroupName(null);
            }

            Module1.gMainForm.theParameterPlotter.GetPlotForm().Show();
            Module1.gMainForm.theParameterPlotter.GetPlotForm().Owner = null;
            var defInstance = FrmDerived.DefInstance;
            var form = (Form)defInstance;
            Module1.gMainForm.theParameterPlotter.GetPlotForm().Owner = form;
            Module1.gMainForm.theParameterPlotter.SetParameter1Number(1);
            Module1.gMainForm.theParameterPlotter.SetParameter2Number(2);
            if (FrmDerived.DefInstance.ListMatrices.SelectedItem != null)
            {
                name1 = Conversions.ToString(FrmDerived.DefInstance.ListMatrices.SelectedItem);
            }
            else
            {
                name1 = null;
            }

            name1 = name1 + " (" + FrmDerived.DefInstance.RowName(row1B1) + ", "
                         + FrmDerived.DefInstance.ColumnName(column1B1) + ")";
            string matrixName;
            if (FrmDerived.DefInstance.ListMatrices.SelectedItem != null)
            {
                matrixName = Conversions.ToString(FrmDerived.DefInstance.ListMatrices.SelectedItem);
            }
            else
            {
                matrixName = null;
            }

            name2 = matrixName + " (" + FrmDerived.DefInstance.RowName(row2B1) + ", "
                          + FrmDerived.DefInstance.ColumnName(column2B1) + ")";
            Module1.gMainForm.theParameterPlotter.InitBivariate(name1, name2, false);
            var array = new float[checked(this.NCases - 1 + 1), 1 + 1];
            var num = this.NCases - 1;
            checked
            {
                for (var i = 0; i <= num; i++)
                {
                    array[i, 0] = this.yyy_base0[i, row1B1 - 1, column1B1 - 1];
                    array[i, 1] = this.yyy_base0[i, row2B1 - 1, column2B1 - 1];
                }

                Module1.gMainForm.theParameterPlotter.PlotIt(array, 1, this.NCases);
            }
        }

        /// <summary>
        /// Fills one statistics matrix per measure, shaped like the derived matrix. SE comes from
        /// batch means over BayesNBatches batches. The convergence statistic comes from SE and SD,
        /// and skewness and kurtosis from num5 and num6 with SD and the case count. The median and
        /// bound matrices exist only when CheckMedian or CheckCredibleInterval is on, and each is
        /// filled only when its own option is on.
        /// </summary>
        public void SummaryOfDerived()
        {
            this.Mean_base0 = new double[checked(this.NRows), checked(this.NCols)];
            this.SE_base0 = new double[checked(this.NRows), checked(this.NCols)];
            this.SD_base0 = new double[checked(this.NRows), checked(this.NCols)];
            this.CS_base0 = new double[checked(this.NRows), checked(this.NCols)];
            if (CConfig.BayesConfiguration.CheckMedian || CConfig.BayesConfiguration.CheckCredibleInterval)
            {
                this.median_base0 = new double[checked(this.NRows), checked(this.NCols)];
                this.lowerbound_base0 = new double[checked(this.NRows), checked(this.NCols)];
                this.upperbound_base0 = new double[checked(this.NRows), checked(this.NCols)];
            }

            this.skewness_base0 = new double[checked(this.NRows), checked(this.NCols)];
            this.kurtosis_base0 = new double[checked(this.NRows), checked(this.NCols)];
            this.XMin_base0 = new double[checked(this.NRows), checked(this.NCols)];
            this.XMax_base0 = new double[checked(this.NRows), checked(this.NCols)];
            double num = 0;
            double num2 = 0;
            double num3 = 0;
            double num4 = this.NCases;
            double num5 = 0;
            double num6 = 0;
            double num7 = 0;
            double num8 = 0;
            double num9 = 0;
            // Reused for every cell as an NCases x 1 buffer for CredibleInterval.
            var array = new float[checked(this.NCases - 1 + 1), 0 + 1];
            var nRows = this.NRows;
            for (var i = 1; i <= nRows; i++)
            {
                var nCols = this.NCols;
                for (var j = 1; j <= nCols; j++)
                {
                    checked
                    {
                        var num10 = Bayes2Class.UnivariateStatistics(this.NCases, Su.ExtractVector(this.yyy_base0, 0, i - 1, j - 1), ref this.Mean_base0[i - 1, j - 1],
                            ref this.SD_base0[i - 1, j - 1], ref num5, ref num6, ref this.XMin_base0[i - 1, j - 1], ref this.XMax_base0[i - 1, j - 1], ref num, ref num2,
                            ref num3);

                        this.SE_base0[i - 1, j - 1] = Bayes2Class.BatchMeans(this.NCases, Su.ExtractVector(this.yyy_base0, 0, i - 1, j - 1), CConfig.BayesConfiguration.BayesNBatches);

                        this.CS_base0[i - 1, j - 1] = Module1.GetConvergenceStatistic(this.SE_base0[i - 1, j - 1], this.SD_base0[i - 1, j - 1]);

                        var num11 = this.NCases - 1;
                        for (var k = 0; k <= num11; k++)
                        {
                            array[k, 0] = this.yyy_base0[k, i - 1, j - 1];
                        }

                        if (CConfig.BayesConfiguration.CheckMedian || CConfig.BayesConfiguration.CheckCredibleInterval)
                        {
                            // ConfidenceLevel is scaled by 0.01, so 95 becomes 0.95. The lower
                            // bound, upper bound and median come back in num7, num8 and num9.
                            ModBayesDLL.CredibleInterval(1, 0, this.NCases - 1, array, CConfig.BayesConfiguration.ConfidenceLevel * 0.01, ref num7, ref num8, ref num9);
                        }

                        if (CConfig.BayesConfiguration.CheckMedian)
                        {
                            this.median_base0[i - 1, j - 1] = num9;
                        }

                        if (CConfig.BayesConfiguration.CheckCredibleInterval)
                        {
                            this.lowerbound_base0[i - 1, j - 1] = num7;
                            this.upperbound_base0[i - 1, j - 1] = num8;
                        }

                        this.skewness_base0[i - 1, j - 1] = Module1.GetSkewness(num5, this.SD_base0[i - 1, j - 1], num4);

                        this.kurtosis_base0[i - 1, j - 1] = Module1.GetKurtosis(num6, this.SD_base0[i - 1, j - 1], num4);
                    }
                }
            }
        }

        /// <summary>
        /// Ids are matched with a binary, case-sensitive comparison. An unmatched id leaves the
        /// grid content alone, but redraw is still suspended and then restored.
        /// </summary>
        public void MatrixToGrid(CSummaryStatistic x)
        {
            FrmDerived.DefInstance.GridDerived.Redraw = false;
            var id = x.Id;
            if (Operators.CompareString(id, "mean", false) == 0)
            {
                this.MatrixToGrid0(this.Mean_base0);
            }
            else if (Operators.CompareString(id, "se", false) == 0)
            {
                this.MatrixToGrid0(this.SE_base0);
            }
            else if (Operators.CompareString(id, "sd", false) == 0)
            {
                this.MatrixToGrid0(this.SD_base0);
            }
            else if (Operators.CompareString(id, "cs", false) == 0)
            {
                this.MatrixToGrid0(this.CS_base0);
            }
            else if (Operators.CompareString(id, "median", false) == 0)
            {
                this.MatrixToGrid0(this.median_base0);
            }
            else if (Operators.CompareString(id, "lowerbound", false) == 0)
            {
                this.MatrixToGrid0(this.lowerbound_base0);
            }
            else if (Operators.CompareString(id, "upperbound", false) == 0)
            {
                this.MatrixToGrid0(this.upperbound_base0);
            }
            else if (Operators.CompareString(id, "skewness", false) == 0)
            {
                this.MatrixToGrid0(this.skewness_base0);
            }
            else if (Operators.CompareString(id, "kurtosis", false) == 0)
            {
                this.MatrixToGrid0(this.kurtosis_base0);
            }
            else if (Operators.CompareString(id, "min", false) == 0)
            {
                this.MatrixToGrid0(this.XMin_base0);
            }
            else if (Operators.CompareString(id, "max", false) == 0)
            {
                this.MatrixToGrid0(this.XMax_base0);
            }
            FrmDerived.DefInstance.GridDerived.Redraw = true;
        }

        /// <summary>
        /// Row 0 and column 0 are hidden. Row 1 holds the column names, column 1 the row names, and
        /// cell (k, l) of the matrix goes to grid cell (1+k, 1+l). When IsDefined is false, a 2x2
        /// grid shows only the explanatory text.
        /// </summary>
        private void MatrixToGrid0(double[,] X_base0)
        {
            var gridDerived = FrmDerived.DefInstance.GridDerived;
            gridDerived.Cols[0].Visible = false;
            gridDerived.Rows[0].Visible = false;
            gridDerived.Rows.Frozen = 1;
            gridDerived.Cols.Frozen = 1;
            checked
            {
                if (!this.IsDefined)
                {
                    gridDerived.Rows.Count = 2;
                    gridDerived.Cols.Count = 2;
                    var text = Rr.Xr("12002_This matrix could not be estimated because there is a nonzero posterior probability that some variance is zero or negative.");
                    text = text + "\r\n\r\n";
                    text += Rr.Xr("12003_You can require variances to be positive by clicking the Options button on the Bayesian SEM toolbar, and then putting a check mark next to 'Admissibility test' on the Prior tab of the Bayesian Options window.");
                    gridDerived[1, 1] = text;
                    gridDerived.Cols[1].Width = 500;
                    gridDerived.SetCellStyle(1, 1, "wordwrap");
                    gridDerived.AutoSizeRow(1);
                }
                else
                {
                    gridDerived[1, 1] = "";
                    // For indirect and total effects no row names are written; only cell (2,1) is
                    // cleared.
                    var flag = this.MatrixID == TMatrixID.IndirectEffect || this.MatrixID == TMatrixID.TotalEffect
                                               || this.MatrixID == TMatrixID.TotalEffect;
                    string[] names = null;
                    var vss = FrmDerived.DefInstance.vss1;
                    vss.SetNHeadingRows(0);
                    gridDerived.Rows.Count = 1 + this.NRows + 1;
                    gridDerived.Cols.Count = 1 + this.NCols + 1;
                    if (flag)
                    {
                        gridDerived[2, 1] = "";
                    }
                    else
                    {
                        // Names come back zero-based through the ref array, which the column-name
                        // call below refills.
                        Module1.gSem.RowNames(this.MatrixID, ref names, this.GroupNumber);
                        var nRows = this.NRows;
                        for (var i = 1; i <= nRows; i++)
                        {
                            gridDerived[1 + i, 1] = names[i - 1];
                        }
                    }

                    Module1.gSem.ColumnNames(this.MatrixID, ref names, this.GroupNumber);
                    var nCols = this.NCols;
                    for (var j = 1; j <= nCols; j++)
                    {
                        gridDerived[1, 1 + j] = names[j - 1];
                    }

                    var nRows2 = this.NRows;
                    for (var k = 1; k <= nRows2; k++)
                    {
                        var nCols2 = this.NCols;
                        for (var l = 1; l <= nCols2; l++)
                        {
                            // NaN cells are shown blank instead of as a number.
                            if (double.IsNaN(X_base0[k - 1, l - 1]))
                            {
                                gridDerived[1 + k, 1 + l] = "";
                            }
                            else
                            {
                                gridDerived[1 + k, 1 + l] = X_base0[k - 1, l - 1];
                            }
                        }
                    }

                    vss.UpdateDecimalPlaces();
                    gridDerived.AutoSizeRow(1);
                    gridDerived.Cols[1].Width = 0;
                    vss.FitAllColumns();
                }
            }
        }

        /// <summary>
        /// IsDefined starts true. MatrixToGrid0 shows the message instead of values only when it is
        /// false.
        /// </summary>
        public CPosteriorSummaryForOneDerivedMatrix()
        {
            this.IsDefined = true;
        }

        /// <summary>
        /// Indexed [case - 1, row - 1, column - 1] and filled by CopyMatrix.
        /// </summary>
        private float[,,] yyy_base0;

        public TMatrixID MatrixID;

        public int GroupNumber;

        public string Name;

        public int NRows;

        public int NCols;

        public bool IsDefined;

        private int NCases;

        private double[,] Mean_base0;

        private double[,] SE_base0;

        private double[,] SD_base0;

        private double[,] CS_base0;

        private double[,] median_base0;

        private double[,] lowerbound_base0;

        private double[,] upperbound_base0;

        private double[,] skewness_base0;

        private double[,] kurtosis_base0;

        private double[,] XMin_base0;

        private double[,] XMax_base0;
    }
}
