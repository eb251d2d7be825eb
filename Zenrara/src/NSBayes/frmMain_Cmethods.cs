/*
 * Builds the main results view and its convergence indicator from the global sampling state held
 * in A.Globals. UpdateConvergence scores each tracked parameter from its post-burn-in samples,
 * stores the score on the parameter, shows the largest in a caption and switches the face image by
 * comparing it with the convergence criterion. Tabs hold one group each, and choosing a tab
 * rebuilds Grid1 for that group through RefreshGrid, which fills header and parameter rows and
 * then applies the column visibility options.
 */
using ActiproSoftware.Text;
using C1.Win.C1FlexGrid;
using C1.Win.C1Chart;
using System;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

using A = Zenrara.UNSBayes.UNSBayes;

namespace Zenrara.NSBayes
{
    public partial class frmMain : Form
    {
        private void ShowSadFace()
        {
            // Both the small and the large appearance are set so the tool shows the sad image at
            // either size.
            cdb2be371ccd01de6ee5a5f19c09aff7b.SharedProps.AppearancesSmall.Appearance.Image = PictureSad.Image;
            cdb2be371ccd01de6ee5a5f19c09aff7b.SharedProps.AppearancesLarge.Appearance.Image = PictureSad.Image;
        }

        /// <summary>
        /// Returns true only when a score was computed for the current samples and the largest one
        /// is below the criterion; every early exit returns false.
        /// </summary>
        internal bool UpdateConvergence()
        {
            bool converged = false;
            // When this flag is set the method leaves the stored statistics and the indicator
            // exactly as they were.
            if (cb63ecc7edd0af31a76e4afced77ddd80)
            {
                return converged;
            }

            // Every parameter is reset to -1 first, so any parameter that gets no score below
            // keeps -1.
            for (int param = 1; param <= A.Globals.NumberOfParameters; param++)
            {
                A.Globals.Parameters[param].ConvergenceStatistic = -1d;
            }

            if (A.Globals.SampleCount == 0)
            {
                ClearConvergenceIndicator();
                return converged;
            }

            // Only samples after the burn-in count. With BurnIn 1000 and SampleCount 1002, first
            // is 1001 and count is 2, so the method returns below without a score. The checked
            // arithmetic throws OverflowException instead of wrapping.
            int first = checked(A.Globals.Options.BurnIn + 1);
            int last = A.Globals.SampleCount;
            int count = checked(last - first + 1);
            if (count < 3)
            {
                // Fewer than three usable samples leaves the statistics at -1 and the face image
                // unchanged.
                return converged;
            }

            double mean = 0d;
            double variance = 0d;
            double stat3 = 0d;
            double stat4 = 0d;
            double stat5 = 0d;
            double stat6 = 0d;
            double stat7 = 0d;
            double stat8 = 0d;
            double stat9 = 0d;
            // Starting at zero means that if no parameter has positive variance, 0 is shown and
            // compared with the criterion.
            double largest = 0d;

            // Only the tracked parameters are scored, which may be fewer than the
            // NumberOfParameters reset above.
            for (int param = 1; param <= A.Globals.NumberOfTrackedParameters; param++)
            {
                // The arguments first - 1 and param - 1 convert the one-based sample and parameter
                // numbers to zero-based offsets.
                double[] column = ClassLibrary1.Su.ExtractVector(A.Globals.Samples, checked(first - 1), checked(param - 1));
                Bayes2.Bayes2Class.UnivariateStatistics(count, column, ref mean, ref variance, ref stat3, ref stat4, ref stat5, ref stat6, ref stat7, ref stat8, ref stat9);

                double[] batchColumn = ClassLibrary1.Su.ExtractVector(A.Globals.Samples, checked(first - 1), checked(param - 1));
                double batchMeans = Bayes2.Bayes2Class.BatchMeans(count, batchColumn, PImputerMC.CImputerMC.Persist.nBatches);

                // A zero-variance parameter gets no score and cannot raise largest.
                if (variance > 0d)
                {
                    double statistic = A.Globals.ComputeConvergenceStatistic(batchMeans, variance);
                    A.Globals.Parameters[param].ConvergenceStatistic = statistic;
                    if (statistic > largest)
                    {
                        largest = statistic;
                    }
                }
            }

            c7f6458dd7028bc23fa905bf2fc5f7d7c.SharedProps.Caption = largest.ToString(A.StringTable.GetString(161447));

            // The comparison is strict, so a largest value equal to the criterion counts as not
            // converged.
            if (largest < A.Globals.Options.ConvergenceCriterion)
            {
                ShowHappyFace();
                converged = true;
            }
            else
            {
                ShowSadFace();
            }
            return converged;
        }

        private void TabControl1_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                RefreshGrid();
            }
            catch (Exception ex)
            {
                // The exception goes to the shared handler so that it does not propagate out of
                // the tab-change event.
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        internal void AddGroupTabs()
        {
            // Tabs are appended in group order, which lets SelectedGroup turn a tab index back
            // into a group number.
            for (int group = 1; group <= A.Globals.Model.NumberOfGroups(); group++)
            {
                A.Globals.MainForm.TabControl1.TabPages.Add(new TabPage(A.Globals.Model.GetGroupName(group)));
            }
            RefreshGrid();
        }

        private int SelectedGroup()
        {
            // Converts the zero-based tab index to a one-based group; with no tab selected, -1
            // becomes group 0.
            return checked(TabControl1.SelectedIndex + 1);
        }

        internal void RefreshGrid()
        {
            int group = SelectedGroup();
            int row = 0;
            // When this flag is false the grid keeps its current contents.
            if (!c5897f1a9f741c182978fdaf0cad4194e)
            {
                return;
            }

            Grid1.Clear();
            Grid1.Cols.Count = 15;
            // Rows are allocated generously up front and trimmed to the rows actually written
            // after the AddRows calls.
            Grid1.Rows.Count = checked(A.Globals.NumberOfParameters + 100);
            Grid1.Cols[0].Visible = false;
            Grid1.Cols[(int)GridColumn.Name].Visible = false;
            // Row 0 and column 0 are hidden, so row 1 acts as the visible header row.
            Grid1.Rows[0].Visible = false;

            Grid1[1, (int)GridColumn.Mean] = A.Globals.MeanHeader();
            Grid1[1, (int)GridColumn.StandardError] = A.Globals.StandardErrorHeader();
            Grid1[1, (int)GridColumn.StandardDeviation] = A.Globals.StandardDeviationHeader();
            Grid1[1, (int)GridColumn.ConvergenceStatistic] = A.Globals.ConvergenceStatisticHeader();
            Grid1[1, (int)GridColumn.Median] = A.Globals.MedianHeader();
            Grid1[1, (int)GridColumn.LowerBound] = A.Globals.FormatHeader(ClassLibrary1.Su.Macro(A.Globals.LowerBoundHeader(), Convert.ToString(A.Globals.Options.ConfidenceLevel)));
            Grid1[1, (int)GridColumn.UpperBound] = A.Globals.FormatHeader(ClassLibrary1.Su.Macro(A.Globals.UpperBoundHeader(), Convert.ToString(A.Globals.Options.ConfidenceLevel)));
            Grid1[1, (int)GridColumn.Skewness] = A.Globals.SkewnessHeader();
            Grid1[1, (int)GridColumn.Kurtosis] = A.Globals.KurtosisHeader();
            Grid1[1, (int)GridColumn.Minimum] = A.Globals.MinimumHeader();
            Grid1[1, (int)GridColumn.Maximum] = A.Globals.MaximumHeader();
            Grid1[1, (int)GridColumn.Remark] = ClassLibrary1.Rr.Xr(A.StringTable.GetString(19938));
            Grid1.Rows[1].TextAlign = TextAlignEnum.CenterCenter;

            // Each call writes one section for the selected group and advances row through the ref
            // parameter, so the sections appear in call order.
            AddRows(ref row, group, 1, ClassLibrary1.Rr.Xr(A.StringTable.GetString(161458)));
            AddRows(ref row, group, 2, ClassLibrary1.Rr.Xr(A.StringTable.GetString(161507)));
            AddRows(ref row, group, 3, ClassLibrary1.Rr.Xr(A.StringTable.GetString(161530)));
            AddRows(ref row, group, 4, ClassLibrary1.Rr.Xr(A.StringTable.GetString(161563)));
            AddRows(ref row, group, 5, ClassLibrary1.Rr.Xr(A.StringTable.GetString(161598)));
            AddRows(ref row, group, -1, ClassLibrary1.Rr.XrMacro(A.StringTable.GetString(161629), TabControl1.SelectedTab.Text));

            // With the last written row index in row, this count keeps exactly rows 0 through row.
            Grid1.Rows.Count = checked(row + 1);
            FormatGridRows();
            Grid1.AutoSizeCols();
            Grid1.AutoSizeRows();
            // Runs after autosizing so the options decide the final visibility of each column.
            SetColumnVisibility();
        }

        internal void SetColumnVisibility()
        {
            Grid1.Cols[(int)GridColumn.Mean].Visible = A.Globals.Options.ShowMean;
            Grid1.Cols[(int)GridColumn.StandardError].Visible = A.Globals.Options.ShowStandardError;
            Grid1.Cols[(int)GridColumn.StandardDeviation].Visible = A.Globals.Options.ShowStandardDeviation;
            Grid1.Cols[(int)GridColumn.ConvergenceStatistic].Visible = A.Globals.Options.ShowConvergenceStatistic;
            Grid1.Cols[(int)GridColumn.Median].Visible = A.Globals.Options.ShowMedian;
            // One option controls both bound columns, just as ShowMinMax controls both the minimum
            // and maximum columns below.
            Grid1.Cols[(int)GridColumn.LowerBound].Visible = A.Globals.Options.ShowBounds;
            Grid1.Cols[(int)GridColumn.UpperBound].Visible = A.Globals.Options.ShowBounds;
            Grid1.Cols[(int)GridColumn.Skewness].Visible = A.Globals.Options.ShowSkewness;
            Grid1.Cols[(int)GridColumn.Kurtosis].Visible = A.Globals.Options.ShowKurtosis;
            Grid1.Cols[(int)GridColumn.Minimum].Visible = A.Globals.Options.ShowMinMax;
            Grid1.Cols[(int)GridColumn.Maximum].Visible = A.Globals.Options.ShowMinMax;
            Grid1.Cols[(int)GridColumn.Remark].Visible = A.Globals.Options.ShowRemark;
        }
    }
}
