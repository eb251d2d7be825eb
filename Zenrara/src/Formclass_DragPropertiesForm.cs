/*
 * Holds the check boxes that the Drag Properties tool reads to decide what to copy. Height and
 * Width start checked and the rest start unchecked. A close by the user is turned into a hide, so
 * the choices last while the application runs. MakeInvisible also unchecks the PropDrag command.
 */
using System.Drawing;
using System.Windows.Forms;
using ClassLibrary1;

namespace Zenrara
{
    /// <summary>
    /// The properties that the Drag Properties tool copies from one object to another (the
    /// tool's mouse-up in MPicturePD reads the check boxes).
    /// </summary>
    internal class Formclass_DragPropertiesForm : Form
    {
        /// <summary>
        /// The check boxes are public fields so the tool's code can read Checked directly when the
        /// drag ends.
        /// </summary>
        public CheckBox chkHeight;
        public CheckBox chkWidth;
        public CheckBox chkXCoordinate;
        public CheckBox chkYCoordinate;
        public CheckBox chkName;
        public CheckBox chkParameterConstraints;
        public CheckBox chkParameterPosition;
        public CheckBox chkFont;
        public CheckBox chkParameterFont;
        public CheckBox chkPenwidth;
        public CheckBox chkCurvature;
        public CheckBox chkColors;
        public CheckBox chkVisibility;

        public Formclass_DragPropertiesForm()
        {
            Text = Rr.NoTranslate("Drag Properties");
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            ShowInTaskbar = false;
            // A top-down flow panel stacks the boxes in the order of the Check calls, so that
            // order is the order on screen.
            var panel = new FlowLayoutPanel { Dock = DockStyle.Fill, FlowDirection = FlowDirection.TopDown, AutoSize = true, Padding = new Padding(8) };
            chkHeight = Check(panel, "Height", true);
            chkWidth = Check(panel, "Width", true);
            chkXCoordinate = Check(panel, "X coordinate", false);
            chkYCoordinate = Check(panel, "Y coordinate", false);
            chkName = Check(panel, "Name", false);
            chkParameterConstraints = Check(panel, "Parameter constraints", false);
            chkParameterPosition = Check(panel, "Parameter position", false);
            chkFont = Check(panel, "Font", false);
            chkParameterFont = Check(panel, "Parameter font", false);
            chkPenwidth = Check(panel, "Pen width", false);
            chkCurvature = Check(panel, "Curvature", false);
            chkColors = Check(panel, "Colors", false);
            chkVisibility = Check(panel, "Visibility", false);
            Controls.Add(panel);
            // GrowAndShrink makes the form fit the panel's size exactly, both larger and smaller.
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
            // Cancelling only a close by the user keeps the form and its check box states alive
            // for the next time it is shown.
            FormClosing += (s, e) =>
            {
                if (e.CloseReason == CloseReason.UserClosing)
                {
                    e.Cancel = true;
                    MakeInvisible();
                }
            };
        }

        /// <summary>
        /// Builds one labelled box with its starting state and adds it to the panel, which fixes
        /// its position in the list.
        /// </summary>
        private static CheckBox Check(Control panel, string text, bool isChecked)
        {
            var box = new CheckBox { Text = Rr.NoTranslate(text), AutoSize = true, Checked = isChecked };
            panel.Controls.Add(box);
            return box;
        }

        /// <summary>
        /// Nothing is reset here, so the boxes keep whatever was chosen the last time.
        /// </summary>
        public void MakeVisible()
        {
            MODULE1.Show_wf_over_mainform(this);
        }

        public void MakeInvisible()
        {
            // The PropDrag command is unchecked so the menu and toolbar stop showing the tool as
            // active once the window is hidden.
            Hide();
            Module1d.ButtonOutMenuUncheck(ADRAW.Cmd.PropDrag);
        }
    }
}
