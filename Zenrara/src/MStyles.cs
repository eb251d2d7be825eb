/*
 * Edits parameter formats in a grid on the properties form, with one column per style and six
 * fixed rows: exogenous and endogenous variables with and without means, paths and covariances.
 * SetControls builds the grid from CConfig.ConfigZenrara.ParameterStyles. The New and Delete
 * handlers change only grid columns. SaveChanges writes the columns from the third on back into
 * ParameterStyles, then refreshes the style list and the shown model. The first two styles cannot
 * be deleted, and the Delete button is enabled only while more than two columns exist.
 */
#pragma warning disable CS0162 //Disable warnings about control cannot reach
#pragma warning disable CS0164 //Disable warnings about unused labels
#pragma warning disable CS0219 //Disable warnings about unused variables
#pragma warning disable CS0649 //Disable warnings about unassigned control variables

using System.Windows.Forms;
using ClassLibrary1;
using static Zenrara.CConfig;
using Microsoft.VisualBasic;
using System;

using static Zenrara.ADRAW;
using static Zenrara.GRAPHOUT;
using static Zenrara.MformCode;
using static Zenrara.MODULE1;
using static Zenrara.MODULE2;
using static Zenrara.Module1a;
using static Zenrara.Module1d;
using static Zenrara.Module1e;


namespace Zenrara
	{
	internal static class MStyles
		{
		/// <summary>
		/// Columns 0 and 1 are the two formats Stylesdelete_Click refuses to delete, so the button
		/// is enabled only when a third column exists.
		/// </summary>
		public static void EnableOrDisableDeleteButton () //Disable the Delete button if only one style remains
			{
			InterfacePropertiesForm.StylesDelete.Enabled = (InterfacePropertiesForm.DataGridView1.ColumnCount > 2);
			}

		public static void StylesLabelColumnsAndMakeCellsBlank (DataGridView dgv) //Place the style names at the top of the columns, and erase anything stored in any cell
			{
			//Label each column with the style name
			var loopTo = ADRAW.nstyles;
			// Needs at least nstyles columns in dgv and nstyles entries in ParameterStyles. Spaces
			// in names are replaced with ADRAW.nl for the header, and SaveChanges passes header
			// text through ReplaceCrLfWithSpace when it reads names back.
			for (int i = 1; i <= loopTo; i++)
				{
				string StyleName = ClassLibrary1.Su.Replace_every_string (CConfig.ConfigZenrara.ParameterStyles[i - 1].Name, " ", ADRAW.nl);
				dgv.Columns[i - 1].HeaderCell.Value = StyleName;
				}

			//Erase anything stored in any cell
			var loopTo1 = dgv.RowCount;
			// Every cell is set to an empty string, not only those in the first nstyles columns.
			for (int r = 1; r <= loopTo1; r++)
				{
				var loopTo2 = dgv.ColumnCount;
				for (int c = 1; c <= loopTo2; c++)
					dgv[c - 1, r - 1].Value = "";
				}
			// The measured width is discarded.
			_ = ClassLibrary1.Su.TwipsTextWidthForForm (InterfacePropertiesForm, "a");
			}

		public static void Stylesdelete_Click () //Here when the Delete button is clicked
			{
			string S = Rr.Xr ("210_Please select a single parameter format by clicking on its name.");
			// Exactly one column must be selected.
			if (InterfacePropertiesForm.DataGridView1.SelectedColumns.Count != 1)
				{
				_ = MessageBox.Show (S);
				return;
				}

			int Z = InterfacePropertiesForm.DataGridView1.SelectedColumns[0].Index;
			// Columns 0 and 1 hold the two styles that SaveChanges always keeps, so they cannot be
			// deleted here.
			if (Z == 0 || Z == 1)
				{
				string w = Rr.XrMacro ("211_You aren't allowed to delete the format, \"%1\".", CConfig.ConfigZenrara.ParameterStyles[Z].Name);
				_ = MessageBox.Show (w);
				return;
				}

			// The confirmation shows the header text, which can differ from the stored name
			// because spaces were replaced for display.
			S = InterfacePropertiesForm.DataGridView1.Columns[Z].HeaderText;

			string S0 = Rr.XrMacro ("212_Are you sure you want to delete the format %1?", S);
			DialogResult Ret = MessageBox.Show (S0, "", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
			if (Ret == DialogResult.Yes)
				{
				// Only the grid column is removed; ParameterStyles is not touched until
				// SaveChanges rebuilds it from the remaining columns.
				InterfacePropertiesForm.DataGridView1.Columns.RemoveAt (Z);
				EnableOrDisableDeleteButton ();
				}
			}

		public static void SetControls ()
			{
			int i;
			int c;
			// Rebuilds the grid from scratch, with one column per configured style.
			InterfacePropertiesForm.DataGridView1.Columns.Clear ();
			var loopTo = nstyles;
			for (i = 1; i <= loopTo; i++)
				{
				// DataGridView refuses full-column or column-header selection while any column
				// sorts automatically, and the Delete handler reads SelectedColumns.
				DataGridViewTextBoxColumn textBoxColumn = new DataGridViewTextBoxColumn
					{
						SortMode = DataGridViewColumnSortMode.NotSortable
					};
				_ = InterfacePropertiesForm.DataGridView1.Columns.Add (textBoxColumn);
				}
			InterfacePropertiesForm.DataGridView1.Rows.Clear ();
			// Six rows, in the order used throughout this file: 0 exogenous without means, 1
			// exogenous with means, 2 endogenous without means, 3 endogenous with means, 4 paths,
			// 5 covariances.
			_ = InterfacePropertiesForm.DataGridView1.Rows.Add (6);
			InterfacePropertiesForm.DataGridView1.Rows[0].HeaderCell.Value = s_exogenous_nomeans;
			InterfacePropertiesForm.DataGridView1.Rows[1].HeaderCell.Value = s_exogenous_means;
			InterfacePropertiesForm.DataGridView1.Rows[2].HeaderCell.Value = s_endogenous_nomeans;
			InterfacePropertiesForm.DataGridView1.Rows[3].HeaderCell.Value = s_endogenous_means;
			InterfacePropertiesForm.DataGridView1.Rows[4].HeaderCell.Value = s_paths;
			InterfacePropertiesForm.DataGridView1.Rows[5].HeaderCell.Value = s_covariances;
			// Headers and blanking must come before filling, because
			// StylesLabelColumnsAndMakeCellsBlank empties every cell.
			StylesLabelColumnsAndMakeCellsBlank (InterfacePropertiesForm.DataGridView1);
			var loopTo1 = nstyles;
			for (c = 1; c <= loopTo1; c++)
				{
				InterfacePropertiesForm.DataGridView1[c - 1, 0].Value = CConfig.ConfigZenrara.ParameterStyles[c - 1].exogenous_nomeans;
				InterfacePropertiesForm.DataGridView1[c - 1, 1].Value = CConfig.ConfigZenrara.ParameterStyles[c - 1].exogenous_means;
				InterfacePropertiesForm.DataGridView1[c - 1, 2].Value = CConfig.ConfigZenrara.ParameterStyles[c - 1].endogenous_nomeans;
				InterfacePropertiesForm.DataGridView1[c - 1, 3].Value = CConfig.ConfigZenrara.ParameterStyles[c - 1].endogenous_means;
				InterfacePropertiesForm.DataGridView1[c - 1, 4].Value = CConfig.ConfigZenrara.ParameterStyles[c - 1].Paths;
				InterfacePropertiesForm.DataGridView1[c - 1, 5].Value = CConfig.ConfigZenrara.ParameterStyles[c - 1].Covariances;
				}

			EnableOrDisableDeleteButton ();
			}

		public static void Newstyle_Click ()  //Here when the New button is clicked
			{
			// The input form is created on first use and reused after that, with its title, prompt
			// and text reset on each call.
			if (stringin == null)
				{
				stringin = new Formclass_stringin ();
				}
			Formclass_stringin Form = stringin;
			Form.Text = Rr.Xr ("213_New Format");
			Form.Label1.Text = Rr.Xr ("214_Enter a name for the new format.");
			Form.Text1.Text = "";
			_ = Unhighlight_all_and_show_form (Form);
			// The entered name is read after the form call returns. An empty or whitespace name
			// cancels without adding a column.
			if (string.IsNullOrWhiteSpace (stringin.Text1.Text))
				{
				return;
				}

			DataGridViewTextBoxColumn textBoxColumn = new DataGridViewTextBoxColumn
				{
					HeaderText = Form.Text1.Text,
					SortMode = DataGridViewColumnSortMode.NotSortable
				};
			// The new column starts with six empty cells and enters ParameterStyles only when
			// SaveChanges runs.
			int column = InterfacePropertiesForm.DataGridView1.Columns.Add (textBoxColumn);
			InterfacePropertiesForm.DataGridView1[column, 0].Value = "";
			InterfacePropertiesForm.DataGridView1[column, 1].Value = "";
			InterfacePropertiesForm.DataGridView1[column, 2].Value = "";
			InterfacePropertiesForm.DataGridView1[column, 3].Value = "";
			InterfacePropertiesForm.DataGridView1[column, 4].Value = "";
			InterfacePropertiesForm.DataGridView1[column, 5].Value = "";
			EnableOrDisableDeleteButton ();
			}

		public static void SaveChanges ()
			{
			Styletype type;
			int i;
			int X;
			// nstyles follows the grid, so columns added or deleted since SetControls take effect
			// here.
			nstyles = InterfacePropertiesForm.DataGridView1.ColumnCount;
			// Keeps the first two styles and drops the rest, so edits to grid columns 0 and 1 are
			// not saved. ParameterStyles must hold at least two entries, or RemoveRange throws.
			// For example, a four-column grid leaves the two kept styles plus two rebuilt from
			// columns 2 and 3.
			CConfig.ConfigZenrara.ParameterStyles.RemoveRange (2, CConfig.ConfigZenrara.ParameterStyles.Count - 2); // Remove all params after the default styles
			var loopTo = nstyles;
			for (i = 3; i <= loopTo; i++)
				{
				type = default (Styletype);
				type.Name = ReplaceCrLfWithSpace (InterfacePropertiesForm.DataGridView1.Columns[i - 1].HeaderText);
				// Convert.ToString turns a null cell value into an empty string.
				type.exogenous_nomeans = Convert.ToString (InterfacePropertiesForm.DataGridView1[i - 1, 0].Value);
				type.exogenous_means = Convert.ToString (InterfacePropertiesForm.DataGridView1[i - 1, 1].Value);
				type.endogenous_nomeans = Convert.ToString (InterfacePropertiesForm.DataGridView1[i - 1, 2].Value);
				type.endogenous_means = Convert.ToString (InterfacePropertiesForm.DataGridView1[i - 1, 3].Value);
				type.Paths = Convert.ToString (InterfacePropertiesForm.DataGridView1[i - 1, 4].Value);
				type.Covariances = Convert.ToString (InterfacePropertiesForm.DataGridView1[i - 1, 5].Value);
				CConfig.ConfigZenrara.ParameterStyles.Add (type);
				}

			// The style list selection is saved before InitStylelist and restored only if that
			// index still exists.
			X = cmf.MFstyleList.SelectedIndex;
			InitStylelist ();
			if (X < cmf.MFstyleList.ItemsCount ())
				{
				cmf.MFstyleList.SetSelectedIndex (X, false);
				}

			// When a model is current, it is stowed and redrawn so that it shows the new formats.
			if (gCurrentModel > 0)
				{
				Stow_current_group ();
				Show_model_group (gCurrentModel, gCurrentGroup, FormatNumberFromControls ());
				}
			EnableOrDisableDeleteButton ();
			Make_dirty (1);
			}
		}
	}
