/*
 * Shows the progress of a search in a small dialog with a percentage bar, a "done / total" label,
 * an OK button that closes the window, and a Cancel button that only sets BranchBound.StopPending
 * for the search to notice. The search code reaches the one shared window through DefInstance and
 * calls Flood with its counts. frameStatus repaints and, when ModSpecSearch.AllowDoevents is set,
 * pumps pending messages so clicks on Cancel or OK are handled while the search runs.
 */
using System;
using System.Windows.Forms;
using ClassLibrary1;

namespace Zenrara.NSSpecSearch
{
    /// <summary>
    /// The progress window of a specification search: how many models are done, Cancel (which asks
    /// the search to stop), OK once it has finished, and whether to close by itself when done.
    /// </summary>
    internal class FrmProgress : Form
    {
        private static FrmProgress m_DefInstance;
        public static FrmProgress DefInstance
        {
            get
            {
                // A closed form is disposed, so the next call builds a fresh window instead of
                // returning a dead one.
                if (m_DefInstance == null || m_DefInstance.IsDisposed)
                {
                    m_DefInstance = new FrmProgress();
                }
                return m_DefInstance;
            }
        }

        public GroupBox fraImmed = new GroupBox();
        public CheckBox chkImmed = new CheckBox();
        public Button cmdOk = new Button();
        public Button cmdCancel = new Button();
        public Label lblInfo = new Label();
        private ProgressBar progressBar = new ProgressBar();

        public FrmProgress()
        {
            Text = "Specification Search";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            ClientSize = new System.Drawing.Size(330, 150);
            progressBar.SetBounds(10, 10, 310, 20);
            lblInfo.SetBounds(10, 36, 310, 20);
            fraImmed.SetBounds(10, 58, 310, 44);
            chkImmed.SetBounds(10, 16, 290, 20);
            chkImmed.Text = Rr.NoTranslate("Close this window when the search is done");
            chkImmed.Checked = CConfigSpecSearch.ConfigSpecSearch.chkClose;
            // Each toggle writes straight into the shared search configuration, so the choice
            // persists without a separate save step.
            chkImmed.CheckedChanged += (sender, e) => CConfigSpecSearch.ConfigSpecSearch.chkClose = chkImmed.Checked;
            fraImmed.Controls.Add(chkImmed);
            cmdOk.SetBounds(150, 112, 80, 26);
            cmdOk.Text = Rr.NoTranslate("OK");
            cmdOk.Click += (sender, e) => Close();
            cmdCancel.SetBounds(240, 112, 80, 26);
            cmdCancel.Text = Rr.NoTranslate("Cancel");
            cmdCancel.Click += (sender, e) => BranchBound.StopPending = true;
            Controls.AddRange(new Control[] { progressBar, lblInfo, fraImmed, cmdOk, cmdCancel });
        }

        /// <summary>Shows that done of total models have been fitted.</summary>
        public void Flood(int done, int total)
        {
            frameStatus(done, total);
            // The "#,##0" format groups thousands, so 12345 shows as "12,345" under a culture that
            // uses commas.
            lblInfo.Text = done.ToString("#,##0") + " / " + total.ToString("#,##0");
        }

        /// <summary>Fills the progress bar to the fraction done / total.</summary>
        public void frameStatus(double done, double total)
        {
            // The value is clamped to 0 to 100, the bar's default range; for example, done 37 of
            // total 50 gives 74, and a total of 0 gives 0 instead of a division.
            progressBar.Value = total > 0 ? (int)Math.Min(100, Math.Max(0, 100 * done / total)) : 0;
            progressBar.Refresh();
            lblInfo.Refresh();
            if (ModSpecSearch.AllowDoevents)
            {
                // Without this, clicks queued during a long search would wait until it ends, so
                // Cancel could not take effect.
                Application.DoEvents();
            }
        }
    }
}
