/*
 * A fixed dialog that shows a read-only text of warnings with two buttons. Each button carries a
 * DialogResult, so when the form is shown with ShowDialog a click closes it and returns OK or
 * Cancel. AcceptButton and CancelButton let Enter and Esc do the same.
 */
using System.Drawing;
using System.Windows.Forms;
using ClassLibrary1;

namespace Zenrara
{
    /// <summary>
    /// The warnings found before an estimation (MODULE1.AddToWarningsText writes Text1): OK goes
    /// on with the estimation, Cancel stops it.
    /// </summary>
    internal class Formclass_Warnings : Form
    {
        public TextBox Text1;
        public Button OKButton;
        public Button CancelButtonW;

        public Formclass_Warnings()
        {
            Text = Rr.NoTranslate("Warnings");
            ClientSize = new Size(520, 320);
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = false;
            MaximizeBox = false;
            Text1 = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, WordWrap = false, Dock = DockStyle.Fill };
            OKButton = new Button { Text = Rr.NoTranslate("Proceed with the analysis"), DialogResult = DialogResult.OK, AutoSize = true };
            CancelButtonW = new Button { Text = Rr.NoTranslate("Cancel the analysis"), DialogResult = DialogResult.Cancel, AutoSize = true };
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, AutoSize = true };
            // The row flows right to left, so Cancel, added first, sits at the right edge with OK
            // to its left.
            buttons.Controls.Add(CancelButtonW);
            buttons.Controls.Add(OKButton);
            // Text1 is added before the bottom-docked row, so the row takes its space first and
            // the text box fills the rest.
            Controls.Add(Text1);
            Controls.Add(buttons);
            AcceptButton = OKButton;
            CancelButton = CancelButtonW;
        }
    }
}
