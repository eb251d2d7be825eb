using System;
using System.Windows.Threading;

namespace Zenrara.NSMultipleGroups
{
    // Contains all relevant information about a Path Diagrammer object.
    // This is used for both parameter labeling and model fitting.

    internal class CSemElement
    {
		// Objects:
		// Variables are rectangles or ellipses and have unique_for_variable.
		// Single-headed arrows are paths and have obj1 and obj2.
		// Double-headed arrows are covars and have obj1 and obj2.
		public bool latent;

		/// <summary>
		/// Element IDs are 1-based indexes into ModAcrossGroup.m_Elements, and 0 means none;
		/// unique_for_variable is -1 for a while during pass one.
		/// </summary>
		public int unique_for_variable;
		public int unique_for_latent;
		public int indicator_for_latent;
		public int indicator_path_for_latent;
		public int unique_path_for_variable;
		public int obj1;
		public int obj2;
		public Pd.PDElementType otype;

		public bool IsUnobservedVariable;
		public bool IsExogenousVariable;

		// The following indicate for all groups
		public bool IsMeasurementError;

		public bool IsStructuralEndogenous;
		public bool IsStructuralError;
		public bool IsStructuralExogenous;
		public bool IsStructuralObserved;

		public string Value1;
		public string Value2;

		// kPrefix specifies what prefix to use for label.
		public int kPrefix1;
		public int kPrefix2;

		public int RowType; // Which param labeling row.

		// For coloring objects:
		public string OldBorderColor;
		public int OldPenwidth;

		public void GetLabelsFromPathDiagrammer(PDElement E)
		{
			Value1 = E.Value1;
			Value2 = E.Value2;
		}

		/// <summary>
		/// Fills only empty labels, records every label in the global arrays at [ObjectNumber-1,
		/// xGroupNumber-1], and marks the element as not shared across groups.
		/// </summary>
		public void PutParameterLabelsToPathDiagrammer(int ObjectNumber, PDElement E, int xGroupNumber)
		{
			// Only set labels for paths, etc., which start out empty.
			string LocalValue1;
			string LocalValue2;
			LocalValue1 = E.Value1;
			LocalValue2 = E.Value2;
			if (string.IsNullOrEmpty(LocalValue1))
			{
				if (kPrefix1 != 0)
				{
					LocalValue1 = AppendGroupNumberToLabel(kPrefix1, xGroupNumber);
					E.Value1 = LocalValue1;
				}
			}
			if (string.IsNullOrEmpty(LocalValue2))
			{
				if (kPrefix2 != 0)
				{
					LocalValue2 = AppendGroupNumberToLabel(kPrefix2, xGroupNumber);
					E.Value2 = LocalValue2;
				}
			}

			// Tabulate parameter names in Global holding arrays
			ModAcrossGroup.gValue1[ObjectNumber-1, xGroupNumber-1] = LocalValue1;
			ModAcrossGroup.gValue2[ObjectNumber-1, xGroupNumber-1] = LocalValue2;

			E.Value_Allgroups = false;
		}

		private string AppendGroupNumberToLabel(int kPrefix, int xGroupNumber)
		{
			// Make sure no names in the labels are repeated between groups.
			string T;
			while (true)
			{
				// The counter keeps going across loop passes, so a name the user already took is
				// skipped and never handed out.
				ModAcrossGroup.PrefixCounters[kPrefix - 1] = ModAcrossGroup.PrefixCounters[kPrefix - 1] + 1;
				T = ModAcrossGroup.Prefixes[kPrefix] + Convert.ToString(ModAcrossGroup.PrefixCounters[kPrefix - 1]);
				if (!ModAcrossGroup.IsParameterNamePrefixInUse(T))
				{
					break;
				}
			}
			// The group suffix keeps labels apart between groups; for example, prefix text plus
			// counter 3 in group 2 gives "...3_2".
			return T + "_" + xGroupNumber.ToString();
		}

		/// <summary>
		/// Row is the parameter labeling form row from 0 to 7; any other value returns false.
		/// </summary>
		public bool ObjectIsInRow(int Row)
		{
			bool AIOR = false;
			switch (Row)
			{
				case 0:
					AIOR = indicator_path_for_latent != 0;
					break;

				case 1:
					AIOR = indicator_for_latent != 0;
					break;

				case 2:
					// unique_path_for_variable = 0
					AIOR = otype == Pd.PDElementType.o_type_path && indicator_path_for_latent == 0 && unique_path_for_variable == 0;
					break;

				case 3:
					// Endog.
					AIOR = IsStructuralEndogenous;
					break;

				case 4:
					// Exog.
					AIOR = IsStructuralExogenous;
					break;

				case 5:
					// Var/Covar
					if (otype == Pd.PDElementType.o_type_covar)
					{
						// For covariances, obj1 and obj2 must be valid element IDs, because they
						// index m_Elements directly.
						AIOR = ModAcrossGroup.m_Elements[obj1].unique_for_variable == 0 && ModAcrossGroup.m_Elements[obj2].unique_for_variable == 0;
					}
					else
					{
						AIOR = IsStructuralExogenous;
					}
					break;

				case 6:
					if (otype == Pd.PDElementType.o_type_covar)
					{
						AIOR = (ModAcrossGroup.m_Elements[obj1].unique_for_variable != 0 || ModAcrossGroup.m_Elements[obj2].unique_for_variable != 0) && (ModAcrossGroup.m_Elements[obj1].unique_for_latent == 0 && ModAcrossGroup.m_Elements[obj2].unique_for_latent == 0);
					}
					else
					{
						// Unique variance, exclude x-hat because can't do Unique w/mean struct
						AIOR = IsExogenousVariable && unique_for_latent == 0 && unique_for_variable != 0;
					}
					break;

				case 7:
					if (otype == Pd.PDElementType.o_type_covar)
					{
						AIOR = (ModAcrossGroup.m_Elements[obj1].unique_for_variable != 0 || ModAcrossGroup.m_Elements[obj2].unique_for_variable != 0) && (ModAcrossGroup.m_Elements[obj1].unique_for_latent != 0 || ModAcrossGroup.m_Elements[obj2].unique_for_latent != 0);
					}
					else
					{
						// Measurement error variance
						AIOR = IsExogenousVariable && unique_for_latent != 0;
					}
					break;

			}
			return AIOR;
		}
	}
}
