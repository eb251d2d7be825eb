/*
 * Keeps a working copy of four colour strings from ADRAW.jcolors and previews them in the form's
 * picture box: the border colour fills the background, and the highlighted and selected colours
 * are drawn as two rectangle outlines. ColorsInitialize must run first, because it creates the
 * bitmap that Draw_figure paints on. SetControls then copies the colours and redraws.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Zenrara
{
    class CColors
    {
        public int JColorIndex;
        readonly  Formclass_InterfacePropertiesForm theForm;

        /// <summary>
        /// Static, so every CColors instance shares one working copy. SetControls fills four of the
        /// five slots.
        /// </summary>
        internal static string[] WorkingJcolors = new string[5];

        public void DrawFigures()

        {
            //load actual color into background
            theForm.ColorsPictureBox1.BackColor = Module1_wpf.DrawingColorFromWindowsMediaColor(Module1_wpf.WindowsMediaColorFromString(
                WorkingJcolors[(int)ADRAW.JColorsEnum.Border]));
            // The first rectangle runs from (16,16) to (109,57), which is 93 by 41 pixels.
            int x1 = 16;
            int y1 = 16;
            int x2 = 109;
            int y2 = 57;
            Draw_figure(x1, y1, x2, y2, ADRAW.JColorsEnum.Highlighted);
            // The second rectangle sits 56 pixels lower, from y 72 to y 113.
            y1 = y1 + 56;
            y2 = y2 + 56;
            Draw_figure(x1, y1, x2, y2, ADRAW.JColorsEnum.Selected);
            // With y2 at 113 the box becomes 129 pixels tall, leaving a 16-pixel margin below the
            // lower rectangle.
            theForm.ColorsPictureBox1.Height = y2 + 16;
            theForm.ColorsPictureBox1.Invalidate();
        }

        /// <summary>
        /// Draws on the box's Image rather than on the screen. The Image is null until
        /// ColorsInitialize has run. Width and height come from the corner differences.
        /// </summary>
        private void Draw_figure(float X1, float Y1, float X2, float Y2, ADRAW.JColorsEnum jcc)
        {
            Graphics g = Graphics.FromImage(theForm.ColorsPictureBox1.Image);
            Pen aPen = new Pen(Module1_wpf.DrawingColorFromWindowsMediaColor(
                Module1_wpf.WindowsMediaColorFromString(
                WorkingJcolors[(int)jcc])));
            g.DrawRectangle(aPen, X1, Y1, X2 - X1, Y2 - Y1);
            aPen.Dispose();
            g.Dispose();
        }

        public CColors(Formclass_InterfacePropertiesForm f)
        {
            theForm = f;
        }


        public void ColorsInitialize()
        {
            theForm.ColorsCombo1.DisplayMember = "Description";
            // The bitmap takes the box size at this moment.
            theForm.ColorsPictureBox1.Image = new Bitmap(theForm.ColorsPictureBox1.Width, theForm.ColorsPictureBox1.Height);
            theForm.OptionColors_Highlighted.Checked = true;
            SetControls();
        }

        public void SetControls()
        {
            // Each entry is copied from the program-wide colours, so the preview starts from the
            // current settings.
            WorkingJcolors[(int)ADRAW.JColorsEnum.Border] = ADRAW.jcolors[(int)ADRAW.JColorsEnum.Border];
            WorkingJcolors[(int)ADRAW.JColorsEnum.Background] = ADRAW.jcolors[(int)ADRAW.JColorsEnum.Background];
            WorkingJcolors[(int)ADRAW.JColorsEnum.Highlighted] = ADRAW.jcolors[(int)ADRAW.JColorsEnum.Highlighted];
            WorkingJcolors[(int)ADRAW.JColorsEnum.Selected] = ADRAW.jcolors[(int)ADRAW.JColorsEnum.Selected];
            DrawFigures();

        }
    }
}
