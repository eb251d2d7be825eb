/*
 * Converts page size and margin values between inches and the unit chosen on the interface
 * properties form, which is inches or centimeters. SetControls fills six text boxes from the ADRAW
 * values, treating them as inches. ChangeToNewUnits rescales the same six boxes in place after the
 * unit option has changed.
 */
#nullable disable annotations

using System.Windows.Forms;

namespace Zenrara
{
	internal static class PropLayout
	{
		/// <summary>
		/// Inch mode returns the value unchanged and centimeter mode multiplies by 2.54, so 8.5
		/// becomes 21.59. If neither option is checked the result is 0.
		/// </summary>
		public static double Aunits_from_inches(double inches)
		{
			if (ADRAW.InterfacePropertiesForm.OptionUnits_Inches.Checked)
			{
				return inches;
			}
			else if (ADRAW.InterfacePropertiesForm.OptionUnits_Centimeters.Checked)
			{
				return inches * 2.54;
			}

			return 0.0;
		}

		public static double Inches_from_aunits(double x)
		{
			if (ADRAW.InterfacePropertiesForm.OptionUnits_Inches.Checked)
			{
				return x;
			}
			else if (ADRAW.InterfacePropertiesForm.OptionUnits_Centimeters.Checked)
			{
				return x / 2.54;
			}

			return 0.0;
		}

		public static string DisplayTextFromInches(double inches)
		{
			return Aunits_from_inches(inches).ToString().TrimStart(' ');
		}

		public static void ChangeToNewUnits()
		{
			// The suppressor count is raised for the six rewrites and lowered in finally, so it
			// stays balanced even if double.Parse rejects a box's text.
			++ADRAW.InterfacePropertiesForm.TextLayoutSuppressorCount;
			try
			{
				ChangeToNewUnits0(ADRAW.InterfacePropertiesForm.TextLayoutHeight);
				ChangeToNewUnits0(ADRAW.InterfacePropertiesForm.TextLayoutWidth);
				ChangeToNewUnits0(ADRAW.InterfacePropertiesForm.TextMarginTop);
				ChangeToNewUnits0(ADRAW.InterfacePropertiesForm.TextMarginBottom);
				ChangeToNewUnits0(ADRAW.InterfacePropertiesForm.TextMarginLeft);
				ChangeToNewUnits0(ADRAW.InterfacePropertiesForm.TextMarginRight);
			}
			finally
			{
				--ADRAW.InterfacePropertiesForm.TextLayoutSuppressorCount;
			}
		}

		/// <summary>
		/// Expects the box to still hold the old unit. Centimeter mode multiplies by 2.54 and inch
		/// mode by 1/2.54, so "11" becomes "27.94" and then goes back to "11".
		/// </summary>
		private static void ChangeToNewUnits0(TextBox theTextBox)
		{
			// convert from one unit to another (e.g., from inch to cm).
			double new_units_in_inches;
			if (ADRAW.InterfacePropertiesForm.OptionUnits_Centimeters.Checked == true)
			{
				new_units_in_inches = 2.54;
			}
			else
			{
				new_units_in_inches = 0.39370078740157477;
			}
			theTextBox.Text = ((double.Parse(theTextBox.Text) * new_units_in_inches).ToString());
		}

		public static void ReadControls()
		{
			Module1d.Make_dirty(1);
		}

		public static void SetTextboxAndShadow(TextBox x, int Index, double xmin, double xmax)
		{
			// xmin and xmax are in inches and are converted to display units before
			// Globe.StrForceRange sees the text. Its result is parsed, converted to inches and
			// reformatted for display.
			x.Text = DisplayTextFromInches(Inches_from_aunits(double.Parse(Globe.StrForceRange(x.Text, Aunits_from_inches(xmin), Aunits_from_inches(xmax)))));
		}

		public static void SetControls()
		{
			Value_to_text(ADRAW.InterfacePropertiesForm.TextLayoutHeight, 0, ADRAW.target_page_height);
			Value_to_text(ADRAW.InterfacePropertiesForm.TextLayoutWidth, 1, ADRAW.target_page_width);
			Value_to_text(ADRAW.InterfacePropertiesForm.TextMarginTop, 2, ADRAW.top_margin);
			Value_to_text(ADRAW.InterfacePropertiesForm.TextMarginBottom, 3, ADRAW.bottom_margin);
			Value_to_text(ADRAW.InterfacePropertiesForm.TextMarginLeft, 4, ADRAW.left_margin);
			Value_to_text(ADRAW.InterfacePropertiesForm.TextMarginRight, 5, ADRAW.right_margin);
			ADRAW.InterfacePropertiesForm.UpdateComboPaperSize(null);
		}

		private static void Value_to_text(TextBox tb, int Index, double value)
		{
			tb.Text = DisplayTextFromInches(value);
		}
	} // end of PropLayout
}
