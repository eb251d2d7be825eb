/*
 * Fills the controls from CConfig.BayesConfiguration while m_Loading is true, then wraps each
 * numeric text box in a CTextBoxInteger or CTextBoxDecimal with its bounds, whose Change event
 * parses the box and writes the setting back. Check boxes and radio buttons write from their own
 * handlers; both routes pass through Store, so events raised while filling write nothing. Display
 * settings then refresh the main grid, and the admissibility, stability and sampler settings call
 * TargetChanged. Closing adds the selected tab and window bounds before the file is written.
 * DefInstance keeps one shared window, rebuilt once the old one is disposed.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using ClassLibrary1;

namespace Zenrara.NSBayes
{
    /// <summary>
    /// The Bayesian options window: the controls laid out by InitializeComponent (frmOptions.cs),
    /// bound to CConfig.BayesConfiguration. Every change is stored at once; the configuration file
    /// is written when the window closes. Tabs: Display (which statistics the tables show and the
    /// credible interval's level), MCMC (proposal scale, Hamiltonian step size and steps, EM
    /// difficulty, and the default values), Convergence (criterion, batches, burn-in, proposal
    /// scale, initial thinning, Metropolis steps), Burn-in, the other samplers and the proposal
    /// taken from the draws so far, Admissibility, Snapshot, and Advanced (Gibbs steps, sample
    /// split, the largest number of retained draws now and for the next analysis, pausing).
    /// </summary>
    public partial class FrmOptions : Form
    {
        private IContainer components;
        internal ToolTip ToolTip1;
        internal Button cmdClose, cmdMcmcOption, cmdTest, cmdUpdateProposal;
        internal CheckBox chkAdmissibility, chkStability, chkAutomaticDiscard, chkAdvanced1, chkAdvanced2;
        internal CheckBox chkDisplay1, chkDisplay2, chkDisplay3, chkDisplay4, chkDisplay5, chkDisplay6, chkDisplay7, chkDisplay8, chkDisplay9, chkDisplay10;
        /// <summary>
        /// Passed to both wrapper classes through their static SetErrorProvider at load, before any
        /// wrapper is built.
        /// </summary>
        internal ErrorProvider errorProvider;
        internal Label Label1, Label3, Label8, Label9, Label10, Label11, Label12, Label14;
        internal Label lblConvergence2, lblConvergence5, lblConvergence6, lblDisplay, lblMcmc2, lblMcmc3, lblMcmc4;
        internal RadioButton optionMetropolisAlgorithm_RandomWalk, optionMetropolisAlgorithm_Independence, optionMetropolisAlgorithm_Langevin, optionMetropolisAlgorithm_SuperLangevin;
        internal RadioButton optionMetropolisAlgorithm_Other1, optionMetropolisAlgorithm_Other2, optionMetropolisAlgorithm_Other3;
        internal RadioButton optionSnapshotRule_Manual, optionSnapshotRule_Observations, optionSnapshotRule_Seconds;
        internal TabControl tabControl;
        internal TabPage tabDisplay, tabMcmc, TabPage3, tabBurnIn, TabPage2, tabAdmissibility, tabSnapshot, tabAdvanced;
        internal TextBox txtAdvanced1, txtAdvanced2, txtAdvanced3, txtAdvanced4;
        internal TextBox txtConvergence1, txtConvergence2, txtConvergence3, txtConvergence4, txtConvergence5, txtConvergence6;
        internal TextBox txtDisplay, txtMcmc1, txtMcmc2, txtMcmc3, txtMcmc4, txtSnapshotObservations, txtSnapshotSeconds;

        /// <summary>True while the controls are being filled from the configuration, so their events store nothing.</summary>
        private bool m_Loading = true;

        /// <summary>
        /// Backing field of DefInstance; null until first read.
        /// </summary>
        private static FrmOptions m_DefInstance;

        /// <summary>
        /// The getter builds a new window when none is held or the held one is disposed, so callers
        /// never receive a disposed form; the setter can replace or clear the held one, and a
        /// cleared one is rebuilt on the next read.
        /// </summary>
        public static FrmOptions DefInstance
        {
            get
            {
                if (m_DefInstance == null || m_DefInstance.IsDisposed)
                {
                    m_DefInstance = new FrmOptions();
                }
                return m_DefInstance;
            }
            set
            {
                m_DefInstance = value;
            }
        }

        public FrmOptions()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Disposes the designer's component container only on an explicit dispose, not from a
        /// finalizer, then lets the base form dispose its controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Read anew at every use, so each store goes to whatever object CConfig.BayesConfiguration
        /// holds at that moment.
        /// </summary>
        private static CConfig Persist
        {
            get { return CConfig.BayesConfiguration; }
        }

        private void frmOptions_Load(object sender, EventArgs e)
        {
            // Set again here, not only by the field initializer, so the guard is on before
            // ShowOptions raises any control event.
            m_Loading = true;
            try
            {
                // Must come before the Bind calls: each wrapper takes its starting value from its
                // box's text, so the text has to hold the configured value first; the check box
                // and radio events this raises write nothing while m_Loading is true.
                ShowOptions();
                // Set before any wrapper below is built.
                CTextBoxInteger.SetErrorProvider(errorProvider);
                CTextBoxDecimal.SetErrorProvider(errorProvider);
                // Serves as an open upper bound for the decimal boxes that have no real maximum.
                decimal max = decimal.MaxValue;
                // The upper bound is MaxRetain as read now; a larger count typed into txtAdvanced4
                // does not widen it while this window stays open.
                BindInteger(txtSnapshotObservations, 1, Persist.MaxRetain, () => Persist.SnapshotEveryObservation = IntegerIn(txtSnapshotObservations));
                BindInteger(txtSnapshotSeconds, 1, int.MaxValue, () => Persist.SnapshotEverySecond = IntegerIn(txtSnapshotSeconds));
                // Both boxes show the one proposal scale; each writes it and copies its text into
                // the other, so the MCMC and Convergence tabs show the same value.
                BindDecimal(txtMcmc1, Module1.MinimumProposalScale(), Module1.MaximumProposalScale(), () => SetProposalScale(txtMcmc1, txtConvergence4));
                BindDecimal(txtConvergence4, Module1.MinimumProposalScale(), Module1.MaximumProposalScale(), () => SetProposalScale(txtConvergence4, txtMcmc1));
                BindDecimal(txtMcmc2, 0.01M, max, () => Persist.HamiltonianEpsilon = DoubleIn(txtMcmc2));
                BindInteger(txtMcmc3, 1, int.MaxValue, () => Persist.HamiltonianSteps = IntegerIn(txtMcmc3));
                BindInteger(txtMcmc4, 1, 10, () => Persist.Difficulty = IntegerIn(txtMcmc4));
                BindDecimal(txtConvergence1, 1M, max, () => Persist.Converge1 = DoubleIn(txtConvergence1));
                BindInteger(txtConvergence2, 5, int.MaxValue, () => Persist.BayesNBatches = IntegerIn(txtConvergence2));
                BindInteger(txtConvergence3, Module1.MinimumForBurnin(), Module1.MaximumForBurnin(), () => Persist.BurnIn = IntegerIn(txtConvergence3));
                BindInteger(txtConvergence5, 1, int.MaxValue, () => Persist.InitialThinningRatio = IntegerIn(txtConvergence5));
                BindInteger(txtConvergence6, 1, int.MaxValue, () => Persist.MetropolisSteps = IntegerIn(txtConvergence6));
                BindInteger(txtAdvanced1, 1, int.MaxValue, () => Persist.GibbsSteps = IntegerIn(txtAdvanced1));
                BindInteger(txtAdvanced2, 1, int.MaxValue, () => Persist.SampleSplit = IntegerIn(txtAdvanced2));
                // Writes Module1.gNewMaxRetain rather than the configuration; ShowOptions shows
                // that pending value on later openings while it is above zero.
                BindInteger(txtAdvanced4, Module1.MinimumForMaxRetain(), int.MaxValue, () => Module1.gNewMaxRetain = IntegerIn(txtAdvanced4));
                // Stores the level first, then refreshes the main grid, the same order the display
                // check boxes use.
                BindDecimal(txtDisplay, Module1.MinimumConfidenceLevel(), Module1.MaximumConfidenceLevel(), () => { Persist.ConfidenceLevel = DoubleIn(txtDisplay); DisplayChanged(); });
                // The largest number of retained draws of this analysis is shown; a new one takes effect in the next analysis.
                txtAdvanced3.Enabled = false;
                // This sampler is not implemented (CPoint reports so at every step).
                optionMetropolisAlgorithm_Other3.Enabled = false;
                // A saved tab index outside the current tabs, such as -1 or one past the last,
                // leaves the default tab selected.
                if (Persist.OptionsCurrTab >= 0 && Persist.OptionsCurrTab < tabControl.TabCount)
                {
                    tabControl.SelectedIndex = Persist.OptionsCurrTab;
                }
                // Runs while m_Loading is still true, so any control event it raises writes
                // nothing.
                Rr.LocalizeControls(this);
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
            // Cleared after the catch, so even a load that failed part way leaves the window
            // writing later changes.
            m_Loading = false;
        }

        /// <summary>
        /// Builds a bounded integer wrapper around the box, starting from the box's current text,
        /// and routes its Change through Store so the m_Loading guard applies.
        /// </summary>
        private void BindInteger(TextBox tb, int lower, int upper, Action store)
        {
            new CTextBoxInteger(tb, lower, upper, IntegerIn(tb)).Change += () => Store(store);
        }

        private void BindDecimal(TextBox tb, decimal lower, decimal upper, Action store)
        {
            // The starting value goes through double before decimal; Convert.ToDecimal(double)
            // keeps at most 15 significant digits, so a box holding 0.7 starts at 0.7M.
            new CTextBoxDecimal(tb, lower, upper, Convert.ToDecimal(DoubleIn(tb))).Change += () => Store(store);
        }

        /// <summary>
        /// The one gate for every write in this form: while m_Loading is true the action is
        /// dropped, not queued, so nothing set during loading is replayed later.
        /// </summary>
        private void Store(Action store)
        {
            if (!m_Loading)
            {
                store();
            }
        }

        /// <summary>
        /// Convert.ToInt32 parses with the current culture and throws on text that is not a whole
        /// number, such as "2.5" or an empty box, and on values beyond the int range.
        /// </summary>
        private static int IntegerIn(TextBox tb)
        {
            return Convert.ToInt32(tb.Text);
        }

        private static double DoubleIn(TextBox tb)
        {
            // Parsing with the current culture matches ShowOptions, which writes the values with
            // ToString in that same culture, so "0,7" reads back as 0.7 under a culture whose
            // decimal separator is a comma.
            return Convert.ToDouble(tb.Text);
        }

        /// <summary>
        /// The value is stored before the other box's text is changed.
        /// </summary>
        private static void SetProposalScale(TextBox from, TextBox other)
        {
            Persist.ProposalScale = DoubleIn(from);
            other.Text = from.Text;
        }

        /// <summary>
        /// display and shown are paired by index, so both must list the ten statistics in the same
        /// order (mean, SE, SD, CS, median, credible interval, skewness, kurtosis, min/max,
        /// parameter name), which is also the order of the chkDisplay handlers at the end.
        /// </summary>
        private void ShowOptions()
        {
            CheckBox[] display = { chkDisplay1, chkDisplay2, chkDisplay3, chkDisplay4, chkDisplay5, chkDisplay6, chkDisplay7, chkDisplay8, chkDisplay9, chkDisplay10 };
            bool[] shown = { Persist.CheckMean, Persist.CheckSE, Persist.CheckSD, Persist.CheckCS, Persist.CheckMedian, Persist.CheckCredibleInterval, Persist.CheckSkewness, Persist.CheckKurtosis, Persist.CheckMinMax, Persist.CheckParameterName };
            for (int i = 0; i < display.Length; i++)
            {
                display[i].Checked = shown[i];
            }
            txtDisplay.Text = Persist.ConfidenceLevel.ToString();
            txtMcmc1.Text = Persist.ProposalScale.ToString();
            txtConvergence4.Text = Persist.ProposalScale.ToString();
            txtMcmc2.Text = Persist.HamiltonianEpsilon.ToString();
            txtMcmc3.Text = Persist.HamiltonianSteps.ToString();
            txtMcmc4.Text = Persist.Difficulty.ToString();
            txtConvergence1.Text = Persist.Converge1.ToString();
            txtConvergence2.Text = Persist.BayesNBatches.ToString();
            txtConvergence3.Text = Persist.BurnIn.ToString();
            txtConvergence5.Text = Persist.InitialThinningRatio.ToString();
            txtConvergence6.Text = Persist.MetropolisSteps.ToString();
            txtAdvanced1.Text = Persist.GibbsSteps.ToString();
            txtAdvanced2.Text = Persist.SampleSplit.ToString();
            // The current largest retained count; its box is disabled at load, so it is shown
            // only.
            txtAdvanced3.Text = Persist.MaxRetain.ToString();
            // The pending value is shown when gNewMaxRetain is above zero, otherwise the current
            // one: gNewMaxRetain 0 with MaxRetain 5000 shows 5000, while gNewMaxRetain 8000 shows
            // 8000.
            txtAdvanced4.Text = (Module1.gNewMaxRetain > 0 ? Module1.gNewMaxRetain : Persist.MaxRetain).ToString();
            txtSnapshotObservations.Text = Persist.SnapshotEveryObservation.ToString();
            txtSnapshotSeconds.Text = Persist.SnapshotEverySecond.ToString();
            chkAutomaticDiscard.Checked = Persist.AutomaticDiscard;
            chkAdmissibility.Checked = Persist.CheckAdmissibility;
            chkStability.Checked = Persist.CheckStability;
            chkAdvanced1.Checked = Persist.PauseUponSnapshot;
            chkAdvanced2.Checked = Persist.StartPaused;
            // Rule 0 is manual, 1 by observations, 2 by seconds; any other stored value leaves all
            // three buttons unchecked.
            optionSnapshotRule_Manual.Checked = Persist.SnapshotRule == 0;
            optionSnapshotRule_Observations.Checked = Persist.SnapshotRule == 1;
            optionSnapshotRule_Seconds.Checked = Persist.SnapshotRule == 2;
            // Enables only the box that belongs to the checked rule.
            EnableSnapshotBoxes();
            // Set last; the event this raises writes nothing while m_Loading is true.
            AlgorithmOption(Persist.MetropolisAlgorithm).Checked = true;
        }

        /// <summary>
        /// Any value not listed, RandomWalk included, falls to the default and maps to the
        /// random-walk button.
        /// </summary>
        private RadioButton AlgorithmOption(CBayesPersist.ALG algorithm)
        {
            switch (algorithm)
            {
                case CBayesPersist.ALG.Independence: return optionMetropolisAlgorithm_Independence;
                case CBayesPersist.ALG.Langevin: return optionMetropolisAlgorithm_Langevin;
                case CBayesPersist.ALG.SuperLangevin: return optionMetropolisAlgorithm_SuperLangevin;
                case CBayesPersist.ALG.Hamiltonian: return optionMetropolisAlgorithm_Other1;
                case CBayesPersist.ALG.HamiltonianR: return optionMetropolisAlgorithm_Other2;
                case CBayesPersist.ALG.RandomWalkRescaled: return optionMetropolisAlgorithm_Other3;
                default: return optionMetropolisAlgorithm_RandomWalk;
            }
        }

        /// <summary>
        /// Under the manual rule both boxes are disabled.
        /// </summary>
        private void EnableSnapshotBoxes()
        {
            txtSnapshotObservations.Enabled = optionSnapshotRule_Observations.Checked;
            txtSnapshotSeconds.Enabled = optionSnapshotRule_Seconds.Checked;
        }

        /// <summary>The posterior being sampled changed: the sampler choice is made again and the draws start over.</summary>
        private static void TargetChanged()
        {
            CMetropolisAlgorithmChooser.SetFinalChoiceForAlgorithm();
            Module1.gWasReset = true;
        }

        /// <summary>
        /// Skipped when no main window exists.
        /// </summary>
        private static void DisplayChanged()
        {
            if (Module1.gMainForm != null)
            {
                Module1.gMainForm.RefreshGrid();
            }
        }

        private void frmOptions_Closed(object sender, EventArgs e)
        {
            try
            {
                Persist.OptionsCurrTab = tabControl.SelectedIndex;
                // Keeps the window's outer bounds, recorded before the configuration is written on
                // the next line.
                Persist.BayesOptionsRectangle = new Rectangle(Left, Top, Width, Height);
                CConfig.WriteConfiguration();
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        private void frmOptions_KeyUp(object sender, KeyEventArgs e)
        {
            HelpHelper.KeyUpHelpGEHandler(this, "ba-op-", e);
        }

        private void cmdClose_Click(object sender, EventArgs e)
        {
            try
            {
                // Leaving a text box stores its value before the window closes.
                ValidateChildren();
                Close();
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>The button is never shown.</summary>
        private void cmdTest_Click(object sender, EventArgs e)
        {
        }

        /// <summary>The MCMC defaults: difficulty 3, proposal scale 0.7, Hamiltonian step size 0.15 and 15 steps, random walk.</summary>
        private void cmdMcmcOption_Click(object sender, EventArgs e)
        {
            // Each default is written to the configuration before its box is filled, and the
            // proposal scale fills both of its boxes.
            try
            {
                Persist.Difficulty = 3;
                txtMcmc4.Text = Persist.Difficulty.ToString();
                Persist.ProposalScale = 0.7;
                txtMcmc1.Text = Persist.ProposalScale.ToString();
                txtConvergence4.Text = Persist.ProposalScale.ToString();
                Persist.HamiltonianEpsilon = 0.15;
                txtMcmc2.Text = Persist.HamiltonianEpsilon.ToString();
                Persist.HamiltonianSteps = 15;
                txtMcmc3.Text = Persist.HamiltonianSteps.ToString();
                // The sampler is not written to the configuration here; setting Checked on a
                // button that is already checked raises no CheckedChanged.
                optionMetropolisAlgorithm_RandomWalk.Checked = true;
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// Takes the proposal distribution from the draws after burn-in: their means and
        /// covariances become the baseline of the random walk and independence samplers. Nothing
        /// happens before a snapshot holds three such draws, or when the archive also holds group
        /// membership probabilities.
        /// </summary>
        private void cmdUpdateProposal_Click(object sender, EventArgs e)
        {
            try
            {
                int burnIn = Persist.BurnIn;
                // Any of three conditions ends the click with nothing changed. Example: BurnIn
                // 1000 and gNSnapshot 1002 leave 2 draws after burn-in, fewer than 3, so it
                // returns.
                if (Module1.gMetro == null || Module1.gNSnapshot - burnIn < 3 || Module1.gNParamPlus != Module1.gNParam)
                {
                    return;
                }
                int n = Module1.gNParam;
                double[] means = new double[n];
                // One triangle of the symmetric n by n matrix, diagonal included, packed into a
                // flat array: n = 3 gives 3·4/2 = 6 entries.
                double[] covariances = new double[n * (n + 1) / 2];
                // Reads gNSnapshot - burnIn draws starting at position burnIn, e.g. 500 draws for
                // BurnIn 1000 and gNSnapshot 1500; a nonzero result leaves the sampler's proposal
                // as it was.
                if (Bayes2.Bayes2Class.SampleMomentsFromArray(burnIn, Module1.gNSnapshot - burnIn, n, Module1.XArchiveTpose0, covariances, means) != 0)
                {
                    return;
                }
                Module1.gMetro.SetSigma(covariances, means);
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// Only stored; unlike admissibility and stability it does not call TargetChanged.
        /// </summary>
        private void chkAutomaticDiscard_CheckStateChanged(object sender, EventArgs e)
        {
            Store(() => Persist.AutomaticDiscard = chkAutomaticDiscard.Checked);
        }

        private void chkAdmissibility_CheckedChanged(object sender, EventArgs e)
        {
            // Stores, then calls TargetChanged, as the stability box and the sampler buttons also
            // do.
            Store(() => { Persist.CheckAdmissibility = chkAdmissibility.Checked; TargetChanged(); });
        }

        private void chkStability_CheckedChanged(object sender, EventArgs e)
        {
            Store(() => { Persist.CheckStability = chkStability.Checked; TargetChanged(); });
        }

        private void chkAdvanced1_CheckedChanged(object sender, EventArgs e)
        {
            Store(() => Persist.PauseUponSnapshot = chkAdvanced1.Checked);
        }

        private void chkAdvanced2_CheckedChanged(object sender, EventArgs e)
        {
            Store(() => Persist.StartPaused = chkAdvanced2.Checked);
        }

        /// <summary>
        /// Moving the selection raises CheckedChanged on both the button losing it and the one
        /// gaining it; only the gaining one writes, so the rule is stored once, while the boxes are
        /// re-enabled on both events, even during loading.
        /// </summary>
        private void optionSnapshotRule_CheckedChanged(object sender, EventArgs e)
        {
            EnableSnapshotBoxes();
            if (((RadioButton)sender).Checked)
            {
                // Manual (0) is the fallback when neither of the other two buttons is checked.
                Store(() => Persist.SnapshotRule = optionSnapshotRule_Observations.Checked ? 1 : optionSnapshotRule_Seconds.Checked ? 2 : 0);
            }
        }

        private void optionMetropolisAlgorithm_CheckedChanged(object sender, EventArgs e)
        {
            RadioButton option = (RadioButton)sender;
            // The button losing the selection also raises this event; it is ignored.
            if (!option.Checked)
            {
                return;
            }
            // Finds the sender's enum value by running AlgorithmOption over every value; each
            // value that maps to the sender is stored in enum order, so when several match, the
            // last one stays.
            foreach (CBayesPersist.ALG algorithm in Enum.GetValues(typeof(CBayesPersist.ALG)))
            {
                if (AlgorithmOption(algorithm) == option)
                {
                    Store(() => { Persist.MetropolisAlgorithm = algorithm; TargetChanged(); });
                }
            }
        }

        /// <summary>
        /// Each display box stores its statistic and refreshes the main grid; chkDisplay1 to
        /// chkDisplay10 follow the order of the arrays in ShowOptions.
        /// </summary>
        private void chkDisplay1_CheckedChanged(object sender, EventArgs e) { Store(() => { Persist.CheckMean = chkDisplay1.Checked; DisplayChanged(); }); }
        private void chkDisplay2_CheckedChanged(object sender, EventArgs e) { Store(() => { Persist.CheckSE = chkDisplay2.Checked; DisplayChanged(); }); }
        private void chkDisplay3_CheckedChanged(object sender, EventArgs e) { Store(() => { Persist.CheckSD = chkDisplay3.Checked; DisplayChanged(); }); }
        private void chkDisplay4_CheckedChanged(object sender, EventArgs e) { Store(() => { Persist.CheckCS = chkDisplay4.Checked; DisplayChanged(); }); }
        private void chkDisplay5_CheckedChanged(object sender, EventArgs e) { Store(() => { Persist.CheckMedian = chkDisplay5.Checked; DisplayChanged(); }); }
        private void chkDisplay6_CheckedChanged(object sender, EventArgs e) { Store(() => { Persist.CheckCredibleInterval = chkDisplay6.Checked; DisplayChanged(); }); }
        private void chkDisplay7_CheckedChanged(object sender, EventArgs e) { Store(() => { Persist.CheckSkewness = chkDisplay7.Checked; DisplayChanged(); }); }
        private void chkDisplay8_CheckedChanged(object sender, EventArgs e) { Store(() => { Persist.CheckKurtosis = chkDisplay8.Checked; DisplayChanged(); }); }
        private void chkDisplay9_CheckedChanged(object sender, EventArgs e) { Store(() => { Persist.CheckMinMax = chkDisplay9.Checked; DisplayChanged(); }); }
        private void chkDisplay10_CheckedChanged(object sender, EventArgs e) { Store(() => { Persist.CheckParameterName = chkDisplay10.Checked; DisplayChanged(); }); }
    }
}
