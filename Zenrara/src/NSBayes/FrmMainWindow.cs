/*
 * Shows a running Bayesian sampler's progress and posterior summaries, and launches the analyses
 * that read its archive of draws. The public entry points are TabControlInit once the groups are
 * known, UpdateOdometer and EstimateRate for the status bar, and DoSnapshot, which sets
 * gNSnapshot, recomputes m_Statistics from the retained draws in Module1.XArchiveTpose0 and
 * rebuilds the grid for the selected group tab. Toolbar commands all pass through one ToolClick
 * handler. The derived-estimand and fit computations check the Pause tool, replay each retained
 * draw into Module1.gSem, and then put the old pause state back; the fit computation also swaps
 * the engine's sample moments for simulated ones and restores them at the end. Child windows are
 * owned by this form, so decimal-place changes and plot refreshes can find them through the tree
 * of owned forms.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using ClassLibrary1;
using Infragistics.Win.UltraWinToolbars;
using SyleLia;

namespace Zenrara.NSBayes
{
    /// <summary>
    /// The Bayesian SEM window. While CZenraraBayes runs the sampler, this window shows the
    /// progress (draws, thinning, acceptance rate, speed, the largest convergence statistic) and,
    /// at every snapshot, the posterior summary of the selected group's parameters. Its tools open
    /// the options, the priors, the posterior plots, the additional (derived) estimands, the
    /// custom estimands, the fit measures and the multivariate summary. Closing the window asks
    /// the sampler to stop; it closes once the sampler has let it (gOkToClose).
    /// </summary>
    public class FrmMain : Form
    {
        /// <summary>
        /// Grid column numbers, also used as indexes into each m_Statistics row. Column 0 is the
        /// grid's hidden fixed column, so numbering starts at 1. Count (14) is both the grid's
        /// column count and the length of each statistics row, and loops over statistics run from
        /// Mean up to, but not including, Count.
        /// </summary>
        private enum GridColumn
        {
            Name = 1,
            ParameterNumber = 2,
            Mean = 3,
            StandardError = 4,
            StandardDeviation = 5,
            ConvergenceStatistic = 6,
            Median = 7,
            LowerBound = 8,
            UpperBound = 9,
            Skewness = 10,
            Kurtosis = 11,
            Min = 12,
            Max = 13,
            Count = 14
        }

        private System.ComponentModel.IContainer components;
        public UltraToolbarsManager UBar1;
        internal UltraToolbarsDockArea _frmMain_Toolbars_Dock_Area_Top;
        internal UltraToolbarsDockArea _frmMain_Toolbars_Dock_Area_Bottom;
        public TabControl TabControl1;
        public C1FlexGrid Grid1;
        internal PrintDialog PrintDialog1;

        /// <summary>
        /// Only read in this class. While it is false, FrmMain_FormClosing cancels every close and
        /// turns it into a stop request.
        /// </summary>
        public bool gOkToClose = false;
        /// <summary>
        /// Cached posterior plotter; ObtainAPlotter replaces it with CParameterPosterior.Instance
        /// when it is null or disposed.
        /// </summary>
        internal CParameterPosterior theParameterPlotter;
        /// <summary>
        /// Reused Fit Measures window; ComputeFitSummary builds a new one once this one is
        /// disposed.
        /// </summary>
        internal FrmFitSummary theFrmFitSummary;
        /// <summary>
        /// The open custom-estimand editor, or null. BayesEstimandEditor_Closed clears it so the
        /// next click builds a fresh editor.
        /// </summary>
        private CyveTia.EditorForBayesEstimands theBayesEstimandEditor;
        /// <summary>
        /// Cue window shared by ShowCue and HideCue. It is hidden rather than closed between uses,
        /// and is closed only on the final close of this form.
        /// </summary>
        private FrmCue theCue;
        /// <summary>
        /// Nothing in this class clears it after SuppressFace sets it, so UpdateConvergence stops
        /// writing the Convergence caption for the rest of this window's life.
        /// </summary>
        private bool m_FaceSuppressed;
        /// <summary>
        /// False until TabControlInit has built the tabs. RefreshGrid does nothing before then,
        /// which also covers SelectedIndexChanged events raised while the first tabs are added.
        /// </summary>
        private bool m_TabsReady;
        /// <summary>
        /// Proposal count and clock reading from the previous EstimateRate call. A stored time of 0
        /// means there is no earlier reading yet.
        /// </summary>
        private long m_RateProposals;
        private int m_RateTime;
        /// <summary>Posterior statistics of parameters 1..gNParamPlus at the last snapshot, by GridColumn; null during burn-in.</summary>
        private double[][] m_Statistics;

        public FrmMain()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds a root tool for UBar1.Tools; the menus and the toolbar refer to it only by key. A
        /// shortcut other than None also appears in tooltips, because ShowShortcutsInToolTips is
        /// set.
        /// </summary>
        private static StateButtonTool NewTool(string key, string caption, Shortcut shortcut = Shortcut.None)
        {
            StateButtonTool t = new StateButtonTool(key, "");
            t.SharedProps.Caption = caption;
            t.SharedProps.Category = "General";
            t.SharedProps.Shortcut = shortcut;
            return t;
        }

        /// <summary>
        /// Status-bar labels start with an empty caption and are filled in later by UpdateOdometer,
        /// EstimateRate and UpdateConvergence. Only the tooltip names the value.
        /// </summary>
        private static LabelTool NewLabel(string key, string toolTip)
        {
            LabelTool t = new LabelTool(key);
            t.SharedProps.Caption = "";
            t.SharedProps.ToolTipText = toolTip;
            return t;
        }

        /// <summary>
        /// The menu items created here carry only keys. Each one takes its caption and shortcut
        /// from the root tool with the same key through the shared properties, so every key listed
        /// must also be added to UBar1.Tools through NewTool.
        /// </summary>
        private static PopupMenuTool NewMenu(string key, string caption, params string[] toolKeys)
        {
            PopupMenuTool m = new PopupMenuTool(key);
            m.SharedProps.Caption = caption;
            ToolBase[] tools = new ToolBase[toolKeys.Length];
            for (int i = 0; i < toolKeys.Length; i++)
            {
                tools[i] = new StateButtonTool(toolKeys[i], "");
            }
            m.Tools.AddRange(tools);
            return m;
        }

        /// <summary>
        /// BeginInit/EndInit and SuspendLayout bracket the setup so the grid and toolbar manager
        /// apply their settings together. The toolbars first list their tools by key, and the root
        /// tools with captions are added afterward. Grid1 is added to Controls first; docking lays
        /// controls out from the last added, so the tab strip and dock areas take their edges
        /// before the grid fills what remains.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            UBar1 = new UltraToolbarsManager(components);
            _frmMain_Toolbars_Dock_Area_Top = new UltraToolbarsDockArea();
            _frmMain_Toolbars_Dock_Area_Bottom = new UltraToolbarsDockArea();
            TabControl1 = new TabControl();
            Grid1 = new C1FlexGrid();
            PrintDialog1 = new PrintDialog();
            ((System.ComponentModel.ISupportInitialize)Grid1).BeginInit();
            ((System.ComponentModel.ISupportInitialize)UBar1).BeginInit();
            SuspendLayout();

            _frmMain_Toolbars_Dock_Area_Top.DockedPosition = DockedPosition.Top;
            _frmMain_Toolbars_Dock_Area_Top.ToolbarsManager = UBar1;
            _frmMain_Toolbars_Dock_Area_Top.Dock = DockStyle.Top;
            _frmMain_Toolbars_Dock_Area_Bottom.DockedPosition = DockedPosition.Bottom;
            _frmMain_Toolbars_Dock_Area_Bottom.ToolbarsManager = UBar1;
            _frmMain_Toolbars_Dock_Area_Bottom.Dock = DockStyle.Bottom;

            TabControl1.Dock = DockStyle.Top;
            TabControl1.Height = 22;
            TabControl1.Name = "TabControl1";
            TabControl1.SelectedIndexChanged += TabControl1_SelectedIndexChanged;

            Grid1.Dock = DockStyle.Fill;
            Grid1.Name = "Grid1";
            Grid1.AllowEditing = false;
            Grid1.SelectionMode = SelectionModeEnum.ListBox;
            Grid1.AfterSelChange += Grid1_AfterSelChange;

            UBar1.DockWithinContainer = this;
            UBar1.DockWithinContainerBaseType = typeof(Form);
            UBar1.ShowShortcutsInToolTips = true;
            UltraToolbar menuBar = new UltraToolbar("menuMain");
            menuBar.IsMainMenuBar = true;
            menuBar.DockedRow = 0;
            menuBar.NonInheritedTools.AddRange(new ToolBase[] { new PopupMenuTool("menuFile"), new PopupMenuTool("menuEdit"), new PopupMenuTool("menuView"), new PopupMenuTool("menuAnalyze"), new PopupMenuTool("menuHelp") });
            UltraToolbar toolBar = new UltraToolbar("toolMain");
            toolBar.DockedRow = 1;
            toolBar.NonInheritedTools.AddRange(new ToolBase[] { new StateButtonTool("PauseSampling", ""), new StateButtonTool("Reset", ""), new StateButtonTool("Options", ""), new StateButtonTool("Priors", ""), new StateButtonTool("Posterior", ""), new StateButtonTool("Derived", ""), new StateButtonTool("CustomEstimands", ""), new StateButtonTool("FitSummary", ""), new StateButtonTool("toolShowImputer", "") });
            toolBar.Text = "Bayesian SEM";
            UltraToolbar statusBar = new UltraToolbar("statusMain");
            statusBar.DockedPosition = DockedPosition.Bottom;
            statusBar.NonInheritedTools.AddRange(new ToolBase[] { new LabelTool("Odometer"), new LabelTool("Thinning"), new LabelTool("AcceptanceRate"), new LabelTool("Rate"), new LabelTool("Convergence") });
            UBar1.Toolbars.AddRange(new UltraToolbar[] { menuBar, toolBar, statusBar });
            UBar1.Tools.AddRange(new ToolBase[] {
                NewTool("PauseSampling", Rr.NoTranslate("&Pause")),
                NewTool("Reset", Rr.NoTranslate("&Reset")),
                NewTool("Options", Rr.NoTranslate("&Options...")),
                NewTool("Priors", Rr.NoTranslate("P&rior...")),
                NewTool("Posterior", Rr.Xr("11790_&Posterior")),
                NewTool("Derived", Rr.Xr("11762_Additional Estimands")),
                NewTool("CustomEstimands", Rr.Xr("11751_Custom Estimand")),
                NewTool("FitSummary", Rr.Xr("12005_Fit Measures")),
                NewTool("Multivariate", Rr.NoTranslate("&Multivariate")),
                NewTool("toolShowImputer", Rr.NoTranslate("&Imputed data")),
                NewTool("print", Rr.Xr("11781_&Print..."), Shortcut.CtrlP),
                NewTool("printpreview", Rr.Xr("11782_Print Pre&view")),
                NewTool("printsetup", Rr.Xr("4724_P&rint Setup...")),
                NewTool("Exit", Rr.NoTranslate("E&xit")),
                NewTool("EditCopy", Rr.Xr("4726_&Copy"), Shortcut.CtrlC),
                NewTool("MorePrecision", Rr.Xr("11866_&Increase decimal places")),
                NewTool("LessPrecision", Rr.Xr("11865_&Decrease decimal places")),
                NewTool("HelpContents", Rr.Xr("3607_&Contents")),
                NewTool("HelpAbout", Rr.Xr("3608_&About")),
                NewMenu("menuFile", Rr.Xr("3917_&File"), "printsetup", "printpreview", "print", "Exit"),
                NewMenu("menuEdit", Rr.Xr("3423_&Edit"), "EditCopy"),
                NewMenu("menuView", Rr.Xr("3919_&View"), "Options", "Priors", "Posterior", "Multivariate", "toolShowImputer", "MorePrecision", "LessPrecision"),
                NewMenu("menuAnalyze", Rr.NoTranslate("&Analyze"), "PauseSampling", "Reset", "Derived", "CustomEstimands", "FitSummary"),
                NewMenu("menuHelp", Rr.Xr("3109_&Help"), "HelpContents", "HelpAbout"),
                NewLabel("Odometer", Rr.NoTranslate("Draws: burn-in + retained")),
                NewLabel("Thinning", Rr.NoTranslate("Thinning ratio")),
                NewLabel("AcceptanceRate", Rr.NoTranslate("Acceptance rate")),
                NewLabel("Rate", Rr.NoTranslate("Proposals per second")),
                NewLabel("Convergence", Rr.Xr("11746_Convergence statistic")) });
            UBar1.ToolClick += UBar1_ToolClick;

            ClientSize = new Size(760, 480);
            Controls.Add(Grid1);
            Controls.Add(TabControl1);
            Controls.Add(_frmMain_Toolbars_Dock_Area_Top);
            Controls.Add(_frmMain_Toolbars_Dock_Area_Bottom);
            KeyPreview = true;
            Name = "frmMain";
            Text = "Bayesian SEM";
            Load += FrmMain_Load;
            FormClosing += FrmMain_FormClosing;
            KeyUp += FrmMain_KeyUp;
            ((System.ComponentModel.ISupportInitialize)Grid1).EndInit();
            ((System.ComponentModel.ISupportInitialize)UBar1).EndInit();
            ResumeLayout(false);
        }

        /// <summary>
        /// Looks the Pause tool up by key through Module1 on every access; nothing is cached. Its
        /// Checked state is the pause flag that the long computations save, set and restore.
        /// </summary>
        public StateButtonTool ToolPauseSampling
        {
            get { return Module1.StateButton("PauseSampling"); }
        }

        /// <summary>
        /// Any exception here goes to GEHandlerModule.GEHandler, so the window still opens. The
        /// title suffix is " - " plus only the file-name part of Module1.gTitle: a gTitle ending in
        /// \model.amw gives " - model.amw", and a null or empty gTitle gives no suffix.
        /// </summary>
        private void FrmMain_Load(object sender, EventArgs e)
        {
            try
            {
                Su.RestoreFormLocationSize(this, CConfig.BayesConfiguration.BayesRectangle);
                Module1.ToolBarNoCustomize(UBar1);
                Rr.LocalizeControls(this);
                Text = Rr.NoTranslate("Bayesian SEM") + (string.IsNullOrEmpty(Module1.gTitle) ? "" : " - " + System.IO.Path.GetFileName(Module1.gTitle));
                Grid1.Styles.Normal.Format = Module1.GetFormat();
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// Unless the sampler has finished (gOkToClose), closing is turned into a request to stop:
        /// the sampler raises Quitting and its caller closes the window through UnInit.
        /// </summary>
        private void FrmMain_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                if (!gOkToClose)
                {
                    // The window stays up. Module1.ShutDownRequested carries the request, and
                    // Pause is unchecked at the same moment; the bounds are not saved on this
                    // pass.
                    e.Cancel = true;
                    Module1.ShutDownRequested = true;
                    Module1.SetCheckedState(ToolPauseSampling, false);
                    return;
                }
                // Only the close that gOkToClose lets through reaches this point. The current
                // bounds are written to the configuration for the next load. The cue, which
                // earlier steps only hid, is now closed.
                CConfig.BayesConfiguration.BayesRectangle = new Rectangle(Left, Top, Width, Height);
                CConfig.WriteConfiguration();
                if (theCue != null)
                {
                    theCue.Close();
                }
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        private void FrmMain_KeyUp(object sender, KeyEventArgs e)
        {
            try
            {
                // KeyPreview lets F1 reach the form whichever control has focus. The toolbar
                // what's-this help is tried first with its own prefix; only when
                // Module1.UltraToolbarShowWhatsThis returns false does the window's general help
                // open.
                if (e.KeyData == Keys.F1 && !Module1.UltraToolbarShowWhatsThis(this, UBar1, "ba-tb-"))
                {
                    HelpHelper.KeyUpHelpGEHandler(this, "ba-", e);
                }
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        #region Sampler display

        /// <summary>One tab per group; the grid shows the selected group's parameters.</summary>
        public void TabControlInit()
        {
            // Clearing first means a second call does not add the groups twice. Groups are
            // numbered from 1, so tab index i shows group i + 1, which SelectedGroup relies on.
            TabControl1.TabPages.Clear();
            for (int g = 1; g <= Module1.gSem.NumberOfGroups(); g++)
            {
                TabControl1.TabPages.Add(new TabPage(Module1.gSem.GetGroupName(g)));
            }
            // The flag is set only after the tabs exist; the RefreshGrid call that follows is
            // therefore the first one that actually builds the grid.
            m_TabsReady = true;
            RefreshGrid();
        }

        public void UpdateOdometer()
        {
            // The total count is split at BurnIn. For example, with BurnIn 500, 320 draws show
            // "320 + 0" and 1,200 draws show "500 + 700"; Math.Max keeps the retained part from
            // going negative.
            int burnIn = Math.Min(Module1.LSamplesWithBurnin, CConfig.BayesConfiguration.BurnIn);
            int retained = Math.Max(0, Module1.LSamplesWithBurnin - CConfig.BayesConfiguration.BurnIn);
            Module1.LabelTool("Odometer").SharedProps.Caption = burnIn.ToString("N0") + " + " + retained.ToString("N0");
            Module1.LabelTool("Thinning").SharedProps.Caption = Module1.gCurrentThinningRatio.ToString();
            Module1.LabelTool("AcceptanceRate").SharedProps.Caption = Module1.GetAcceptanceRate().ToString("0.000");
        }

        /// <summary>Proposals per second since the previous estimate (or since the sampler was set up).</summary>
        public void EstimateRate()
        {
            long proposals = Module1.gNAccepted + Module1.gNRejected;
            int now = Module1.TimeGetTime();
            // The first call only records a baseline. A clock that has not moved forward, or a
            // proposal count lower than before, skips the display but still resets the baseline.
            // Example: 50,000 new proposals over 2,000 ms gives (50,000 × 1000) / 2000 = 25,000
            // per second.
            if (m_RateTime != 0 && now > m_RateTime && proposals >= m_RateProposals)
            {
                double perSecond = (proposals - m_RateProposals) * 1000.0 / (now - m_RateTime);
                Module1.LabelTool("Rate").SharedProps.Caption = perSecond.ToString("N0");
            }
            m_RateProposals = proposals;
            m_RateTime = now;
        }

        public void ShowCue(string text, int milliSeconds)
        {
            // A cue window closed by the user is disposed, so a new one is made rather than
            // reusing the dead instance.
            if (theCue == null || theCue.IsDisposed)
            {
                theCue = new FrmCue();
            }
            // SetText runs only when the text changes, so showing the same text again does not
            // pass the new milliSeconds value.
            if (theCue.Label1.Text != text)
            {
                theCue.SetText(text, milliSeconds);
            }
            if (!theCue.Visible)
            {
                theCue.Show(this);
            }
        }

        public void HideCue()
        {
            if (theCue != null && !theCue.IsDisposed && theCue.Visible)
            {
                theCue.Hide();
            }
        }

        /// <summary>While imputing data, the imputation window shows the state of the sampler instead of the convergence statistic.</summary>
        public void SuppressFace()
        {
            m_FaceSuppressed = true;
            Module1.LabelTool("Convergence").SharedProps.Visible = false;
        }

        /// <summary>
        /// Summarizes the archive at its present length: the posterior statistics and convergence
        /// statistics of every parameter, the grid, the tools, the open summary windows and the
        /// posterior plot. Returns true when every convergence statistic is below the criterion.
        /// </summary>
        public bool DoSnapshot()
        {
            // gNSnapshot must be set first, because UpdateConvergence, the open windows and the
            // plotter all read it as the end of the archive. The statistics must be computed
            // before RefreshGrid, which reads m_Statistics.
            Module1.gNSnapshot = Module1.LSamplesWithBurnin;
            bool converged = UpdateConvergence();
            RefreshGrid();
            MCMCAdapter.EnableDisable();
            Module1.UpdateAllForms();
            if (CParameterPosterior.InstanceExists())
            {
                CParameterPosterior.Instance.HandleSnapshot();
            }
            return converged;
        }

        /// <summary>
        /// Recomputes the statistics over the draws after burn-in, shows the largest convergence
        /// statistic, and returns true only when it is below the criterion. A constant chain gets
        /// no convergence statistic (-1).
        /// </summary>
        internal bool UpdateConvergence()
        {
            // Every parameter is reset first. Parameters that get no statistic below, either
            // because too few draws are retained or because their chain is constant, are left at
            // -1.
            for (int j = 1; j <= Module1.gNParamPlus; j++)
            {
                Module1.Parameters[j].ConvergenceStatistic = -1;
            }
            int burnIn = CConfig.BayesConfiguration.BurnIn;
            int n = Module1.gNSnapshot - burnIn;
            // Fewer than three retained draws means burn-in is still running or has barely ended.
            // For example, BurnIn 500 with gNSnapshot 502 gives n = 2, so no statistics are kept
            // and the method reports not converged.
            if (n < 3)
            {
                m_Statistics = null;
                return false;
            }
            m_Statistics = new double[Module1.gNParamPlus + 1][];
            // Starting from 0 means that if every chain is constant, the caption shows 0.0000 and
            // the method reports convergence whenever Converge1 is positive.
            double largest = 0;
            for (int j = 1; j <= Module1.gNParamPlus; j++)
            {
                double[] s = new double[(int)GridColumn.Count];
                double mean = 0, sd = 0, sum3 = 0, sum4 = 0, min = 0, max = 0, r1 = 0, r2 = 0, r3 = 0;
                // x holds parameter j's draws after burn-in; the batch count for the batch-means
                // standard error comes from the configuration.
                double[] x = Su.ExtractVector(Module1.XArchiveTpose0, burnIn, j - 1);
                Bayes2.Bayes2Class.UnivariateStatistics(n, x, ref mean, ref sd, ref sum3, ref sum4, ref min, ref max, ref r1, ref r2, ref r3);
                double se = Bayes2.Bayes2Class.BatchMeans(n, x, CConfig.BayesConfiguration.BayesNBatches);
                s[(int)GridColumn.Mean] = mean;
                s[(int)GridColumn.StandardError] = se;
                s[(int)GridColumn.StandardDeviation] = sd;
                s[(int)GridColumn.ConvergenceStatistic] = double.NaN;
                // A zero standard deviation leaves the column as NaN, which RefreshGrid shows as
                // an empty cell, and leaves the parameter's own statistic at -1.
                if (sd > 0)
                {
                    double cs = Module1.GetConvergenceStatistic(se, sd);
                    s[(int)GridColumn.ConvergenceStatistic] = cs;
                    Module1.Parameters[j].ConvergenceStatistic = cs;
                    largest = Math.Max(largest, cs);
                }
                s[(int)GridColumn.Skewness] = Module1.GetSkewness(sum3, sd, n);
                s[(int)GridColumn.Kurtosis] = Module1.GetKurtosis(sum4, sd, n);
                s[(int)GridColumn.Min] = min;
                s[(int)GridColumn.Max] = max;
                // The quantiles are computed only when the median or the interval will be shown;
                // otherwise those three columns stay 0 and are hidden by SetColumnVisibility.
                if (CConfig.BayesConfiguration.CheckMedian || CConfig.BayesConfiguration.CheckCredibleInterval)
                {
                    double lower = 0, upper = 0, median = 0;
                    // ConfidenceLevel is stored as a percentage, so 95 is passed as 0.95. The
                    // archive range runs from row burnIn to row gNSnapshot - 1.
                    ModBayesDLL.CredibleInterval(j, burnIn, Module1.gNSnapshot - 1, Module1.XArchiveTpose0, CConfig.BayesConfiguration.ConfidenceLevel * 0.01, ref lower, ref upper, ref median);
                    s[(int)GridColumn.Median] = median;
                    s[(int)GridColumn.LowerBound] = lower;
                    s[(int)GridColumn.UpperBound] = upper;
                }
                m_Statistics[j] = s;
            }
            if (!m_FaceSuppressed)
            {
                Module1.LabelTool("Convergence").SharedProps.Caption = largest.ToString("0.0000");
            }
            // The comparison is strict, so a largest statistic exactly equal to Converge1 does not
            // count as converged.
            return largest < CConfig.BayesConfiguration.Converge1;
        }

        private int SelectedGroup()
        {
            return TabControl1.SelectedIndex + 1;
        }

        private void TabControl1_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                RefreshGrid();
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// Rebuilds the grid for the selected group: paths, then covariances, then variances, means
        /// and intercepts, then (when clustering) the group's membership probability.
        /// </summary>
        internal void RefreshGrid()
        {
            if (!m_TabsReady)
            {
                return;
            }
            int group = SelectedGroup();
            // Redraw is off while the grid is rebuilt and comes back on before AutoSizeCols, so
            // the widths are measured on the final contents.
            Grid1.Redraw = false;
            Grid1.Clear();
            Grid1.Cols.Count = (int)GridColumn.Count;
            // Room is reserved for every parameter, because the number in the selected group is
            // not known yet; the count is trimmed once the rows are filled.
            Grid1.Rows.Count = Module1.gNParamPlus + 2;
            Grid1.Rows.Fixed = 2;
            Grid1.Cols.Fixed = 2;
            Grid1.Rows[0].Visible = false;
            Grid1.Cols[0].Visible = false;
            // The hidden ParameterNumber column maps each row back to its index in
            // Module1.Parameters; PlotSelectedParameters reads it.
            Grid1.Cols[(int)GridColumn.ParameterNumber].Visible = false;
            Grid1[1, (int)GridColumn.Mean] = Module1.STR_MEAN();
            Grid1[1, (int)GridColumn.StandardError] = Module1.STR_SE();
            Grid1[1, (int)GridColumn.StandardDeviation] = Module1.STR_SD();
            Grid1[1, (int)GridColumn.ConvergenceStatistic] = Module1.STR_CS();
            Grid1[1, (int)GridColumn.Median] = Module1.STR_MEDIAN();
            // The bound headers include the current confidence level, so they change when the
            // level changes in the options.
            Grid1[1, (int)GridColumn.LowerBound] = Module1.ReplaceSpaceWithCrLf(Su.Macro(Module1.STR_LOWERBOUND(), Convert.ToString(CConfig.BayesConfiguration.ConfidenceLevel)));
            Grid1[1, (int)GridColumn.UpperBound] = Module1.ReplaceSpaceWithCrLf(Su.Macro(Module1.STR_UPPERBOUND(), Convert.ToString(CConfig.BayesConfiguration.ConfidenceLevel)));
            Grid1[1, (int)GridColumn.Skewness] = Module1.STR_SKEWNESS();
            Grid1[1, (int)GridColumn.Kurtosis] = Module1.STR_KURTOSIS();
            Grid1[1, (int)GridColumn.Min] = Module1.STR_MIN();
            Grid1[1, (int)GridColumn.Max] = Module1.STR_MAX();
            // Row 0 is hidden and row 1 holds the headers, so each parameter's row++ puts the
            // first parameter in row 2.
            int row = 1;
            // Each parameter type is placed as a block, in the order 3, 2, 1, 0. Within a block,
            // parameters keep their index order, and parameters of other groups are skipped.
            foreach (int type in new[] { 3, 2, 1, 0 })
            {
                for (int j = 1; j <= Module1.gNParamPlus; j++)
                {
                    CParameter p = Module1.Parameters[j];
                    if (p.GetGroupNumber() != group || p.GetParameterType() != type)
                    {
                        continue;
                    }
                    row++;
                    Grid1[row, (int)GridColumn.Name] = p.NameOrFabricatedName();
                    Grid1[row, (int)GridColumn.ParameterNumber] = j;
                    // During burn-in m_Statistics is null, so only the names are shown.
                    if (m_Statistics != null)
                    {
                        for (int c = (int)GridColumn.Mean; c < (int)GridColumn.Count; c++)
                        {
                            double v = m_Statistics[j][c];
                            // The boxing to object lets one assignment hold either a number or an
                            // empty string for NaN.
                            Grid1[row, c] = double.IsNaN(v) ? (object)"" : v;
                        }
                    }
                }
            }
            // Example: with 10 parameters of which 4 belong to the selected group, 12 rows are
            // reserved and then trimmed to 6 (two fixed rows plus four).
            Grid1.Rows.Count = row + 1;
            SetColumnVisibility();
            Grid1.Styles.Normal.Format = Module1.GetFormat();
            Grid1.Redraw = true;
            Grid1.AutoSizeCols();
        }

        /// <summary>
        /// Each column's visibility follows one checkbox in the configuration; the lower and upper
        /// bounds share one flag, and so do Min and Max.
        /// </summary>
        private void SetColumnVisibility()
        {
            CConfig c = CConfig.BayesConfiguration;
            Grid1.Cols[(int)GridColumn.Mean].Visible = c.CheckMean;
            Grid1.Cols[(int)GridColumn.StandardError].Visible = c.CheckSE;
            Grid1.Cols[(int)GridColumn.StandardDeviation].Visible = c.CheckSD;
            Grid1.Cols[(int)GridColumn.ConvergenceStatistic].Visible = c.CheckCS;
            Grid1.Cols[(int)GridColumn.Median].Visible = c.CheckMedian;
            Grid1.Cols[(int)GridColumn.LowerBound].Visible = c.CheckCredibleInterval;
            Grid1.Cols[(int)GridColumn.UpperBound].Visible = c.CheckCredibleInterval;
            Grid1.Cols[(int)GridColumn.Skewness].Visible = c.CheckSkewness;
            Grid1.Cols[(int)GridColumn.Kurtosis].Visible = c.CheckKurtosis;
            Grid1.Cols[(int)GridColumn.Min].Visible = c.CheckMinMax;
            Grid1.Cols[(int)GridColumn.Max].Visible = c.CheckMinMax;
            Grid1.Cols[(int)GridColumn.Name].Visible = c.CheckParameterName;
        }

        #endregion

        #region Commands

        /// <summary>
        /// Handles tool clicks one at a time: a ToolClick that arrives while another is still being
        /// handled is ignored, including one raised by the checked-state changes this handler
        /// makes.
        /// </summary>
        private bool UBar1_ToolClick_Busy;

        private void UBar1_ToolClick(object sender, ToolClickEventArgs e)
        {
            if (UBar1_ToolClick_Busy)
            {
                return;
            }
            UBar1_ToolClick_Busy = true;
            try
            {
                // Only state buttons are handled; label and popup menu clicks fall out through the
                // finally block.
                StateButtonTool tool = e.Tool as StateButtonTool;
                if (tool == null)
                {
                    return;
                }
                switch (tool.Key)
                {
                    // Pause and the imputer tool return early, so they keep their toggled checked
                    // state. Every other tool reaches the reset at the end.
                    case "PauseSampling":
                        // The sampler reads the checked state.
                        return;
                    // Unchecking the imputer tool does nothing here; only a click that leaves it
                    // checked shows the plots.
                    case "toolShowImputer":
                        if (tool.Checked)
                        {
                            ShowImputerPlots();
                        }
                        return;
                    case "Reset":
                        // Only a flag is set; acting on the reset is left to whatever reads
                        // Module1.gWasReset.
                        Module1.gWasReset = true;
                        break;
                    case "Options":
                        FrmOptions.DefInstance.ShowDialog(this);
                        break;
                    case "Priors":
                        Module1.gPriorForm.Show();
                        Module1.gPriorForm.BringToFront();
                        break;
                    case "Posterior":
                        DoShowPosterior();
                        break;
                    case "Derived":
                        DoEstimateDerived();
                        break;
                    case "CustomEstimands":
                        CustomEstimandClick();
                        break;
                    case "FitSummary":
                        DoFitSummary();
                        break;
                    case "Multivariate":
                        Module1.ShowMultivariate();
                        break;
                    case "print":
                        // Both printing paths use the window title as the document name and the
                        // selected tab's group name as the page header.
                        Grid1.PrintGrid(Text, PrintGridFlags.None, TabControl1.SelectedTab == null ? "" : TabControl1.SelectedTab.Text, "");
                        break;
                    case "printpreview":
                        Grid1.PrintGrid(Text, PrintGridFlags.ShowPreviewDialog, TabControl1.SelectedTab == null ? "" : TabControl1.SelectedTab.Text, "");
                        break;
                    case "printsetup":
                        Module1.GridPrintSetup(Grid1);
                        break;
                    case "Exit":
                        Close();
                        break;
                    case "EditCopy":
                        Module1.GridEditCopy(Grid1);
                        break;
                    case "MorePrecision":
                        AddToDecimalPlaces(1);
                        break;
                    case "LessPrecision":
                        AddToDecimalPlaces(-1);
                        break;
                    case "HelpContents":
                        HelpHelper.ShowByControl(this, "ba-");
                        break;
                    case "HelpAbout":
                        Module1.ShowAboutBox();
                        break;
                }
                // Command tools act as push buttons.
                Module1.SetCheckedState(tool, false);
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
            finally
            {
                UBar1_ToolClick_Busy = false;
            }
        }

        private void ShowImputerPlots()
        {
            // Nothing happens unless the data are imputed. With clustering, Pause is also
            // unchecked before the plots are shown.
            if (Module1.gbImpute)
            {
                if (PImputerMC.CGibbsGroup.FlagClustering)
                {
                    Module1.SetCheckedState(ToolPauseSampling, false);
                }
                Module1.GImputerMC.ShowPlots(this);
            }
        }

        /// <summary>Steps the decimal places of every Bayes window by increment (0 to 12 places).</summary>
        public void AddToDecimalPlaces(int increment)
        {
            // The stored setting is shared by all the Bayes windows. A step that would leave 0 to
            // 12 is ignored; for example, +1 at 12 stays 12, yet every window is still reformatted
            // below.
            int places = PImputerMC.CImputerMC.Persist.DecimalPlaces + increment;
            if (places >= 0 && places <= 12)
            {
                PImputerMC.CImputerMC.Persist.DecimalPlaces = places;
            }
            // Only these window types need a refresh call. The main grid is reformatted last,
            // after the other windows.
            foreach (Form f in GetDescendantForms())
            {
                try
                {
                    if (f is FrmDerived)
                    {
                        ((FrmDerived)f).vss1.UpdateDecimalPlaces();
                    }
                    else if (f is FrmCustomEstimands)
                    {
                        ((FrmCustomEstimands)f).vssNumeric.UpdateDecimalPlaces();
                        ((FrmCustomEstimands)f).vssBoolean.UpdateDecimalPlaces();
                    }
                    else if (f is FrmMultivariate)
                    {
                        ((FrmMultivariate)f).multiGrid1.Styles.Normal.Format = Module1.GetFormat();
                        ((FrmMultivariate)f).multiGrid1.AutoSizeCols();
                    }
                }
                catch (Exception)
                {
                    // One window that cannot be refreshed does not stop the others.
                }
            }
            Grid1.Styles.Normal.Format = Module1.GetFormat();
            Grid1.AutoSizeCols();
        }

        /// <summary>The windows owned by this one and by its owned windows; windows without a name are skipped with theirs.</summary>
        internal FormsCollection GetDescendantForms()
        {
            FormsCollection forms = new FormsCollection();
            CollectOwnedForms(this, forms);
            return forms;
        }

        /// <summary>
        /// Recurses depth-first through OwnedForms. An unnamed window is left out together with all
        /// the windows it owns, because the recursion stops there.
        /// </summary>
        private static void CollectOwnedForms(Form owner, FormsCollection forms)
        {
            foreach (Form f in owner.OwnedForms)
            {
                if (!string.IsNullOrWhiteSpace(f.Name))
                {
                    forms.Add(f);
                    CollectOwnedForms(f, forms);
                }
            }
        }

        /// <summary>The open descendant window of that name (case ignored), or null.</summary>
        public Form FormFromName(string name)
        {
            foreach (Form f in GetDescendantForms())
            {
                // Returns the first match in depth-first order. A hidden window of that name
                // counts as not open.
                if (string.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase) && f.Visible)
                {
                    return f;
                }
            }
            return null;
        }

        #endregion

        #region Posterior plots

        /// <summary>
        /// CParameterPosterior.Instance supplies the plotter, and a disposed one is replaced the
        /// next time a plot is needed.
        /// </summary>
        internal void ObtainAPlotter()
        {
            if (theParameterPlotter == null || theParameterPlotter.IsDisposed())
            {
                theParameterPlotter = CParameterPosterior.Instance;
            }
        }

        /// <summary>Opens the posterior window and plots the parameter(s) selected in the grid.</summary>
        public void DoShowPosterior()
        {
            ObtainAPlotter();
            PImputerMC.FrmPosterior f = theParameterPlotter.GetPlotForm();
            // Making this form the owner places the plot window in GetDescendantForms, which is
            // how Grid1_AfterSelChange later finds it by name.
            f.Owner = this;
            f.Show();
            PlotSelectedParameters();
        }

        private void Grid1_AfterSelChange(object sender, RangeEventArgs e)
        {
            try
            {
                // Changing the selection redraws the plot only while the posterior window is open
                // and visible; otherwise nothing is drawn.
                if (FormFromName("frmPosterior") != null)
                {
                    PlotSelectedParameters();
                }
            }
            catch (Exception)
            {
                // A plot that cannot be drawn leaves the window as it was.
            }
        }

        /// <summary>One selected row gives a univariate plot, two a bivariate one; the plot follows the later snapshots.</summary>
        private void PlotSelectedParameters()
        {
            List<int> selected = new List<int>();
            // Scanning starts at the first non-fixed row and stops at two rows. The cursor row
            // counts even if it is not highlighted, so a plain click always gives a univariate
            // plot.
            for (int r = Grid1.Rows.Fixed; r < Grid1.Rows.Count && selected.Count < 2; r++)
            {
                if (Grid1.Rows[r].Selected || r == Grid1.Row)
                {
                    selected.Add(r);
                }
            }
            // At least two retained draws are needed, so nothing is plotted during burn-in.
            if (selected.Count == 0 || Module1.gNSnapshot - CConfig.BayesConfiguration.BurnIn < 2)
            {
                return;
            }
            ObtainAPlotter();
            theParameterPlotter.SetGroupName(TabControl1.SelectedTab == null ? null : TabControl1.SelectedTab.Text);
            // The parameter number comes from the hidden column, not from the row position,
            // because the grid's row order follows parameter type.
            int p1 = Convert.ToInt32(Grid1[selected[0], (int)GridColumn.ParameterNumber]);
            theParameterPlotter.SetParameter1Number(p1);
            if (selected.Count == 1)
            {
                theParameterPlotter.InitUnivariate(Module1.Parameters[p1].NameOrFabricatedName(), true);
            }
            else
            {
                int p2 = Convert.ToInt32(Grid1[selected[1], (int)GridColumn.ParameterNumber]);
                theParameterPlotter.SetParameter2Number(p2);
                theParameterPlotter.InitBivariate(Module1.Parameters[p1].NameOrFabricatedName(), Module1.Parameters[p2].NameOrFabricatedName(), true);
            }
            // The range is given as 1-based draw numbers: from the first draw after burn-in to the
            // last snapshot.
            theParameterPlotter.PlotIt(Module1.XArchiveTpose0, CConfig.BayesConfiguration.BurnIn + 1, Module1.gNSnapshot);
        }

        #endregion

        #region Derived estimands

        /// <summary>
        /// The candidate matrices offered in Additional Estimands. ComputeDerivedEstimands keeps
        /// only those the engine actually returns.
        /// </summary>
        private static readonly ZenraraEngine.TMatrixID[] DerivedMatrices = {
            ZenraraEngine.TMatrixID.ImpliedCovariances, ZenraraEngine.TMatrixID.ImpliedCorrelations, ZenraraEngine.TMatrixID.ImpliedMeans,
            ZenraraEngine.TMatrixID.AllImpliedCovariances, ZenraraEngine.TMatrixID.AllImpliedCorrelations, ZenraraEngine.TMatrixID.AllImpliedMeans,
            ZenraraEngine.TMatrixID.TotalEffect, ZenraraEngine.TMatrixID.DirectEffect, ZenraraEngine.TMatrixID.IndirectEffect,
            ZenraraEngine.TMatrixID.StandardizedTotalEffect, ZenraraEngine.TMatrixID.StandardizedDirectEffect, ZenraraEngine.TMatrixID.StandardizedIndirectEffect,
            ZenraraEngine.TMatrixID.FactorScoreWeights };

        /// <summary>
        /// Evaluates the model at every draw after burn-in and summarizes the matrices the engine
        /// estimates (implied moments, effects, factor score weights) in the Additional Estimands
        /// window. The sampler is paused meanwhile.
        /// </summary>
        public void DoEstimateDerived()
        {
            // The pause state is saved first and restored in the finally block, so a cancelled or
            // failing computation still leaves sampling as it was.
            bool oldPause = ToolPauseSampling.Checked;
            Module1.SetCheckedState(ToolPauseSampling, true);
            FrmProgress progress = new FrmProgress { Text = Rr.Xr("11762_Additional Estimands") };
            // The progress window is owned after the others are disabled, so its Cancel stays usable.
            Module1.EnableFormAndDescendants(this, false);
            progress.Owner = this;
            progress.Show();
            try
            {
                if (ComputeDerivedEstimands(progress))
                {
                    FrmDerived.DefInstance.Owner = this;
                    FrmDerived.DefInstance.Show();
                    FrmDerived.DefInstance.ShowMe();
                }
            }
            finally
            {
                // The progress window is closed and the forms are enabled again even if FrmDerived
                // failed to open.
                progress.Close();
                Module1.EnableFormAndDescendants(this, true);
                Module1.SetCheckedState(ToolPauseSampling, oldPause);
            }
        }

        private bool ComputeDerivedEstimands(FrmProgress progress)
        {
            int burnIn = CConfig.BayesConfiguration.BurnIn;
            int nCases = Module1.gNSnapshot - burnIn;
            int nGroups = Module1.gSem.NumberOfGroups();
            // This is the same three-draw minimum that UpdateConvergence uses. A false result
            // means FrmDerived is not opened.
            if (nCases < 3)
            {
                return false;
            }
            int status = 0;
            double fit = 0;
            double[,] m = null;
            // The matrices offered are those the engine estimates at the first draw.
            PutDraw(burnIn + 1);
            // The probe uses group 1 only; a matrix the engine cannot give for group 1 at this
            // draw is dropped for every group.
            Module1.gSem.EvaluateEx0(ref status, ref fit);
            List<ZenraraEngine.TMatrixID> ids = new List<ZenraraEngine.TMatrixID>();
            foreach (ZenraraEngine.TMatrixID id in DerivedMatrices)
            {
                if (TryGetEstimates(id, ref m, 1))
                {
                    ids.Add(id);
                }
            }
            // Both dimensions are 1-based: index 0 of the group and matrix dimensions stays
            // unused.
            Module1.gDerivedMatricesB1 = new CPosteriorSummaryForOneDerivedMatrix[nGroups + 1, ids.Count + 1];
            for (int g = 1; g <= nGroups; g++)
            {
                for (int k = 1; k <= ids.Count; k++)
                {
                    Module1.gDerivedMatricesB1[g, k] = new CPosteriorSummaryForOneDerivedMatrix { MatrixID = ids[k - 1], GroupNumber = g, Name = Rr.Xr(CEngine.MatrixNames[(int)ids[k - 1]]) };
                }
            }
            for (int caseNo = 1; caseNo <= nCases; caseNo++)
            {
                // Progress is reported as the number of draws finished before this one. A true
                // result from Flood means cancel, and the partial summaries are then left unshown.
                if (progress.Flood(caseNo - 1, nCases))
                {
                    return false;
                }
                // Each draw is put into the engine and evaluated before the matrices are read; the
                // engine keeps the last draw's values after the loop.
                PutDraw(burnIn + caseNo);
                Module1.gSem.EvaluateEx0(ref status, ref fit);
                for (int g = 1; g <= nGroups; g++)
                {
                    for (int k = 1; k <= ids.Count; k++)
                    {
                        CPosteriorSummaryForOneDerivedMatrix d = Module1.gDerivedMatricesB1[g, k];
                        // A matrix already marked undefined for this group is not read again.
                        if (!d.IsDefined)
                        {
                            continue;
                        }
                        // A failed evaluation, or a missing matrix at any one draw, marks that
                        // matrix undefined for the group for every later draw. Such a matrix gets
                        // no summary.
                        if (status == 0 && TryGetEstimates(d.MatrixID, ref m, g))
                        {
                            d.CopyMatrix(caseNo, m);
                        }
                        else
                        {
                            d.IsDefined = false;
                        }
                    }
                }
            }
            // Summaries are built only after all draws are copied, and only for matrices defined
            // at every draw.
            for (int g = 1; g <= nGroups; g++)
            {
                for (int k = 1; k <= ids.Count; k++)
                {
                    if (Module1.gDerivedMatricesB1[g, k].IsDefined)
                    {
                        Module1.gDerivedMatricesB1[g, k].SummaryOfDerived();
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// sampleB1 is a 1-based draw number: draw 501 is archive row 500. Only the first gNParam
        /// parameters are passed to the engine.
        /// </summary>
        private static void PutDraw(int sampleB1)
        {
            for (int j = 1; j <= Module1.gNParam; j++)
            {
                Module1.gSem.PutParameterValue(j, Module1.XArchiveTpose0[sampleB1 - 1, j - 1]);
            }
        }

        private static bool TryGetEstimates(ZenraraEngine.TMatrixID id, ref double[,] m, int group)
        {
            try
            {
                // m is cleared first so a matrix left from an earlier call cannot count as a
                // success. An exception, a null result or an empty matrix all give false.
                m = null;
                Module1.gSem.GetEstimates(id, ref m, group);
                return m != null && m.Length > 0;
            }
            catch (Exception)
            {
                return false;
            }
        }

        #endregion

        #region Custom estimands

        /// <summary>Opens the editor of custom estimands; compiling a script there evaluates it at every draw after burn-in.</summary>
        public void CustomEstimandClick()
        {
            // A second click brings the existing editor forward instead of opening another one.
            if (theBayesEstimandEditor != null && !theBayesEstimandEditor.TheForm.IsDisposed)
            {
                theBayesEstimandEditor.TheForm.Show();
                theBayesEstimandEditor.TheForm.BringToFront();
                return;
            }
            try
            {
                // The check throws when another script window already exists; its message is shown
                // and no editor is opened.
                CyveTia.FrmScript.CheckIfInstanceAlreadyExists();
            }
            catch (Exception ex)
            {
                Su.WinformsErrorMessageBox(ex.Message);
                return;
            }
            theBayesEstimandEditor = new CyveTia.EditorForBayesEstimands(NameListsForScripts());
            theBayesEstimandEditor.CompileClick += BayesEstimandEditor_CompileClick;
            theBayesEstimandEditor.Closed += BayesEstimandEditor_Closed;
            theBayesEstimandEditor.TheForm.Owner = this;
            theBayesEstimandEditor.TheForm.Show();
        }

        private CyveTia.FrmScript.NameLists NameListsForScripts()
        {
            CyveTia.FrmScript.NameLists lists = new CyveTia.FrmScript.NameLists();
            lists.GroupNames = new List<string>();
            lists.ParameterNames = new List<string>();
            lists.VariableNamesAll = new List<string>();
            lists.variableNamesObserved = new List<string>();
            for (int g = 1; g <= Module1.gSem.NumberOfGroups(); g++)
            {
                lists.GroupNames.Add(Module1.gSem.GetGroupName(g));
            }
            // Only named parameters among the first gNParam are offered to scripts.
            for (int j = 1; j <= Module1.gNParam; j++)
            {
                if (!string.IsNullOrEmpty(Module1.Parameters[j].name))
                {
                    lists.ParameterNames.Add(Module1.Parameters[j].name);
                }
            }
            // Variable names come from group 1 only. The observed names are taken from the row
            // labels of group 1's implied covariance matrix.
            for (int v = 1; v <= Module1.gSem.NumberOfVariables(1); v++)
            {
                lists.VariableNamesAll.Add(Module1.gSem.VariableName(v, 1));
            }
            string[] observed = null;
            Module1.gSem.RowNames(ZenraraEngine.TMatrixID.ImpliedCovariances, ref observed, 1);
            lists.variableNamesObserved.AddRange(observed);
            return lists;
        }

        private void BayesEstimandEditor_Closed(object sender, EventArgs e)
        {
            theBayesEstimandEditor = null;
        }

        private void BayesEstimandEditor_CompileClick()
        {
            try
            {
                // Sampling is paused while the script runs over the draws, and the earlier state
                // comes back in the inner finally block.
                bool oldPause = ToolPauseSampling.Checked;
                Module1.SetCheckedState(ToolPauseSampling, true);
                SyleLia.IEstimand script = (SyleLia.IEstimand)theBayesEstimandEditor.TheForm.GetScriptObject();
                // The results window is kept in Module1 and created again only once it has been
                // disposed.
                if (Module1.gCustomEstimandsForm == null || Module1.gCustomEstimandsForm.IsDisposed)
                {
                    Module1.gCustomEstimandsForm = new FrmCustomEstimands();
                }
                // The progress window is owned by the editor rather than by this form, so it
                // appears over the editor where Compile was clicked.
                FrmProgress progress = new FrmProgress { Text = Rr.Xr("11751_Custom Estimand"), Owner = theBayesEstimandEditor.TheForm };
                progress.Show();
                try
                {
                    Module1.gCustomEstimandsForm.CustomEstimandClick2(theBayesEstimandEditor.TheForm, progress, script);
                }
                finally
                {
                    progress.Close();
                    Module1.SetCheckedState(ToolPauseSampling, oldPause);
                }
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        #endregion

        #region Fit measures

        /// <summary>
        /// Posterior predictive p, and (when the data are imputed) DIC and the effective number of
        /// parameters, in the Fit Measures window. The sampler is paused meanwhile.
        /// </summary>
        public void DoFitSummary()
        {
            // The pause handling here follows DoEstimateDerived: the old state is saved first and
            // restored in the finally block.
            bool oldPause = ToolPauseSampling.Checked;
            Module1.SetCheckedState(ToolPauseSampling, true);
            FrmProgress progress = new FrmProgress { Text = Rr.Xr("12005_Fit Measures") };
            // The progress window is owned after the others are disabled, so its Cancel stays usable.
            Module1.EnableFormAndDescendants(this, false);
            progress.Owner = this;
            progress.Show();
            try
            {
                ComputeFitSummary(progress);
            }
            finally
            {
                progress.Close();
                Module1.EnableFormAndDescendants(this, true);
                Module1.SetCheckedState(ToolPauseSampling, oldPause);
            }
        }

        private void ComputeFitSummary(FrmProgress progress)
        {
            double p = double.NaN, pD = double.NaN, dic = double.NaN;
            EvaluateFitStatistics(progress, ref p, ref pD, ref dic);
            // A cancelled run shows nothing, and an existing Fit Measures window keeps its earlier
            // values.
            if (progress.Cancelled())
            {
                return;
            }
            if (theFrmFitSummary == null || theFrmFitSummary.IsDisposed)
            {
                theFrmFitSummary = new FrmFitSummary { Owner = this };
            }
            theFrmFitSummary.Show();
            theFrmFitSummary.BringToFront();
            string format = Module1.GetFormat();
            // A value that could not be computed stays NaN and is shown as an empty label.
            theFrmFitSummary.LabelPPP.Text = double.IsNaN(p) ? "" : p.ToString(format);
            if (double.IsNaN(dic))
            {
                // The program's explanation for a missing DIC is not among its visible texts.
                theFrmFitSummary.LabelDiagnosticMessage.BringToFront();
                theFrmFitSummary.LabelDiagnosticMessage.Text = "";
            }
            else
            {
                theFrmFitSummary.PanelDIC.BringToFront();
                theFrmFitSummary.LabelDIC.Text = dic.ToString(format);
                theFrmFitSummary.LabelEffectiveNumberOfParameters.Text = pD.ToString(format);
            }
        }

        /// <summary>
        /// For every draw after burn-in: simulates a data set of the observed size from the
        /// model-implied moments at the draw, and counts how often its fit (-2 log likelihood) is
        /// worse than that of the actual data at the draw (posterior predictive p). When the data
        /// are imputed, also the mean deviance Dbar (-2 log posterior) and, at the posterior mean,
        /// Dhat: pD = Dbar - Dhat and DIC = Dbar + pD. The actual sample moments are restored at
        /// the end.
        /// </summary>
        private void EvaluateFitStatistics(FrmProgress progress, ref double pValue, ref double pD, ref double dic)
        {
            int start = CConfig.BayesConfiguration.BurnIn + 1;
            int end = Module1.gNSnapshot;
            int nParam = Module1.gNParam;
            int numSuccess = 0, numUnadjusted = 0, numAdjusted = 0;
            double sumDeviance = 0;
            double[] sumParameters = new double[nParam];
            // The engine's actual sample moments are saved before any replicate replaces them; the
            // finally block puts them back even when cancel returns early.
            SaveOrRestoreSampleMoments(true);
            try
            {
                for (int s = start; s <= end; s++)
                {
                    // On cancel the method returns before setting any result, so all three stay
                    // NaN.
                    if (progress.Flood(s - start, end - start + 1))
                    {
                        return;
                    }
                    // Row s - 1 of the auxiliary archive holds, for draw s, the data's fit in
                    // column 0 and the deviance in column 1.
                    float fitOfData = Module1.AuxiliaryArchive[s - 1, 0];
                    float deviance = Module1.AuxiliaryArchive[s - 1, 1];
                    PutDraw(s);
                    int evalError = 0, simulatedError = 0;
                    double simulatedFit = 0;
                    EvaluateReplicate(ref evalError, ref simulatedError, ref simulatedFit);
                    if (evalError == 0 && simulatedError == 0)
                    {
                        // A draw counts only when both evaluations succeed. For example, 430
                        // worse-fitting replicates among 1,000 usable draws give p = 0.43; failed
                        // draws drop out of both counts.
                        if (simulatedFit > fitOfData)
                        {
                            numSuccess++;
                        }
                        numUnadjusted++;
                        if (Module1.gbImpute)
                        {
                            sumDeviance += deviance;
                            for (int j = 0; j < nParam; j++)
                            {
                                sumParameters[j] += Module1.XArchiveTpose0[s - 1, j];
                            }
                            numAdjusted++;
                        }
                    }
                }
            }
            finally
            {
                // The actual moments must be back before the DIC step below, so that Dhat is
                // evaluated against the real data and not against the last replicate.
                SaveOrRestoreSampleMoments(false);
            }
            if (numUnadjusted > 0)
            {
                pValue = (double)numSuccess / numUnadjusted;
            }
            if (numAdjusted > 0)
            {
                // The posterior mean is taken only over the usable draws, and the engine is left
                // holding it afterwards.
                double dBar = sumDeviance / numAdjusted;
                double[] meanB1 = new double[nParam + 1];
                for (int j = 1; j <= nParam; j++)
                {
                    meanB1[j] = sumParameters[j - 1] / numAdjusted;
                    Module1.gSem.PutParameterValue(j, meanB1[j]);
                }
                int errorCode = 0;
                double fitAtMean = 0;
                Module1.gSem.EvaluateEx0(ref errorCode, ref fitAtMean);
                double prior = Module1.Prior(meanB1, nParam);
                // The log needs a positive prior. Example: Dbar 250 and Dhat 240 give pD = 10 and
                // DIC = 260.
                if (errorCode == 0 && prior > 0)
                {
                    double dHat = fitAtMean - 2.0 * Math.Log(prior);
                    pD = dBar - dHat;
                    dic = dBar + pD;
                }
            }
        }

        /// <summary>
        /// Copies of the actual sample moments per group, indexed from 0; they hold the values
        /// between the save call and the restore call.
        /// </summary>
        private double[][] m_SavedMeans;
        private double[][] m_SavedCovariances;

        private void SaveOrRestoreSampleMoments(bool save)
        {
            int nGroups = Module1.gSem.NumberOfGroups();
            if (save)
            {
                m_SavedMeans = new double[nGroups][];
                m_SavedCovariances = new double[nGroups][];
                for (int g = 1; g <= nGroups; g++)
                {
                    int k = NumberOfObservedVariables(g);
                    m_SavedMeans[g - 1] = new double[k];
                    // Covariances are packed as a lower triangle, row by row. For k = 3 the order
                    // is (1,1), (2,1), (2,2), (3,1), (3,2), (3,3): 3 × 4 / 2 = 6 values.
                    m_SavedCovariances[g - 1] = new double[k * (k + 1) / 2];
                    int i = 0;
                    for (int v1 = 1; v1 <= k; v1++)
                    {
                        m_SavedMeans[g - 1][v1 - 1] = Module1.gSem.GetSampleMean(v1, g);
                        for (int v2 = 1; v2 <= v1; v2++)
                        {
                            m_SavedCovariances[g - 1][i++] = Module1.gSem.GetSampleCovariance(v1, v2, g);
                        }
                    }
                }
            }
            else
            {
                // Restoring depends on a save made earlier; both calls rely on the same number of
                // groups.
                for (int g = 1; g <= nGroups; g++)
                {
                    Module1.gSem.PutSampleMomentsPacked(m_SavedCovariances[g - 1], m_SavedMeans[g - 1], g);
                }
            }
        }

        /// <summary>
        /// The number of observed variables is taken as the column count of the group's implied
        /// covariance matrix.
        /// </summary>
        private static int NumberOfObservedVariables(int group)
        {
            return Module1.gSem.NumberOfColumns(ZenraraEngine.TMatrixID.ImpliedCovariances, group);
        }

        /// <summary>
        /// Evaluates the model at the present parameter values (evalError), replaces the sample
        /// moments by those of a simulated replicate data set, and evaluates again: simulatedError
        /// and the replicate's fit.
        /// </summary>
        private void EvaluateReplicate(ref int evalError, ref int simulatedError, ref double simulatedFit)
        {
            double fit = 0;
            // simulatedError starts at 1, so an early return after a failed first evaluation also
            // marks the replicate as failed.
            simulatedError = 1;
            // The first evaluation fills the implied moments at this draw, which the simulators
            // read. Its fit is not used, since the data's fit comes from AuxiliaryArchive.
            Module1.gSem.EvaluateEx0(ref evalError, ref fit);
            if (evalError != 0)
            {
                return;
            }
            if (Module1.gbImpute)
            {
                SimulateMomentsFromGibbsGroups();
            }
            else
            {
                SimulateMomentsFromEstimates();
            }
            Module1.gSem.EvaluateEx0(ref simulatedError, ref simulatedFit);
        }

        /// <summary>Replicate moments from the implied moments in the data's order, with the imputed groups' sizes.</summary>
        private void SimulateMomentsFromGibbsGroups()
        {
            for (int g = 1; g <= Module1.gSem.NumberOfGroups(); g++)
            {
                double[] means = null, covariances = null;
                Module1.VariablePermuter[g].GetMeansAsVectorBase0(ref means);
                Module1.VariablePermuter[g].GetCovariancesAsVectorBase0(ref covariances);
                // The variable count and sample size come from the imputation's Gibbs group g, not
                // from the data file.
                int k = PImputerMC.CGibbsGroup.GetGibbsGroupB1(g).GetNVariables();
                int n = PImputerMC.CGibbsGroup.GetGibbsGroupB1(g).GetSampleSize();
                // RandomMoments replaces the population's moments by those of the simulated cases.
                Module1.ARand.RandomMoments(covariances, means, k, n);
                Module1.VariablePermuter[g].PutVectorsOfSampleMoments_Base0(covariances, means);
            }
        }

        /// <summary>Replicate moments from the implied covariances and means, with the data files' sizes.</summary>
        private void SimulateMomentsFromEstimates()
        {
            for (int g = 1; g <= Module1.gSem.NumberOfGroups(); g++)
            {
                double[] covariances = null;
                double[,] impliedMeans = null;
                // Packing is turned on only for the covariance request, so they arrive as a packed
                // vector, and turned off again so the means arrive as a matrix.
                Module1.gSem.PackSymmetricEstimates(true);
                Module1.gSem.GetEstimates(ZenraraEngine.TMatrixID.ImpliedCovariances, ref covariances, g);
                Module1.gSem.PackSymmetricEstimates(false);
                Module1.gSem.GetEstimates(ZenraraEngine.TMatrixID.ImpliedMeans, ref impliedMeans, g);
                int k = NumberOfObservedVariables(g);
                double[] means = new double[k];
                // Row 0 of the implied-means matrix holds the means of the k observed variables.
                for (int i = 0; i < k; i++)
                {
                    means[i] = impliedMeans[0, i];
                }
                // The replicate uses the data file's case count for group g, so it has the same
                // size as the observed data.
                Module1.ARand.RandomMoments(covariances, means, k, Module1.gSem.DataFileNCases(g));
                Module1.gSem.PutSampleMomentsPacked(covariances, means, g);
            }
        }

        #endregion
    }
}
