/*
 * Edits the display properties of one diagram element, the one chosen by ADRAW.FormerlyHO:
 * colours, visibility flags, name and label text, parameter values, font sizes and styles, pen
 * width, title position and per-style parameter formats. When the form is shown, MakeVisible picks
 * the element. GetPropertiesFromObject then copies it into the ADRAW.tobjects snapshot, and
 * ReconcileObjectAndControls loads its values into the controls while SuppressScreenUpdates stops
 * the change handlers from writing back. After that, each control handler writes its change
 * straight into the element and calls EnableDisableUndo, which compares the element with the
 * snapshot; Undo copies the snapshot back. Closing only hides the form and clears FormerlyHO, so
 * the same instance is reused.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using Microsoft.VisualBasic.CompilerServices;
namespace Zenrara
{
	internal partial class Formclass_ObjectPropertiesForm : System.Windows.Forms.Form, ClassLibrary1.Rr.IZenraraForm
	{
		public string PreviousPath;
		/// <summary>
		/// Last key code seen by KeyDown. CloseOnCancel sets it to Keys.None after Escape hides the
		/// form, and the KeyPress handler then swallows that key's character.
		/// </summary>
		private System.Windows.Forms.Keys prKeyCode;
		/// <summary>
		/// Re-entrancy guard for DataGridView1_CellEndEdit, held while the grid is packed into the
		/// element and the model group is redrawn.
		/// </summary>
		private bool DataGridView1_CellEndEdit_Busy;
		/// <summary>
		/// Re-entrancy guard for VariableText_TextChanged. TestLabel deletes a character from the
		/// text box, which raises TextChanged again, and that nested call must return at once.
		/// </summary>
		private bool _VariableText_TextChanged_Busy;
		/// <summary>
		/// Prefix handed to the help helpers, both for F1 requests and for the KeyUp help path.
		/// </summary>
		private const string HelpPrefix = "ag-op-";
		/// <summary>
		/// Stays false until Load finishes, so handlers ignore the events raised while the
		/// constructor fills the combo boxes and sets SelectedIndex.
		/// </summary>
		private bool MeIsLoaded = false;
		/// <summary>
		/// True while code, not the user, is setting control values. Handlers that check it return
		/// early so they don't write half-loaded values back into the element.
		/// </summary>
		private bool SuppressScreenUpdates = false;
		/// <summary>
		/// Makes the Activated handler set tab focus only on the first activation.
		/// </summary>
		private bool formclass_ObjectPropertiesForm_Activated_BeenHere = false;

		/// <summary>
		/// Registers the form in ADRAW.MakeshiftFormsCollection before the extra setup runs;
		/// Dispose removes it again.
		/// </summary>
		public Formclass_ObjectPropertiesForm()
		{
			InitializeComponent();
			ADRAW.MakeshiftFormsCollection.Add(this);
			DoFurtherInitialization();
		}

		protected override void Dispose(bool Disposing)
		{
			if (Disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(Disposing);
			// Deregistration comes after base.Dispose and pairs with the Add in the constructor.
			ADRAW.MakeshiftFormsCollection.Remove(this);
		}

		/// <summary>
		/// Fills the fixed parts of the form once: default colours from the ADRAW colour names, the
		/// visibility checkbox, the combo items, then localization, and finally shows all controls.
		/// It runs from the constructor, before Load sets MeIsLoaded, so the SelectedIndex
		/// assignments here cause no element updates.
		/// </summary>
		private void DoFurtherInitialization()
		{
			LabelFillColor.BackColor = System.Drawing.Color.FromName(ADRAW.ObjectFillColor);
			LabelFillColor2.BackColor = System.Drawing.Color.FromName(ADRAW.ObjectFillColor2);
			LabelBorderColor.BackColor = System.Drawing.Color.FromName(ADRAW.ObjectBorderColor);
			LabelBorderColor2.BackColor = System.Drawing.Color.FromName(ADRAW.ObjectBorderColor2);
			LabelATextColor.BackColor = System.Drawing.Color.FromName(ADRAW.ObjectNameColor);
			LabelAParameterColor.BackColor = System.Drawing.Color.FromName(ADRAW.ObjectParameterColor);
			// checkUseVisibility holds the inverse of ADRAW.global_display_all, and
			// CheckUseVisibility_CheckedChanged keeps that inverse when the user toggles it.
			checkUseVisibility.Checked = !ADRAW.global_display_all;
			if (ADRAW.ObjectInvisiblePicture)
			{
				CheckVisible_Picture.CheckState = System.Windows.Forms.CheckState.Unchecked;
			}
			else
			{
				CheckVisible_Picture.CheckState = System.Windows.Forms.CheckState.Unchecked;
			}
			if (ADRAW.ObjectInvisibleName)
			{
				CheckVisible_Name.CheckState = System.Windows.Forms.CheckState.Unchecked;
			}
			else
			{
				CheckVisible_Name.CheckState = System.Windows.Forms.CheckState.Unchecked;
			}
			if (ADRAW.ObjectInvisibleParameters)
			{
				CheckVisible_Parameters.CheckState = System.Windows.Forms.CheckState.Unchecked;
			}
			else
			{
				CheckVisible_Parameters.CheckState = System.Windows.Forms.CheckState.Unchecked;
			}
			InitializeFontsizeCombo(VariableSizeCombo);
			InitializeFontsizeCombo(ParameterSizeCombo);
			InitializeFontstyleCombo(VariableStyleCombo);
			InitializeFontstyleCombo(ParameterStyleCombo);
			InitializeOrientationCombo();
			// This first entry sits at index 0 and widths 1 to 10 follow at indexes 1 to 10, so a
			// combo index equals the pen width. ReconcileObjectAndControls and
			// PenwidthCombo_SelectedIndexChanged rely on this, and a PenWidth outside 0 to 10
			// would make setting SelectedIndex throw.
			PenwidthCombo.Items.Add(ClassLibrary1.Rr.Xr(""));
			for (int width = 1; width <= 10; width++)
			{
				PenwidthCombo.Items.Add(width.ToString());
			}
			// The four entries are added in index order. ComboTitlePosition_SelectedIndexChanged
			// casts the index straight to PDElement.TitlePositionEnum, so this order must match
			// the enum's numeric values.
			comboTitlePosition.Items.Add(ClassLibrary1.Rr.Xr("442_Center align"));
			comboTitlePosition.Items.Add(ClassLibrary1.Rr.Xr("443_Left align"));
			comboTitlePosition.Items.Add(ClassLibrary1.Rr.Xr("444_Right align"));
			comboTitlePosition.Items.Add(ClassLibrary1.Rr.Xr("445_Center on page"));
			// The please-click panel and its label take the form's background colour so the
			// message blends in.
			PanelPleaseClick.BackColor = this.BackColor;
			LabelPleaseClick.BackColor = this.BackColor;
			// Keeps the Set default and Undo buttons above the tab control in z-order.
			BringButtonsToFront(true);
			ClassLibrary1.Rr.LocalizeControls(this);
			LocalizeMyself();
			ShowAllControls(true);
		}

		/// <summary>
		/// Moves the Set default and Undo buttons to the top of the z-order when tf is true, and to
		/// the bottom otherwise.
		/// </summary>
		private void BringButtonsToFront(bool tf)
		{
			if (tf)
			{
				cmdSetDefault.BringToFront();
				btnUndo.BringToFront();
			}
			else
			{
				cmdSetDefault.SendToBack();
				btnUndo.SendToBack();
			}
		}

		/// <summary>
		/// Writes the All groups checkbox into Value_Allgroups. There is no SuppressScreenUpdates
		/// check here. During ReconcileObjectAndControls the box is set from the same element, so
		/// the write stores the value just read.
		/// </summary>
		private void AllGroupsCheck_CheckStateChanged(System.Object eventSender, System.EventArgs eventArgs)
		{
			try
			{
				if (!MeIsLoaded)
				{ return; }
				if (MformCode.IsValidObjectNumber(ADRAW.FormerlyHO))
				{
					ADRAW.qq[ADRAW.FormerlyHO].Value_Allgroups = AllGroupsCheck.CheckState == System.Windows.Forms.CheckState.Checked;
				}
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}

		/// <summary>
		/// Undo is enabled only when there is a valid object and Compare against its ADRAW.tobjects
		/// snapshot returns a positive value. Every handler that edits the element calls this
		/// afterwards, so the button tracks the edit.
		/// </summary>
		public void EnableDisableUndo()
		{
			if (MformCode.IsValidObjectNumber(ADRAW.FormerlyHO))
			{
				btnUndo.Enabled = ADRAW.qq[ADRAW.FormerlyHO].Compare(ADRAW.tobjects[ADRAW.FormerlyHO]) > 0;
			}
			else
			{
				btnUndo.Enabled = false;
			}
		}

		/// <summary>
		/// Opens the object defaults dialog modally over this form. The dialog is created on first
		/// use and Init is called before each showing; nothing happens without a valid object.
		/// </summary>
		private void CmdSetDefault_Click(System.Object eventSender, System.EventArgs eventArgs)
		{
			try
			{
				if (!MformCode.IsValidObjectNumber(ADRAW.FormerlyHO))
				{ return; }
				if (ADRAW.frmObjectDefaults == null)
				{
					ADRAW.frmObjectDefaults = new Formclass_frmObjectDefaults();
				}
				ADRAW.frmObjectDefaults.Init();
				ADRAW.frmObjectDefaults.ShowDialog(this);
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}

		/// <summary>
		/// Synchronizes the element at index ho with the controls. OverRide returns false, so every
		/// section copies element values into the controls; X matters only in the OverRide
		/// branches, where it lets controls overwrite the element. SuppressScreenUpdates stays true
		/// throughout so the change handlers fired by these assignments don't write back.
		/// </summary>
		public void ReconcileObjectAndControls(int ho, bool X)
		{
			PDElement element = ADRAW.qq[ho];
			SuppressScreenUpdates = true;
			// The colour labels and visibility checkboxes are reached through
			// ADRAW.ObjectPropertiesForm, while the text, combo and grid controls are this
			// instance's own.
			if (element.Value_Allgroups)
			{
				ADRAW.ObjectPropertiesForm.AllGroupsCheck.CheckState = System.Windows.Forms.CheckState.Checked;
			}
			else
			{
				ADRAW.ObjectPropertiesForm.AllGroupsCheck.CheckState = System.Windows.Forms.CheckState.Unchecked;
			}
			if (OverRide())
			{
				if (X)
				{
					element.FillColor = Module1_wpf.WindowsMediaColorFromDrawingColor(ADRAW.ObjectPropertiesForm.LabelFillColor.BackColor).ToString();
					element.FillColor2 = Module1_wpf.WindowsMediaColorFromDrawingColor(ADRAW.ObjectPropertiesForm.LabelFillColor2.BackColor).ToString();
				}
			}
			else
			{
				// Colours are stored as strings and pass through a Windows Media colour before
				// becoming the label's System.Drawing background.
				ADRAW.ObjectPropertiesForm.LabelFillColor.BackColor = Module1_wpf.DrawingColorFromWindowsMediaColor(Module1_wpf.WindowsMediaColorFromString(element.FillColor));
				ADRAW.ObjectPropertiesForm.LabelFillColor2.BackColor = Module1_wpf.DrawingColorFromWindowsMediaColor(Module1_wpf.WindowsMediaColorFromString(element.FillColor2));
			}
			if (OverRide())
			{
				if (X)
				{
					element.BorderColor = Module1_wpf.WindowsMediaColorFromDrawingColor(ADRAW.ObjectPropertiesForm.LabelBorderColor.BackColor).ToString();
					element.BorderColor2 = Module1_wpf.WindowsMediaColorFromDrawingColor(ADRAW.ObjectPropertiesForm.LabelBorderColor2.BackColor).ToString();
					element.NameColor = Module1_wpf.WindowsMediaColorFromDrawingColor(ADRAW.ObjectPropertiesForm.LabelATextColor.BackColor).ToString();
					element.ParameterColor = Module1_wpf.WindowsMediaColorFromDrawingColor(ADRAW.ObjectPropertiesForm.LabelAParameterColor.BackColor).ToString();
					element.InvisiblePicture = ADRAW.ObjectPropertiesForm.CheckVisible_Picture.CheckState == System.Windows.Forms.CheckState.Unchecked;
					element.InvisibleName = ADRAW.ObjectPropertiesForm.CheckVisible_Name.CheckState == System.Windows.Forms.CheckState.Unchecked;
					element.InvisibleParameters = ADRAW.ObjectPropertiesForm.CheckVisible_Parameters.CheckState == System.Windows.Forms.CheckState.Unchecked;
				}
			}
			else
			{
				ADRAW.ObjectPropertiesForm.LabelBorderColor.BackColor = Module1_wpf.DrawingColorFromWindowsMediaColor(Module1_wpf.WindowsMediaColorFromString(element.BorderColor));
				ADRAW.ObjectPropertiesForm.LabelBorderColor2.BackColor = Module1_wpf.DrawingColorFromWindowsMediaColor(Module1_wpf.WindowsMediaColorFromString(element.BorderColor2));
				ADRAW.ObjectPropertiesForm.LabelATextColor.BackColor = Module1_wpf.DrawingColorFromWindowsMediaColor(Module1_wpf.WindowsMediaColorFromString(element.NameColor));
				ADRAW.ObjectPropertiesForm.LabelAParameterColor.BackColor = Module1_wpf.DrawingColorFromWindowsMediaColor(Module1_wpf.WindowsMediaColorFromString(element.ParameterColor));
				// A checked visibility box means visible, so a set Invisible flag maps to
				// Unchecked and a cleared one to Checked.
				if (element.InvisiblePicture)
				{
					ADRAW.ObjectPropertiesForm.CheckVisible_Picture.CheckState = System.Windows.Forms.CheckState.Unchecked;
				}
				else
				{
					ADRAW.ObjectPropertiesForm.CheckVisible_Picture.CheckState = System.Windows.Forms.CheckState.Checked;
				}
				if (element.InvisibleName)
				{
					ADRAW.ObjectPropertiesForm.CheckVisible_Name.CheckState = System.Windows.Forms.CheckState.Unchecked;
				}
				else
				{
					ADRAW.ObjectPropertiesForm.CheckVisible_Name.CheckState = System.Windows.Forms.CheckState.Checked;
				}
				if (element.InvisibleParameters)
				{
					ADRAW.ObjectPropertiesForm.CheckVisible_Parameters.CheckState = System.Windows.Forms.CheckState.Unchecked;
				}
				else
				{
					ADRAW.ObjectPropertiesForm.CheckVisible_Parameters.CheckState = System.Windows.Forms.CheckState.Checked;
				}
			}
			ReconcileStylegridLocal(element, X);
			// Properties can't be passed by ref, so each value is copied to a local, reconciled
			// and assigned back. With OverRide false the local comes back unchanged.
			string nameOrCaption = element.NameOrCaption;
			ReconcileString(VariableText_0, ref nameOrCaption, X);
			element.NameOrCaption = nameOrCaption;
			string longLabel = element.LongLabel;
			ReconcileString(VariableText_1, ref longLabel, X);
			element.LongLabel = longLabel;
			// ParameterText2 holds Value1 and ParameterText1 holds Value2. The TextChanged
			// handlers use the same crossed pairing.
			string value1 = element.Value1;
			ReconcileString(ParameterText2, ref value1, X);
			element.Value1 = value1;
			string value2 = element.Value2;
			ReconcileString(ParameterText1, ref value2, X);
			element.Value2 = value2;
			int styleIndex;
			// The style index encodes bold as 2 and italic as 1. Bold and italic flags both
			// nonzero give 3, bold alone gives 2, italic alone 1 and neither 0, matching the item
			// order in InitializeFontstyleCombo.
			if (element.NameFontBold != 0)
			{
				styleIndex = element.NameFontItalic != 0 ? 3 : 2;
			}
			else
			{
				styleIndex = element.NameFontItalic != 0 ? 1 : 0;
			}
			VariableStyleCombo.SelectedIndex = styleIndex;
			if (element.ParameterFontBold != 0)
			{
				styleIndex = element.ParameterFontItalic != 0 ? 3 : 2;
			}
			else
			{
				styleIndex = element.ParameterFontItalic != 0 ? 1 : 0;
			}
			ParameterStyleCombo.SelectedIndex = styleIndex;
			// Orientation -1 maps to the third item. A value other than 0, 1 or -1 leaves the
			// previous selection in place.
			switch (element.ParameterOrientation)
			{
				case 0:
					ParameterOrientationCombo.SelectedIndex = 0;
					break;
				case 1:
					ParameterOrientationCombo.SelectedIndex = 1;
					break;
				case -1:
					ParameterOrientationCombo.SelectedIndex = 2;
					break;
			}
			// Sizes are set through Text rather than SelectedIndex, so a size that is not in the
			// list, such as 9.5, still shows.
			ParameterSizeCombo.Text = Convert.ToString(element.ParameterFontSize);
			VariableSizeCombo.Text = Convert.ToString(element.NameFontSize);
			PenwidthCombo.SelectedIndex = element.PenWidth;
			// The enum value is used directly as the index into the four title-position items.
			comboTitlePosition.SelectedIndex = (int)element.TitlePosition;
			SuppressScreenUpdates = false;
			// SelectionStart is clamped to the text length, so 200 puts the caret at the end of
			// any shorter name or label.
			VariableText_1.SelectionStart = 200;
			VariableText_0.SelectionStart = 200;
		}

		/// <summary>
		/// Copies between a control's Text and an element string. The copy goes from string to
		/// control when OverRide is false, and from control to string only when OverRide is true
		/// and OkToOverRide allows it.
		/// </summary>
		public void ReconcileString(System.Windows.Forms.Control xControl, ref string PDObjectString, bool OkToOverRide)
		{
			if (OverRide())
			{
				if (OkToOverRide)
				{
					PDObjectString = xControl.Text;
				}
			}
			else
			{
				xControl.Text = PDObjectString;
			}
		}

		/// <summary>
		/// Fills the format grid from the element's AlternateParameterFormats, a flat list of
		/// triples: style name, row header and value, each followed by ADRAW.style_delimiter. In
		/// the OverRide branch with OkToOverRide, the grid is packed into the element instead.
		/// </summary>
		private void ReconcileStylegridLocal(PDElement xo, bool OkToOverRide)
		{
			if (OverRide())
			{
				if (OkToOverRide)
				{
					xo.AlternateParameterFormats = PackStylesFromGrid();
				}
				return;
			}
			// Next_string takes a 1-based position, so parsing starts at 1, not 0.
			int position = 1;
			if (xo.AlternateParameterFormats.Length > 0)
			{
				while (true)
				{
					string styleName = Next_string(ref position, xo.AlternateParameterFormats, ADRAW.style_delimiter);
					// An empty style name ends the parse; Next_string returns "" once the position
					// passes the last delimiter.
					if (string.IsNullOrEmpty(styleName))
					{
						break;
					}
					string rowName = Next_string(ref position, xo.AlternateParameterFormats, ADRAW.style_delimiter);
					string styleValue = Next_string(ref position, xo.AlternateParameterFormats, ADRAW.style_delimiter);
					int column;
					// Grid columns line up by index with CConfig.ConfigZenrara.ParameterStyles, so
					// the column is found by a case-insensitive match on the style name.
					for (column = 0; column < DataGridView1.ColumnCount; column++)
					{
						if (string.Equals(CConfig.ConfigZenrara.ParameterStyles[column].Name, styleName, StringComparison.OrdinalIgnoreCase))
						{
							break;
						}
					}
					// A triple whose style or row header has no match is skipped, and the grid
					// stays unchanged for it.
					if (column < DataGridView1.ColumnCount)
					{
						int row;
						for (row = 0; row < DataGridView1.RowCount; row++)
						{
							object header = DataGridView1.Rows[row].HeaderCell.Value;
							// Row headers are compared exactly and case-sensitively, and a null
							// header is treated as null rather than "".
							if ((header == null ? null : Convert.ToString(header)) == rowName)
							{
								break;
							}
						}
						if (row < DataGridView1.RowCount)
						{
							DataGridView1[column, row].Value = styleValue;
						}
					}
				}
			}
		}

		/// <summary>
		/// Serializes every non-blank cell, row by row and then column by column, into the triples
		/// that ReconcileStylegridLocal reads back: style name, row header and cell text, each
		/// followed by ADRAW.style_delimiter. An all-blank grid gives "". For example, with
		/// delimiter "|", a value "bold" in the column of style "S" and the row headed "P" gives
		/// "S|P|bold|".
		/// </summary>
		public string PackStylesFromGrid()
		{
			string packed = "";
			for (int row = 0; row < DataGridView1.RowCount; row++)
			{
				for (int column = 0; column < DataGridView1.ColumnCount; column++)
				{
					if (!string.IsNullOrWhiteSpace(Convert.ToString(DataGridView1[column, row].Value)))
					{
						packed = packed + CConfig.ConfigZenrara.ParameterStyles[column].Name + ADRAW.style_delimiter;
						packed = packed + Convert.ToString(DataGridView1.Rows[row].HeaderCell.Value) + ADRAW.style_delimiter;
						packed = packed + Convert.ToString(DataGridView1[column, row].Value) + ADRAW.style_delimiter;
					}
				}
			}
			return packed;
		}

		/// <summary>
		/// Returns the text from the 1-based position start up to the next terminator, then moves
		/// start just past it. Example with X = "S|P|v|" and terminator "|": start 1 finds "|" at
		/// index 1, so terminatorPosition is 2, the result is Substring(0, 1) = "S" and start
		/// becomes 3. The next calls give "P" and "v", leaving start at 7. Then IndexOf from index
		/// 6 finds nothing, terminatorPosition becomes the length 6, and since 7 &gt; 6 the method
		/// returns "".
		/// </summary>
		private string Next_string(ref int start, string X, string terminator)
		{
			int terminatorPosition = X.IndexOf(terminator, start - 1) + 1;
			if (terminatorPosition == 0)
			{
				terminatorPosition = X.Length;
			}
			if (start > terminatorPosition)
			{
				return "";
			}
			string result = X.Substring(start - 1, terminatorPosition - start);
			start = terminatorPosition + 1;
			return result;
		}

		/// <summary>
		/// The Reconcile methods branch on this value. With false they always copy from the element
		/// into the controls.
		/// </summary>
		public bool OverRide()
		{
			return false;
		}

		/// <summary>
		/// With xrestore true (Undo), OpEquals is called on the live element with its
		/// ADRAW.tobjects snapshot, and then the controls are refilled. With false (opening on an
		/// object), the snapshot is taken from the live element and the grid rows are rebuilt for
		/// its type before filling. In both cases control visibility and Undo state are refreshed
		/// afterwards.
		/// </summary>
		public void GetPropertiesFromObject(bool xrestore)
		{
			if (!MformCode.IsValidObjectNumber(ADRAW.FormerlyHO))
			{ return; }
			int ho = ADRAW.FormerlyHO;
			if (xrestore)
			{
				ADRAW.qq[ho].OpEquals(ADRAW.tobjects[ho]);
				ReconcileObjectAndControls(ho, false);
			}
			else
			{
				ADRAW.tobjects[ho].OpEquals(ADRAW.qq[ho]);
				// The grid's rows depend on the object type, so they must exist before
				// ReconcileStylegridLocal looks up row headers.
				StylegridLocalInitialize();
				ReconcileObjectAndControls(ho, true);
			}
			ShowSelectedControls();
			EnableDisableUndo();
		}

		/// <summary>
		/// Rebuilds the format grid with one column per style (ADRAW.nstyles) and rows chosen by
		/// object type: four for rectangles and ellipses, one for paths or covariances. Other types
		/// get a single blank row and the grid is hidden.
		/// </summary>
		public void StylegridLocalInitialize()
		{
			if (!MformCode.IsValidObjectNumber(ADRAW.FormerlyHO))
			{ return; }
			Pd.PDElementType objectType = ADRAW.qq[ADRAW.FormerlyHO].o_type;
			// Columns and rows are both rebuilt on each call, so the previous object's layout is
			// not kept.
			DataGridView1.Columns.Clear();
			for (int column = 1; column <= ADRAW.nstyles; column++)
			{
				DataGridView1.Columns.Add("", "");
			}
			if (objectType == Pd.PDElementType.o_type_rect || objectType == Pd.PDElementType.o_type_ellipse)
			{
				DataGridView1.Rows.Clear();
				DataGridView1.Rows.Add(4);
				DataGridView1.Rows[0].HeaderCell.Value = ADRAW.s_exogenous_nomeans;
				DataGridView1.Rows[1].HeaderCell.Value = ADRAW.s_exogenous_means;
				DataGridView1.Rows[2].HeaderCell.Value = ADRAW.s_endogenous_nomeans;
				DataGridView1.Rows[3].HeaderCell.Value = ADRAW.s_endogenous_means;
			}
			else if (objectType == Pd.PDElementType.o_type_path)
			{
				DataGridView1.Rows.Clear();
				DataGridView1.Rows.Add(1);
				DataGridView1.Rows[0].HeaderCell.Value = ADRAW.s_paths;
			}
			else if (objectType == Pd.PDElementType.o_type_covar)
			{
				DataGridView1.Rows.Clear();
				DataGridView1.Rows.Add(1);
				DataGridView1.Rows[0].HeaderCell.Value = ADRAW.s_covariances;
			}
			else
			{
				DataGridView1.Rows.Clear();
				DataGridView1.Rows.Add(1);
				DataGridView1.Rows[0].HeaderCell.Value = "";
				// ShowSelectedControls sets DataGridView1.Visible again from the object type, so
				// this hiding lasts only until that call.
				DataGridView1.Visible = false;
			}
			MStyles.StylesLabelColumnsAndMakeCellsBlank(DataGridView1);
		}

		/// <summary>
		/// Shows the please-click panel on top when TF is true and hides it otherwise.
		/// </summary>
		private void MsgPleaseClickAnObject(bool TF)
		{
			if (TF)
			{
				PanelPleaseClick.Visible = true;
				PanelPleaseClick.BringToFront();
			}
			else
			{
				PanelPleaseClick.Visible = false;
			}
		}

		private PDElement GetFormerlyHighlightedObject()
		{
			if (!MformCode.IsValidObjectNumber(ADRAW.FormerlyHO))
			{
				return null;
			}
			return ADRAW.qq[ADRAW.FormerlyHO];
		}

		/// <summary>
		/// Shows only the controls that apply to the selected object type; without a valid object
		/// it hides everything and shows the please-click panel. Titles get the caption, font and
		/// title position. Variables (rectangles and ellipses) get name, label, fill, text colour
		/// and the mean and variance fields. Paths and covariances get one parameter field and the
		/// pen width.
		/// </summary>
		public void ShowSelectedControls()
		{
			if (!MformCode.IsValidObjectNumber(ADRAW.FormerlyHO))
			{
				ShowAllControls(false);
				return;
			}
			MsgPleaseClickAnObject(false);
			int ho = ADRAW.FormerlyHO;
			Pd.PDElementType objectType = ADRAW.qq[ho].o_type;
			bool isEndogenous = ADRAW.qq[ho].IsEndogenousVariable();
			// IsChecked is a nullable bool and Convert.ToBoolean turns null into false. The
			// editable name and parameter text boxes therefore show unless the output button is
			// checked.
			bool notShowingOutput = !Convert.ToBoolean(ADRAW.mf_wpf.ButtonOutput.IsChecked);
			bool isTitle = objectType == Pd.PDElementType.o_type_title;
			bool isVariable = objectType == Pd.PDElementType.o_type_rect || objectType == Pd.PDElementType.o_type_ellipse;
			bool show = !isTitle;
			// The All groups box shows only for non-titles, when there is more than one group and
			// the interface form's Distinct box is unchecked.
			AllGroupsCheck.Visible = show && CPublicVariables.dbGraphics.ngroups > 1 && ADRAW.InterfacePropertiesForm.DistinctCheck.CheckState == System.Windows.Forms.CheckState.Unchecked;
			CheckVisible_Picture.Visible = show;
			CheckVisible_Parameters.Visible = show;
			PanelBorderColor.Visible = show;
			ButtonBorderColor.Visible = show;
			LabelAParameterColor.Visible = show;
			ButtonParameterColor.Visible = show;
			DataGridView1.Visible = show;
			ParameterFontFrame.Visible = show;
			ParameterOrientationFrame.Visible = show;
			// show is reused for each group of controls; text colour applies to titles and
			// variables.
			show = isTitle || isVariable;
			LabelATextColor.Visible = show;
			ButtonTextColor.Visible = show;
			show = isVariable;
			CheckVisible_Name.Visible = show;
			PanelFillColor.Visible = show;
			ButtonFillColor.Visible = show;
			if (isTitle)
			{
				_VariableLabel_0.Text = ClassLibrary1.Rr.Xr("43017_Figure &caption");
				ClassLibrary1.ModUpgrade.SetWhatsThis(_VariableLabel_0, 3394);
				ClassLibrary1.ModUpgrade.SetWhatsThis(VariableText_0, 3394);
				// For a title, the caption box is stretched down to 10 pixels above the
				// title-position label, using the room left by VariableText_1, which is hidden for
				// titles.
				VariableText_0.Height = labeltitlePosition.Top - VariableText_0.Top - 10;
			}
			if (isVariable)
			{
				_VariableLabel_0.Text = ClassLibrary1.Rr.Xr("43018_Variable &name");
				ClassLibrary1.ModUpgrade.SetWhatsThis(_VariableLabel_0, 3373);
				ClassLibrary1.ModUpgrade.SetWhatsThis(VariableText_0, 3373);
				_VariableLabel_1.Text = ClassLibrary1.Rr.Xr("43019_Variable &label");
				ClassLibrary1.ModUpgrade.SetWhatsThis(_VariableLabel_1, 3374);
				ClassLibrary1.ModUpgrade.SetWhatsThis(VariableText_1, 3374);
				// For a variable, the name box is set back to the label box's height, undoing any
				// stretch left from an earlier title.
				VariableText_0.Height = VariableText_1.Height;
			}
			show = isVariable || objectType == Pd.PDElementType.o_type_path || objectType == Pd.PDElementType.o_type_covar;
			PenwidthCombo.Visible = show;
			PenwidthLabel.Visible = show;
			show = isVariable || isTitle;
			VariableText_0.Visible = show && notShowingOutput;
			_VariableLabel_0.Visible = show && notShowingOutput;
			_FontLabel_0.Visible = show;
			_FontLabel_1.Visible = show;
			VariableSizeCombo.Visible = show;
			VariableStyleCombo.Visible = show;
			comboTitlePosition.Visible = isTitle;
			labeltitlePosition.Visible = isTitle;
			show = isVariable && notShowingOutput;
			VariableText_1.Visible = show;
			_VariableLabel_1.Visible = show;
			if (isVariable)
			{
				// ParameterText1 (Value2) shows only when means are estimated, labelled Intercept
				// for endogenous variables and Mean for others. ParameterText2 (Value1) is the
				// variance and shows only for variables that are not endogenous.
				if (ADRAW.AnalysisPropertiesForm.IsEstimatingMeans())
				{
					if (isEndogenous)
					{
						ParameterLabel1.Text = ClassLibrary1.Rr.Xr("43020_&Intercept");
						ClassLibrary1.ModUpgrade.SetWhatsThis(ParameterLabel1, 3397);
						ClassLibrary1.ModUpgrade.SetWhatsThis(ParameterText1, 3397);
					}
					else
					{
						ParameterLabel1.Text = ClassLibrary1.Rr.Xr("43021_&Mean");
						ClassLibrary1.ModUpgrade.SetWhatsThis(ParameterLabel1, 3384);
						ClassLibrary1.ModUpgrade.SetWhatsThis(ParameterText1, 3384);
					}
					ParameterText1.Visible = notShowingOutput;
					ParameterLabel1.Visible = notShowingOutput;
				}
				else
				{
					ParameterText1.Visible = false;
					ParameterLabel1.Visible = false;
				}
				if (isEndogenous)
				{
					ParameterLabel2.Visible = false;
					ParameterText2.Visible = false;
				}
				else
				{
					ParameterLabel2.Visible = notShowingOutput;
					ParameterText2.Visible = notShowingOutput;
					ParameterLabel2.Text = ClassLibrary1.Rr.Xr("43022_&Variance");
					ClassLibrary1.ModUpgrade.SetWhatsThis(ParameterLabel2, 3385);
					ClassLibrary1.ModUpgrade.SetWhatsThis(ParameterText2, 3385);
				}
			}
			else if (objectType == Pd.PDElementType.o_type_path)
			{
				// Paths and covariances use only ParameterText2 (Value1), as the regression weight
				// or the covariance.
				ParameterText1.Visible = false;
				ParameterLabel1.Visible = false;
				ParameterText2.Visible = notShowingOutput;
				ParameterLabel2.Visible = notShowingOutput;
				ParameterLabel2.Text = ClassLibrary1.Rr.Xr("43023_&Regression weight");
				ClassLibrary1.ModUpgrade.SetWhatsThis(ParameterLabel2, 3395);
				ClassLibrary1.ModUpgrade.SetWhatsThis(ParameterText2, 3395);
			}
			else if (objectType == Pd.PDElementType.o_type_covar)
			{
				ParameterText1.Visible = false;
				ParameterLabel1.Visible = false;
				ParameterText2.Visible = notShowingOutput;
				ParameterLabel2.Visible = notShowingOutput;
				ParameterLabel2.Text = ClassLibrary1.Rr.Xr("43024_&Covariance");
				ClassLibrary1.ModUpgrade.SetWhatsThis(ParameterLabel2, 3396);
				ClassLibrary1.ModUpgrade.SetWhatsThis(ParameterText2, 3396);
			}
			else
			{
				ParameterText1.Visible = false;
				ParameterLabel1.Visible = false;
				ParameterText2.Visible = false;
				ParameterLabel2.Visible = false;
			}
			// Focus is placed after the visibility changes so it lands on a control that is shown.
			TabFocus();
		}

		/// <summary>
		/// Sets every direct child of each tab page to showAll, then shows Undo, Set default and
		/// the visibility checkbox again so they stay available. The please-click panel shows
		/// exactly when the controls are hidden.
		/// </summary>
		public void ShowAllControls(bool showAll)
		{
			try
			{
				foreach (System.Windows.Forms.TabPage page in TabControl1.TabPages)
				{
					foreach (System.Windows.Forms.Control control in page.Controls)
					{
						control.Visible = showAll;
					}
				}
				btnUndo.Visible = true;
				cmdSetDefault.Visible = true;
				checkUseVisibility.Visible = true;
				MsgPleaseClickAnObject(!showAll);
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}

		/// <summary>
		/// Chooses the object to edit and shows the form. A valid FormerlyHO is kept. Otherwise a
		/// highlighted object (number above 0) is taken and unhighlighted, and failing that
		/// ADRAW.ObjectPropertiesObject is used. ObjectPropertiesObject is then reset to 0 so each
		/// request is used only once.
		/// </summary>
		public void MakeVisible()
		{
			MODULE2.EnableBasedOnDataScalingUse();
			if (!MformCode.IsValidObjectNumber(ADRAW.FormerlyHO))
			{
				if (ADRAW.highlighted_object > 0)
				{
					ADRAW.FormerlyHO = ADRAW.highlighted_object;
					MPicturePD.UnHighlightHighlightedObject();
				}
			}
			if (!MformCode.IsValidObjectNumber(ADRAW.FormerlyHO))
			{
				ADRAW.FormerlyHO = ADRAW.ObjectPropertiesObject;
			}
			ADRAW.ObjectPropertiesObject = 0;
			if (MformCode.IsValidObjectNumber(ADRAW.FormerlyHO))
			{
				// UnderInspection marks the element while the form edits it; MakeInvisible clears
				// it.
				ADRAW.qq[ADRAW.FormerlyHO].UnderInspection = true;
				// Loading takes the Undo snapshot, so Undo returns the element to its state at
				// this point.
				ADRAW.ObjectPropertiesForm.GetPropertiesFromObject(false);
			}
			else
			{
				MsgPleaseClickAnObject(true);
			}
			MODULE1.Show_wf_over_mainform(this);
			MControls.NewLog(typeof(M.View.ObjectProperties), "Show", this);
		}

		/// <summary>
		/// Hides the form and releases the object. The Hide log entry is written only if the form
		/// was visible, the menu button is unchecked, and the element's UnderInspection flag is
		/// cleared. FormerlyHO is set to 0 so the next MakeVisible picks an object again.
		/// </summary>
		public void MakeInvisible()
		{
			if (this.Visible)
			{
				MControls.NewLog(typeof(M.View.ObjectProperties), "Hide", this);
			}
			this.Hide();
			Module1d.ButtonOutMenuUncheck(ADRAW.Cmd.PropObject);
			if (MformCode.IsValidObjectNumber(ADRAW.FormerlyHO))
			{
				ADRAW.qq[ADRAW.FormerlyHO].UnderInspection = false;
				ADRAW.FormerlyHO = 0;
			}
			MformCode.UpdateOpenWindows();
			MPicturePD.DeleteAnyBlankCaptions();
		}

		/// <summary>
		/// Writes the title position, cast from the combo index; -1 (no selection) is ignored.
		/// </summary>
		private void ComboTitlePosition_SelectedIndexChanged(System.Object eventSender, System.EventArgs eventArgs)
		{
			try
			{
				if (!MeIsLoaded)
				{ return; }
				if (SuppressScreenUpdates)
				{ return; }
				if (!MformCode.IsValidObjectNumber(ADRAW.FormerlyHO))
				{ return; }
				int position = comboTitlePosition.SelectedIndex;
				if (position > -1)
				{
					ADRAW.qq[ADRAW.FormerlyHO].TitlePosition = (PDElement.TitlePositionEnum)position;
				}
				EnableDisableUndo();
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}

		/// <summary>
		/// Restores the element from its snapshot and refreshes the controls.
		/// </summary>
		private void BtnUndo_Click(System.Object eventSender, System.EventArgs eventArgs)
		{
			try
			{
				if (!MformCode.IsValidObjectNumber(ADRAW.FormerlyHO))
				{ return; }
				GetPropertiesFromObject(true);
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}

		/// <summary>
		/// Initial focus is set once, on the first activation.
		/// </summary>
		private void Formclass_ObjectPropertiesForm_Activated(System.Object eventSender, System.EventArgs eventArgs)
		{
			try
			{
				if (!formclass_ObjectPropertiesForm_Activated_BeenHere)
				{
					formclass_ObjectPropertiesForm_Activated_BeenHere = true;
					TabFocus();
				}
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}

		/// <summary>
		/// Each key goes first to Module1e.SwitchForms and then to CloseOnCancel.
		/// </summary>
		private void Formclass_ObjectPropertiesForm_KeyDown(System.Object eventSender, System.Windows.Forms.KeyEventArgs eventArgs)
		{
			try
			{
				Module1e.SwitchForms(eventArgs.KeyCode, eventArgs.Modifiers);
				CloseOnCancel(eventArgs.KeyCode, eventArgs.Modifiers, ref prKeyCode);
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}

		/// <summary>
		/// Escape without modifiers hides the form and stores Keys.None as the key code; any other
		/// key is stored as it is. The KeyPress handler checks the stored value.
		/// </summary>
		private void CloseOnCancel(System.Windows.Forms.Keys KeyCode, System.Windows.Forms.Keys modifiers, ref System.Windows.Forms.Keys prKeyCode)
		{
			if (KeyCode == System.Windows.Forms.Keys.Escape && modifiers == System.Windows.Forms.Keys.None)
			{
				MakeInvisible();
				this.Refresh();
				KeyCode = System.Windows.Forms.Keys.None;
			}
			prKeyCode = KeyCode;
		}

		/// <summary>
		/// KeyPress follows KeyDown. After Escape has hidden the form, prKeyCode is None and the
		/// Escape character is marked handled.
		/// </summary>
		private void Formclass_ObjectPropertiesForm_KeyPress(System.Object eventSender, System.Windows.Forms.KeyPressEventArgs eventArgs)
		{
			int keyAscii = Microsoft.VisualBasic.Strings.Asc(eventArgs.KeyChar);
			if (prKeyCode == System.Windows.Forms.Keys.None)
			{
				keyAscii = 0;
			}
			if (keyAscii == 0)
			{
				eventArgs.Handled = true;
			}
		}

		/// <summary>
		/// Closing is cancelled and the form hidden instead, so the instance and its ADRAW
		/// reference stay usable.
		/// </summary>
		private void Formclass_ObjectPropertiesForm_Closing(System.Object eventSender, System.ComponentModel.CancelEventArgs eventArgs)
		{
			try
			{
				eventArgs.Cancel = true;
				MakeInvisible();
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}

		/// <summary>
		/// Lays out the form at load: the tab control at the origin, the window sized to it, Undo
		/// in the bottom-right corner with Set default above it, and the title-position controls
		/// over the label box area. MeIsLoaded is set last so no handler acts on these layout
		/// steps.
		/// </summary>
		private void Formclass_ObjectPropertiesForm_Load(System.Object eventSender, System.EventArgs eventArgs)
		{
			try
			{
				int margin = 0;
				SuppressScreenUpdates = true;
				ClassLibrary1.TestComplete.TestCompleteCenterForm(this);
				DataGridView1.AllowUserToAddRows = false;
				DataGridView1.AllowUserToDeleteRows = false;
				DataGridView1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells;
				DataGridView1.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders;
				DataGridView1.Left = 0;
				DataGridView1.Width = TabControl1.Width - 5;
				TabControl1.Left = 0;
				TabControl1.Top = 0;
				// Adds the non-client border width (Width minus ClientRectangle.Width) to the tab
				// control width, less 2 pixels, so the client area just fits the tab control.
				this.Width = TabControl1.Width + this.Width - this.ClientRectangle.Width - 2;
				this.Height = TabControl1.Height + this.Height - this.ClientRectangle.Height - 2;
				// The margin is 20% of the Undo height; a 25-pixel button gives a 5-pixel margin
				// from the right and bottom edges.
				margin = Convert.ToInt32(btnUndo.Height * 0.2f);
				btnUndo.Top = TabControl1.Height - btnUndo.Height - margin;
				btnUndo.Left = TabControl1.Width - btnUndo.Width - margin;
				cmdSetDefault.Top = btnUndo.Top - cmdSetDefault.Height;
				cmdSetDefault.Left = btnUndo.Left;
				comboTitlePosition.Left = VariableText_0.Left;
				comboTitlePosition.Width = VariableText_0.Width;
				// The title-position combo's bottom lines up with the bottom of VariableText_1,
				// the box it replaces for titles, and its label sits right above it.
				comboTitlePosition.Top = VariableText_1.Top + VariableText_1.Height - comboTitlePosition.Height;
				labeltitlePosition.Left = comboTitlePosition.Left;
				labeltitlePosition.Width = comboTitlePosition.Width;
				labeltitlePosition.Top = comboTitlePosition.Top - labeltitlePosition.Height;
				System.Drawing.Font font = VariableText_0.Font;
				// Only the typeface changes to ADRAW.vs_Typeface; size, style, unit and character
				// set are kept.
				VariableText_0.Font = new System.Drawing.Font(ADRAW.vs_Typeface, font.Size, font.Style, font.Unit, font.GdiCharSet);
				font = VariableText_1.Font;
				VariableText_1.Font = new System.Drawing.Font(ADRAW.vs_Typeface, font.Size, font.Style, font.Unit, font.GdiCharSet);
				MODULE1.Set_focus(ParameterText2);
				SuppressScreenUpdates = false;
				ClassLibrary1.HelpHelper.AddHelpRequestedHandlers(this, new System.Windows.Forms.HelpEventHandler(HandleHelpRequested));
				MeIsLoaded = true;
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}

		/// <summary>
		/// The item order matches ParameterOrientation values 0, 1 and -1 at indexes 0, 1 and 2.
		/// </summary>
		private void InitializeOrientationCombo()
		{
			ParameterOrientationCombo.Items.Add(ClassLibrary1.Rr.Xr("43031_Horizontal"));
			ParameterOrientationCombo.Items.Add(ClassLibrary1.Rr.Xr("43032_Oblique"));
			ParameterOrientationCombo.Items.Add(ClassLibrary1.Rr.Xr("43033_Oblique, inverted"));
			ParameterOrientationCombo.SelectedIndex = 0;
		}

		/// <summary>
		/// Items are ordered so that bit 1 of the index means bold and bit 0 means italic.
		/// </summary>
		private void InitializeFontstyleCombo(System.Windows.Forms.ComboBox C)
		{
			C.Items.Add(ClassLibrary1.Rr.Xr("43034_Regular"));
			C.Items.Add(ClassLibrary1.Rr.Xr("43035_Italic"));
			C.Items.Add(ClassLibrary1.Rr.Xr("43036_Bold"));
			C.Items.Add(ClassLibrary1.Rr.Xr("43037_Bold Italic"));
			C.SelectedIndex = 0;
		}

		/// <summary>
		/// Lists sizes 8 through 28 (the two loops join without a gap), then 36, 48 and 72, 24
		/// items in all; index 2 selects 10.
		/// </summary>
		public void InitializeFontsizeCombo(System.Windows.Forms.ComboBox C)
		{
			for (int size = 8; size <= 11; size++)
			{
				C.Items.Add(size.ToString());
			}
			for (int size = 12; size <= 28; size++)
			{
				C.Items.Add(size.ToString());
			}
			C.Items.Add(36.ToString());
			C.Items.Add(48.ToString());
			C.Items.Add(72.ToString());
			C.SelectedIndex = 2;
		}

		/// <summary>
		/// Keeps focus on the active control when it is an input control that can take focus;
		/// otherwise focuses the main input of the selected tab. Errors, including a null
		/// SelectedTab, are swallowed.
		/// </summary>
		private void TabFocus()
		{
			try
			{
				if (this.ActiveControl != null
					&& this.ActiveControl != TabControl1
					&& this.ActiveControl != cmdSetDefault
					&& this.ActiveControl != btnUndo)
				{
					if (CanSetFocusToActiveControl())
					{ return; }
				}
				switch (TabControl1.SelectedTab.Name)
				{
					case "TabColors":
						break;
					case "TabPageText":
						MODULE1.Set_focus(VariableText_0);
						break;
					case "TabPageParameters":
						MODULE1.Set_focus(ParameterText1);
						MODULE1.Set_focus(ParameterText2);
						break;
					case "TabPageFormat":
						MODULE1.Set_focus(DataGridView1);
						break;
					case "TabPageVisibility":
						break;
				}
			}
			catch
			{
			}
		}

		/// <summary>
		/// Returns true whenever Focus() does not throw; the bool that Focus returns is not
		/// checked.
		/// </summary>
		public bool CanSetFocusToActiveControl()
		{
			try
			{
				this.ActiveControl.Focus();
				return true;
			}
			catch
			{
				return false;
			}
		}

		/// <summary>
		/// When the name fails the symbol check, the character just before the caret is deleted.
		/// That is usually the character just typed. The text after that deletion is what gets
		/// returned.
		/// </summary>
		private string TestLabel(System.Windows.Forms.TextBox C)
		{
			string label = Module1e.Remove_trailing(C.Text);
			if (MODULE1.Symbol_check_fails(label, ClassLibrary1.Rr.Xr("229_This is not a valid variable name. A variable name may only contain letters, numbers, underscores, periods and spaces.")))
			{
				if (C.SelectionStart > 0)
				{
					C.SelectionStart = C.SelectionStart - 1;
				}
				C.SelectionLength = 1;
				C.SelectedText = "";
				label = Module1e.Remove_trailing(C.Text);
			}
			return label;
		}

		/// <summary>
		/// Sets the name font size on the current element; the caller checks FormerlyHO first.
		/// </summary>
		private void Change_fontsize(float sngFontSize)
		{
			ADRAW.qq[ADRAW.FormerlyHO].NameFontSize = sngFontSize;
		}

		/// <summary>
		/// Repacks the whole grid into AlternateParameterFormats after any cell edit, then stores
		/// the current group and redraws it. The finally block refreshes Undo and clears the guard
		/// on every exit path.
		/// </summary>
		private void DataGridView1_CellEndEdit(object sender, System.Windows.Forms.DataGridViewCellEventArgs e)
		{
			try
			{
				try
				{
					if (DataGridView1_CellEndEdit_Busy)
					{ return; }
					if (!MformCode.IsValidObjectNumber(ADRAW.FormerlyHO))
					{ return; }
					DataGridView1_CellEndEdit_Busy = true;
					ADRAW.qq[ADRAW.FormerlyHO].AlternateParameterFormats = PackStylesFromGrid();
					MODULE1.Stow_current_group();
					GRAPHOUT.ShowCurrentModelGroup();
				}
				catch (Exception excep)
				{
					ClassLibrary1.GEHandlerModule.GEHandler(excep);
				}
			}
			finally
			{
				EnableDisableUndo();
				DataGridView1_CellEndEdit_Busy = false;
			}
		}

		private int ParameterChangeValue(System.Windows.Forms.TextBox C)
		{
			int checkResult = 25;
			return checkResult;
		}

		/// <summary>
		/// The pen width equals the combo index; see the item list in DoFurtherInitialization.
		/// </summary>
		private void PenwidthCombo_SelectedIndexChanged(System.Object eventSender, System.EventArgs eventArgs)
		{
			try
			{
				if (!MeIsLoaded)
				{ return; }
				if (SuppressScreenUpdates)
				{ return; }
				if (ADRAW.FormerlyHO != 0)
				{
					ADRAW.qq[ADRAW.FormerlyHO].PenWidth = PenwidthCombo.SelectedIndex;
				}
				EnableDisableUndo();
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}

		private void LocalizeMyself()
		{
			StylegridLocalInitialize();
		}

		/// <summary>
		/// Handles both the fill and the border colour buttons: the fill pair when sender is
		/// ButtonFillColor, the border pair otherwise. Both colours of the pair go to
		/// ColorSelector. On Cancel its old colours are written back, otherwise the new ones, and
		/// the labels follow.
		/// </summary>
		private void ButtonTextColor_Click(object sender, System.EventArgs e)
		{
			try
			{
				if (!MformCode.IsValidObjectNumber(ADRAW.FormerlyHO))
				{ return; }
				PDElement element = ADRAW.qq[ADRAW.FormerlyHO];
				System.Windows.Media.Color initialColor;
				System.Windows.Media.Color initialColor2;
				bool isFill = sender == ButtonFillColor;
				if (isFill)
				{
					initialColor = Module1_wpf.WindowsMediaColorFromString(element.FillColor);
					initialColor2 = Module1_wpf.WindowsMediaColorFromString(element.FillColor2);
				}
				else
				{
					initialColor = Module1_wpf.WindowsMediaColorFromString(element.BorderColor);
					initialColor2 = Module1_wpf.WindowsMediaColorFromString(element.BorderColor2);
				}
				ColorSelector selector = new ColorSelector();
				selector.SetInitialColors(element, isFill, initialColor, initialColor2);
				System.Windows.Media.Color chosenColor;
				System.Windows.Media.Color chosenColor2;
				if (selector.ShowDialog() == System.Windows.Forms.DialogResult.Cancel)
				{
					chosenColor = selector.oldColor;
					chosenColor2 = selector.oldColor2;
				}
				else
				{
					chosenColor = selector.newColor;
					chosenColor2 = selector.newColor2;
				}
				// The element is read again after the modal dialog closes.
				element = ADRAW.qq[ADRAW.FormerlyHO];
				if (isFill)
				{
					element.FillColor = Module1_wpf.StringFromWindowsMediaColor(chosenColor);
					element.FillColor2 = Module1_wpf.StringFromWindowsMediaColor(chosenColor2);
					LabelFillColor.BackColor = Module1_wpf.DrawingColorFromWindowsMediaColor(chosenColor);
					LabelFillColor2.BackColor = Module1_wpf.DrawingColorFromWindowsMediaColor(chosenColor2);
				}
				else
				{
					element.BorderColor = Module1_wpf.StringFromWindowsMediaColor(chosenColor);
					element.BorderColor2 = Module1_wpf.StringFromWindowsMediaColor(chosenColor2);
					LabelBorderColor.BackColor = Module1_wpf.DrawingColorFromWindowsMediaColor(chosenColor);
					LabelBorderColor2.BackColor = Module1_wpf.DrawingColorFromWindowsMediaColor(chosenColor2);
				}
				EnableDisableUndo();
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}

		/// <summary>
		/// Picks the text colour label for ButtonTextColor and the parameter colour label for any
		/// other sender. Cancel leaves both the element and the label unchanged.
		/// </summary>
		private void ColorPix_or_ColorLabel_Click(object sender, System.EventArgs e)
		{
			System.Windows.Forms.Label colorLabel = sender == ButtonTextColor ? LabelATextColor : LabelAParameterColor;
			try
			{
				if (!MformCode.IsValidObjectNumber(ADRAW.FormerlyHO))
				{ return; }
				ColorDialog1.Color = colorLabel.BackColor;
				if (ColorDialog1.ShowDialog() != System.Windows.Forms.DialogResult.Cancel)
				{
					System.Drawing.Color chosenColor = ColorDialog1.Color;
					colorLabel.BackColor = chosenColor;
					PDElement element = ADRAW.qq[ADRAW.FormerlyHO];
					if (sender == ButtonTextColor)
					{
						element.NameColor = Module1_wpf.StringFromDrawingColor(chosenColor);
					}
					else
					{
						element.ParameterColor = Module1_wpf.StringFromDrawingColor(chosenColor);
					}
					EnableDisableUndo();
				}
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}

		/// <summary>
		/// Shared by the three visibility checkboxes; unchecked sets the matching Invisible flag.
		/// Any sender other than the picture and name boxes updates the parameters flag.
		/// </summary>
		private void CheckVisible_CheckStateChanged(object sender, System.EventArgs e)
		{
			try
			{
				if (!MeIsLoaded)
				{ return; }
				if (!MformCode.IsValidObjectNumber(ADRAW.FormerlyHO))
				{ return; }
				PDElement element = ADRAW.qq[ADRAW.FormerlyHO];
				bool invisible = ((System.Windows.Forms.CheckBox)sender).CheckState == System.Windows.Forms.CheckState.Unchecked;
				if (sender == CheckVisible_Picture)
				{
					element.InvisiblePicture = invisible;
				}
				else if (sender == CheckVisible_Name)
				{
					element.InvisibleName = invisible;
				}
				else
				{
					element.InvisibleParameters = invisible;
				}
				EnableDisableUndo();
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}

		/// <summary>
		/// Character 10 (line feed) is swallowed so the name and label boxes take no line break
		/// from the keyboard.
		/// </summary>
		private void VariableText_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			int keyAscii = Microsoft.VisualBasic.Strings.Asc(e.KeyChar);
			if (keyAscii == 10)
			{
				keyAscii = 0;
			}
			if (keyAscii == 0)
			{
				e.Handled = true;
			}
		}

		/// <summary>
		/// Writes the name or the long label to the element; for the name, TestLabel may first
		/// remove a character. Output controls are invalidated before the edit, and the guard stops
		/// the nested TextChanged raised by TestLabel.
		/// </summary>
		private void VariableText_TextChanged(object sender, System.EventArgs e)
		{
			try
			{
				try
				{
					string newText = null;
					if (!MeIsLoaded)
					{ return; }
					if (SuppressScreenUpdates)
					{ return; }
					if (!MformCode.IsValidObjectNumber(ADRAW.FormerlyHO))
					{ return; }
					if (_VariableText_TextChanged_Busy)
					{ return; }
					GRAPHOUT.InvalidateAllOutputControls();
					_VariableText_TextChanged_Busy = true;
					if (sender == VariableText_0)
					{
						newText = TestLabel(VariableText_0);
					}
					else
					{
						newText = Module1e.Remove_trailing(VariableText_1.Text);
					}
					if (sender == VariableText_0)
					{
						ADRAW.qq[ADRAW.FormerlyHO].NameOrCaption = newText;
					}
					else
					{
						ADRAW.qq[ADRAW.FormerlyHO].LongLabel = newText;
					}
				}
				catch (Exception excep)
				{
					ClassLibrary1.GEHandlerModule.GEHandler(excep);
				}
			}
			finally
			{
				EnableDisableUndo();
				_VariableText_TextChanged_Busy = false;
			}
		}

		/// <summary>
		/// Enter applies the typed size at once. Escape empties the box and applies it; the empty
		/// text fails to parse, so the handler puts back the default size, and the Escape character
		/// is then swallowed.
		/// </summary>
		private void VariableSizeCombo_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			try
			{
				int keyAscii = Microsoft.VisualBasic.Strings.Asc(e.KeyChar);
				if (keyAscii == 13)
				{
					VariableSizeCombo_SelectedIndexChanged(VariableSizeCombo, new System.EventArgs());
				}
				else if (keyAscii == 27)
				{
					VariableSizeCombo.Text = "";
					VariableSizeCombo_SelectedIndexChanged(VariableSizeCombo, new System.EventArgs());
					keyAscii = 0;
				}
				if (keyAscii == 0)
				{
					e.Handled = true;
				}
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}

		/// <summary>
		/// Leaving the box applies a typed size even when no list item was chosen.
		/// </summary>
		private void VariableSizeCombo_Leave(object sender, System.EventArgs e)
		{
			try
			{
				VariableSizeCombo_SelectedIndexChanged(VariableSizeCombo, new System.EventArgs());
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}

		/// <summary>
		/// Parses the typed size and raises anything below 6 to 6; for example, "4" becomes 6. Text
		/// that fails to parse, such as "" or "abc", is replaced by the default title size for
		/// titles and by the default variable size for other objects.
		/// </summary>
		private void VariableSizeCombo_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			try
			{
				if (!MeIsLoaded)
				{ return; }
				if (SuppressScreenUpdates)
				{ return; }
				if (!MformCode.IsValidObjectNumber(ADRAW.FormerlyHO))
				{ return; }
				Pd.PDElementType objectType = ADRAW.qq[ADRAW.FormerlyHO].o_type;
				try
				{
					if (double.Parse(VariableSizeCombo.Text) < 6d)
					{
						VariableSizeCombo.Text = 6.ToString();
					}
					float fontSize = float.Parse(VariableSizeCombo.Text);
					Change_fontsize(fontSize);
					EnableDisableUndo();
				}
				catch (Exception)
				{
					if (objectType == Pd.PDElementType.o_type_title)
					{
						VariableSizeCombo.Text = Convert.ToString(ADRAW.default_tp_fontsize);
					}
					else
					{
						VariableSizeCombo.Text = Convert.ToString(ADRAW.default_vp_fontsize);
					}
				}
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}

		/// <summary>
		/// Decodes the style index back into bold and italic: 2 or 3 sets bold, 1 or 3 sets italic,
		/// so Bold Italic (3) sets both to 1. Focus then moves to ParameterText2.
		/// </summary>
		private void VariableStyleCombo_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			try
			{
				if (!MeIsLoaded)
				{ return; }
				if (SuppressScreenUpdates)
				{ return; }
				if (!MformCode.IsValidObjectNumber(ADRAW.FormerlyHO))
				{ return; }
				int styleIndex = VariableStyleCombo.SelectedIndex;
				ADRAW.qq[ADRAW.FormerlyHO].NameFontBold = Convert.ToInt32(styleIndex == 2 || styleIndex == 3);
				ADRAW.qq[ADRAW.FormerlyHO].NameFontItalic = Convert.ToInt32(styleIndex == 1 || styleIndex == 3);
				MODULE1.Set_focus(ParameterText2);
				EnableDisableUndo();
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}

		/// <summary>
		/// Uses the same parsing as the name size, with a floor of 6 and ADRAW.default_pp_fontsize
		/// as the fallback; the loop covers only FormerlyHO.
		/// </summary>
		private void ParameterSizeCombo_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			try
			{
				if (!MeIsLoaded)
				{ return; }
				if (SuppressScreenUpdates)
				{ return; }
				if (!MformCode.IsValidObjectNumber(ADRAW.FormerlyHO))
				{ return; }
				try
				{
					if (double.Parse(ParameterSizeCombo.Text) < 6d)
					{
						ParameterSizeCombo.Text = 6.ToString();
					}
					for (int ho = ADRAW.FormerlyHO; ho <= ADRAW.FormerlyHO; ho++)
					{
						ADRAW.qq[ho].ParameterFontSize = float.Parse(ParameterSizeCombo.Text);
					}
					EnableDisableUndo();
				}
				catch (Exception)
				{
					ParameterSizeCombo.Text = Convert.ToString(ADRAW.default_pp_fontsize);
				}
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}

		private void ParameterSizeCombo_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			try
			{
				int keyAscii = Microsoft.VisualBasic.Strings.Asc(e.KeyChar);
				if (keyAscii == 13)
				{
					ParameterSizeCombo_SelectedIndexChanged(ParameterSizeCombo, new System.EventArgs());
				}
				else if (keyAscii == 27)
				{
					ParameterSizeCombo.Text = "";
					ParameterSizeCombo_SelectedIndexChanged(ParameterSizeCombo, new System.EventArgs());
					keyAscii = 0;
				}
				if (keyAscii == 0)
				{
					e.Handled = true;
				}
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}

		private void ParameterSizeCombo_Leave(object sender, System.EventArgs e)
		{
			try
			{
				ParameterSizeCombo_SelectedIndexChanged(ParameterSizeCombo, new System.EventArgs());
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}

		/// <summary>
		/// Applies the same index decoding as VariableStyleCombo to the parameter font flags.
		/// </summary>
		private void ParameterStyleCombo_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			try
			{
				if (!MeIsLoaded)
				{ return; }
				if (SuppressScreenUpdates)
				{ return; }
				int styleIndex = ParameterStyleCombo.SelectedIndex;
				for (int ho = ADRAW.FormerlyHO; ho <= ADRAW.FormerlyHO; ho++)
				{
					ADRAW.qq[ho].ParameterFontBold = Convert.ToInt32(styleIndex == 2 || styleIndex == 3);
					ADRAW.qq[ho].ParameterFontItalic = Convert.ToInt32(styleIndex == 1 || styleIndex == 3);
				}
				EnableDisableUndo();
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}

		/// <summary>
		/// Maps index 0, 1 or 2 back to orientation 0, 1 or -1; an error from EnableDisableUndo is
		/// ignored here.
		/// </summary>
		private void ParameterOrientationCombo_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			try
			{
				if (!MeIsLoaded)
				{ return; }
				if (SuppressScreenUpdates)
				{ return; }
				for (int ho = ADRAW.FormerlyHO; ho <= ADRAW.FormerlyHO; ho++)
				{
					switch (ParameterOrientationCombo.SelectedIndex)
					{
						case 0:
							ADRAW.qq[ho].ParameterOrientation = 0;
							break;
						case 1:
							ADRAW.qq[ho].ParameterOrientation = 1;
							break;
						case 2:
							ADRAW.qq[ho].ParameterOrientation = -1;
							break;
					}
				}
				try
				{
					EnableDisableUndo();
				}
				catch (Exception)
				{
				}
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}

		/// <summary>
		/// Stores the text of ParameterText1, trimmed of spaces only, in Value2, and invalidates
		/// output controls so the diagram redraws.
		/// </summary>
		private void ParameterText1_TextChanged(object sender, System.EventArgs e)
		{
			try
			{
				if (!MeIsLoaded)
				{ return; }
				if (SuppressScreenUpdates)
				{ return; }
				int checkResult = ParameterChangeValue(ParameterText2);
				if (checkResult <= 27)
				{
					if (MformCode.IsValidObjectNumber(ADRAW.FormerlyHO))
					{
						for (int ho = ADRAW.FormerlyHO; ho <= ADRAW.FormerlyHO; ho++)
						{
							ADRAW.qq[ho].Value2 = ParameterText1.Text.Trim(' ');
						}
						GRAPHOUT.InvalidateAllOutputControls();
					}
				}
				EnableDisableUndo();
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}

		/// <summary>
		/// Stores the text of ParameterText2, trimmed of spaces, in Value1.
		/// </summary>
		private void ParameterText2_TextChanged(object sender, System.EventArgs e)
		{
			try
			{
				if (!MeIsLoaded)
				{ return; }
				if (SuppressScreenUpdates)
				{ return; }
				int checkResult = ParameterChangeValue(ParameterText2);
				if (checkResult <= 27)
				{
					if (MformCode.IsValidObjectNumber(ADRAW.FormerlyHO))
					{
						ADRAW.qq[ADRAW.FormerlyHO].Value1 = ParameterText2.Text.Trim(' ');
						GRAPHOUT.InvalidateAllOutputControls();
					}
				}
				EnableDisableUndo();
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}

		/// <summary>
		/// Checked means the per-object visibility flags apply, so global_display_all is set to its
		/// inverse. Every element then refreshes its UI when UIUpdateSuppressor allows updates.
		/// </summary>
		private void CheckUseVisibility_CheckedChanged(object sender, System.EventArgs e)
		{
			try
			{
				if (!MeIsLoaded)
				{ return; }
				ADRAW.global_display_all = !checkUseVisibility.Checked;
				if (UIUpdateSuppressor.AllowUpdates)
				{
					foreach (PDElement element in ADRAW.Objects)
					{
						element.UpdateUI();
					}
				}
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}

		/// <summary>
		/// Switching tabs moves focus to the new tab's main input.
		/// </summary>
		private void TabControl1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			try
			{
				if (!MeIsLoaded)
				{ return; }
				TabFocus();
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}
		
		/// <summary>
		/// Gives callers this form's ToolTip component.
		/// </summary>
		public System.Windows.Forms.ToolTip GetTooltipProvider()
		{
			return ToolTip1;
		}
		
		/// <summary>
		/// Passes the selected tab, HelpPrefix and the key event to the help helper.
		/// </summary>
		private void Formclass_ObjectPropertiesForm_KeyUp(System.Object eventSender, System.Windows.Forms.KeyEventArgs eventArgs)
		{
			try
			{
                ClassLibrary1.HelpHelper.KeyUpHelpGEHandler(this.TabControl1.SelectedTab, HelpPrefix, eventArgs);
				if (prKeyCode == System.Windows.Forms.Keys.None)
				{ return; }
			}
			catch (Exception excep)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(excep);
			}
		}
		
		private void HandleHelpRequested(object sender, System.Windows.Forms.HelpEventArgs hlpevent)
        {
            ClassLibrary1.HelpHelper.HandleHelpRequestedGEHandler(HelpPrefix, sender, hlpevent);
		}

		/// <summary>
		/// Entering a text box selects all its text, so typing replaces it; the three handlers
		/// below do the same for the other boxes.
		/// </summary>
		private void VariableText_1_GotFocus(object sender, System.EventArgs e)
		{
			VariableText_1.SelectAll();
		}

		private void VariableText_0_GotFocus(object sender, System.EventArgs e)
		{
			VariableText_0.SelectAll();
		}

		private void ParameterText1_GotFocus(object sender, System.EventArgs e)
		{
			ParameterText1.SelectAll();
		}

		private void ParameterText2_GotFocus(object sender, System.EventArgs e)
		{
			ParameterText2.SelectAll();
		}
	}
}
