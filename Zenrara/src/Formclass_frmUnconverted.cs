using System.Drawing;
using System.Windows.Forms;

namespace Zenrara
{
    /// <summary>The lines of an old model file that could not be converted (Module1e writes RichText1).</summary>
    internal class Formclass_frmUnconverted : Form
    {
        public RichTextBox RichText1;

        public Formclass_frmUnconverted()
        {
            ClientSize = new Size(520, 360);
            RichText1 = new RichTextBox { Dock = DockStyle.Fill, ReadOnly = true };
            Controls.Add(RichText1);
            // The one window is shown again for the next old file: closing only hides it.
            FormClosing += (s, e) => { if (e.CloseReason == CloseReason.UserClosing) { e.Cancel = true; Hide(); } };
        }
    }
}
