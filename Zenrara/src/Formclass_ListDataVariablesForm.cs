/*
 * Lists the observed variables of the current group, with their labels, in a details view. The
 * constructor builds the list, restores the window to the rectangle saved in CConfig.ConfigZenrara
 * and wires the events, and Move and Resize write the rectangle back. MakeVisible clears and
 * refills the rows from the current group on every showing. A user close is turned into
 * MakeInvisible, so the one instance is hidden and reused.
 */
using System;
using System.Windows.Forms;
using ClassLibrary1;

namespace Zenrara
{
    /// <summary>
    /// The variables of the current group's data file, with their labels; one dragged onto the
    /// diagram names a variable there, or makes a new observed variable.
    /// </summary>
    internal class Formclass_ListDataVariablesForm : Form
    {
        public ListView ListView1;

        public Formclass_ListDataVariablesForm()
        {
            Text = Rr.NoTranslate("Variables in Dataset");
            ShowInTaskbar = false;
            ListView1 = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true, MultiSelect = false, HideSelection = false };
            ListView1.Columns.Add(Rr.Xr("174_Variable"), 120);
            ListView1.Columns.Add(Rr.NoTranslate("Label"), 200);
            Controls.Add(ListView1);
            // StartPosition must be Manual for the location given to SetBounds to be kept when the
            // form is shown.
            System.Drawing.Rectangle z = CConfig.ConfigZenrara.RectangleDataVariables;
            StartPosition = FormStartPosition.Manual;
            SetBounds(z.Left, z.Top, z.Width, z.Height);
            ListView1.MouseDown += (s, e) =>
            {
                // Only a left press acts, and none while GRAPHOUT.ShowingOutputPD() returns true;
                // a press on empty space below the rows gets a null item and does nothing.
                if (e.Button == MouseButtons.Left && !GRAPHOUT.ShowingOutputPD())
                {
                    ListViewItem item = ListView1.GetItemAt(e.X, e.Y);
                    if (item != null)
                    {
                        // The row under the pointer is selected before DATA.Listview_mousedown
                        // runs, and with MultiSelect off this replaces any earlier selection.
                        item.Selected = true;
                        DATA.Listview_mousedown(ListView1, 1);
                    }
                }
            };
            Move += (s, e) => KeepBounds();
            Resize += (s, e) => KeepBounds();
            FormClosing += (s, e) =>
            {
                // Only a user close is turned into hiding; any other close reason lets the form
                // close.
                if (e.CloseReason == CloseReason.UserClosing)
                {
                    e.Cancel = true;
                    MakeInvisible();
                }
            };
        }

        private void KeepBounds()
        {
            // Bounds are saved only in the normal state, so minimizing or maximizing does not
            // overwrite the saved rectangle.
            if (WindowState == FormWindowState.Normal)
            {
                CConfig.ConfigZenrara.RectangleDataVariables = Bounds;
            }
        }

        public void MakeVisible()
        {
            MControls.NewLog(typeof(M.View.VariablesInDataset), "Show");
            ListView1.Items.Clear();
            LD.CAg G = CPublicVariables.dbGraphics.ag[ADRAW.gCurrentGroup];
            string problem = DbFileRelated.GetDataDimensionsOrInitialize(G, false);
            // A problem is reported, but the rows are still filled from whatever
            // ObservedVariablesB1 holds.
            if (!string.IsNullOrEmpty(problem))
            {
                Su.WinformsErrorMessageBox(problem);
            }
            // ObservedVariablesB1 is indexed from 1 to Count inclusive, so three variables are
            // read at 1, 2 and 3.
            for (int i = 1; i <= G.ObservedVariablesB1.Count; i++)
            {
                ListViewItem item = ListView1.Items.Add(G.ObservedVariablesB1[i].Name);
                item.SubItems.Add(G.ObservedVariablesB1[i].Label);
            }
            // The title is rebuilt from its base text each time, so group names do not pile up
            // across showings.
            Text = Rr.NoTranslate("Variables in Dataset") + " - " + G.Name;
            MODULE1.Show_wf_over_mainform(this);
        }

        public void MakeInvisible()
        {
            MControls.NewLog(typeof(M.View.VariablesInDataset), "Hide");
            Hide();
            Module1d.ButtonOutMenuUncheck(ADRAW.Cmd.ListDataVariables);
        }
    }
}
