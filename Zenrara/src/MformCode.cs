/*
 * Routines for the main form: filtering numeric text input, filling the style list, adding and
 * renaming models, and spreading a selection change through latent-variable clusters in qq. It
 * also redraws the diagram when the chosen style, group or model changes. Models live in two
 * parallel stores: ModelCollection, indexed from 1, and MFmodelList, indexed from 0, whose items
 * carry a four-character prefix. AddModel writes "XX: " and ModelWasFittedOK accepts only "OK: ".
 * The style and group display routines cache the last choice in static fields and return early
 * when it is unchanged. A real change stows the current group, shows the model and group through
 * GRAPHOUT, refreshes open windows and copies the diagram to the WPF view.
 */
using static Zenrara.CConfig;
using static Zenrara.ADRAW;
using Infragistics.Win;
using static Zenrara.MODULE1;
using static Zenrara.MODULE2;
using static Zenrara.MPicturePD;
using static Zenrara.MTextMonitor;
using ClassLibrary1;
using static ClassLibrary1.Conversions;
using static ClassLibrary1.GEHandlerModule;
using static Zenrara.Module1e;
using static Zenrara.Pd;

using static System.Array;
using static System.Math;
using static System.Convert;
using System.Collections.Generic;
using static System.String;
using System.Diagnostics;
using static System.Diagnostics.Trace;
using static System.Windows.Forms.MessageBox;
using static System.Windows.Forms.MessageBoxButtons;
using static System.Windows.Forms.MessageBoxIcon;
using static System.Windows.Forms.DialogResult;

using System;
using System.Windows.Forms;
using static System.Windows.Forms.Control;
using static System.Windows.Forms.Keys;

namespace Zenrara
{
	static class MformCode
    {
        public const double BigSingle = 1e37d;
        public const double BigDouble = 1.70e308d;

        public static int BusyCount_MatrixForm;

		public static void Anytext_keydown(System.Windows.Forms.Keys KeyCode, System.Windows.Forms.Keys modifiers)
		{
			// Hot key capture from text boxes, but only if dialogbox
			// is the main form, from cmf.  If there is a detachable
			// form, no, it won't work.
			if (ADRAW.running_lab)
			{
				// While the lab is running, a keystroke with Alt held moves focus to the Tutor
				// form.
				if ((modifiers & System.Windows.Forms.Keys.Alt) != 0)
				{
	                Module1b.Form_Focus(Tutor);
				}
			}
		}

		public static int Textab_change_value(System.Windows.Forms.TextBox C)
		{
			// Codes up to 4, and 26, leave the text unchanged. The text "-" or "-." is reported as
			// 27 so a partly typed negative number can stand. Any other code deletes the character
			// before the caret: "12x" with the caret at 3 becomes "12". With the caret at 0, the
			// first character is removed instead.
			int vt = Classify_string_monitor(C.Text, C.SelectionStart);
            if (vt <= 4)
			{
			}
			else
			{
				if (vt == 26)
				{
				}
				else
				{
					if (System.String.Equals(C.Text, "-", System.StringComparison.OrdinalIgnoreCase))
					{
						vt = 27;
					}
					else if (System.String.Equals(C.Text, "-.", System.StringComparison.OrdinalIgnoreCase))
					{
						vt = 27;
					}
					else
					{
						if (C.SelectionStart > 0)
						{
							C.SelectionStart -= 1;
						}

						C.SelectionLength = 1;
						C.SelectedText = "";

					}
				}
			}
			return vt;
		}

		public static void InitStylelist()
		{
            cmf.MFstyleList.ItemsClear();
            for (int i = 1; i <= nstyles; i++)
			{
				// List entry i, counted from 1, shows ParameterStyles[i - 1], so list index and
				// array index match.
				cmf.MFstyleList.ItemsAdd(ConfigZenrara.ParameterStyles[i - 1].Name);
            }

            cmf.MFstyleList.SelectedIndex =  0;
            cmf.MFstyleList.SetSelected(0, true);
		}

		public static void SetListboxColors(string C)
		{
		}

	
		public static void Select_cluster(int ho)
		{
			// The state being spread is the one ho already has, so ho must be toggled before this
			// call.
			bool NewState = qq[ho].IsSelected;
			if (Is_latent_variable(ho))
			{
				// A latent variable changes itself, its paths to rectangles, those rectangles, and
				// their lone error ellipses and paths (all five flags).
				Latent_variable_pattern(ho, NewState, true, true, true, true, true);
			}
			else if (qq[ho].o_type == PDElementType.o_type_ellipse)
			{
				// cluster everything connected to the variable and also the variable
				if (Is_unique_variable(ho))
				{
					// Only x5 is passed on, so for each rectangle this unique variable points to,
					// only the single-path ellipses reached through that rectangle's latent
					// parents change state.
					for (int Q = 1; Q <= NObjects; Q++)
					{
						if (qq[Q].o_type == PDElementType.o_type_path)
						{
							if (qq[Q].Obj1 == ho)
							{
								if (qq[qq[Q].Obj2].o_type == PDElementType.o_type_rect)
								{
									Cluster_rectangle(qq[Q].Obj2, NewState, false, false, false, false, true);
								}
							}
						}
					}
				}
			}
			else if (qq[ho].o_type == PDElementType.o_type_path)
			{
				if (Is_latent_variable(qq[ho].Obj1))
				{
					// A path leaving a latent changes, with X2 alone, every path from that latent
					// to a rectangle.
					Latent_variable_pattern(qq[ho].Obj1, NewState, false, true, false, false, false);
				}
				else
				{
					int Q = qq[ho].Obj1;
					if (qq[Q].o_type == PDElementType.o_type_ellipse)
					{
						// The source ellipse has exactly one outgoing path and no incoming path,
						// so its target rectangle is clustered with x4, changing the paths from
						// such ellipses.
						if (qq[Q].Outgoing == 1)
						{
							if (qq[Q].Incoming == 0)
							{
								// cluster the structure variable instead
								Q = qq[ho].Obj2;
								if (qq[Q].o_type == PDElementType.o_type_rect)
								{
									Cluster_rectangle(Q, NewState, false, false, false, true, false);
								}
							}
						}
					}
				}
			}
			else if (qq[ho].o_type == PDElementType.o_type_rect)
			{
				// A rectangle clusters, through x3, the rectangles fed by each latent that points
				// into it.
				Cluster_rectangle(ho, NewState, false, false, true, false, false);
			}
		}

		public static void AddModel(string ModelName, string ModelConstraints)
		{
			// Add to both lists of models
			Module1d.Make_dirty(3);

			// The count taken before adding is the new item's index from 0. The default name uses
			// count + 1, so with 2 existing models it is "Model Number 3".
			int modelNumberInNewModel = cmf.MFmodelList.ItemsCount();  // index is zero based
			if (IsNullOrEmpty(ModelName))
			{
				ModelName = Rr.Xr("43039_Model Number") + " " + (modelNumberInNewModel + 1).ToString();
			}

			// The list item and the ModelCollection entry are added together, keeping list index +
			// 1 equal to the model number.
			cmf.MFmodelList.ItemsAdd("XX: " + ModelName);
			CModel m = new CModel();
			m.Initialize();
			m.Constraints = ModelConstraints;
			ModelCollection.Add(m);
            // The newly added last item becomes the selection.
            cmf.MFmodelList.SetSelectedIndex(cmf.MFmodelList.ItemsCount() - 1, false);

            GRAPHOUT.InvalidateAllOutputControls();
		}


		public static void ReplaceModel(int ModelNumber, string ModelName, string ModelConstraints)
		{
			// This does not change the model number
			bool sameModel = SqueezeAndcompare(ModelCollection[ModelNumber].Constraints, ModelConstraints);
			bool sameName = String.Equals(CodeOnly_ZenraraGraphics.StripOKPrefix(cmf.MFmodelList.ItemString(ModelNumber - 1)), ModelName, StringComparison.OrdinalIgnoreCase);


			// Called with sameModel whether or not anything changed.
			GRAPHOUT.MakeDirtyModelListAndOutputButton(sameModel);
			
            ModelCollection[ModelNumber].Constraints = ModelConstraints;
			// A change in constraints or name resets the prefix to "XX: " and marks the document
			// dirty. Otherwise the item's existing prefix, obtained through OKPrefix, is kept and
			// only the name is rewritten.
			if (!sameModel || !sameName)
			{
				Module1d.Make_dirty(3);

                cmf.MFmodelList.SetItem(ModelNumber - 1, "XX: " + ModelName);

            }
			else
			{
                cmf.MFmodelList.SetItem(ModelNumber - 1, Module1c.OKPrefix(cmf.MFmodelList.ItemString(ModelNumber - 1)) + ModelName);
            }
		}

		private static bool SqueezeAndcompare(string s1, string s2)
		{
			// The ref arguments bind to this method's parameter copies, so the caller's strings
			// are unaffected. The squeezed forms are compared ignoring case.
			return String.Equals(SqueezeLow(ref s1), SqueezeLow(ref s2), StringComparison.OrdinalIgnoreCase);
		}

		public static void Set_selected_state(PDElement th, bool new_selected_state)
		{
			th.IsSelected = new_selected_state;
			// Selection bookkeeping is rerun after every single state change.
			MODULE2.CheckAnyObjects();
		}


		/// <summary>
		/// The flags choose what receives the new state. X1 is latent ho itself, X2 each path from
		/// ho to a rectangle, and x3 those rectangles. x4 covers the paths into those rectangles
		/// from ellipses with no incoming and exactly one outgoing path, and x5 those ellipses.
		/// </summary>
		public static void Latent_variable_pattern(int ho, bool new_selected_state, bool X1, bool X2, bool x3, bool x4, bool x5)
		{
			if (X1)
			{
				Set_selected_state(qq[ho], new_selected_state);
			}
			for (int Q = 1; Q <= NObjects; Q++)
			{
				if (qq[Q].o_type == PDElementType.o_type_path)
				{
					if (qq[Q].Obj1 == ho)
					{
						int h = qq[Q].Obj2;
						if (qq[h].o_type == PDElementType.o_type_rect)
						{
							if (X2)
							{
								Set_selected_state(qq[Q], new_selected_state);
							}
							if (x3)
							{
								Set_selected_state(qq[h], new_selected_state);
							}
							// Scans every object again for paths into rectangle h, so the cost
							// grows with NObjects squared per matching path.
							for (int k = 1; k <= NObjects; k++)
							{
								if (qq[k].o_type == PDElementType.o_type_path)
								{
									if (qq[k].Obj2 == h)
									{
										int m = qq[k].Obj1;
										if (qq[m].o_type == PDElementType.o_type_ellipse)
										{
											if (qq[m].Incoming == 0)
											{
												if (qq[m].Outgoing == 1)
												{
													if (x4)
													{
														Set_selected_state(qq[k], new_selected_state);
													}
													if (x5)
													{
														Set_selected_state(qq[m], new_selected_state);
													}
												}
											}
										}
									}
								}
							}
						}
					}
				}
			}
		}


		public static void Cluster_rectangle(int ho, bool new_selected_state, bool X1, bool X2, bool x3, bool x4, bool x5)
		{
			// Objects that are variances - handled somewhere else
			// Variables that are unattached - nothing happens
			// Variables that are latents, structural errors
			for (int k = 1; k <= NObjects; k++)
			{
				if (qq[k].o_type == PDElementType.o_type_path)
				{
					if (qq[k].Obj2 == ho)
					{
						if (Is_latent_variable(qq[k].Obj1))
						{
							Latent_variable_pattern(qq[k].Obj1, new_selected_state, X1, X2, x3, x4, x5);
						}
					}
				}
			}
		}

		/// <summary>
		/// The last style drawn. Comparing it field by field lets a reselected but equivalent style
		/// skip the redraw.
		/// </summary>
		private static Styletype DisplaySelectedStyle_PreviouslySelectedStyle;
		public static void DisplaySelectedStyle()
		{
			Styletype NewStyle;
			NewStyle = new Styletype();

			StyleOpEquals(ref NewStyle, ConfigZenrara.ParameterStyles[cmf.MFstyleList.SelectedIndex]);
			// The six style strings are compared ignoring case; if all are equal, nothing is
			// redrawn.
			if (System.String.Equals(NewStyle.Covariances, DisplaySelectedStyle_PreviouslySelectedStyle.Covariances, System.StringComparison.OrdinalIgnoreCase))
			{
				if (System.String.Equals(NewStyle.endogenous_means, DisplaySelectedStyle_PreviouslySelectedStyle.endogenous_means, System.StringComparison.OrdinalIgnoreCase))
				{
					if (System.String.Equals(NewStyle.endogenous_nomeans, DisplaySelectedStyle_PreviouslySelectedStyle.endogenous_nomeans, System.StringComparison.OrdinalIgnoreCase))
					{
						if (System.String.Equals(NewStyle.exogenous_means, DisplaySelectedStyle_PreviouslySelectedStyle.exogenous_means, System.StringComparison.OrdinalIgnoreCase))
						{
							if (System.String.Equals(NewStyle.exogenous_nomeans, DisplaySelectedStyle_PreviouslySelectedStyle.exogenous_nomeans, System.StringComparison.OrdinalIgnoreCase))
							{
								if (System.String.Equals(NewStyle.Paths, DisplaySelectedStyle_PreviouslySelectedStyle.Paths, System.StringComparison.OrdinalIgnoreCase))
								{
									return;
								}
							}
						}
					}
				}
			}

			StyleOpEquals(ref DisplaySelectedStyle_PreviouslySelectedStyle, NewStyle);
			// Model 0 (the input) skips the stow and redraw, but open windows and the alternate
			// view are still updated.
			if (ModelNumberFromControls() > 0)
			{
				Stow_current_group();
				GRAPHOUT.ShowCurrentModelGroup();
				UnHighlightHighlightedObject();
			}
			UpdateOpenWindows();

            mf_wpf.CopyPathDiagramToAlternateView();
        }

		private static int DisplaySelectedGroup_PreviouslySelectedGroup;
		public static void DisplaySelectedGroup(bool Initialize = false)
		{
			// Initialize only resets the cache to 0 and draws nothing.
			if (Initialize)
			{
			
				DisplaySelectedGroup_PreviouslySelectedGroup = 0;
			}
			else
			{
                // Mirroring and clearing UnderInspection happen before the early return, so they
                // run even when the group is unchanged.
                MirrorGroupListToManageGroupsForm();
                if (IsValidObjectNumber(FormerlyHO))
                {
                    qq[FormerlyHO].UnderInspection = false;
                }

                // Group numbers count from 1. No selection gives 0, which equals the initialized
                // cache and returns early.
                int CurrentSelectedGroup = cmf.MFGroupList.SelectedIndex + 1;
				if (CurrentSelectedGroup == DisplaySelectedGroup_PreviouslySelectedGroup)
				{
					return;
				}
				else
				{
					DisplaySelectedGroup_PreviouslySelectedGroup = CurrentSelectedGroup;
				}

				// The cache is already updated, so while an old file is read the change is
				// recorded but not drawn.
				if (reading_an_old_file)
				{
					return;
				}

				Stow_current_group();

				GRAPHOUT.ShowCurrentModelGroup();
				// With the distinct option checked, the highlight is cleared and FormerlyHO is
				// reset to 0.
				if (InterfacePropertiesForm.DistinctCheck.CheckState == System.Windows.Forms.CheckState.Checked)
				{
					MPicturePD.UnHighlightHighlightedObject();
					FormerlyHO = 0;
				}
				UpdateOpenWindows();
                TBox1Form.PopAllOtherButtons(ADRAW.Cmd.ManageGroups);

                mf_wpf.CopyPathDiagramToAlternateView();

            }
		}

		static private void MirrorGroupListToManageGroupsForm()
		{
			if (!(zbutton[94].State == 1))
			{
				ADRAW.ManageGroupsForm.Text1.Text = cmf.MFGroupList.Text;
			}
		}

		static private void MirrorModelListtoManageModelsForm()
		{
			if (!(zbutton[93].State == 1))
			{
                ADRAW.ManageModelsForm.ConstraintsToFromTextbox(cmf.MFmodelList.SelectedIndex + 1);
			}
		}

		private static int DisplaySelectedModel_0_PreviouslySelectedModel;
		public static void DisplaySelectedModel()
		{
			DisplaySelectedModel_0();
            mf_wpf.CopyPathDiagramToAlternateView();
        }

		static private void DisplaySelectedModel_0()
		{
			// Unlike the style and group routines, this checks for no unchanged selection, so
			// every call redraws.
			MirrorModelListtoManageModelsForm();
            int CurrentModelNumber = ModelNumberFromControls();
			DisplaySelectedModel_0_PreviouslySelectedModel = CurrentModelNumber;
			int current_model_number = ModelNumberFromControls();

			// The input (model 0) is always shown. A model whose list item is not marked fitted
			// gets a message and no redraw.
			if (current_model_number > 0)
			{
				if (!ModelWasFittedOK(current_model_number))
				{
                    Rr.XrWinformsMessageBox("43040_This model was not successfully fitted. There is no graphics output.");
					return;
				}
			}
            Stow_current_group();
			GRAPHOUT.ShowCurrentModelGroup();
			UnHighlightHighlightedObject();
			CheckAnyObjects();

            TBox1Form.PopAllOtherButtons(ADRAW.Cmd.ManageModels);
        }

		public static bool ModelWasFittedOK(int ModelNumber)
		{
			// The item must be at least four characters long or Substring throws. Items from
			// AddModel begin with "XX: " and so meet this.
			return String.Equals(cmf.MFmodelList.ItemString(ModelNumber - 1).Substring(0, "OK: ".Length), "OK: ", System.StringComparison.OrdinalIgnoreCase);
		}

		static private void CheckIfMatrixShowing()
		{
		}

		static private void CheckIfModelVariableListShowing()
		{
			if (!(zbutton[89].State == 1))
			{
                ADRAW.ListModelVariablesForm.MakeVisible();
			}
		}

		static private void CheckIfDataVariableListShowing()
		{
			if (!(zbutton[90].State == 1))
			{
                ADRAW.ListDataVariablesForm.MakeVisible();
			}
		}

		static private void CheckIfParameterListShowing()
		{
			if (!(zbutton[91].State == 1))
			{
                ADRAW.ListParametersForm.MakeVisible();
			}
		}

		static private void CheckIfDfShowing()
		{
            if (!(zbutton[79].State == 1))
			{
                DfForm.MakeVisible();
			}
		}

		static private void CheckIfObjectPropertiesShowing()
		{
			if (!(zbutton[85].State == 1))
			{
                ObjectPropertiesForm.MakeVisible();
			}
		}

		public static void UpdateOpenWindows()
		{
			// Each auxiliary window is refreshed through MakeVisible unless its zbutton state is
			// 1. RaiseOpenWindowsUpdated fires only after all of them.
			CheckIfMatrixShowing();
			CheckIfModelVariableListShowing();
			CheckIfDataVariableListShowing();
			CheckIfParameterListShowing();
			CheckIfDfShowing();
			CheckIfObjectPropertiesShowing();
            RaiseOpenWindowsUpdated();
		}

		public static int FormatNumberFromControls()
		{
			// Style number counting from 1; no selection gives 0.
			return cmf.MFstyleList.SelectedIndex + 1;
		}

		public static int ModelNumberFromControls()
		{
            // Returns 0 if input is selected, otherwise the ordinal
            return mf_wpf.ButtonInput.IsChecked.GetValueOrDefault() ? 0 : cmf.MFmodelList.SelectedIndex + 1;
        }

		public static string ModelNameFromControls()
		{
            return mf_wpf.ButtonInput.IsChecked.GetValueOrDefault() ? Rr.Xr("43041_Input") : cmf.MFmodelList.Text;
		}

		public static string Unused_GroupNameFromControls()
		{
			return cmf.MFGroupList.Text;
		}

		public static bool IsValidObjectNumber(int objectNumber1)
		{
			// Valid numbers are 1..NObjects, matching the 1-based indexing of qq.
			bool rval = objectNumber1 >= 1 && objectNumber1 <= NObjects;
			return rval;
		}

	}

}
