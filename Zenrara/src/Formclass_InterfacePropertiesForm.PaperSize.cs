/*
 * Holds a named paper-size value and two helpers for the properties form's syntax tab.
 * UpdateSyntaxTab copies the style flags of the selected highlight type into the style checkboxes.
 * UpdateThemeName looks for the saved theme whose colors equal the current highlight colors and
 * selects it in the theme combo. Both read the shared static state on CSyntaxHighlight, namely
 * HStyles and the default colors.
 */
using System;
using SyleLia;

namespace Zenrara
{
	partial class Formclass_InterfacePropertiesForm
	{
		public struct PaperSize
		{
			public double Height;
			public string Name;

			public double Width;

			public PaperSize(string name, double width, double height)
			{
				this = default(PaperSize);
				this.Name = name;
				this.Width = width;
				this.Height = height;
			}

			/// <summary>
			/// Returns only the name, so anything that shows the struct through ToString displays
			/// just that text.
			/// </summary>
			public override string ToString()
			{
				return this.Name;
			}
		}

		private void UpdateSyntaxTab()
		{
			CSyntaxHighlight.HType hType2;
			// Nothing is copied until MeIsLoaded is set.
			if (this.MeIsLoaded)
			{
				// The list's SelectedIndex is used directly as an index into HStyles, so the list
				// order must match HStyles order; with no selection the index is -1 and the check
				// below skips the update.
				CSyntaxHighlight.HType hType = (CSyntaxHighlight.HType)this.CheckedListBoxSyntax.SelectedIndex;
				hType2 = hType;
				if (Convert.ToInt32(hType) != -1)
				{
					this.CheckBoxSyntaxBold.Checked = CSyntaxHighlight.HStyles[(int)hType2].Bold;
					this.CheckBoxSyntaxItalic.Checked = CSyntaxHighlight.HStyles[(int)hType2].Italic;
					this.CheckBoxSyntaxBorder.Checked = CSyntaxHighlight.HStyles[(int)hType2].Border;
					this.CheckBoxSyntaxUnderline.Checked = CSyntaxHighlight.HStyles[(int)hType2].Underline;
					this.CheckSyntaxBackColor.Checked = CSyntaxHighlight.HStyles[(int)hType2].UseBackColor;
					this.CheckSyntaxForeColor.Checked = CSyntaxHighlight.HStyles[(int)hType2].UseForeColor;
				}
			}
		}

		private void UpdateThemeName()
		{
			checked
			{
				// A theme matches only when both default colors and the fore and back colors of
				// styles 0 through 5 all equal it, ignoring case; any mismatch moves on to the
				// next theme.
				foreach (object key in CConfig.ConfigZenrara.SyntaxThemes)
				{
					CSyntaxTheme cSyntaxTheme = (CSyntaxTheme)key;
					if (!string.Equals(CSyntaxHighlight.DefaultBackcolor, cSyntaxTheme.DefaultBackColor, StringComparison.OrdinalIgnoreCase))
					{
						continue;
					}

					if (!string.Equals(CSyntaxHighlight.DefaultForecolor, cSyntaxTheme.DefaultForeColor, StringComparison.OrdinalIgnoreCase))
					{
						continue;
					}

					CSyntaxHighlight cSyntaxHighlight = CSyntaxHighlight.HStyles[0];
					if (!string.Equals(cSyntaxHighlight.ForeColor, cSyntaxTheme.LatentForeColor, StringComparison.OrdinalIgnoreCase) || !string.Equals(cSyntaxHighlight.BackColor, cSyntaxTheme.LatentBackColor, StringComparison.OrdinalIgnoreCase))
					{
						continue;
					}

					cSyntaxHighlight = CSyntaxHighlight.HStyles[1];
					if (!string.Equals(cSyntaxHighlight.ForeColor, cSyntaxTheme.UniqueForeColor, StringComparison.OrdinalIgnoreCase) || !string.Equals(cSyntaxHighlight.BackColor, cSyntaxTheme.UniqueBackColor, StringComparison.OrdinalIgnoreCase))
					{
						continue;
					}

					cSyntaxHighlight = CSyntaxHighlight.HStyles[2];
					if (!string.Equals(cSyntaxHighlight.ForeColor, cSyntaxTheme.ObservedForeColor, StringComparison.OrdinalIgnoreCase) || !string.Equals(cSyntaxHighlight.BackColor, cSyntaxTheme.ObservedBackColor, StringComparison.OrdinalIgnoreCase))
					{
						continue;
					}

					cSyntaxHighlight = CSyntaxHighlight.HStyles[3];
					if (!string.Equals(cSyntaxHighlight.ForeColor, cSyntaxTheme.ParametersForeColor, StringComparison.OrdinalIgnoreCase) || !string.Equals(cSyntaxHighlight.BackColor, cSyntaxTheme.ParametersBackColor, StringComparison.OrdinalIgnoreCase))
					{
						continue;
					}

					cSyntaxHighlight = CSyntaxHighlight.HStyles[4];
					if (!string.Equals(cSyntaxHighlight.ForeColor, cSyntaxTheme.MatchingForeColor, StringComparison.OrdinalIgnoreCase) || !string.Equals(cSyntaxHighlight.BackColor, cSyntaxTheme.MatchingBackColor, StringComparison.OrdinalIgnoreCase))
					{
						continue;
					}

					cSyntaxHighlight = CSyntaxHighlight.HStyles[5];
					if (string.Equals(cSyntaxHighlight.ForeColor, cSyntaxTheme.CommentsForeColor, StringComparison.OrdinalIgnoreCase) && string.Equals(cSyntaxHighlight.BackColor, cSyntaxTheme.CommentsBackColor, StringComparison.OrdinalIgnoreCase))
					{
						// The first full match is selected and the search stops, so later themes
						// with the same colors are never chosen.
						this.ComboThemes.SelectedItem = cSyntaxTheme;
						return;
					}
				}
				// With no match, or no saved themes, the combo is left with nothing selected.
				this.ComboThemes.SelectedIndex = -1;
			}
		}
	}

}
