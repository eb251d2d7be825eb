/*
 * Offers a list of candidate values and reports one outcome to ADRAW.Dbfile.DbVarValPostResult,
 * then hides itself so the same instance can be shown again. OK and a double-click report the
 * selected row, No Value reports 0, and Cancel or Escape reports -1. The finished flag makes a
 * window close without a button also report -1. The flag is cleared each time the form becomes
 * visible, so every showing reports.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using ClassLibrary1;

namespace Zenrara
{
    /// <summary>
    /// Picks the grouping value of a group in the data files dialog: the result goes to
    /// ADRAW.Dbfile.DbVarValPostResult as the 1-based position of the chosen value, 0 for no
    /// value, -1 when cancelled.
    /// </summary>
    internal class Formclass_DbValueForm : Form
    {
        public Label Label1;
        public ListView ListView1;
        protected Button OkButton;
        protected Button NoneButton;
        protected Button CancelButtonV;

        public Formclass_DbValueForm()
        {
            Text = Rr.NoTranslate("Choose Value for Group");
            ClientSize = new Size(360, 380);
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = false;
            MaximizeBox = false;
            Label1 = new Label { Dock = DockStyle.Top, Height = 70 };
            ListView1 = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true, MultiSelect = false, HideSelection = false };
            OkButton = new Button { Text = Rr.NoTranslate("OK"), AutoSize = true };
            NoneButton = new Button { Text = Rr.NoTranslate("No Value"), AutoSize = true };
            CancelButtonV = new Button { Text = Rr.NoTranslate("Cancel"), AutoSize = true };
            // With right-to-left flow the first control added sits at the right, so the buttons
            // appear as OK, No Value, Cancel from left to right.
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, AutoSize = true };
            buttons.Controls.Add(CancelButtonV);
            buttons.Controls.Add(NoneButton);
            buttons.Controls.Add(OkButton);
            // WinForms docks controls starting from the last one added, so the buttons take the
            // bottom and the label takes the top before the filling list view gets the space that
            // is left.
            Controls.Add(ListView1);
            Controls.Add(Label1);
            Controls.Add(buttons);
            // With no row selected this reports -1, the same as Cancel.
            OkButton.Click += (s, e) => Finish(SelectedPosition());
            NoneButton.Click += (s, e) => Finish(0);
            CancelButtonV.Click += (s, e) => Finish(-1);
            ListView1.DoubleClick += (s, e) => Finish(SelectedPosition());
            // Closing the window without a button still sends -1; after Finish the flag stops a
            // second report.
            FormClosing += (s, e) => { if (!finished) ADRAW.Dbfile.DbVarValPostResult(-1); };
            // The form is shown again for each pick (Shown comes only the first time).
            VisibleChanged += (s, e) => { if (!Visible) return; finished = false; foreach (ColumnHeader column in ListView1.Columns) column.Width = -2; };
            CancelButton = CancelButtonV;
        }

        /// <summary>
        /// Becomes true when a result has been sent and is cleared when the form is shown again.
        /// </summary>
        private bool finished;

        private int SelectedPosition()
        {
            // Converts the zero-based row to the 1-based result. For example, selecting the third
            // row gives index 2, which is reported as 3.
            return ListView1.SelectedIndices.Count == 0 ? -1 : ListView1.SelectedIndices[0] + 1;
        }

        private void Finish(int result)
        {
            finished = true;
            ADRAW.Dbfile.DbVarValPostResult(result);
            Hide();
        }
    }
}
