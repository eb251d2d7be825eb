/*
 * Holds the data simulation dialog, which reads and writes the shared CConfig.DataSimulationConfig
 * object. Load fills the controls from that object, and Run checks the sample sizes, copies the
 * current choices back into it in memory, and then runs the simulator. Closing the form writes the
 * object to disk, so choices made during a session are saved only when the window closes.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using ClassLibrary1;

namespace Zenrara.NSSimulation
{
    /// <summary>
    /// The data simulation window: the sample size of each group of the path diagram, the number
    /// of samples, whether each sample gets its own file (otherwise one file holds them all, with a
    /// sample number column), and whether the observed variables only or all variables are
    /// simulated. Run fits the model and writes the samples drawn from the fitted moments
    /// (ModDataSimulate.RunModelAndWriteSamples); the choices are kept in Simlation.ZenraraConfig2.
    /// </summary>
    internal class FrmDataSimulationMain : Form
    {
        internal DataGridView GridSampleSizes;
        internal Label LabelNumberOfSamples;
        internal NumericUpDown NumberOfSamples;
        internal RadioButton OptionNumberOfFiles_Many;
        internal RadioButton OptionNumberOfFiles_One;
        internal RadioButton OptionWhichVariables_ObservedOnly;
        internal RadioButton OptionWhichVariables_All;
        internal GroupBox GroupFiles;
        internal GroupBox GroupVariables;
        internal ProgressBar ProgressBar1;
        internal Button cmdRun;
        internal Button cmdClose;
        internal SaveFileDialog SaveFileDialog1;

        private static FrmDataSimulationMain m_DefInstance;

        public static FrmDataSimulationMain DefInstance
        {
            get
            {
                // A disposed instance is replaced rather than reused, so reopening after Close
                // gives a fresh form that loads its settings again.
                if (m_DefInstance == null || m_DefInstance.IsDisposed)
                {
                    m_DefInstance = new FrmDataSimulationMain();
                }
                return m_DefInstance;
            }
        }

        public FrmDataSimulationMain()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            GridSampleSizes = new DataGridView();
            LabelNumberOfSamples = new Label();
            NumberOfSamples = new NumericUpDown();
            GroupFiles = new GroupBox();
            GroupVariables = new GroupBox();
            OptionNumberOfFiles_Many = new RadioButton();
            OptionNumberOfFiles_One = new RadioButton();
            OptionWhichVariables_ObservedOnly = new RadioButton();
            OptionWhichVariables_All = new RadioButton();
            ProgressBar1 = new ProgressBar();
            cmdRun = new Button();
            cmdClose = new Button();
            SaveFileDialog1 = new SaveFileDialog();
            ((System.ComponentModel.ISupportInitialize)GridSampleSizes).BeginInit();
            ((System.ComponentModel.ISupportInitialize)NumberOfSamples).BeginInit();
            SuspendLayout();
            GridSampleSizes.Location = new Point(12, 12);
            GridSampleSizes.Size = new Size(220, 150);
            GridSampleSizes.Name = "GridSampleSizes";
            GridSampleSizes.AllowUserToAddRows = false;
            GridSampleSizes.AllowUserToDeleteRows = false;
            GridSampleSizes.RowHeadersVisible = false;
            GridSampleSizes.Columns.Add("Group", Rr.NoTranslate("Group"));
            GridSampleSizes.Columns.Add("SampleSize", Rr.NoTranslate("Sample size"));
            GridSampleSizes.Columns[0].ReadOnly = true;
            LabelNumberOfSamples.Location = new Point(244, 14);
            LabelNumberOfSamples.Size = new Size(120, 20);
            LabelNumberOfSamples.Text = Rr.NoTranslate("Number of samples");
            NumberOfSamples.Location = new Point(370, 12);
            NumberOfSamples.Size = new Size(80, 20);
            NumberOfSamples.Minimum = 1;
            NumberOfSamples.Maximum = 100000;
            NumberOfSamples.Name = "NumberOfSamples";
            GroupFiles.Location = new Point(244, 40);
            GroupFiles.Size = new Size(206, 60);
            GroupFiles.Text = Rr.NoTranslate("Files");
            OptionNumberOfFiles_Many.Location = new Point(8, 14);
            OptionNumberOfFiles_Many.Size = new Size(190, 20);
            OptionNumberOfFiles_Many.Text = Rr.NoTranslate("One file per sample");
            OptionNumberOfFiles_One.Location = new Point(8, 34);
            OptionNumberOfFiles_One.Size = new Size(190, 20);
            OptionNumberOfFiles_One.Text = Rr.NoTranslate("All samples in one file");
            GroupFiles.Controls.Add(OptionNumberOfFiles_Many);
            GroupFiles.Controls.Add(OptionNumberOfFiles_One);
            GroupVariables.Location = new Point(244, 104);
            GroupVariables.Size = new Size(206, 60);
            GroupVariables.Text = Rr.NoTranslate("Variables");
            OptionWhichVariables_ObservedOnly.Location = new Point(8, 14);
            OptionWhichVariables_ObservedOnly.Size = new Size(190, 20);
            OptionWhichVariables_ObservedOnly.Text = Rr.NoTranslate("Observed variables only");
            OptionWhichVariables_All.Location = new Point(8, 34);
            OptionWhichVariables_All.Size = new Size(190, 20);
            OptionWhichVariables_All.Text = Rr.NoTranslate("All variables");
            GroupVariables.Controls.Add(OptionWhichVariables_ObservedOnly);
            GroupVariables.Controls.Add(OptionWhichVariables_All);
            ProgressBar1.Location = new Point(12, 172);
            ProgressBar1.Size = new Size(438, 16);
            cmdRun.Location = new Point(284, 196);
            cmdRun.Size = new Size(80, 25);
            cmdRun.Text = Rr.NoTranslate("&Run");
            cmdRun.Click += CmdRun_Click;
            cmdClose.Location = new Point(370, 196);
            cmdClose.Size = new Size(80, 25);
            cmdClose.Text = Rr.NoTranslate("&Close");
            cmdClose.DialogResult = DialogResult.Cancel;
            Controls.AddRange(new Control[] { GridSampleSizes, LabelNumberOfSamples, NumberOfSamples, GroupFiles, GroupVariables, ProgressBar1, cmdRun, cmdClose });
            CancelButton = cmdClose;
            ClientSize = new Size(462, 230);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            Name = "frmDataSimulationMain";
            Text = Rr.NoTranslate("Data Simulation");
            Load += FrmDataSimulationMain_Load;
            FormClosed += FrmDataSimulationMain_FormClosed;
            ((System.ComponentModel.ISupportInitialize)GridSampleSizes).EndInit();
            ((System.ComponentModel.ISupportInitialize)NumberOfSamples).EndInit();
            ResumeLayout(false);
        }

        /// <summary>With all samples in one file, a column tells the samples apart.</summary>
        public bool SampleNumberVariable()
        {
            return !OptionNumberOfFiles_Many.Checked;
        }

        /// <summary>Shows that step i of n is done.</summary>
        public void Flood(int i, int n)
        {
            // Maximum is at least 1 so that n = 0 still gives a valid bar. Value is clamped into
            // 0..Maximum, so Flood(7, 5) shows 5 of 5 instead of throwing. DoEvents lets the bar
            // repaint during a long run.
            ProgressBar1.Maximum = Math.Max(n, 1);
            ProgressBar1.Value = Math.Max(0, Math.Min(i, ProgressBar1.Maximum));
            Application.DoEvents();
        }

        private void FrmDataSimulationMain_Load(object sender, EventArgs e)
        {
            try
            {
                CConfig config = CConfig.DataSimulationConfig;
                GridSampleSizes.Rows.Clear();
                // At least one row is shown even when NGroups is 0. Groups with no saved size
                // start at "500", so with three groups and two saved sizes, row 3 shows 500.
                for (int g = 1; g <= Math.Max(Pd.NGroups, 1); g++)
                {
                    string size = g <= config.SampleSizes.Count ? config.SampleSizes[g - 1] : "500";
                    GridSampleSizes.Rows.Add(g.ToString(), size);
                }
                // NumericUpDown.Value throws outside Minimum..Maximum, so the saved count is
                // clamped first. A saved 0 shows as 1.
                NumberOfSamples.Value = Math.Max(NumberOfSamples.Minimum, Math.Min(NumberOfSamples.Maximum, config.Nsamples));
                // Any nonzero setting means separate files, so exactly one button in each pair
                // ends up checked.
                OptionNumberOfFiles_Many.Checked = config.SeparateFiles != 0;
                OptionNumberOfFiles_One.Checked = config.SeparateFiles == 0;
                OptionWhichVariables_ObservedOnly.Checked = config.ObservedOnly != 0;
                OptionWhichVariables_All.Checked = config.ObservedOnly == 0;
                Rr.LocalizeControls(this);
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        private int[] SampleSizes()
        {
            int[] sizes = new int[GridSampleSizes.Rows.Count];
            for (int i = 0; i < sizes.Length; i++)
            {
                // Empty, non-numeric, zero or negative cells raise FormatException. CmdRun_Click
                // shows that as a plain message, and nothing is saved or run.
                if (!int.TryParse(Convert.ToString(GridSampleSizes.Rows[i].Cells[1].Value), out sizes[i]) || sizes[i] < 1)
                {
                    throw new FormatException(Rr.NoTranslate("Each sample size must be a positive whole number."));
                }
            }
            return sizes;
        }

        private void SaveChoices(int[] sizes)
        {
            CConfig config = CConfig.DataSimulationConfig;
            // A new list replaces the old one, so the saved count always matches the grid's
            // current row count.
            config.SampleSizes = new List<string>();
            foreach (int n in sizes)
            {
                config.SampleSizes.Add(n.ToString());
            }
            config.Nsamples = (int)NumberOfSamples.Value;
            config.SeparateFiles = OptionNumberOfFiles_Many.Checked ? 1 : 0;
            config.ObservedOnly = OptionWhichVariables_ObservedOnly.Checked ? 1 : 0;
        }

        private void CmdRun_Click(object sender, EventArgs e)
        {
            try
            {
                int[] sizes = SampleSizes();
                // Choices are stored before the model is checked, so they are kept even when
                // IsModelOK fails and the run is skipped.
                SaveChoices(sizes);
                // The using block disposes the simulator even if the run throws.
                using (CDataSimulator simulator = new CDataSimulator())
                {
                    if (simulator.IsModelOK())
                    {
                        ModDataSimulate.RunModelAndWriteSamples(simulator, (int)NumberOfSamples.Value, sizes);
                    }
                }
            }
            catch (FormatException ex)
            {
                Su.WinformsErrorMessageBox(ex.Message);
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        private void FrmDataSimulationMain_FormClosed(object sender, FormClosedEventArgs e)
        {
            try
            {
                // The file is written on every close, including a Close without Run. Write errors
                // go to the general handler.
                CConfig.DataSimulationConfig.WriteConfiguration();
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }
    }
}
