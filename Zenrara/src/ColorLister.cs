/*
 * Maps between WinForms combo boxes and KnownColor values 28 to 167, and returns cached WPF
 * brushes built from colour strings. Combo item 0 is a blank entry, so item n stands for
 * KnownColor 28 + n - 1. FillComboColor, ColorNumberFromComboBox and TryToMatchComboBoxToColor all
 * rely on this offset. Each brush method keeps its last input and brush in static fields and
 * returns the same brush instance until that input changes, so callers share one object.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Color = System.Windows.Media.Color;

namespace Zenrara
{
    internal static class ColorLister
    {
        /// <summary>
        /// Both bounds are inclusive: 167 - 28 + 1 gives 140 colour names, plus the blank entry
        /// makes 141 combo items.
        /// </summary>
        private const int MinColorIndex = 28;
        private const int MaxColorIndex = 167;
        /// <summary>
        /// Clears and refills the combo, selects the blank entry, and only then sets the caller's
        /// flag to true.
        /// </summary>
        internal static void FillComboColor(ComboBox aComboBox, ref bool allowEvents)
        {
            aComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            aComboBox.Sorted = false;
            aComboBox.Items.Clear();

            // The blank entry at index 0 shifts every colour name down by one position.
            const string selectstring1 = "";
            aComboBox.Items.Add(selectstring1);
            for (int i = MinColorIndex;i <= MaxColorIndex;i++)
            {
                string sTemp = GetColorName(i);
                aComboBox.Items.Add(sTemp);
            }

            aComboBox.SelectedIndex = 0;
            allowEvents = true;
        }
        internal static int ColorNumberFromComboBox(ComboBox aComboBox)
        {
            // Inverse of the offset: index 1 gives 28, and the blank index 0 gives 27, one below
            // the colour range.
            return aComboBox.SelectedIndex + MinColorIndex - 1;
        }

        internal static void TryToMatchComboBoxToColor(Color scrollbarsColor, ComboBox aComboBox)
        {

            // An unfilled combo is left untouched, because setting SelectedIndex on an empty list
            // would fail.
            if (aComboBox.Items.Count == 0)
            {
                // is not initialized
                return;
            }

            for (int i = MinColorIndex; i <= MaxColorIndex; i++)
            {
                // Only R, G and B are compared, so alpha is ignored. The first match wins, so when
                // two known colours share the same RGB the lower index is chosen.
                var colorCandidate = System.Drawing.Color.FromKnownColor((KnownColor)i);
                if (colorCandidate.R == scrollbarsColor.R &&
                    colorCandidate.G == scrollbarsColor.G &&
                    colorCandidate.B == scrollbarsColor.B)
                {
                    // Colour 28 maps to item 1, matching the offset used in
                    // ColorNumberFromComboBox.
                    aComboBox.SelectedIndex = i - MinColorIndex + 1;
                    return;
                }
            }
            aComboBox.SelectedIndex = 0; // 0 is the dummy one which has no color name

        }

        private static string GetColorName(int colorNumber)
        {
            // Color.ToString gives a form such as "Color [White]", 13 characters long.
            // Substring(7, 13 - 8) skips "Color [" and drops the closing bracket, leaving "White".
            string sTemp = Convert.ToString(System.Drawing.Color.FromKnownColor((KnownColor)colorNumber));
            // like Color [White]
            return sTemp.Substring(7, sTemp.Length - 8);
        }

        /// <summary>
        /// The cache compares by string value, so the brush is rebuilt only when the text of the
        /// jcolors entry changes.
        /// </summary>
        private static string HighlightedColorBrush_CurrentColorString = "";
        private static System.Windows.Media.SolidColorBrush HighlightedColorBrush_CurrentBrush = null;
        /// <summary>
        /// Reads ADRAW.jcolors directly, not CColors.WorkingJcolors.
        /// </summary>
        internal static System.Windows.Media.SolidColorBrush HighlightedColorBrush()
        {
            if (HighlightedColorBrush_CurrentColorString != ADRAW.jcolors[(int)ADRAW.JColorsEnum.Highlighted])
            {
                HighlightedColorBrush_CurrentColorString = ADRAW.jcolors[(int)ADRAW.JColorsEnum.Highlighted];
                HighlightedColorBrush_CurrentBrush = new ( Module1_wpf.WindowsMediaColorFromString(HighlightedColorBrush_CurrentColorString));
            }
            return HighlightedColorBrush_CurrentBrush;
        }

        private static string SelectedColorBrush_CurrentColorString = "";
        private static System.Windows.Media.SolidColorBrush SelectedColorBrush_CurrentBrush = null;
        /// <summary>
        /// Same string-keyed caching as HighlightedColorBrush, applied to the Selected entry.
        /// </summary>
        internal static System.Windows.Media.SolidColorBrush SelectedColorBrush()
        {
            if (SelectedColorBrush_CurrentColorString != ADRAW.jcolors[(int)ADRAW.JColorsEnum.Selected])
            {
                SelectedColorBrush_CurrentColorString = ADRAW.jcolors[(int)ADRAW.JColorsEnum.Selected];
                SelectedColorBrush_CurrentBrush = new (Module1_wpf.WindowsMediaColorFromString(SelectedColorBrush_CurrentColorString));
            }
            return SelectedColorBrush_CurrentBrush;
        }

        private static string GetBorderBrush_PreviousColorString1 = "";
        private static string GetBorderBrush_PreviousColorString2 = "";
        private static double GetBorderBrush_PreviousAngle = 0;
        private static System.Windows.Media.GradientBrush GetBorderBrush_PreviousBrush = null;
        /// <summary>
        /// The cache key is the two colour strings and the angle. A call that changes any of them
        /// rebuilds the brush.
        /// </summary>
        internal static System.Windows.Media.GradientBrush GetBorderBrush(string colorString1, string colorString2, double angle)
        {
            if (colorString1 != GetBorderBrush_PreviousColorString1 ||
                colorString2 != GetBorderBrush_PreviousColorString2 ||
                angle != GetBorderBrush_PreviousAngle)
            {
                GetBorderBrush_PreviousColorString1 = colorString1;
                GetBorderBrush_PreviousColorString2 = colorString2;
                GetBorderBrush_PreviousAngle = angle;
                // WPF's LinearGradientBrush(start, end, angle) takes the angle in degrees.
                GetBorderBrush_PreviousBrush = new System.Windows.Media.LinearGradientBrush(
                    Module1_wpf.WindowsMediaColorFromString(GetBorderBrush_PreviousColorString1),
                    Module1_wpf.WindowsMediaColorFromString(GetBorderBrush_PreviousColorString2),
                    GetBorderBrush_PreviousAngle);
            }
            return GetBorderBrush_PreviousBrush;
        }

        private static string GetFillBrush_PreviousColorString1 = "";
        private static string GetFillBrush_PreviousColorString2 = "";
        private static double GetFillBrush_PreviousAngle = 0;
        private static System.Windows.Media.GradientBrush GetFillBrush_PreviousBrush = null;
        /// <summary>
        /// Same caching as GetBorderBrush. An angle change on its own also rebuilds the brush.
        /// </summary>
        internal static System.Windows.Media.GradientBrush GetFillBrush(string colorString1, string colorString2, double angle)
        {

            if (colorString1 != GetFillBrush_PreviousColorString1 ||
                colorString2 != GetFillBrush_PreviousColorString2 ||
                angle != GetFillBrush_PreviousAngle)
            {
                GetFillBrush_PreviousColorString1 = colorString1;
                GetFillBrush_PreviousColorString2 = colorString2;
                GetFillBrush_PreviousAngle = angle;
                // The brush is built the same way as the border brush, but it is cached
                // separately, so border and fill changes do not evict each other.
                GetFillBrush_PreviousBrush = new System.Windows.Media.LinearGradientBrush(
                    Module1_wpf.WindowsMediaColorFromString(GetFillBrush_PreviousColorString1),
                    Module1_wpf.WindowsMediaColorFromString(GetFillBrush_PreviousColorString2),
                    GetFillBrush_PreviousAngle);
            }
            return GetFillBrush_PreviousBrush;
        }

        private static string GetTextBrush_PreviousColorString = "";
        private static System.Windows.Media.SolidColorBrush GetTextBrush_PreviousBrush = null;
        internal static System.Windows.Media.SolidColorBrush GetTextBrush(string colorString)
        {
            // Keyed on the single colour string; equal text reuses the earlier brush.
            if (colorString != GetTextBrush_PreviousColorString)
            {
                GetTextBrush_PreviousColorString = colorString;
                GetTextBrush_PreviousBrush = new ( Module1_wpf.WindowsMediaColorFromString(GetTextBrush_PreviousColorString));
            }
            return GetTextBrush_PreviousBrush;
        }

        internal static System.Windows.Media.SolidColorBrush RubberBandBrush()
        {
            // Returns the predefined WPF brush directly, so it needs no cache fields.
            return System.Windows.Media.Brushes.DarkGray;
        }
    }
}
