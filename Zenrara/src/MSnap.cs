/*
 * Keeps the Snap tab's combo box and the shared snap settings in step. SetControls fills the list
 * once and selects the entry that matches base_snap_unit. ReadControls parses the chosen text back
 * into base_snap_unit and snap_unit, but only when ControlsHaveChanged sees a difference. Text
 * that is not numeric, such as the Off label, reads as zero.
 */
#pragma warning disable CS0162 //Disable warnings about control cannot reach
#pragma warning disable CS0164 //Disable warnings about unused labels
#pragma warning disable CS0219 //Disable warnings about unused variables
#pragma warning disable CS0642 //Disable warnings about possibly incorrect empty statements

using System.Windows.Forms;
using Zenrara;

using ClassLibrary1;
using Microsoft.VisualBasic;
using System;

using static Zenrara.ADRAW;
using static Zenrara.MODULE1;
using static Zenrara.MODULE2;
using static Zenrara.Module1d;

namespace Zenrara
	{
	internal static class MSnap
		{
		/// <summary>
		/// Zero is shown as the Off label from Rr.Xr instead of being formatted, so StringToDouble
		/// later reads it back as 0. Other values use up to five decimals; for example, 24 gives
		/// "24".
		/// </summary>
		private static void Add_spacing (System.Windows.Forms.ComboBox cb, double spacing)
			{
			//Save a new spacing value to be added to the control.
			string fmt = "###.#####";
			string s = spacing == 0 ? Rr.Xr ("215_Off") : Strings.Format (spacing, fmt);
			_ = cb.Items.Add (s);
			}

		/// <summary>
		/// Differences under 1e-4 count as unchanged, so round-off from formatting and parsing does
		/// not mark the diagram dirty.
		/// </summary>
		public static bool ControlsHaveChanged () //Returns true if any control has changed since the form appeared
			{
			bool b = false;
			b = b || Math.Abs (base_snap_unit - StringToDouble (InterfacePropertiesForm.SnapComboSnap.Text)) > 1e-4;
			return b;
			}

		/// <summary>
		/// Returns 0 for anything that is not numeric or fails to parse, which is how the Off entry
		/// maps to a snap unit of zero.
		/// </summary>
		private static double StringToDouble (string X)
			{
			if (!NumericHelper.IsNumeric (X))
				{
				return 0.0;
				}
			else
				{
				try
					{
					return double.Parse (X);
					}
				catch (Exception)
					{
					return 0.0;
					}
				}
			}

		public static void SetControls ()
			{
			using (new ResponseSuppressor ())
				{
				//First load the combo box in the Snap tab.
				if (InterfacePropertiesForm.SnapComboSnap.Items.Count == 0)
					{
					// The list is filled only once. Index 0 is Off and indices 1 to 24 hold 24
					// down to 1, so index i holds 25 - i.
					Add_spacing (InterfacePropertiesForm.SnapComboSnap, 0);

					var loopTo = 1;
					for (int i = 24; i >= loopTo; i += -1)
						{
						Add_spacing (InterfacePropertiesForm.SnapComboSnap, i);
						}
					}
				}

			if (base_snap_unit == 0)
				{
				InterfacePropertiesForm.SnapComboSnap.SelectedIndex = 0;
				}
			else
				{
				var loopTo1 = 1;
				// Matches by parsed item text, not by position; for example, base_snap_unit 12
				// matches Items[13]. A value outside 1 to 24 matches nothing.
				for (int i = 24; i >= loopTo1; i += -1)
					{
					double X = StringToDouble (InterfacePropertiesForm.SnapComboSnap.Items[i].ToString ());
					if (Math.Abs (base_snap_unit - X) < 1e-4)
						{
						InterfacePropertiesForm.SnapComboSnap.SelectedIndex = i;
						}
					}
				}

			// If nothing matched and nothing was selected before, Off is selected.
			if (InterfacePropertiesForm.SnapComboSnap.SelectedIndex == -1)
				{
				InterfacePropertiesForm.SnapComboSnap.SelectedIndex = 0;
				}

			if (InterfacePropertiesForm.SnapComboSnap.Visible)
				{
				Set_focus (InterfacePropertiesForm.SnapComboSnap);
				}
			}

		public static void ReadControls () //Reads controls and stows new values
			{
			if (ControlsHaveChanged ())
				{
				// Both the base and the working snap unit take the new value, and the diagram is
				// marked dirty only when something changed.
				base_snap_unit = StringToDouble (InterfacePropertiesForm.SnapComboSnap.Text);
				snap_unit = base_snap_unit;
				Make_dirty (1);
				}
			}
		}
	}
