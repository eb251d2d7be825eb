/*
 * Converts colours among "#AARRGGBB" strings, WPF colours and System.Drawing colours, and supplies
 * the default colours and gradient angles of new objects. Every string route passes through the
 * WPF colour, so writing and parsing each happen in one method, and the Drawing conversions copy
 * the four 8-bit channels unchanged.
 */
using System;
using System.Globalization;

namespace Zenrara
{
    /// <summary>
    /// Colour conversions between the strings that the .amw file and the settings store
    /// ("#AARRGGBB"), WPF colours and System.Drawing colours, and the default colours and gradient
    /// angles of new objects.
    /// </summary>
    public static class Module1_wpf
    {
        public static string StringFromWindowsMediaColor(System.Windows.Media.Color c)
        {
            // The invariant culture keeps the text the same on every machine; an opaque red comes
            // out as "#FFFF0000".
            return c.ToString(CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Reads "#AARRGGBB", "#RRGGBB" or a colour name. A plain number is an old OLE or ARGB
        /// colour (Module1e.GDIPlusColorValue). Anything unreadable gives black.
        /// </summary>
        public static System.Windows.Media.Color WindowsMediaColorFromString(string s)
        {
            if (string.IsNullOrWhiteSpace(s))
            {
                return System.Windows.Media.Colors.Black;
            }
            // A whole number is tested before the converter, so a value such as "255" goes through
            // GDIPlusColorValue instead of failing as a colour name.
            if (int.TryParse(s.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out int n))
            {
                return WindowsMediaColorFromDrawingColor(System.Drawing.Color.FromArgb(Module1e.GDIPlusColorValue(n)));
            }
            try
            {
                // The converter reads "#RRGGBB" as opaque, "#AARRGGBB" with its alpha, and known
                // names; other text raises FormatException, which becomes black below.
                return (System.Windows.Media.Color)System.Windows.Media.ColorConverter.ConvertFromString(s.Trim());
            }
            catch (FormatException)
            {
                return System.Windows.Media.Colors.Black;
            }
        }

        public static System.Drawing.Color DrawingColorFromWindowsMediaColor(System.Windows.Media.Color c)
        {
            // Alpha is copied with the colour channels, so "#80FF0000" becomes A=128, R=255, G=0,
            // B=0 and converts back to the same string.
            return System.Drawing.Color.FromArgb(c.A, c.R, c.G, c.B);
        }

        public static System.Windows.Media.Color WindowsMediaColorFromDrawingColor(System.Drawing.Color c)
        {
            return System.Windows.Media.Color.FromArgb(c.A, c.R, c.G, c.B);
        }

        public static string StringFromDrawingColor(System.Drawing.Color c)
        {
            return StringFromWindowsMediaColor(WindowsMediaColorFromDrawingColor(c));
        }

        /// <summary>
        /// An empty or unreadable string gives opaque black here too, through
        /// WindowsMediaColorFromString.
        /// </summary>
        public static System.Drawing.Color DrawingColorFromString(string s)
        {
            return DrawingColorFromWindowsMediaColor(WindowsMediaColorFromString(s));
        }

        public static System.Windows.Media.Color DefaultFillColor()
        {
            return System.Windows.Media.Colors.Beige;
        }

        public static System.Windows.Media.Color DefaultFillColor2()
        {
            return System.Windows.Media.Colors.White;
        }

        public static System.Windows.Media.Color DefaultBorderColor()
        {
            return System.Windows.Media.Colors.Black;
        }

        public static System.Windows.Media.Color DefaultBorderColor2()
        {
            return System.Windows.Media.Colors.Black;
        }

        public static System.Windows.Media.Color DefaultNameColor()
        {
            return System.Windows.Media.Colors.Black;
        }

        public static System.Windows.Media.Color DefaultParameterColor()
        {
            return System.Windows.Media.Colors.Black;
        }

        /// <summary>Gradient angles in degrees.</summary>
        public static double DefaultFillAngle()
        {
            return 45d;
        }

        /// <summary>
        /// The border gradient's 135 degrees is a quarter turn from the fill's 45.
        /// </summary>
        public static double DefaultBorderAngle()
        {
            return 135d;
        }
    }
}
