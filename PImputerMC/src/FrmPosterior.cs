/*
 * A single reusable window that plots posterior draws on a C1Chart and shows summary statistics
 * beneath them. A caller first calls InitUnivariateData or InitBivariateData, which clears
 * buffered draws and rebuilds the Plot menu from the caller's type. Draws then arrive through
 * AddPointUnivariate or AddPointBivariate, are buffered in lists and are copied into mX/mY at most
 * every 200 ms. Alternatively a caller sets mX, mY and m_NPoints and calls a Plotit method itself.
 * PlotCurrent dispatches on mPlotType; each plot method clears the chart, takes the first
 * m_NPoints values, adds series, fits the axes and writes the statistics line, with settings read
 * from CImputerPersist.Config.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using C1.Win.C1Chart;
using ClassLibrary1;

namespace PImputerMC
{
    /// <summary>
    /// The one window that plots posterior draws: of imputed data values (pushed one at a time by
    /// CDataPosterior) or of model parameters (handed over in mX/mY by the Bayesian window).
    /// Univariate draws show as a trace, histogram, sorted values, density or autocorrelations;
    /// pairs as a scatterplot, joint density contours, two histograms or two traces. Below the
    /// chart: the number of draws, mean, batch-means standard error and standard deviation.
    /// </summary>
    public class FrmPosterior : Form
    {
        /// <summary>The first six are offered for imputed data, the rest for parameters (Density for both; Contour draws as Density).</summary>
        public enum EnumPlotType { Trace, Histogram, BarsSorted, Density, Scatterplot, Bivariate, autoCorr, Contour, trace, scatter, surface, histogram2, trace2 }

        /// <summary>
        /// Plot-type sets that Init chooses between by caller type and by dimension; the first
        /// entry of each set is the fallback when the current type is not in the chosen set.
        /// Contour is in none of them.
        /// </summary>
        private static readonly EnumPlotType[] DataUnivariate = { EnumPlotType.Trace, EnumPlotType.Histogram, EnumPlotType.BarsSorted, EnumPlotType.Density };
        private static readonly EnumPlotType[] DataBivariate = { EnumPlotType.Scatterplot, EnumPlotType.Bivariate };
        private static readonly EnumPlotType[] ParameterUnivariate = { EnumPlotType.trace, EnumPlotType.Density, EnumPlotType.autoCorr };
        private static readonly EnumPlotType[] ParameterBivariate = { EnumPlotType.scatter, EnumPlotType.surface, EnumPlotType.histogram2, EnumPlotType.trace2 };

        /// <summary>
        /// The arrays the plot methods read. TakePoints overwrites them with the buffered draws, or
        /// a caller assigns them directly; only the first m_NPoints values are used.
        /// </summary>
        public double[] mX;
        public double[] mY;
        public int m_NPoints;
        public object mCallingObject;
        public EnumPlotType mPlotType = EnumPlotType.Trace;

        private C1Chart Chart1;
        private Label LabelCaption;
        private Label LabelStatistics;
        private MenuStrip MenuStrip1;
        private ToolStripMenuItem MenuPlot;
        private string m_FirstLine = "";
        private string m_Variable1 = "";
        private string m_Variable2 = "";
        private bool m_Bivariate;
        /// <summary>
        /// Buffers of pushed draws, cleared by Init and copied out by TakePoints.
        /// </summary>
        private readonly List<double> m_Xs = new List<double>();
        private readonly List<double> m_Ys = new List<double>();
        /// <summary>
        /// Starting at MinValue makes the first pushed point pass the 200 ms check and draw at
        /// once.
        /// </summary>
        private DateTime m_LastDrawn = DateTime.MinValue;
        /// <summary>
        /// Series added since the last ClearChart; Axes reads their ranges to fit the chart.
        /// </summary>
        private readonly List<ChartDataSeries> m_Series = new List<ChartDataSeries>();

        private static FrmPosterior myInstance;

        public static FrmPosterior GetInstance
        {
            get
            {
                // A closed form is disposed, so a new one is built whenever the old one was
                // closed.
                if (myInstance == null || myInstance.IsDisposed)
                {
                    myInstance = new FrmPosterior();
                }
                return myInstance;
            }
        }

        public static CImputerPersist Persist
        {
            get { return CImputerPersist.Instance; }
        }

        /// <summary>
        /// The batch count is kept on the shared persist object, where ShowStatistics reads it for
        /// the batch-means standard error.
        /// </summary>
        public static void SetNBatches(int n)
        {
            Persist.nBatches = n;
        }

        private FrmPosterior()
        {
            Chart1 = new C1Chart();
            LabelCaption = new Label();
            LabelStatistics = new Label();
            MenuStrip1 = new MenuStrip();
            MenuPlot = new ToolStripMenuItem("&Plot");
            ToolStripMenuItem menuEdit = new ToolStripMenuItem("&Edit");
            menuEdit.DropDownItems.Add("&Copy", null, (s, e) => Chart1.SaveImage(System.Drawing.Imaging.ImageFormat.Bmp));
            MenuStrip1.Items.AddRange(new ToolStripItem[] { MenuPlot, menuEdit });
            LabelCaption.Dock = DockStyle.Top;
            LabelCaption.Height = 34;
            LabelCaption.TextAlign = ContentAlignment.MiddleCenter;
            LabelStatistics.Dock = DockStyle.Bottom;
            LabelStatistics.Height = 22;
            LabelStatistics.TextAlign = ContentAlignment.MiddleCenter;
            Chart1.Dock = DockStyle.Fill;
            Chart1.BackColor = Color.FromArgb(CImputerPersist.Config.ChartBackColor);
            Chart1.ForeColor = Color.FromArgb(CImputerPersist.Config.ChartForeColor);
            // The Fill chart is added first so that it docks last and takes only the space the
            // menu and the two labels leave.
            Controls.Add(Chart1);
            Controls.Add(LabelStatistics);
            Controls.Add(LabelCaption);
            Controls.Add(MenuStrip1);
            MainMenuStrip = MenuStrip1;
            ClientSize = new Size(552, 412);
            KeyPreview = true;
            ShowInTaskbar = false;
            Name = "frmPosterior";
            Text = "Posterior";
            // On load the saved window rectangle is restored and the controls are localized.
            Load += (s, e) =>
            {
                Su.RestoreFormLocationSize(this, CImputerPersist.Config.PosteriorRectangle);
                Rr.LocalizeControls(this);
            };
            // Every close stores the window bounds and writes the whole configuration.
            Closing += (s, e) =>
            {
                CImputerPersist.Config.PosteriorRectangle = new Rectangle(Left, Top, Width, Height);
                CImputerPersist.Config.WriteConfiguration();
            };
        }

        #region Caption and set-up

        public void SetFirstLineOfCaption(string s)
        {
            m_FirstLine = s ?? "";
            ShowCaption();
        }

        public void SetVariable1Name(string s)
        {
            m_Variable1 = s ?? "";
            ShowCaption();
        }

        public void SetVariable2Name(string s)
        {
            m_Variable2 = s ?? "";
            ShowCaption();
        }

        private void ShowCaption()
        {
            // For bivariate plots both variable names are shown, comma-separated; the window title
            // repeats the caption's second line.
            string variables = m_Bivariate ? m_Variable1 + ", " + m_Variable2 : m_Variable1;
            LabelCaption.Text = m_FirstLine + "\n" + variables;
            Text = variables;
        }

        public void InitUnivariateData(object caller)
        {
            Init(caller, false);
        }

        public void InitBivariateData(object caller)
        {
            Init(caller, true);
        }

        /// <summary>Starts a plot for a new caller and offers the plot types that this caller draws.</summary>
        private void Init(object caller, bool bivariate)
        {
            mCallingObject = caller;
            m_Bivariate = bivariate;
            m_Xs.Clear();
            m_Ys.Clear();
            m_NPoints = 0;
            // A CDataPosterior caller gets the imputed-data sets; any other caller gets the
            // parameter sets.
            EnumPlotType[] offered = caller is CDataPosterior ? (bivariate ? DataBivariate : DataUnivariate) : (bivariate ? ParameterBivariate : ParameterUnivariate);
            // The previous plot type is kept if the new caller offers it; otherwise the first
            // offered type is used. For example, Histogram followed by a univariate parameter
            // caller becomes trace.
            if (Array.IndexOf(offered, mPlotType) < 0)
            {
                mPlotType = offered[0];
            }
            // The menu is rebuilt on every Init, and each item carries its plot type in Tag for
            // PlotTypeItem_Click.
            MenuPlot.DropDownItems.Clear();
            foreach (EnumPlotType t in offered)
            {
                ToolStripMenuItem item = new ToolStripMenuItem(PlotTypeCaption(t)) { Tag = t, Checked = t == mPlotType };
                item.Click += PlotTypeItem_Click;
                MenuPlot.DropDownItems.Add(item);
            }
            ShowCaption();
            ClearChart();
        }

        private static string PlotTypeCaption(EnumPlotType t)
        {
            switch (t)
            {
                case EnumPlotType.Trace:
                // The data and parameter variants of a plot share a caption.
                case EnumPlotType.trace: return "&Trace";
                case EnumPlotType.Histogram: return "&Histogram";
                case EnumPlotType.BarsSorted: return "&Sorted values";
                case EnumPlotType.Density: return "&Density";
                case EnumPlotType.autoCorr: return "&Autocorrelation";
                case EnumPlotType.Scatterplot:
                case EnumPlotType.scatter: return "&Scatterplot";
                case EnumPlotType.Bivariate:
                case EnumPlotType.surface: return "&Joint density";
                case EnumPlotType.histogram2: return "&Histograms";
                // The default branch covers trace2 and also Contour.
                default: return "&Traces";
            }
        }

        private void PlotTypeItem_Click(object sender, EventArgs e)
        {
            try
            {
                mPlotType = (EnumPlotType)((ToolStripMenuItem)sender).Tag;
                foreach (ToolStripMenuItem item in MenuPlot.DropDownItems)
                {
                    item.Checked = item == sender;
                }
                // Buffered points are copied only if some were pushed; otherwise TakePoints would
                // replace parameter draws set directly in mX/mY with empty arrays.
                if (m_Xs.Count > 0)
                {
                    TakePoints();
                }
                PlotCurrent();
            }
            catch (Exception ex)
            {
                // Any failure while switching plots goes to the shared exception handler instead
                // of escaping the click event.
                GEHandlerModule.GEHandler(ex);
            }
        }

        #endregion

        #region Points pushed one at a time

        public void AddPointUnivariate(double x)
        {
            m_Xs.Add(x);
            // The point is always buffered but may not be drawn until a later push or menu click.
            DrawNowAndThen();
        }

        public void AddPointBivariate(double x, double y)
        {
            m_Xs.Add(x);
            m_Ys.Add(y);
            DrawNowAndThen();
        }

        /// <summary>Redraws at most five times a second, so that fast sampling is not slowed by drawing.</summary>
        private void DrawNowAndThen()
        {
            // Points that arrive within 200 ms of the last redraw stay in the buffer only, so the
            // latest few draws can be missing from the chart.
            if ((DateTime.Now - m_LastDrawn).TotalMilliseconds < 200)
            {
                return;
            }
            m_LastDrawn = DateTime.Now;
            TakePoints();
            PlotCurrent();
        }

        private void TakePoints()
        {
            // ToArray copies the buffers, so later pushes do not change the arrays being plotted.
            mX = m_Xs.ToArray();
            mY = m_Ys.ToArray();
            m_NPoints = mX.Length;
        }

        private void PlotCurrent()
        {
            switch (mPlotType)
            {
                case EnumPlotType.Trace:
                case EnumPlotType.trace: PlotitTrace(); break;
                case EnumPlotType.Histogram: PlotitHistogram(); break;
                case EnumPlotType.BarsSorted: PlotitBarsSorted(); break;
                case EnumPlotType.Density:
                case EnumPlotType.Contour: PlotItDensity(); break;
                case EnumPlotType.autoCorr: PlotitAutoCorr(); break;
                case EnumPlotType.Scatterplot:
                case EnumPlotType.scatter: PlotitScatter(); break;
                // The default branch covers Bivariate, surface, histogram2 and trace2; Bivariate
                // and surface both end in contours.
                default: PlotitSurfaceOrHistogram2(); break;
            }
        }

        #endregion

        #region Plots

        public void ClearChart()
        {
            // Only the first chart group is used, so clearing its series list and the m_Series
            // mirror empties the plot.
            Chart1.ChartGroups[0].ChartData.SeriesList.Clear();
            m_Series.Clear();
            LabelStatistics.Text = "";
        }

        private double[] Draws(double[] values)
        {
            // Takes the first min(m_NPoints, length) values; null gives an empty array. For
            // example, m_NPoints 5 and 8 values give 5, and a negative m_NPoints gives 0 through
            // Math.Max.
            int n = Math.Min(m_NPoints, values == null ? 0 : values.Length);
            double[] d = new double[Math.Max(n, 0)];
            Array.Copy(values ?? new double[0], d, d.Length);
            return d;
        }

        private void AddSeries(double[] x, double[] y, bool line, bool symbols, Color color)
        {
            ChartDataSeries s = Chart1.ChartGroups[0].ChartData.SeriesList.AddNewSeries();
            m_Series.Add(s);
            s.X.CopyDataIn(x);
            s.Y.CopyDataIn(y);
            s.LineStyle.Pattern = line ? LinePatternEnum.Solid : LinePatternEnum.None;
            s.LineStyle.Color = color;
            s.SymbolStyle.Shape = symbols ? SymbolShapeEnum.Box : SymbolShapeEnum.None;
            s.SymbolStyle.Color = color;
            s.SymbolStyle.Size = 3;
        }

        /// <summary>Fits both axes to the series drawn, with a small margin, and names them.</summary>
        private void Axes(string xTitle, string yTitle)
        {
            // Empty series are left out so that their ranges do not distort the axes.
            List<ChartDataSeries> drawn = m_Series.Where(s => s.Length > 0).ToList();
            if (drawn.Count > 0)
            {
                double x0 = drawn.Min(s => s.MinX), x1 = drawn.Max(s => s.MaxX), y0 = drawn.Min(s => s.MinY), y1 = drawn.Max(s => s.MaxY);
                // The margin is 4% of the range, or 1 when the range is zero. For example, x from
                // 10 to 20 gives an axis from 9.6 to 20.4.
                double mx = x1 > x0 ? (x1 - x0) * 0.04 : 1, my = y1 > y0 ? (y1 - y0) * 0.04 : 1;
                Chart1.ChartArea.AxisX.SetMinMax(x0 - mx, x1 + mx);
                Chart1.ChartArea.AxisY.SetMinMax(y0 - my, y1 + my);
            }
            Chart1.ChartArea.AxisX.Text = xTitle;
            Chart1.ChartArea.AxisY.Text = yTitle;
        }

        private Color Fore
        {
            get { return Color.FromArgb(CImputerPersist.Config.ChartForeColor); }
        }

        /// <summary>The last TraceNPoints draws against their draw numbers.</summary>
        public void PlotitTrace()
        {
            ClearChart();
            double[] x = Draws(mX);
            // With 1000 draws and TraceNPoints 200, first is 800 and the plotted draw numbers run
            // from 801 to 1000; with fewer draws than TraceNPoints, first is 0.
            int first = Math.Max(0, x.Length - CImputerPersist.Config.TraceNPoints);
            AddSeries(Enumerable.Range(first + 1, x.Length - first).Select(i => (double)i).ToArray(), x.Skip(first).ToArray(), true, false, Fore);
            Axes(Rr.NoTranslate("Draw"), m_Variable1);
            // The statistics cover all draws, not only those shown in the trace.
            ShowStatistics(x);
        }

        public void PlotitHistogram()
        {
            ClearChart();
            double[] x = Draws(mX);
            AddHistogram(x, Fore);
            Axes(m_Variable1, Rr.NoTranslate("Frequency"));
            ShowStatistics(x);
        }

        /// <summary>The draws in increasing order, as bars.</summary>
        public void PlotitBarsSorted()
        {
            ClearChart();
            double[] x = Draws(mX);
            double[] sorted = x.OrderBy(v => v).ToArray();
            // Ranks start at 1, so the smallest draw is at position 1.
            AddSpikes(sorted, 1, Fore);
            Axes(Rr.NoTranslate("Rank"), m_Variable1);
            ShowStatistics(x);
        }

        /// <summary>A Gaussian kernel density estimate (or, without the kernel, the histogram).</summary>
        public void PlotItDensity()
        {
            ClearChart();
            double[] x = Draws(mX);
            // Without the kernel option, or with fewer than two draws, the histogram is drawn
            // instead; PlotitHistogram clears and redraws on its own.
            if (!CImputerPersist.Config.UseKernel || x.Length < 2)
            {
                PlotitHistogram();
                return;
            }
            double h = Bandwidth(x);
            // At least two grid points keep the step's divisor n - 1 above zero.
            int n = Math.Max(2, CImputerPersist.Config.DensityNPoints);
            // The grid runs from 3h below the minimum to 3h above the maximum. With min 0, max 1,
            // h 0.5 and n 5 it is -1.5, -0.5, 0.5, 1.5, 2.5.
            double lo = x.Min() - 3 * h, step = (x.Max() + 3 * h - lo) / (n - 1);
            double[] grid = Enumerable.Range(0, n).Select(i => lo + i * step).ToArray();
            // Each grid value sums a Gaussian bump per draw, divided by n·h·√(2π) so that the
            // curve integrates to about one; the cost is draws times grid points.
            double[] f = grid.Select(g => x.Sum(v => Math.Exp(-0.5 * (g - v) * (g - v) / (h * h))) / (x.Length * h * Math.Sqrt(2 * Math.PI))).ToArray();
            AddSeries(grid, f, true, false, Fore);
            Axes(m_Variable1, Rr.NoTranslate("Density"));
            ShowStatistics(x);
        }

        /// <summary>Autocorrelations of the draws at lags 0 to 40.</summary>
        public void PlotitAutoCorr()
        {
            ClearChart();
            double[] x = Draws(mX);
            // With one draw or none, no series is added, but the axis titles and statistics are
            // still set.
            if (x.Length > 1)
            {
                // c0 is the sum of squared deviations, so lag 0 always comes out as 1 unless the
                // draws are constant.
                double mean = x.Average(), c0 = x.Sum(v => (v - mean) * (v - mean));
                // Lags stop at 40 or at one less than the number of draws; for example, 10 draws
                // give lags 0 to 9.
                int lags = Math.Min(40, x.Length - 1);
                // Constant draws make c0 zero, and every lag, lag 0 included, is then plotted as
                // 0.
                double[] r = Enumerable.Range(0, lags + 1).Select(k => c0 == 0 ? 0 : Enumerable.Range(0, x.Length - k).Sum(i => (x[i] - mean) * (x[i + k] - mean)) / c0).ToArray();
                AddSpikes(r, 0, Fore);
            }
            Axes(Rr.NoTranslate("Lag"), Rr.NoTranslate("Autocorrelation"));
            ShowStatistics(x);
        }

        /// <summary>The last MaxScatterplotPoints pairs of draws.</summary>
        public void PlotitScatter()
        {
            ClearChart();
            double[] x = Draws(mX), y = Draws(mY);
            // Keeps the last MaxScatterplotPoints pairs. For example, with 10 x values, 8 y values
            // and a limit of 5, first is 3 and both series take indices 3 to 7; Take trims x to
            // the length of y.
            int first = Math.Max(0, Math.Min(x.Length, y.Length) - CImputerPersist.Config.MaxScatterplotPoints);
            AddSeries(x.Skip(first).Take(y.Length - first).ToArray(), y.Skip(first).ToArray(), false, true, Fore);
            Axes(m_Variable1, m_Variable2);
            // The correlation line replaces the univariate statistics.
            ShowCorrelation(x, y);
        }

        /// <summary>Two histograms (histogram2), two traces (trace2), or contours of the joint density of the pairs.</summary>
        public void PlotitSurfaceOrHistogram2()
        {
            ClearChart();
            double[] x = Draws(mX), y = Draws(mY);
            if (mPlotType == EnumPlotType.histogram2)
            {
                AddHistogram(x, Fore);
                // The second variable is drawn in red to tell the two outlines apart.
                AddHistogram(y, Color.Red);
                Axes(m_Variable1 + " / " + m_Variable2, Rr.NoTranslate("Frequency"));
            }
            else if (mPlotType == EnumPlotType.trace2)
            {
                double[] index = Enumerable.Range(1, x.Length).Select(i => (double)i).ToArray();
                AddSeries(index, x, true, false, Fore);
                // The second trace reuses the draw numbers, trimmed to the length of y.
                AddSeries(index.Take(y.Length).ToArray(), y, true, false, Color.Red);
                Axes(Rr.NoTranslate("Draw"), m_Variable1 + " / " + m_Variable2);
            }
            else
            {
                // Reached for surface and for the data Bivariate type.
                AddContours(x, y);
                Axes(m_Variable1, m_Variable2);
            }
            ShowCorrelation(x, y);
        }

        private void AddHistogram(double[] x, Color color)
        {
            if (x.Length == 0)
            {
                return;
            }
            // About √n bins, clamped to 5..50. For example, 400 draws give 20 bins, 10 draws give
            // 5 and 10000 give 50.
            int bins = Math.Max(5, Math.Min(50, (int)Math.Sqrt(x.Length)));
            double lo = x.Min(), width = (x.Max() - lo) / bins;
            // When all draws are equal the width would be 0, so 1 is used.
            width = width > 0 ? width : 1;
            int[] counts = new int[bins];
            foreach (double v in x)
            {
                // The maximum draw would index one past the end, so it is clamped into the last
                // bin. For example, lo 0, width 0.5, 20 bins and max 10 give index 20, which
                // becomes 19.
                counts[Math.Min(bins - 1, (int)((v - lo) / width))]++;
            }
            // The outline starts at (lo, 0), rises to each bin's count across its width and
            // returns to 0 at the right edge, giving a single stepped line.
            List<double> px = new List<double> { lo }, py = new List<double> { 0 };
            for (int b = 0; b < bins; b++)
            {
                px.AddRange(new[] { lo + b * width, lo + (b + 1) * width });
                py.AddRange(new double[] { counts[b], counts[b] });
            }
            px.Add(lo + bins * width);
            py.Add(0);
            AddSeries(px.ToArray(), py.ToArray(), true, false, color);
        }

        /// <summary>Vertical bars from 0 at positions first, first + 1, ...</summary>
        private void AddSpikes(double[] values, int first, Color color)
        {
            List<double> px = new List<double>(), py = new List<double>();
            for (int i = 0; i < values.Length; i++)
            {
                // Each value becomes three points, base, top and base, so one connected line draws
                // all the bars.
                px.AddRange(new double[] { first + i, first + i, first + i });
                py.AddRange(new[] { 0, values[i], 0 });
            }
            AddSeries(px.ToArray(), py.ToArray(), true, false, color);
        }

        /// <summary>Contours at a quarter, half and three quarters of the peak of a product-Gaussian kernel estimate on a BivariateNPoints grid.</summary>
        private void AddContours(double[] x, double[] y)
        {
            // The grid has at least three points per axis; only pairs up to the shorter array are
            // used.
            int n = Math.Min(x.Length, y.Length), g = Math.Max(3, CImputerPersist.Config.BivariateNPoints);
            // With fewer than two pairs no contours are drawn, and Axes then sets only the titles.
            if (n < 2)
            {
                return;
            }
            double hx = Bandwidth(x.Take(n).ToArray()), hy = Bandwidth(y.Take(n).ToArray());
            // The grid extends two bandwidths beyond the data on each axis.
            double x0 = x.Take(n).Min() - 2 * hx, y0 = y.Take(n).Min() - 2 * hy;
            double dx = (x.Take(n).Max() + 2 * hx - x0) / (g - 1), dy = (y.Take(n).Max() + 2 * hy - y0) / (g - 1);
            double[,] f = new double[g, g];
            for (int i = 0; i < g; i++)
            {
                for (int j = 0; j < g; j++)
                {
                    for (int k = 0; k < n; k++)
                    {
                        double u = (x0 + i * dx - x[k]) / hx, v = (y0 + j * dy - y[k]) / hy;
                        // The density is left unnormalized, since the contour levels are taken
                        // relative to its peak.
                        f[i, j] += Math.Exp(-0.5 * (u * u + v * v));
                    }
                }
            }
            double peak = f.Cast<double>().Max();
            foreach (double level in new[] { 0.25, 0.5, 0.75 }.Select(p => p * peak))
            {
                for (int i = 0; i + 1 < g; i++)
                {
                    for (int j = 0; j + 1 < g; j++)
                    {
                        // Where the level crosses the four edges of the cell, by linear interpolation.
                        List<double> cx = new List<double>(), cy = new List<double>();
                        // The corners run around the cell, so edge e joins corner e to the next
                        // corner.
                        int[][] corners = { new[] { 0, 0 }, new[] { 1, 0 }, new[] { 1, 1 }, new[] { 0, 1 } };
                        for (int e = 0; e < 4; e++)
                        {
                            int[] a = corners[e], b = corners[(e + 1) % 4];
                            double fa = f[i + a[0], j + a[1]], fb = f[i + b[0], j + b[1]];
                            // An edge is crossed when exactly one end is below the level, which
                            // also keeps fb - fa from being zero.
                            if ((fa < level) != (fb < level))
                            {
                                // t is the fraction of the way along the edge. For example, fa 2,
                                // fb 6 and level 3 give t 0.25.
                                double t = (level - fa) / (fb - fa);
                                cx.Add(x0 + (i + a[0] + t * (b[0] - a[0])) * dx);
                                cy.Add(y0 + (j + a[1] + t * (b[1] - a[1])) * dy);
                            }
                        }
                        // Crossings are joined in pairs, in edge order; a cell with four crossings
                        // gives two segments.
                        for (int c = 0; c + 1 < cx.Count; c += 2)
                        {
                            AddSeries(new[] { cx[c], cx[c + 1] }, new[] { cy[c], cy[c + 1] }, true, false, Fore);
                        }
                    }
                }
            }
            // An invisible diagonal keeps the whole grid in view.
            AddSeries(new[] { x0, x0 + (g - 1) * dx }, new[] { y0, y0 + (g - 1) * dy }, false, false, Fore);
        }

        private static double Bandwidth(double[] x)
        {
            // Dividing by at least 1 avoids division by zero for a single value.
            double mean = x.Average(), sd = Math.Sqrt(x.Sum(v => (v - mean) * (v - mean)) / Math.Max(1, x.Length - 1));
            // A normal reference bandwidth, 1.06·sd·n^-0.2 scaled by KernelWidth. For example, sd
            // 2, n 100 and width 1 give about 0.84; a zero result falls back to 1.
            double h = CImputerPersist.Config.KernelWidth * 1.06 * sd * Math.Pow(x.Length, -0.2);
            return h > 0 ? h : 1;
        }

        private string Format(double v)
        {
            // A negative DecimalPlaces setting is treated as zero.
            return v.ToString("F" + Math.Max(0, Persist.DecimalPlaces));
        }

        /// <summary>N, mean, standard error by batch means (Persist.nBatches batches) and standard deviation.</summary>
        private void ShowStatistics(double[] x)
        {
            if (x.Length == 0)
            {
                return;
            }
            double mean = x.Average(), sd = Math.Sqrt(x.Sum(v => (v - mean) * (v - mean)) / Math.Max(1, x.Length - 1));
            string se = "";
            // The batch size uses integer division, so leftover draws are ignored for the S.E. For
            // example, 1003 draws in 10 batches use 100 each. With nBatches of 1 or less, or fewer
            // draws than batches, no S.E. is shown.
            int batches = Persist.nBatches, size = batches > 1 ? x.Length / batches : 0;
            if (size > 0)
            {
                double[] means = Enumerable.Range(0, batches).Select(b => x.Skip(b * size).Take(size).Average()).ToArray();
                double grand = means.Average();
                // The S.E. is the square root of the sample variance of the batch means divided by
                // the number of batches.
                se = "    S.E. = " + Format(Math.Sqrt(means.Sum(m => (m - grand) * (m - grand)) / (batches - 1) / batches));
            }
            LabelStatistics.Text = "N = " + x.Length + "    Mean = " + Format(mean) + se + "    S.D. = " + Format(sd);
        }

        private void ShowCorrelation(double[] x, double[] y)
        {
            // Only pairs up to the shorter array count toward the correlation.
            int n = Math.Min(x.Length, y.Length);
            if (n < 2)
            {
                return;
            }
            double mx = x.Take(n).Average(), my = y.Take(n).Average();
            double sxy = 0, sxx = 0, syy = 0;
            for (int i = 0; i < n; i++)
            {
                sxy += (x[i] - mx) * (y[i] - my);
                sxx += (x[i] - mx) * (x[i] - mx);
                syy += (y[i] - my) * (y[i] - my);
            }
            // r is left blank when either variable has zero variance.
            LabelStatistics.Text = "N = " + n + "    r = " + (sxx > 0 && syy > 0 ? Format(sxy / Math.Sqrt(sxx * syy)) : "");
        }

        #endregion
    }
}
