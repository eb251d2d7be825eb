using System;
using System.Drawing;
using System.Windows.Forms;
using ClassLibrary1;

namespace Zenrara.NSBayes
{
    /// <summary>
    /// Progress of a long computation (EM iterations, derived and custom estimands, fit measures),
    /// with a Cancel button (the window has no close box). The caller reports each step through Flood, which keeps the window
    /// responsive and says whether Cancel was clicked.
    /// </summary>
    public class FrmProgress : Form
    {
        internal ProgressBar ProgressBar1;
        internal Button cmdCancel;
        private bool m_Cancelled;

        public FrmProgress()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            ProgressBar1 = new ProgressBar();
            cmdCancel = new Button();
            SuspendLayout();
            ProgressBar1.Location = new Point(12, 12);
            ProgressBar1.Size = new Size(300, 20);
            ProgressBar1.Name = "ProgressBar1";
            cmdCancel.Location = new Point(120, 42);
            cmdCancel.Size = new Size(80, 25);
            cmdCancel.Name = "cmdCancel";
            cmdCancel.Text = Rr.NoTranslate("Cancel");
            cmdCancel.Click += CmdCancel_Click;
            ClientSize = new Size(324, 76);
            Controls.Add(ProgressBar1);
            Controls.Add(cmdCancel);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            ControlBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            Name = "frmProgress";
            ResumeLayout(false);
        }

        /// <summary>Shows step i of n (i from 0) and returns true once Cancel has been clicked.</summary>
        public bool Flood(int i, int n)
        {
            ProgressBar1.Maximum = Math.Max(n, 1);
            ProgressBar1.Value = Math.Max(0, Math.Min(i, ProgressBar1.Maximum));
            Application.DoEvents();
            return m_Cancelled;
        }

        public bool Cancelled()
        {
            return m_Cancelled;
        }

        private void CmdCancel_Click(object sender, EventArgs e)
        {
            m_Cancelled = true;
        }
    }
}
