using System;
using System.IO;
using System.Text;
using System.Windows.Forms;
using ClassLibrary1;

namespace PZenraraSeedManager3
{
    /// <summary>
    /// The seed manager's window: the current seed, how the seed changes after each use (add 1,
    /// take it from the clock, or keep it), whether uses are logged, and the log of seeds handed out.
    /// </summary>
    internal class Formclass_frmMain : Form
    {
        internal Label LabelSeed;
        private Label LabelCurrent;
        private Button ButtonChange;
        private GroupBox FrameOptions;
        private RadioButton OptionIncrement;
        private RadioButton OptionClock;
        private RadioButton OptionConstant;
        private CheckBox CheckKeepLog;
        private ListView ListHistory;
        private Button ButtonClose;
        private bool loading;

        public Formclass_frmMain()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            LabelCurrent = new Label();
            LabelSeed = new Label();
            ButtonChange = new Button();
            FrameOptions = new GroupBox();
            OptionIncrement = new RadioButton();
            OptionClock = new RadioButton();
            OptionConstant = new RadioButton();
            CheckKeepLog = new CheckBox();
            ListHistory = new ListView();
            ButtonClose = new Button();
            FrameOptions.SuspendLayout();
            SuspendLayout();

            LabelCurrent.Location = new System.Drawing.Point(12, 16);
            LabelCurrent.Size = new System.Drawing.Size(100, 20);
            LabelCurrent.Text = "Current seed:";
            LabelSeed.Location = new System.Drawing.Point(116, 16);
            LabelSeed.Size = new System.Drawing.Size(110, 20);
            LabelSeed.BorderStyle = BorderStyle.Fixed3D;
            ButtonChange.Location = new System.Drawing.Point(236, 12);
            ButtonChange.Size = new System.Drawing.Size(120, 26);
            ButtonChange.Text = "Change Seed...";
            ButtonChange.Click += ButtonChange_Click;

            FrameOptions.Location = new System.Drawing.Point(12, 48);
            FrameOptions.Size = new System.Drawing.Size(344, 100);
            FrameOptions.Text = "After each use of the seed";
            OptionIncrement.Location = new System.Drawing.Point(12, 20);
            OptionIncrement.Size = new System.Drawing.Size(320, 22);
            OptionIncrement.Text = "Add 1 to the seed";
            OptionClock.Location = new System.Drawing.Point(12, 44);
            OptionClock.Size = new System.Drawing.Size(320, 22);
            OptionClock.Text = "Take a new seed from the system clock";
            OptionConstant.Location = new System.Drawing.Point(12, 68);
            OptionConstant.Size = new System.Drawing.Size(320, 22);
            OptionConstant.Text = "Always use the same seed";
            foreach (RadioButton r in new[] { OptionIncrement, OptionClock, OptionConstant })
            {
                r.CheckedChanged += Option_CheckedChanged;
                FrameOptions.Controls.Add(r);
            }

            CheckKeepLog.Location = new System.Drawing.Point(12, 156);
            CheckKeepLog.Size = new System.Drawing.Size(344, 22);
            CheckKeepLog.Text = "Keep a history of the seeds used";
            CheckKeepLog.CheckedChanged += CheckKeepLog_CheckedChanged;

            ListHistory.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            ListHistory.Location = new System.Drawing.Point(12, 184);
            ListHistory.Size = new System.Drawing.Size(344, 200);
            ListHistory.View = View.Details;
            ListHistory.FullRowSelect = true;
            ListHistory.Columns.Add("Seed", 80);
            ListHistory.Columns.Add("Date", 80);
            ListHistory.Columns.Add("Time", 60);
            ListHistory.Columns.Add("Program", 120);

            ButtonClose.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            ButtonClose.Location = new System.Drawing.Point(276, 392);
            ButtonClose.Size = new System.Drawing.Size(80, 26);
            ButtonClose.Text = "Close";
            ButtonClose.Click += (s, e) => Close();

            AcceptButton = ButtonClose;
            CancelButton = ButtonClose;
            ClientSize = new System.Drawing.Size(368, 428);
            Controls.AddRange(new Control[] { LabelCurrent, LabelSeed, ButtonChange, FrameOptions, CheckKeepLog, ListHistory, ButtonClose });
            MinimizeBox = false;
            ShowInTaskbar = Module1.boolGlobalStandAlone;
            StartPosition = FormStartPosition.CenterScreen;
            Text = "Seed Manager";
            Load += Formclass_frmMain_Load;
            FormClosed += (s, e) => Module1.gFormIsVisible = false;
            FrameOptions.ResumeLayout(false);
            ResumeLayout(false);
        }

        private void Formclass_frmMain_Load(object sender, EventArgs e)
        {
            try
            {
                loading = true;
                LabelSeed.Text = Module1.GetSeedFromRegistry().ToString();
                int option = Module1.GetOptionFromRegistry();
                OptionIncrement.Checked = option == Module1.OPT_IncrementByOne;
                OptionClock.Checked = option == Module1.OPT_UseClock;
                OptionConstant.Checked = option == Module1.OPT_Constant;
                CheckKeepLog.Checked = Module1.gs.m_keeplog != "0";
                FillGrid();
                Rr.LocalizeControls(this);
                Module1.gFormIsVisible = true;
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
            finally
            {
                loading = false;
            }
        }

        /// <summary>Lists the seed log, four lines per use (seed, date, time, program), the latest use last.</summary>
        internal void FillGrid()
        {
            ListHistory.BeginUpdate();
            ListHistory.Items.Clear();
            if (File.Exists(Module1.gPersistFile))
            {
                string[] lines = File.ReadAllLines(Module1.gPersistFile, Encoding.Default);
                for (int i = 0; i + 3 < lines.Length; i += 4)
                {
                    ListHistory.Items.Add(new ListViewItem(new[] { lines[i], lines[i + 1], lines[i + 2], lines[i + 3] }));
                }
                if (ListHistory.Items.Count > 0)
                {
                    ListHistory.EnsureVisible(ListHistory.Items.Count - 1);
                }
            }
            ListHistory.EndUpdate();
        }

        private void Option_CheckedChanged(object sender, EventArgs e)
        {
            RadioButton r = (RadioButton)sender;
            if (loading || !r.Checked)
            {
                return;
            }
            Module1.SaveOptionToRegistry(r == OptionIncrement ? Module1.OPT_IncrementByOne : r == OptionClock ? Module1.OPT_UseClock : Module1.OPT_Constant);
        }

        private void CheckKeepLog_CheckedChanged(object sender, EventArgs e)
        {
            if (loading)
            {
                return;
            }
            Module1.gs.m_keeplog = CheckKeepLog.Checked ? "1" : "0";
            Module1.SerializeSeedAndOptions();
        }

        private void ButtonChange_Click(object sender, EventArgs e)
        {
            try
            {
                if (Module1.frmChangeSeed == null || Module1.frmChangeSeed.IsDisposed)
                {
                    Module1.frmChangeSeed = new Formclass_frmChangeSeed();
                }
                Module1.frmChangeSeed.ShowDialog(this);
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }
    }
}
