/*
 * Classifies every path diagrammer element of a model, names and counts its free parameters, and
 * moves parameter labels between the diagram and ModAcrossGroup.m_Elements, the 1-based element
 * array this class shares with CSemElement and CParamColorer. InitFromPathDiagrammer must run
 * first: it builds that array from group 1 and sets the structural flags that
 * InitializeConstraints, NameParameters and ObjectIsInRow read. NameParameters sets kPrefix1 and
 * kPrefix2, which PutParameterLabelsToPathDiagrammer then turns into labels for each group.
 * ColorObjectsByRow and UncolorObjects serve the labeling form's row highlighting.
 */
using System;
using System.Windows;

namespace Zenrara.NSMultipleGroups
{
    internal class CSemGroup
    {
		/// <summary>
		/// Element count taken from group 1; every loop here runs from 1 to this value.
		/// </summary>
		public int NObjects;

		/// <summary>
		/// Counts of free parameters by kind, recomputed by each NameParameters call.
		/// </summary>
		public int NMeasurementWeights;
		public int NMeasurementIntercepts;
		public int NStructuralWeights;
		public int NStructuralIntercepts;
		public int NStructuralMeans;
		public int NStructuralVariances;
		public int NStructuralCovariances;
		public int NStructuralUniqueVariances;
		public int NStructuralUniqueCovariances;
		public int NMeasurementUniqueVariances;
		public int NMeasurementUniqueCovariances;

		/// <summary>
		/// Sums the six variance and covariance counts, e.g. 2 structural variances, 3 measurement
		/// unique variances and 1 structural covariance give 6.
		/// </summary>
		public int NVariancesAndCovariances()
		{
			return NMeasurementUniqueCovariances + NStructuralUniqueCovariances + NStructuralCovariances + NMeasurementUniqueVariances + NStructuralUniqueVariances + NStructuralVariances;
		}

		/// <summary>
		/// Index is 1-based like the shared array; slot 0 is never filled.
		/// </summary>
		public CSemElement Element(int i)
		{
			return ModAcrossGroup.m_Elements[i];
		}

		public void InitFromPathDiagrammer(int GroupNumber)
		{
			// Structure is read from group 1 only; the element layout is treated as the same in
			// every group.
			Pd.GroupSelect(1);
			NObjects = Pd.PDElements.Count;
			// An empty diagram leaves the shared array as it was.
			if (NObjects == 0)
			{
				return;
			}

			// One extra slot so that element IDs, which Obj1 and Obj2 also hold, index the array
			// directly.
			ModAcrossGroup.m_Elements = new CSemElement[NObjects + 1];
			int k;
			for (k = 1; k <= NObjects; k++)
			{
				ModAcrossGroup.m_Elements[k] = new CSemElement();
			}

			// ----- FIRST PASS THROUGH ELEMENTS: SET VARIABLES (m_elements.latent, etc.)
			for (k = 1; k <= NObjects; k++)
			{
				PDElement E;
				E = Pd.PDE(k);
				// Saves the current look so that UncolorObjects can restore it after highlighting.
				ModAcrossGroup.m_Elements[k].OldBorderColor = E.BorderColor;
				ModAcrossGroup.m_Elements[k].OldPenwidth = E.PenWidth;
				ModAcrossGroup.m_Elements[k].obj1 = E.Obj1;
				ModAcrossGroup.m_Elements[k].obj2 = E.Obj2;
				ModAcrossGroup.m_Elements[k].otype = E.o_type;
				ModAcrossGroup.m_Elements[k].IsUnobservedVariable = E.IsUnobservedVariable();
				ModAcrossGroup.m_Elements[k].IsExogenousVariable = E.IsExogenousVariable();
				ModAcrossGroup.m_Elements[k].IsMeasurementError = false; // set later

				// An ellipse with no incoming and exactly one outgoing connection is taken as a
				// unique (error) term; any other ellipse is a latent variable.
				if (ModAcrossGroup.m_Elements[k].otype == Pd.PDElementType.o_type_ellipse)
				{
					if (E.Incoming == 0 && E.Outgoing == 1)
					{
						// -1 only marks the element as a unique; the second pass replaces it with
						// the target's ID.
						ModAcrossGroup.m_Elements[k].unique_for_variable = -1; // It will later be set to the element ID that it's unique for.
					}
					else
					{
						ModAcrossGroup.m_Elements[k].latent = true;
					}
				}
			}

			// ----- SECOND PASS THROUGH ELEMENTS: SET EXO/ENDO, UNIQUES, LATENTS
			for (k = 1; k <= NObjects; k++)
			{
				// obj1 is the source and obj2 the target of the path.
				if (ModAcrossGroup.m_Elements[k].otype == Pd.PDElementType.o_type_path)
				{
					int j = ModAcrossGroup.m_Elements[k].obj1;
					int i = ModAcrossGroup.m_Elements[k].obj2;
					// A path from a latent to a rectangle makes the rectangle an indicator of that
					// latent and marks the path as its loading.
					if (ModAcrossGroup.m_Elements[j].latent)
					{
						if (ModAcrossGroup.m_Elements[i].otype == Pd.PDElementType.o_type_rect)
						{
							ModAcrossGroup.m_Elements[i].indicator_for_latent = j;
							ModAcrossGroup.m_Elements[k].indicator_path_for_latent = j;
						}
					}
					else if (ModAcrossGroup.m_Elements[j].unique_for_variable != 0)
					{
						// A path out of a unique links it to the variable it belongs to, on both
						// the unique and the path.
						ModAcrossGroup.m_Elements[j].unique_for_variable = i;
						ModAcrossGroup.m_Elements[k].unique_path_for_variable = i;
					}
				}
			}

			// ----- THIRD PASS THROUGH ELEMENTS: SET UNIQUES FOR LATENTS
			for (k = 1; k <= NObjects; k++)
			{
				// Needs the second pass to be complete, since it follows unique_for_variable to
				// the target and reads that target's indicator_for_latent; a value still at -1
				// fails the > 0 test and is skipped.
				if (ModAcrossGroup.m_Elements[k].unique_for_variable > 0)
				{
					int l = ModAcrossGroup.m_Elements[ModAcrossGroup.m_Elements[k].unique_for_variable].indicator_for_latent;
					if (l > 0)
					{
						// For example, unique 7 on indicator 4 of latent 2 gets unique_for_latent
						// = 2.
						ModAcrossGroup.m_Elements[k].unique_for_latent = l; // The element ID of the corresponding latent.
					}
				}
			}

			// ----- FOURTH PASS THROUGH ELEMENTS: SET MEASUREMENT ERROR, SET ENDO, SET EXO
			for (k = 1; k <= NObjects; k++)
			{
				PDElement E;
				E = Pd.PDE(k);
				// A unique whose variable is an indicator is a measurement error; below, a unique
				// whose variable is not an indicator is a structural error.
				if (ModAcrossGroup.m_Elements[k].unique_for_variable != 0)
				{
					if (ModAcrossGroup.m_Elements[ModAcrossGroup.m_Elements[k].unique_for_variable].indicator_for_latent != 0)
					{
						ModAcrossGroup.m_Elements[k].IsMeasurementError = true;
					}
				}

				// Endogenous variables that are indicators belong to the measurement part, so they
				// are left out.
				ModAcrossGroup.m_Elements[k].IsStructuralEndogenous = false;
				if (E.IsEndogenousVariable())
				{
					if (ModAcrossGroup.m_Elements[k].indicator_for_latent == 0)
					{
						ModAcrossGroup.m_Elements[k].IsStructuralEndogenous = true;
					}
				}

				ModAcrossGroup.m_Elements[k].IsStructuralError = false;
				if (ModAcrossGroup.m_Elements[k].unique_for_variable != 0)
				{
					if (ModAcrossGroup.m_Elements[ModAcrossGroup.m_Elements[k].unique_for_variable].indicator_for_latent == 0)
					{
						ModAcrossGroup.m_Elements[k].IsStructuralError = true;
					}
				}

				// Exogenous elements that are uniques are error terms, not structural exogenous
				// variables.
				ModAcrossGroup.m_Elements[k].IsStructuralExogenous = false;
				if (ModAcrossGroup.m_Elements[k].IsExogenousVariable)
				{
					if (ModAcrossGroup.m_Elements[k].unique_for_variable == 0)
					{
						ModAcrossGroup.m_Elements[k].IsStructuralExogenous = true;
					}
				}

				// Observed structural variables are rectangles that are not indicators.
				ModAcrossGroup.m_Elements[k].IsStructuralObserved = false;
				if (ModAcrossGroup.m_Elements[k].otype == Pd.PDElementType.o_type_rect)
				{
					if (ModAcrossGroup.m_Elements[k].indicator_for_latent == 0)
					{
						ModAcrossGroup.m_Elements[k].IsStructuralObserved = true;
					}
				}

			}

		}

		public void GetLabelsFromPathDiagrammer(int xGroupNumber)
		{
			int k;
			// Leaves the chosen group selected on return.
			Pd.GroupSelect(xGroupNumber);
			for (k = 1; k <= NObjects; k++)
			{
				PDElement E;
				E = Pd.PDE(k);
				ModAcrossGroup.m_Elements[k].GetLabelsFromPathDiagrammer(E);
			}
		}

		private void InitializePrefixCounters()
		{
			int i;
			// Eleven counters, one for each kPrefix value 1 to 11, which CSemElement reads at
			// index kPrefix - 1.
			for (i = 0; i < 11; i++)
			{
				ModAcrossGroup.PrefixCounters[i] = 0;
			}
		}

		/// <summary>
		/// Fills empty labels of one group from kPrefix1 and kPrefix2 and records the labels in
		/// that group's column of ModAcrossGroup.gValue1 and gValue2.
		/// </summary>
		public void PutParameterLabelsToPathDiagrammer(int xGroupNumber)
		{
			int k;
			Pd.GroupSelect(xGroupNumber);
			// Numbering restarts in each group; the "_" plus group number suffix keeps names
			// apart, e.g. the first name for kPrefix 1 ends in "1_2" in group 2, or a higher count
			// if that stem is already in use.
			InitializePrefixCounters();
			for (k = 1; k <= NObjects; k++)
			{
				PDElement E;
				E = Pd.PDE(k);
				ModAcrossGroup.m_Elements[k].PutParameterLabelsToPathDiagrammer(k, E, xGroupNumber);
			}
			// Restores group 1 as the selected group for later calls.
			Pd.GroupSelect(1);
		}

		/// <summary>
		/// Passes both stored labels of every element to
		/// ModAcrossGroup.AddToParameterNamePrefixesUsedByUser.
		/// </summary>
		public void AddExistingParameterNamePrefixesToList()
		{
			for (int i = 1; i <= NObjects; i++)
			{
				ModAcrossGroup.AddToParameterNamePrefixesUsedByUser(ModAcrossGroup.m_Elements[i].Value1);
				ModAcrossGroup.AddToParameterNamePrefixesUsedByUser(ModAcrossGroup.m_Elements[i].Value2);
			}
		}

		/// <summary>
		/// Works only on the stored labels in the shared array, not on the diagram itself.
		/// </summary>
		public void InitializeConstraints()
		{
			int k;

			// It doesn't make sense to have constraints set in isolated models.
			// So we go through and ensure no constraints are present in
			// a multi-group model.

			// Clear all labels except paths that are already set to 1.
			for (k = 1; k <= NObjects; k++)
			{
				// A path whose Value1 is "1" keeps it as a fixed loading; every other Value1 is
				// cleared.
				if (ModAcrossGroup.m_Elements[k].otype == Pd.PDElementType.o_type_path && string.Equals(ModAcrossGroup.m_Elements[k].Value1, "1", StringComparison.OrdinalIgnoreCase))
				{
					continue;
				}

				// Every other label is cleared, whatever kind of element it
				// is.
				ModAcrossGroup.m_Elements[k].Value1 = "";
			}

			// Second stage: if path for an exogenous unobserved variable is not set to
			// 1, then give it a status of fixed and set the next path = 1.

			for (k = 1; k <= NObjects; k++)
			{
				// For each unobserved variable, Value2 is set to "0" and its outgoing paths are
				// made to carry exactly one "1".
				if (ModAcrossGroup.m_Elements[k].IsUnobservedVariable)
				{
					// first count the number of "1" paths:
					ModAcrossGroup.m_Elements[k].Value2 = 0.ToString();
					int ncount = 0;
					for (int i = 1; i <= NObjects; i++)
					{
						if (ModAcrossGroup.m_Elements[i].otype == Pd.PDElementType.o_type_path)
						{
							if (ModAcrossGroup.m_Elements[i].obj1 == k)
							{
								if (string.Equals(ModAcrossGroup.m_Elements[i].Value1, "1", StringComparison.OrdinalIgnoreCase))
								{
									ncount++;
								}
							}
						}
					}
					// With no "1", the outgoing path with the lowest element index gets "1".
					if (ncount < 1)
					{
						// There are no 1's on any paths
						for (int i = 1; i <= NObjects; i++)
						{
							if (ModAcrossGroup.m_Elements[i].otype == Pd.PDElementType.o_type_path)
							{
								if (ModAcrossGroup.m_Elements[i].obj1 == k)
								{
									ModAcrossGroup.m_Elements[i].Value1 = 1.ToString();
									// Leave -var 1- fixed
									break;
								}
							}
						}
					}
					else if (ncount > 1)
					{
						// There are too many 1s on paths, so we delete some,
						// keeping only the first one.
						bool nfirst = false;
						// With several, the one with the lowest element index is kept; e.g.
						// outgoing paths 5, 8 and 9 all "1" leave only path 5 fixed.
						for (int i = 1; i <= NObjects; i++)
						{
							if (ModAcrossGroup.m_Elements[i].otype == Pd.PDElementType.o_type_path)
							{
								if (ModAcrossGroup.m_Elements[i].obj1 == k)
								{
									if (string.Equals(ModAcrossGroup.m_Elements[i].Value1, "1", StringComparison.OrdinalIgnoreCase))
									{
										if (nfirst)
										{
											// Have seen a "1" before, remove this one
											ModAcrossGroup.m_Elements[i].Value1 = "";
										}
										else
										{
											nfirst = true;
										}
									}
								}
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Reads the fixed "1" paths that InitializeConstraints leaves in place, so it is meant to
		/// run after it.
		/// </summary>
		public void NameParameters()
		{
			// assumes that constraints have been implemented properly
			System.Windows.Forms.CheckBox MeansCheck;
			// The means and intercepts setting is read from the checkbox on
			// AnalysisPropertiesform.
			MeansCheck = Pd.GetCheckBox("AnalysisPropertiesform", "MeansInterceptsCheck");
			bool TF = MeansCheck.CheckState == System.Windows.Forms.CheckState.Checked;

			NMeasurementWeights = 0;
			NMeasurementIntercepts = 0;
			NStructuralWeights = 0;
			NStructuralIntercepts = 0;
			NStructuralMeans = 0;
			NStructuralVariances = 0;
			NStructuralCovariances = 0;
			NStructuralUniqueVariances = 0;
			NStructuralUniqueCovariances = 0;
			NMeasurementUniqueVariances = 0;
			NMeasurementUniqueCovariances = 0;
			int k;
			for (k = 1; k <= NObjects; k++)
			{
				if (ModAcrossGroup.m_Elements[k].otype == Pd.PDElementType.o_type_path)
				{
					// Paths fixed to "1" get no kPrefix1 and are not counted.
					if (!string.Equals(ModAcrossGroup.m_Elements[k].Value1,"1",StringComparison.OrdinalIgnoreCase))
					{
						if (ModAcrossGroup.m_Elements[k].indicator_path_for_latent != 0)
						{
							NMeasurementWeights++;
							ModAcrossGroup.m_Elements[k].kPrefix1 = 1;
						}
						else
						{
							NStructuralWeights++;
							ModAcrossGroup.m_Elements[k].kPrefix1 = 3;
						}
					}
				}
				else if (ModAcrossGroup.m_Elements[k].otype == Pd.PDElementType.o_type_covar)
				{
					int i = ModAcrossGroup.m_Elements[k].obj1;
					int j = ModAcrossGroup.m_Elements[k].obj2;
					// A covariance that touches a unique is a unique covariance; it is a
					// measurement one if either end is the unique of an indicator.
					if (ModAcrossGroup.m_Elements[i].unique_for_variable != 0 || ModAcrossGroup.m_Elements[j].unique_for_variable != 0)
					{
						// Parameter relates to uniquenesses
						if (ModAcrossGroup.m_Elements[i].unique_for_latent != 0 || ModAcrossGroup.m_Elements[j].unique_for_latent != 0)
						{
							NMeasurementUniqueCovariances++;
							ModAcrossGroup.m_Elements[k].kPrefix1 = 11;
						}
						else
						{
							NStructuralUniqueCovariances++;
							ModAcrossGroup.m_Elements[k].kPrefix1 = 9;
						}
					}
					else
					{
						NStructuralCovariances++;
						ModAcrossGroup.m_Elements[k].kPrefix1 = 7;
					}
				}
			}
			// Each exogenous variable gets a variance parameter: prefix 10 for an indicator's
			// unique, 8 for other uniques, 6 for structural variables.
			for (k = 1; k <= NObjects; k++)
			{
				if (ModAcrossGroup.m_Elements[k].IsExogenousVariable)
				{
					// Exogenous variable: variance parameter ------
					if (ModAcrossGroup.m_Elements[k].unique_for_latent != 0)
					{
						NMeasurementUniqueVariances++;
						ModAcrossGroup.m_Elements[k].kPrefix1 = 10;
					}
					else if (ModAcrossGroup.m_Elements[k].unique_for_variable != 0)
					{
						NStructuralUniqueVariances++;
						ModAcrossGroup.m_Elements[k].kPrefix1 = 8;
					}
					else
					{
						NStructuralVariances++;
						ModAcrossGroup.m_Elements[k].kPrefix1 = 6;
					}
				}
			}

			// Mean and intercept parameters exist only when the checkbox is checked; otherwise
			// kPrefix2 is left unchanged.
			if (TF)
			{
				// Taking intercept status from the analyzer on the fly can
				// break things, In cases where it toggles but the diagrram has not updated.
				// thus... use software checkbox directly.
				for (k = 1; k <= NObjects; k++)
				{
					if (ModAcrossGroup.m_Elements[k].indicator_for_latent != 0)
					{
						NMeasurementIntercepts++;
						ModAcrossGroup.m_Elements[k].kPrefix2 = 2;
					}
					// These checks are not exclusive; when more than one holds, the last one sets
					// kPrefix2.
					if (ModAcrossGroup.m_Elements[k].IsStructuralEndogenous)
					{
						NStructuralIntercepts++;
						ModAcrossGroup.m_Elements[k].kPrefix2 = 4;
					}
					if (ModAcrossGroup.m_Elements[k].IsStructuralExogenous)
					{
						NStructuralMeans++;
						ModAcrossGroup.m_Elements[k].kPrefix2 = 5;
					}
				}
			}
		}

		// ----- FOR PARAMETER LABELING FORM TO COLOR ELEMENTS

		public void ColorObjectsByRow(int Row)
		{
			int k;
			for (k = 1; k <= NObjects; k++)
			{
				if (ModAcrossGroup.m_Elements[k].ObjectIsInRow(Row))
				{
					// Sets a red border on each element of the row, plus a wider pen when the
					// alternative style is on, then redraws the diagram once after the loop.
					Pd.PDE(k).BorderColor = "#FFFF0000";  // red

					// Alternative to red for accessibility
					if (ModAcrossGroup.ParamColorer.bColorUseAlternative)
					{
						Pd.PDE(k).PenWidth = 3;
					}
				}
			}
			Pd.DiagramRedrawDiagram();
		}

		public void UncolorObjects(int Row)
		{
			int k;
			for (k = 1; k <= NObjects; k++)
			{
				if (ModAcrossGroup.m_Elements[k].ObjectIsInRow(Row))
				{
					// Restores the border color and pen width saved by InitFromPathDiagrammer, not
					// the values shown just before coloring.
					Pd.PDE(k).BorderColor = ModAcrossGroup.m_Elements[k].OldBorderColor;

					// Alternative to red for accessibility
					if (ModAcrossGroup.ParamColorer.bColorUseAlternative)
					{
						Pd.PDE(k).PenWidth = ModAcrossGroup.m_Elements[k].OldPenwidth;
					}
				}
			}
			Pd.DiagramRedrawDiagram();
		}
	}
}
