using System.Drawing;

namespace ClassLibrary1
{
    /// <summary>
    /// A font as the settings files keep it (name, size in points, style), turned into a WinForms font or copied
    /// onto a WPF control.
    /// </summary>
    public class ZenraraFont
    {
        public string Name { get; set; }
        public float Size { get; set; }
        public bool Bold { get; set; }
        public bool Italic { get; set; }
        public bool Underline { get; set; }
        public bool Strikeout { get; set; }

        public ZenraraFont() : this(SystemFonts.DefaultFont)
        {
        }

        public ZenraraFont(Font font)
        {
            Name = font.Name;
            Size = font.SizeInPoints;
            Bold = font.Bold;
            Italic = font.Italic;
            Underline = font.Underline;
            Strikeout = font.Strikeout;
        }

        public Font FormsFont()
        {
            return new Font(Name, Size, Su.GetFontStyle(Bold, Italic, Strikeout, Underline), GraphicsUnit.Point);
        }

        /// <summary>Sets the family, size (points to 1/96 inch), weight and style of a WPF control.</summary>
        public void CopyToWpfControl(System.Windows.Controls.Control c)
        {
            c.FontFamily = new System.Windows.Media.FontFamily(Name);
            c.FontSize = Size * 96.0 / 72.0;
            c.FontWeight = Bold ? System.Windows.FontWeights.Bold : System.Windows.FontWeights.Normal;
            c.FontStyle = Italic ? System.Windows.FontStyles.Italic : System.Windows.FontStyles.Normal;
        }
    }
}
