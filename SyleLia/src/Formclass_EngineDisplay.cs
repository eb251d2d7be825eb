/*
 * A small fixed-border window with no control box, holding one list box that fills it and that
 * other code can fill through the public List1 field. On load it localizes its controls and moves
 * itself to the bottom right of a screen.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using ClassLibrary1;


namespace SyleLia
{
    internal class Formclass_EngineDisplay : System.Windows.Forms.Form
    {
        private System.ComponentModel.IContainer components;
        public System.Windows.Forms.ListBox List1;

        #region Windows Form Designer generated code 
        public Formclass_EngineDisplay()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool Disposing)
        {
            if (Disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(Disposing);
        }

        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Formclass_EngineDisplay));

            this.List1 = new System.Windows.Forms.ListBox();
				this.SuspendLayout();

            this.List1.BackColor = System.Drawing.SystemColors.Info;
            this.List1.Cursor = System.Windows.Forms.Cursors.Default;
            this.List1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.List1.Font = new System.Drawing.Font("Arial", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.List1.ForeColor = System.Drawing.SystemColors.WindowText;
            this.List1.IntegralHeight = false;
            this.List1.ItemHeight = 14;
            this.List1.Location = new System.Drawing.Point(0, 0);
            this.List1.Name = "List1";
            this.List1.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.List1.Size = new System.Drawing.Size(162, 162);
            this.List1.TabIndex = 0;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.BackColor = System.Drawing.SystemColors.Control;
            this.ClientSize = new System.Drawing.Size(162, 162);
            this.ControlBox = false;
            this.Controls.Add(this.List1);
            this.Cursor = System.Windows.Forms.Cursors.Default;
            this.Font = new System.Drawing.Font("Arial", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Location = new System.Drawing.Point(69, 273);
            this.Name = "formclass_EngineDisplay";
            this.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Load += new System.EventHandler(this.Formclass_EngineDisplay_Load);
            this.ResumeLayout(false);
        }
        #endregion
        
        /// <summary>
        /// Form load event. Places the form at the bottom right of the screen's working area.
        /// </summary>
        /// <param name="eventSender"></param>
        /// <param name="eventArgs"></param>
        private void Formclass_EngineDisplay_Load(System.Object eventSender, System.EventArgs eventArgs)
        {
            ClassLibrary1.Rr.LocalizeControlsOnFormNoHelp(this);
            Point P0 = new Point(0, 0);
            // Uses the working area of the screen containing point (0, 0), without the taskbar.
            // Example: a working area ending at (1920, 1040) and a form 170 by 190 give the
            // location (1750, 850).
            int x = Screen.GetWorkingArea(P0).Right - Width;
            int y = Screen.GetWorkingArea(P0).Bottom - Height;
            this.Location = new Point(x, y);
        } // Form load event
    }
}
