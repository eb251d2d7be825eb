using System;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using ClassLibrary1;

namespace Zenrara.NSBayes
{
    /// <summary>
    /// Shown while Bayesian estimation runs for data imputation. While sampling, only Stop is
    /// offered (StopWasClicked). When the convergence tester needs a decision (the draws are
    /// uncorrelated enough, or Stop was clicked), GetResult offers OK, Cancel and Continue and
    /// waits for one of them.
    /// </summary>
    public class FrmWhatNext : Form
    {
        public enum WhatNextButton
        {
            enumOK,
            enumCancel,
            enumContinue,
            enumStop
        }

        internal Label LabelState;
        internal Button cmdOK;
        internal Button cmdCancel;
        internal Button cmdContinue;
        internal Button cmdStop;
        private bool m_StopWasClicked;
        private WhatNextButton? m_Result;

        public FrmWhatNext()
        {
            InitializeComponent();
            ShowButtons(false);
        }

        private void InitializeComponent()
        {
            LabelState = new Label();
            cmdOK = new Button();
            cmdCancel = new Button();
            cmdContinue = new Button();
            cmdStop = new Button();
            SuspendLayout();
            LabelState.Location = new Point(12, 12);
            LabelState.Size = new Size(290, 20);
            LabelState.Name = "LabelState";
            Button[] buttons = { cmdOK, cmdCancel, cmdContinue, cmdStop };
            string[] captions = { "OK", "Cancel", "Continue", "Stop" };
            for (int i = 0; i < buttons.Length; i++)
            {
                buttons[i].Size = new Size(68, 25);
                buttons[i].Location = new Point(12 + i * 74, 42);
                buttons[i].Text = Rr.NoTranslate(captions[i]);
                buttons[i].Name = "cmd" + captions[i];
                buttons[i].Click += Button_Click;
                Controls.Add(buttons[i]);
            }
            ClientSize = new Size(314, 78);
            Controls.Add(LabelState);
            ControlBox = false;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            ShowInTaskbar = false;
            Name = "frmWhatNext";
            Text = Rr.NoTranslate("Data Imputation");
            ResumeLayout(false);
        }

        public bool StopWasClicked
        {
            get { return m_StopWasClicked; }
            set { m_StopWasClicked = value; }
        }

        /// <summary>The criterion is met. (The face pictures are art the program does not ship; the state is shown by a green or red band.)</summary>
        public void ShowHappyPicture()
        {
            LabelState.BackColor = Color.LightGreen;
        }

        public void ShowSadPicture()
        {
            LabelState.BackColor = Color.LightPink;
        }

        /// <summary>Offers OK, Cancel and Continue and returns the one clicked; then only Stop is offered again.</summary>
        public WhatNextButton GetResult()
        {
            m_Result = null;
            ShowButtons(true);
            if (!Visible)
            {
                Show();
            }
            BringToFront();
            while (m_Result == null && !IsDisposed)
            {
                Application.DoEvents();
                Thread.Sleep(Module1.SleepMilliseconds());
            }
            if (IsDisposed)
            {
                return WhatNextButton.enumCancel;
            }
            ShowButtons(false);
            LabelState.BackColor = SystemColors.Control;
            return m_Result.Value;
        }

        private void ShowButtons(bool decide)
        {
            cmdOK.Visible = decide;
            cmdCancel.Visible = decide;
            cmdContinue.Visible = decide;
            cmdStop.Visible = !decide;
        }

        private void Button_Click(object sender, EventArgs e)
        {
            try
            {
                if (sender == cmdStop)
                {
                    m_StopWasClicked = true;
                }
                else if (sender == cmdOK)
                {
                    m_Result = WhatNextButton.enumOK;
                }
                else if (sender == cmdCancel)
                {
                    m_Result = WhatNextButton.enumCancel;
                }
                else
                {
                    m_Result = WhatNextButton.enumContinue;
                }
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }
    }
}
