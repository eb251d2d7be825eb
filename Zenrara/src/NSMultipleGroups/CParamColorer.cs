using System;
using System.Windows;
using System.Windows.Documents;
using System.Windows.Media;

namespace Zenrara.NSMultipleGroups
{
    // Colors and Uncolors parameter labels and the associated object sets (elements and groups).
    // Only one parameter label is colored at a time.  When a parameter label is colored seed
    // objects determines all the related objects, and then the objects are colored.

    // Uses underlined as well as colored foreground text when the alternative is configured.

    internal class CParamColorer
    {
		/// <summary>
		/// Holds -1 when no row is colored, otherwise the colored label row; at most one row is
		/// colored at a time.
		/// </summary>
		private int m_CurrentColoredRow;

		public bool bColorUseAlternative;

		/// <summary>
		/// Only one saved brush exists, which is enough because a row is always uncolored before
		/// another is colored.
		/// </summary>
		private Brush ChangeColor_OriginalBrush;

		private void Class_Initialize_Renamed()
		{
			m_CurrentColoredRow = -1;
			bColorUseAlternative = CConfig.ConfigZenrara.ColorAlternative;
		}

		public CParamColorer()
		{
			Class_Initialize_Renamed();
		}

		public void ToggleColor(int Index)
		{
			// Index is the row in the parameter labeling form.
			// Included are Unique Variances as well as Measurement and Structural.
			// Plus also Unique Correlations, which were not available in early ZENRARA.
			if (Index == m_CurrentColoredRow)
			{
				// We are going to toggle it off
				ChangeColor(Index, false);
			}
			else
			{
				// Turn off the row that is already on before coloring the new one, so the saved
				// brush belongs to a single label.
				if (!(m_CurrentColoredRow == -1))
				{
					ChangeColor(m_CurrentColoredRow, false);
				}
				// We are toggling off a different prior "ON" one
				ChangeColor(Index, true); // We are going to toggle it on
			}
		}

		public void RemoveAnyColor()
		{
			// We see if any label is "ON", and if so, we toggle it off.
			// This is done by the Group_Click Sub in the form code.  This makes a
			// more intuitive operation for the user, so only one label is colored at at time.
			if (!(m_CurrentColoredRow == -1))
			{
				ChangeColor(m_CurrentColoredRow, false);
			}
		}

		/// <summary>
		/// TF true colors row Index and its diagram objects; false restores the saved brush and
		/// clears the current row.
		/// </summary>
		private void ChangeColor(int Index, bool TF)
		{
			if (TF)
			{
				// Change the parameter label in the user form to be a different color.
				ChangeColor_OriginalBrush = ModAcrossGroup.mainForm.parameterSubsetLabels[Index].Foreground;
				ModAcrossGroup.mainForm.parameterSubsetLabels[Index].Foreground = new SolidColorBrush(Color.FromRgb(255, 0, 0));
				if (bColorUseAlternative)
				{
					ModAcrossGroup.mainForm.parameterSubsetLabels[Index].TextDecorations = TextDecorations.Underline;
				}
				// Recorded before the objects are colored so later toggles see this row as
				// current.
				m_CurrentColoredRow = Index;
				ModAcrossGroup.SG.ColorObjectsByRow(Index);
			}
			else
			{
				// Change the parameter label in user form to be the original color
				ModAcrossGroup.mainForm.parameterSubsetLabels[Index].Foreground = ChangeColor_OriginalBrush;
				if (bColorUseAlternative)
				{
					ModAcrossGroup.mainForm.parameterSubsetLabels[Index].TextDecorations = null;
				}
				// Reset to -1 so RemoveAnyColor and ToggleColor treat nothing as colored.
				m_CurrentColoredRow = -1;
				ModAcrossGroup.SG.UncolorObjects(Index);
			}
		}

		public int CurrentColoredRow()
		{
			return m_CurrentColoredRow;
		}
	}
}
