/*
 * Lets the user pick two colours for a diagram element's fill or border, and writes each accepted
 * pick into the element while the dialog is still open. SetInitialColors must run before the form
 * is shown. It stores the element and whether the fill or the border is edited, seeds both colour
 * pairs, and paints the two swatch buttons. Clicking a swatch opens a system colour dialog; an
 * accepted colour updates the matching new colour, repaints both swatches and writes both colours
 * back to the element as strings.
 */
using System.Drawing;
using System.Windows.Forms;
using ClassLibrary1;
using MediaColor = System.Windows.Media.Color;

namespace Zenrara
{
    /// <summary>
    /// Picks the two colours of an object's fill or border (the second is the far end of a
    /// gradient). The object shows each choice at once; the caller puts back oldColor and
    /// oldColor2 when the dialog is cancelled, and keeps newColor and newColor2 otherwise.
    /// </summary>
    internal class ColorSelector : Form
    {
        /// <summary>
        /// Set only by SetInitialColors and never changed by Pick, so these keep the values that
        /// were in place when the dialog opened.
        /// </summary>
        public MediaColor oldColor;
        public MediaColor oldColor2;
        /// <summary>
        /// Starts equal to the old colour and changes only when a colour dialog is accepted for
        /// that swatch.
        /// </summary>
        public MediaColor newColor;
        public MediaColor newColor2;
        /// <summary>
        /// Must be set by SetInitialColors before any swatch is clicked, because Pick writes to it.
        /// </summary>
        private PDElement element;
        /// <summary>
        /// True selects FillColor and FillColor2 on the element; false selects BorderColor and
        /// BorderColor2.
        /// </summary>
        private bool isFill;
        private readonly Button swatch1;
        private readonly Button swatch2;

        public ColorSelector()
        {
            Text = Rr.NoTranslate("Color");
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = false;
            MaximizeBox = false;
            ClientSize = new Size(260, 110);
            swatch1 = new Button { Text = Rr.NoTranslate("Color 1"), Size = new Size(110, 40), Location = new Point(10, 10) };
            swatch2 = new Button { Text = Rr.NoTranslate("Color 2"), Size = new Size(110, 40), Location = new Point(140, 10) };
            var ok = new Button { Text = Rr.NoTranslate("OK"), DialogResult = DialogResult.OK, Location = new Point(90, 70) };
            var cancel = new Button { Text = Rr.NoTranslate("Cancel"), DialogResult = DialogResult.Cancel, Location = new Point(175, 70) };
            Controls.AddRange(new Control[] { swatch1, swatch2, ok, cancel });
            // These map Enter and Escape to OK and Cancel, and each button's DialogResult closes
            // the modal form with that result.
            AcceptButton = ok;
            CancelButton = cancel;
            swatch1.Click += (s, e) => Pick(true);
            swatch2.Click += (s, e) => Pick(false);
        }

        public void SetInitialColors(PDElement theElement, bool fill, MediaColor color, MediaColor color2)
        {
            element = theElement;
            isFill = fill;
            oldColor = newColor = color;
            oldColor2 = newColor2 = color2;
            ShowSwatches();
        }

        private void Pick(bool first)
        {
            // The system dialog works with drawing colours, so the colour being edited is
            // converted from a media colour and used as the starting choice.
            using (var dialog = new ColorDialog { FullOpen = true, Color = Module1_wpf.DrawingColorFromWindowsMediaColor(first ? newColor : newColor2) })
            {
                // Cancelling the system dialog returns before anything changes, so the swatches
                // and the element keep their current colours.
                if (dialog.ShowDialog(this) != DialogResult.OK)
                {
                    return;
                }
                if (first)
                {
                    newColor = Module1_wpf.WindowsMediaColorFromDrawingColor(dialog.Color);
                }
                else
                {
                    newColor2 = Module1_wpf.WindowsMediaColorFromDrawingColor(dialog.Color);
                }
            }
            // Both colours of the pair are written even though only one changed, so the element
            // always holds the current pair.
            ShowSwatches();
            if (isFill)
            {
                element.FillColor = Module1_wpf.StringFromWindowsMediaColor(newColor);
                element.FillColor2 = Module1_wpf.StringFromWindowsMediaColor(newColor2);
            }
            else
            {
                element.BorderColor = Module1_wpf.StringFromWindowsMediaColor(newColor);
                element.BorderColor2 = Module1_wpf.StringFromWindowsMediaColor(newColor2);
            }
        }

        private void ShowSwatches()
        {
            swatch1.BackColor = Module1_wpf.DrawingColorFromWindowsMediaColor(newColor);
            swatch2.BackColor = Module1_wpf.DrawingColorFromWindowsMediaColor(newColor2);
        }
    }
}
