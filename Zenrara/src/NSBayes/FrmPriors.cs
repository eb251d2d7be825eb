/*
 * Edits, one parameter at a time, the prior settings stored on the shared Module1.Parameters
 * objects. Selecting a list entry runs ShowParameter, which checks the family option and calls
 * ShowValues to fill the two boxes. Checking another option only previews that family's stored
 * values. Apply parses and checks the boxes, writes them to the parameter and then calls
 * PriorChanged; Default does the same with fixed values. Module1.Prior calls PrefabPrior once the
 * custom prior's first result is -1. A user close only hides the window, so the same instance and
 * its settings stay in use.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using ClassLibrary1;

namespace Zenrara.NSBayes
{
    /// <summary>
    /// The prior distribution of each parameter (uniform, normal, or a custom shape read from the
    /// prior file) and the Dirichlet parameters of the group-membership probabilities. The prior
    /// used by the sampler is PrefabPrior, the product of the parameters' prior densities.
    /// Applying a change restarts the sampler, because the archived draws no longer follow the
    /// posterior.
    /// </summary>
    public class FrmPriors : Form
    {
        internal ListBox ListParameters;
        internal RadioButton optionUniform;
        internal RadioButton optionNormal;
        internal RadioButton optionCustom;
        internal TextBox txtValue1;
        internal TextBox txtValue2;
        internal Label lblValue1;
        internal Label lblValue2;
        internal Button cmdApply;
        internal Button cmdDefault;
        internal Button cmdClose;

        public FrmPriors()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            ListParameters = new ListBox();
            optionUniform = new RadioButton();
            optionNormal = new RadioButton();
            optionCustom = new RadioButton();
            txtValue1 = new TextBox();
            txtValue2 = new TextBox();
            lblValue1 = new Label();
            lblValue2 = new Label();
            cmdApply = new Button();
            cmdDefault = new Button();
            cmdClose = new Button();
            SuspendLayout();
            ListParameters.Location = new Point(8, 8);
            ListParameters.Size = new Size(200, 220);
            ListParameters.Name = "ListParameters";
            ListParameters.SelectedIndexChanged += ListParameters_SelectedIndexChanged;
            RadioButton[] options = { optionUniform, optionNormal, optionCustom };
            string[] captions = { "Uniform", "Normal", "Custom" };
            for (int i = 0; i < options.Length; i++)
            {
                options[i].Location = new Point(220, 8 + i * 24);
                options[i].Size = new Size(160, 22);
                options[i].Name = "option" + captions[i];
                options[i].Text = Rr.NoTranslate(captions[i]);
                options[i].CheckedChanged += Option_CheckedChanged;
                Controls.Add(options[i]);
            }
            lblValue1.Location = new Point(220, 90);
            lblValue1.Size = new Size(90, 20);
            txtValue1.Location = new Point(310, 88);
            txtValue1.Size = new Size(100, 20);
            txtValue1.Name = "txtValue1";
            lblValue2.Location = new Point(220, 116);
            lblValue2.Size = new Size(90, 20);
            txtValue2.Location = new Point(310, 114);
            txtValue2.Size = new Size(100, 20);
            txtValue2.Name = "txtValue2";
            Button[] buttons = { cmdApply, cmdDefault, cmdClose };
            string[] buttonCaptions = { "Apply", "Default", "Close" };
            for (int i = 0; i < buttons.Length; i++)
            {
                buttons[i].Location = new Point(220 + i * 66, 200);
                buttons[i].Size = new Size(62, 25);
                buttons[i].Name = "cmd" + buttonCaptions[i];
                buttons[i].Text = Rr.NoTranslate(buttonCaptions[i]);
                Controls.Add(buttons[i]);
            }
            cmdApply.Click += CmdApply_Click;
            cmdDefault.Click += CmdDefault_Click;
            cmdClose.Click += CmdClose_Click;
            Controls.Add(ListParameters);
            Controls.Add(lblValue1);
            Controls.Add(txtValue1);
            Controls.Add(lblValue2);
            Controls.Add(txtValue2);
            ClientSize = new Size(424, 236);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            ShowInTaskbar = false;
            Name = "frmPriors";
            Text = Rr.NoTranslate("Prior");
            Load += FrmPriors_Load;
            FormClosing += FrmPriors_FormClosing;
            ResumeLayout(false);
        }

        /// <summary>The prior density of the parameter vector xB1[1..n], up to a constant: the product of each parameter's prior density.</summary>
        public double PrefabPrior(double[] xB1, int n)
        {
            // Starting at 1 means an empty range (n of 0) gives a density of 1.
            double result = 1.0;
            // Parameters is one-based, like xB1. Once the product reaches 0 no later factor can
            // change it, so the remaining densities are skipped.
            for (int j = 1; j <= n && result != 0.0; j++)
            {
                result *= Module1.Parameters[j].Density(xB1[j]);
            }
            return result;
        }

        private CParameter SelectedParameter()
        {
            // List entry k holds parameter k + 1, because the list is filled from Parameters[1].
            // With nothing selected (index -1) there is no parameter.
            return ListParameters.SelectedIndex < 0 ? null : Module1.Parameters[ListParameters.SelectedIndex + 1];
        }

        private static bool IsMembershipProbability(int indexB1)
        {
            // Indexes 1..gNParam are model parameters, and the ones after them up to gNParamPlus
            // are group-membership Dirichlet parameters. Example: with gNParam 5, groups 1 and 2
            // map to indexes 6 and 7 (DirichletParameterNumberFromGroupNumber).
            return indexB1 > Module1.gNParam;
        }

        private void FrmPriors_Load(object sender, EventArgs e)
        {
            try
            {
                Su.RestoreFormLocationSize(this, CConfig.BayesConfiguration.PriorRectangle);
                // The list is rebuilt on every Load, with one entry per parameter, membership
                // entries included.
                ListParameters.Items.Clear();
                for (int j = 1; j <= Module1.gNParamPlus; j++)
                {
                    ListParameters.Items.Add(Module1.Parameters[j].NameOrFabricatedName());
                }
                if (ListParameters.Items.Count > 0)
                {
                    // Selecting the first entry raises SelectedIndexChanged, which fills the
                    // options and boxes for it.
                    ListParameters.SelectedIndex = 0;
                }
                Rr.LocalizeControls(this);
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        private void FrmPriors_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                // The position is saved on every close, before the reason is checked, so it is
                // also kept when the application shuts down.
                CConfig.BayesConfiguration.PriorRectangle = new Rectangle(Left, Top, Width, Height);
                // The window is kept for the rest of the analysis; closing only hides it.
                if (e.CloseReason == CloseReason.UserClosing)
                {
                    // Other close reasons, such as the application exiting, let the form close
                    // normally.
                    e.Cancel = true;
                    Hide();
                }
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        private void ListParameters_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                ShowParameter();
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        private void Option_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                // CheckedChanged fires for the option being cleared as well as for the one being
                // checked. Only the checked one acts, so the boxes are filled once per change.
                if (((RadioButton)sender).Checked)
                {
                    // Shows the stored values of the newly chosen family without changing the
                    // parameter's own family, which only Apply writes.
                    ShowValues(FamilyFromOptions(), SelectedParameter());
                }
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        private CParameter.EPriorFamily FamilyFromOptions()
        {
            // With no option checked, as for a membership entry, the result is Uniform.
            return optionNormal.Checked ? CParameter.EPriorFamily.Normal
                : optionCustom.Checked ? CParameter.EPriorFamily.Custom : CParameter.EPriorFamily.Uniform;
        }

        private void ShowParameter()
        {
            CParameter p = SelectedParameter();
            if (p == null)
            {
                return;
            }
            bool membership = IsMembershipProbability(ListParameters.SelectedIndex + 1);
            optionUniform.Enabled = !membership;
            optionNormal.Enabled = !membership;
            // A custom shape comes from the prior file; it can be kept or replaced here.
            optionCustom.Enabled = !membership && p.CustomNSegments > 0;
            if (membership)
            {
                // All three options are left unchecked. The Dirichlet value uses only the first
                // box.
                optionUniform.Checked = optionNormal.Checked = optionCustom.Checked = false;
                lblValue1.Text = Rr.NoTranslate("Dirichlet");
                txtValue1.Text = Format(p.DirichletParameter);
                lblValue2.Text = "";
                txtValue2.Text = "";
                txtValue1.Enabled = true;
                txtValue2.Enabled = false;
                return;
            }
            // Setting Checked here raises Option_CheckedChanged, which also fills the boxes. The
            // ShowValues call below repeats that for the stored family.
            optionUniform.Checked = p.PriorFamily == CParameter.EPriorFamily.Uniform;
            optionNormal.Checked = p.PriorFamily == CParameter.EPriorFamily.Normal;
            optionCustom.Checked = p.PriorFamily == CParameter.EPriorFamily.Custom;
            ShowValues(p.PriorFamily, p);
        }

        private void ShowValues(CParameter.EPriorFamily family, CParameter p)
        {
            if (p == null)
            {
                return;
            }
            // Both boxes are re-enabled first, because the Custom case and a membership entry
            // leave them disabled.
            txtValue1.Enabled = true;
            txtValue2.Enabled = true;
            switch (family)
            {
                case CParameter.EPriorFamily.Normal:
                    lblValue1.Text = Module1.STR_MEAN();
                    lblValue2.Text = Module1.STR_SD();
                    txtValue1.Text = Format(p.NormalMean);
                    txtValue2.Text = Format(p.NormalSD);
                    break;
                case CParameter.EPriorFamily.Custom:
                    lblValue1.Text = Module1.STR_MIN();
                    lblValue2.Text = Module1.STR_MAX();
                    txtValue1.Text = Format(p.CustomLowerBound);
                    txtValue2.Text = Format(p.CustomUpperBound);
                    // Custom bounds come from the prior file and are shown read-only.
                    txtValue1.Enabled = false;
                    txtValue2.Enabled = false;
                    break;
                default:
                    lblValue1.Text = Module1.STR_MIN();
                    lblValue2.Text = Module1.STR_MAX();
                    txtValue1.Text = Format(p.UniformLowerBound);
                    txtValue2.Text = Format(p.UniformUpperBound);
                    break;
            }
        }

        private static string Format(double x)
        {
            // Apply parses with the same current culture, so the shown decimal separator is the
            // one expected back.
            return x.ToString("G", CultureInfo.CurrentCulture);
        }

        private void CmdApply_Click(object sender, EventArgs e)
        {
            try
            {
                CParameter p = SelectedParameter();
                if (p == null)
                {
                    return;
                }
                if (IsMembershipProbability(ListParameters.SelectedIndex + 1))
                {
                    double a = double.Parse(txtValue1.Text, CultureInfo.CurrentCulture);
                    // A Dirichlet parameter must be positive, so 0 and negative values are
                    // rejected.
                    if (a <= 0)
                    {
                        throw new FormatException();
                    }
                    p.DirichletParameter = a;
                }
                else
                {
                    CParameter.EPriorFamily family = FamilyFromOptions();
                    // Every value is parsed and checked before any field is written, so rejected
                    // input leaves the parameter as it was.
                    if (family == CParameter.EPriorFamily.Normal)
                    {
                        double m = double.Parse(txtValue1.Text, CultureInfo.CurrentCulture);
                        double sd = double.Parse(txtValue2.Text, CultureInfo.CurrentCulture);
                        // The standard deviation must be positive.
                        if (sd <= 0)
                        {
                            throw new FormatException();
                        }
                        p.NormalMean = m;
                        p.NormalSD = sd;
                    }
                    else if (family == CParameter.EPriorFamily.Uniform)
                    {
                        double lo = double.Parse(txtValue1.Text, CultureInfo.CurrentCulture);
                        double hi = double.Parse(txtValue2.Text, CultureInfo.CurrentCulture);
                        // Written as !(hi > lo), so equal bounds and a NaN bound are both
                        // rejected.
                        if (!(hi > lo))
                        {
                            throw new FormatException();
                        }
                        p.UniformLowerBound = lo;
                        p.UniformUpperBound = hi;
                    }
                    // For Custom no box is read; only the family is switched back to the custom
                    // shape from the prior file.
                    p.PriorFamily = family;
                }
                // Reached for every accepted change, even one that stores the same values again.
                PriorChanged();
            }
            catch (FormatException)
            {
                // Entries that do not parse or that fail the checks above end here, and the
                // parameter has not been changed.
                Su.WinformsErrorMessageBox(Rr.NoTranslate("Please enter valid numbers."));
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        private void CmdDefault_Click(object sender, EventArgs e)
        {
            try
            {
                CParameter p = SelectedParameter();
                if (p == null)
                {
                    return;
                }
                // Both kinds of setting are reset whatever the entry is: the default uniform range
                // and a Dirichlet parameter of 1.
                p.PriorFamily = CParameter.EPriorFamily.Uniform;
                p.UniformLowerBound = CParameter.DefaultLowerBound;
                p.UniformUpperBound = CParameter.DefaultUpperBound;
                p.DirichletParameter = 1.0;
                // Refreshes the options and boxes before PriorChanged, so the shown values match
                // the reset.
                ShowParameter();
                PriorChanged();
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>A non-default prior rules out the Hamiltonian samplers, and the draws made so far followed the old prior.</summary>
        private void PriorChanged()
        {
            CMetropolisAlgorithmChooser.SetFinalChoiceForAlgorithm();
            Module1.gWasReset = true;
        }

        private void CmdClose_Click(object sender, EventArgs e)
        {
            // Hides rather than closes, like a user close in FrmPriors_FormClosing, so the form
            // stays available.
            Hide();
        }
    }
}
