/*
 * A borderless, semi-transparent notice window that shows one message in a label filling the whole
 * form, placed at the bottom-right corner of the primary screen's working area. SetText replaces
 * the message and, given a positive duration, starts a new timer whose ticks hide the form;
 * clicking the label also hides it. The T property owns the timer: assigning it unhooks, stops and
 * disposes the previous timer before wiring the new one, and Dispose releases the last one.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using ClassLibrary1;

namespace Zenrara.NSBayes
{
    // Define the form class.

    internal class FrmCue : Form
    {

        // ******* Variables ******** 
        private IContainer components;

        [DebuggerNonUserCode()]
        public FrmCue()
        {
            // This call is required by the (Windows Form Designer).
            InitializeComponent();
        }

        // Form overrides dispose to clean up the component list.
        [DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components is object)
                {
                    components.Dispose();
                }

                // The timer is created outside the designer's components container, so it has to
                // be disposed here separately.
                if (_t is object)
                {
                    _t.Dispose();
                }
            }

            base.Dispose(disposing);
        }

        // NOTE: The following procedure is required by the Windows Form Designer.
        // It can be modified using the Windows Form Designer.  Do not modify it
        // using the code editor.
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            Label1 = new Label();
            SuspendLayout();
            // 
            // Label1
            // 
            Label1.BackColor = Color.Transparent;
            Label1.BorderStyle = BorderStyle.FixedSingle;
            Label1.Dock = DockStyle.Fill;
            Label1.Location = new Point(0, 0);
            Label1.Name = "Label1";
            Label1.Size = new Size(272, 144);
            this.Label1.TabIndex = 0;
            Label1.Text = "Label1";
            Label1.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // frmCue
            // 
            this.AutoScaleBaseSize = new Size(9, 22);
            this.BackColor = SystemColors.Info;
            this.ClientSize = new Size(272, 144);
            this.Controls.Add(Label1);
            this.Font = new Font("Microsoft Sans Serif", 14.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = FormBorderStyle.None;
            this.Name = "frmCue";
            this.StartPosition = FormStartPosition.Manual;
            this.Text = "frmResetCue";
            Load += new EventHandler(FrmCue_Load);
            Label1.Click += new EventHandler(Label1_Click);
            this.ResumeLayout(false);

        }

        internal Label Label1;
        Timer _t;

        private Timer T
        {
            [DebuggerNonUserCode()]
            get
            {
                return _t;
            }

            [DebuggerNonUserCode()]
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                // Unhooking before disposal keeps an old timer from hiding the form after SetText
                // has replaced it with a new message and duration.
                if (_t is object)
                {
                    _t.Tick -= TT_Tick;
                    _t.Stop();
                    _t.Dispose();
                }

                _t = value;
                if (value is object)
                {
                    _t.Tick += TT_Tick;
                }
            }
        }
        private void FrmCue_Load(object sender, EventArgs e)
        {
            try
            {
                this.Opacity = 0.8;

                // Locate form in bottom right corner
                Rectangle wA = Screen.PrimaryScreen.WorkingArea;
                // With checked, an overflow throws into the catch below instead of wrapping, so
                // the form is not placed at a wrapped coordinate. For example, a working area
                // whose right and bottom edges are 1920 and 1040 puts the 272x144 form at (1648,
                // 896).
                SetDesktopLocation(checked(wA.Right - this.Width), checked((wA.Bottom - this.Height)));
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }

        }

        public void SetText(string s, int milliSeconds)
        {
            Label1.Text = s;
            // A zero or negative duration leaves the text up until the label is clicked; stopping
            // any existing timer keeps an earlier duration from hiding the new text.
            if (milliSeconds > 0)
            {
                // Assigning through T disposes the previous timer, so repeated calls leave only
                // one timer running.
                T = new Timer() { Interval = milliSeconds };
                T.Start();
            }
            else
            {
                if (T is object)
                   T.Stop();
            }
           


        }

        private void Label1_Click(object sender, EventArgs e)
        {
            try
            {
                this.Hide();
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// Hides the form at every interval; the timer keeps running until SetText stops or
        /// replaces it.
        /// </summary>
        private void TT_Tick(object sender, EventArgs e)
        {
            try
            {
                this.Hide();
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }

        }
    }
}
