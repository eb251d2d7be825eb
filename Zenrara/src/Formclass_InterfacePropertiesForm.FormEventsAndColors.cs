/*
 * Handles the events of the interface properties form: color choice, decimal places, paper size,
 * syntax themes, the styles grid, keyboard handling, and the form's load, activation and closing.
 * The constructor adds the instance to ADRAW.MakeshiftFormsCollection, and Dispose removes it. The
 * handlers share several guards so that control updates made in code do not write values back into
 * settings: MeIsConstructed, MeIsLoaded, allowListBoxEvents, the busy flags and suppressor
 * counters. Escape handling passes from KeyDown through CloseOnCancel into prKeyCode, and KeyPress
 * then reads prKeyCode. Closing is cancelled and only hides the form, so the same instance is
 * shown again later.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.Xml.Linq;
using TalviVio;
using ClassLibrary1;
using static ClassLibrary1.Rr;
using IO = System.IO;
using static Zenrara.M.View.InterfaceProperties;
using static Zenrara.M.View.InterfaceProperties.Syntax;

namespace Zenrara
{
	internal partial class Formclass_InterfacePropertiesForm : Form, IZenraraForm
	{
		/// <summary>
		/// ColorsCombo1_SelectedIndexChanged returns at once while this is false. It is cleared
		/// around each UpdateColorsCombo call so that refilling the combo does not overwrite the
		/// working color.
		/// </summary>
		internal bool allowListBoxEvents = false;

		internal int TextLayoutSuppressorCount = 0;

		private readonly bool InstanceFieldsInitialized = false;
		private readonly bool MeIsConstructed = false;

		private readonly string strLandscape = Rr.Xr("11362_Landscape");
		private readonly string strPortrait = Rr.Xr("11361_Portrait");
		/// <summary>
		/// Any value above zero makes ComboPaperSize_SelectedIndexChanged return at once, so a
		/// counter allows nested suppression.
		/// </summary>
		private int ComboPaperSizeSuppressCount = 0;
		private bool MeIsLoaded = false;

		public Formclass_InterfacePropertiesForm()
		{
			// InstanceFieldsInitialized is false at this point, so PaperSizes is built before
			// InitializeComponent runs. The field initializers for strPortrait and strLandscape
			// have already run, so those labels exist.
			if (!InstanceFieldsInitialized)
			{
				InitializeInstanceFields();
				InstanceFieldsInitialized = true;
			}
			InitializeComponent();
			ADRAW.MakeshiftFormsCollection.Add(this);
			MoreInitialization();
			// Handlers that check MeIsConstructed ignore events raised by InitializeComponent
			// until this line runs.
			MeIsConstructed = true;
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
			// The form is removed from the shared collection only after base disposal has
			// finished.
			ADRAW.MakeshiftFormsCollection.Remove(this);
		}

		private void ChkDisplayVariableLabels_CheckStateChanged(object sender, EventArgs e)
		{
			try
			{
				// Checkbox events raised while the designer code sets initial states are ignored.
				if (!MeIsConstructed)
				{
					return;
				}
				MiscOpt.ReadControls_chkDisplayVariableLabels();
				MControls.NewLog(typeof(Misc), "DisplayVariableLabels", chkDisplayVariableLabels);
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}

		private void CloseOnCancel(Keys KeyCode, Keys modifiers, ref Keys prKeyCode)
		{
			// Only a bare Escape hides the form. Escape with Shift, Ctrl or Alt is passed through
			// unchanged.
			if (KeyCode == Keys.Escape && modifiers == Keys.None)
			{
				MakeInvisible();
				Refresh();
				KeyCode = Keys.None;
			}

			// Setting prKeyCode to None makes the next KeyPress mark its character as handled, so
			// the Escape character does not reach a control.
			prKeyCode = KeyCode;
		}

		private void ColorsCombo1_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (!allowListBoxEvents) return;
			if (!MeIsConstructed)
			{
				return;
			}
			// Re-entrant calls return while the body is running. The finally block clears the flag
			// even when an exception occurs.
			if (ColorsCombo1_SelectedIndexChanged_Busy)
			{
				return;
			}
			// The selection is logged before the guarded work, so it is logged even when no item
			// is selected.
			MControls.NewLog(typeof(Colors), nameof(SystemColors), ColorsCombo1);
			try
			{
				ColorsCombo1_SelectedIndexChanged_Busy = true;
				// A selection of -1 stores no color, but the figures and colors are still redrawn.
				if (!(ColorsCombo1.SelectedIndex == -1))
				{
					int colorNumberChosen = ColorLister.ColorNumberFromComboBox(ColorsCombo1);
					// The combo yields a KnownColor number, which is turned into a Color and
					// stored as a string at the slot chosen by Colors.JColorIndex.
					Color aColor = Color.FromKnownColor((KnownColor) colorNumberChosen);
					CColors.WorkingJcolors[Colors.JColorIndex] = Module1_wpf.StringFromDrawingColor(aColor);
				}
				Colors.DrawFigures();
				ChangePDColors();
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
			finally
			{
				ColorsCombo1_SelectedIndexChanged_Busy = false;
			}
		}

		private void ColorsMore_Click(object sender, EventArgs e)
		{
			try
			{
				MControls.NewLog(typeof(Colors), "MoreColors", ColorsMore);
				// The dialog starts from the current working color, converted from its stored
				// string through the media color type.
				ColorDialog1.Color = Module1_wpf.DrawingColorFromWindowsMediaColor
					(Module1_wpf.WindowsMediaColorFromString(CColors.WorkingJcolors[Colors.JColorIndex]) // it is the Jcolors
				);
				ColorDialog1.AnyColor = true;
				// Cancel leaves the working colors untouched.
				if (ColorDialog1.ShowDialog() == DialogResult.Cancel)
				{
					// User pressed Cancel
					return;
				}
				Color aColor = ColorDialog1.Color;
				CColors.WorkingJcolors[Colors.JColorIndex] = Module1_wpf.StringFromDrawingColor(aColor);
				try
				{
					allowListBoxEvents = false;
					// Events are blocked during the refill so that the combo's new selection
					// cannot replace the custom color that was just stored. The flag is then set
					// back to true whatever its earlier value was.
					UpdateColorsCombo();
				}
				finally { allowListBoxEvents = true; }
				// Show the new colors
				ChangePDColors();
				Colors.DrawFigures();
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}

		private void ColorsOption_1_CheckedChanged(object sender, EventArgs e)
		{
			try
			{
				// CheckedChanged also fires on the button being unchecked, so only the newly
				// checked option acts. Highlighted selects color slot 2.
				if (OptionColors_Highlighted.Checked)
				{
					Colors.JColorIndex = 2;
					using (new LoggingSuppressor())
					{
						// The earlier flag value is restored, not forced to true, so calls made
						// while Load has events blocked keep them blocked.
						bool wasAllowed = allowListBoxEvents;
						try
						{
							allowListBoxEvents = false;
							UpdateColorsCombo();
						}
						finally { allowListBoxEvents = wasAllowed; }
					}
					// The option change is logged after the logging suppressor has been disposed,
					// so only this entry is recorded.
					MControls.NewLog(typeof(Colors), "Highlighted", OptionColors_Highlighted);
				}
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}

		private void ColorsOption_2_CheckedChanged(object sender, EventArgs e)
		{
			try
			{
				if (OptionColors_Selected.Checked)
				{
					// Selected uses color slot 3.
					Colors.JColorIndex = 3;
					using (new LoggingSuppressor())
					{
						bool wasAllowed = allowListBoxEvents;
						try
						{
							allowListBoxEvents = false;
							UpdateColorsCombo();
						}
						finally { allowListBoxEvents = wasAllowed; }
					}
					MControls.NewLog(typeof(Colors), "Selected", OptionColors_Selected);
				}
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}

		private void ColorsOption_3_CheckedChanged(object sender, EventArgs e)
		{
			try
			{
				if (OptionColors_Background.Checked)
				{
					// Background uses color slot 0.
					Colors.JColorIndex = 0;
					using (new LoggingSuppressor())
					{
						bool wasAllowed = allowListBoxEvents;
						try
						{
							allowListBoxEvents = false;
							UpdateColorsCombo();
						}
						finally { allowListBoxEvents = wasAllowed; }
					}
					MControls.NewLog(typeof(Colors), "Background", OptionColors_Background);
				}
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}

		private void ComboBoxFocusRectangle_SelectedIndexChanged(object sender, EventArgs e)
		{
			try
			{
				if (!MeIsConstructed)
				{
					return;
				}
				// The handler also ignores changes while ResponseSuppressor.SuppressResponse is
				// set. Otherwise it reads the general options first and then the focus rectangle
				// settings.
				if (ResponseSuppressor.SuppressResponse)
				{
					return;
				}
				Misc2Opt.ReadControls();
				MFocusRectangle.ReadControls();
				MControls.NewLog(typeof(M.View.InterfaceProperties.Accessibility), "FocusRectangleThickness", ComboBoxFocusRectangle);
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}

		private void ComboDplaces_SelectedIndexChanged(object sender, EventArgs e)
		{
			try
			{
				if (!MeIsConstructed)
				{
					return;
				}

				if (ComboDplaces_SelectedIndexChanged_Busy)
				{
					return;
				}
				// The flag marks the read as in progress, and the finally block clears it on every
				// exit path.
				ComboDplaces_SelectedIndexChanged_Busy = true;
				MDplaces.ReadControls_DPlaces();
				MControls.NewLog(typeof(Misc), "DecimalPlacesForTextMacros", ComboDplaces);
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
			finally
			{
				ComboDplaces_SelectedIndexChanged_Busy = false;
			}
		}

		private void ComboDplacesGeneral_SelectedIndexChanged(object sender, EventArgs e)
		{
			try
			{
				if (!MeIsConstructed)
				{
					return;
				}
				if (ComboDplacesGeneral_SelectedIndexChanged_Busy)
				{
					return;
				}
				// This works the same way as ComboDplaces, but reads the general decimal-places
				// setting.
				ComboDplacesGeneral_SelectedIndexChanged_Busy = true;
				MDplaces.ReadControls_DPlacesGeneral();
				MControls.NewLog(typeof(Misc), "DecimalPlaces", ComboDplacesGeneral);
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
			finally
			{
				ComboDplacesGeneral_SelectedIndexChanged_Busy = false;
			}
		}

		private void ComboPaperSize_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (ComboPaperSizeSuppressCount > 0)
				return;

			if(ComboPaperSize.SelectedItem == null)
				return;

			MControls.NewLog(typeof(PageLayout), nameof(PaperSize), ComboPaperSize);
			// Items are PaperSize objects with height and width in inches. They are turned into
			// display text, and then each text box's change test runs as if the user had typed the
			// value.
			PaperSize selectedPaperSize = (PaperSize)ComboPaperSize.SelectedItem;
			TextLayoutHeight.Text = PropLayout.DisplayTextFromInches(selectedPaperSize.Height);
			TextLayoutWidth.Text = PropLayout.DisplayTextFromInches(selectedPaperSize.Width);
			TestWhetherTextLayoutHeightChanged();
			TestWhetherTextLayoutWidthChanged();
		}

		private void ComboThemes_SelectedIndexChanged(object sender, EventArgs e)
		{
			// Selections made before Load finishes, such as those made while LoadSyntaxTab fills
			// the combo, do not apply a theme.
			if(!MeIsLoaded) return;
			if (ComboThemes.SelectedItem != null)
			{
				CSyntaxTheme sy = (CSyntaxTheme) (ComboThemes.SelectedItem);
				ADRAW.mf_wpf.NewTheme(sy);
				MControls.NewLog(typeof(ColorThemes), "Theme", ComboThemes);
			}
		}

		private void ComboThemes_TextChanged(object sender, EventArgs e)
		{
			foreach (CSyntaxTheme Item in ComboThemes.Items)
			{
				// Names are compared without regard to case. A match means the theme exists, so
				// adding it is disabled.
				if (string.Equals(Item.Name.ToLower(), ComboThemes.Text.ToLower(), StringComparison.OrdinalIgnoreCase))
				{
					ButtonAddTheme.Enabled = false;
					// The last two items can never be deleted, and neither can anything when there
					// is no selection. For example, with 5 items, Count - 3 is 2, so indexes 3 and
					// 4 keep Delete disabled and indexes 0 to 2 enable it.
					if (ComboThemes.SelectedIndex > ComboThemes.Items.Count - 3)
					{
						ButtonDeleteTheme.Enabled = false;
					}
					else if (ComboThemes.SelectedIndex == -1)
					{
						ButtonDeleteTheme.Enabled = false;
					}
					else
					{
						ButtonDeleteTheme.Enabled = true;
					}

					return;
				}
			}

			// An unknown name can be added only if it passes the identifier check. Any other text
			// disables both buttons.
			if (CyveTia.FrmScript.IsValidIdentifier(ComboThemes.Text))
			{
				ButtonAddTheme.Enabled = true;
				ButtonDeleteTheme.Enabled = false;
				MControls.NewLog(typeof(ColorThemes), "Theme", ComboThemes);
			}
			else
			{
				ButtonAddTheme.Enabled = false;
				ButtonDeleteTheme.Enabled = false;
			}
		}

		private void CreateNewTheme(string themeName)
		{
			// The new theme takes the current default colors and the back and fore colors of
			// highlight styles 0 to 5. Each style index feeds one named pair: latent, unique,
			// observed, parameters, matching and comments.
			CSyntaxTheme newTheme = new CSyntaxTheme(themeName);
			newTheme.DefaultBackColor = CSyntaxHighlight.DefaultBackcolor;
			newTheme.DefaultForeColor = CSyntaxHighlight.DefaultForecolor;

			CSyntaxHighlight aHStyle;

			aHStyle = CSyntaxHighlight.HStyles[0];
			newTheme.LatentBackColor = aHStyle.BackColor;
			newTheme.LatentForeColor = aHStyle.ForeColor;

			aHStyle = CSyntaxHighlight.HStyles[1];
			newTheme.UniqueBackColor = aHStyle.BackColor;
			newTheme.UniqueForeColor = aHStyle.ForeColor;

			aHStyle = CSyntaxHighlight.HStyles[2];
			newTheme.ObservedBackColor = aHStyle.BackColor;
			newTheme.ObservedForeColor = aHStyle.ForeColor;

			aHStyle = CSyntaxHighlight.HStyles[3];
			newTheme.ParametersBackColor = aHStyle.BackColor;
			newTheme.ParametersForeColor = aHStyle.ForeColor;

			aHStyle = CSyntaxHighlight.HStyles[4];
			newTheme.MatchingBackColor = aHStyle.BackColor;
			newTheme.MatchingForeColor = aHStyle.ForeColor;

			aHStyle = CSyntaxHighlight.HStyles[5];
			newTheme.CommentsBackColor = aHStyle.BackColor;
			newTheme.CommentsForeColor = aHStyle.ForeColor;

			// Inserting at the front keeps the existing tail items at the end of the list, where
			// ComboThemes_TextChanged protects the last two from deletion.
			CConfig.ConfigZenrara.SyntaxThemes.Insert(0, newTheme);
			ADRAW.mf_wpf.SaveThemeToFakeRegistry(newTheme);
			// Clearing DataSource before assigning the same list again makes the combo rebind and
			// show the inserted theme. The new theme is then selected.
			ComboThemes.DataSource = null;
			ComboThemes.DataSource = CConfig.ConfigZenrara.SyntaxThemes;
			ComboThemes.SelectedItem = newTheme;
		}

		private void DataGridView1_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
		{
			try
			{
				// Columns 0 and 1 are read-only, because any edit that starts there is cancelled.
				e.Cancel = e.ColumnIndex <= 1;
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}

		private void DataGridView1_CellEndEdit(object sender, DataGridViewCellEventArgs e)
		{
			try
			{
				// After each edit the delete button state is refreshed before the styles are
				// saved.
				MStyles.EnableOrDisableDeleteButton();
				MStyles.SaveChanges();
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}

		private void DistinctCheck_CheckStateChanged(object sender, EventArgs e)
		{
			try
			{
				if (!MeIsConstructed)
				{
					return;
				}
				Module1b.Dup_start();
				MControls.NewLog(typeof(Misc), "AllowDifferentPathDiagramsForDifferentGroups", DistinctCheck);
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}

		private double DoubleFromTextBox(TextBox aTextBox, double errorReturnValue)
		{
			string tex1 = aTextBox.Text;
			// Text that fails the numeric check, or that double.Parse rejects, returns the
			// caller's fallback. For example, "abc" with a fallback of 1.0 yields 1.0.
			if (!NumericHelper.IsNumeric(tex1))
			{
				return errorReturnValue;
			}

			try
			{
				return double.Parse(tex1);
			}
			catch (Exception)
			{
				return errorReturnValue;
			}
		}

		private void FolderDialogToTextBox(Button theButton, TextBox theTextBox)
		{
			var selectedPath = MODULE2.GetFolderFromDialog(theTextBox.Text, false);
			// An empty or whitespace path is treated as a cancelled dialog, and the text box keeps
			// its old value.
			bool isCanceled = string.IsNullOrWhiteSpace(selectedPath);
			if (isCanceled)
				return;

			string selectedDirectory = selectedPath;
			theTextBox.Text = selectedDirectory;
			try
			{
				// Focusing the text box and then the button moves focus off the text box, which
				// raises its leave and validation events. Focus failures are ignored.
				theTextBox.Focus();
				theButton.Focus();
			}
			catch (Exception)
			{
			}
		}

		private void Formclass_InterfacePropertiesForm_Activated(object sender, EventArgs e)
		{
			UpdateSyntaxTab();
			Versions_Activated();
			// The CmdStan location is written through the global ADRAW.InterfacePropertiesForm
			// instance, not through this.
			ADRAW.InterfacePropertiesForm.TextBoxCmdStanLocation.Text = CConfig.ConfigZenrara.CmdStanLocation;
		}

		private void Versions_Activated()
		{
			// These controls activates on opening the InterfacePropertiesForm:
			try
			{
				// The radio buttons reflect the plugin's record option. Yes selects
				// snapshot-on-save, and any other value selects manual.
				if (VersionsOptionsLib.CVersionsOptionsPlugin.RecordOption ==
				    VersionsOptionsLib.CVersionsOptionsPlugin.RecordOptions.Yes)
				{
					RadioSnapshotWhenSave.Checked = true;
				}
				else
				{
					RadioManual.Checked = true;
				}
			}
			finally
			{
			}
		}

		private void Formclass_InterfacePropertiesForm_Closing(object eventSender, System.ComponentModel.CancelEventArgs eventArgs)
		{
			try
			{
				// Close requests are cancelled and the form is only hidden, so the instance stays
				// alive for reuse.
				eventArgs.Cancel = true;
				MakeInvisible();
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}

		private void Formclass_InterfacePropertiesForm_Deactivate(object sender, EventArgs e)
		{
			// When focus leaves the form, the CmdStan directory is saved and the RStudio location
			// text is read back into settings.
			SaveCmdStanDirectoryTextBoxToRegistry();
			MiscOpt.ReadControls_TextBoxRStudioLocation();
		}

		private void Formclass_InterfacePropertiesForm_KeyDown(object eventSender, System.Windows.Forms.KeyEventArgs eventArgs)
		{
			try
			{
				// Form switching and help keys are handled first. CloseOnCancel runs last and sets
				// prKeyCode for the KeyPress that follows.
				Module1e.SwitchForms(eventArgs.KeyCode, eventArgs.Modifiers);
				HelpHelper.KeyUpHelpGEHandler(TabControl1.SelectedTab, HelpPrefix, eventArgs);
				CloseOnCancel(eventArgs.KeyCode, eventArgs.Modifiers, ref prKeyCode);
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}

		private void Formclass_InterfacePropertiesForm_KeyPress(object eventSender, System.Windows.Forms.KeyPressEventArgs eventArgs)
		{
			int KeyAscii = Microsoft.VisualBasic.Strings.Asc(eventArgs.KeyChar);
			// A None in prKeyCode, left by Escape handling, swallows the character. A character
			// whose code is 0 is also marked handled.
			if (prKeyCode == System.Windows.Forms.Keys.None)
			{
				KeyAscii = 0;
			}
			if (KeyAscii == 0)
			{
				eventArgs.Handled = true;
			}
		}

		private void Formclass_InterfacePropertiesForm_Load(object eventSender, System.EventArgs eventArgs)
		{
			try
			{
				using (new LoggingSuppressor())
				{
					TestComplete.TestCompleteCenterForm(this);

					// The tab control sits at the client origin, and the form is sized to it plus
					// the border and caption overhead, minus 2. For example, a tab width of 600, a
					// form width of 616 and a client width of 600 give 600 + 16 - 2 = 614.
					TabControl1.Left = 0;
					TabControl1.Top = 0;

					Width = TabControl1.Width + (Width - ClientSize.Width) - 2;
					Height = TabControl1.Height + (Height - ClientSize.Height) - 2;


					DataGridView1.AllowUserToAddRows = false;
					DataGridView1.AllowUserToDeleteRows = false;
					DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells;
					DataGridView1.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders;
					DataGridView1.AllowUserToOrderColumns = false;
					DataGridView1.SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect;

					HelpHelper.AddHelpRequestedHandlers(this, new HelpEventHandler(HandleHelpRequested));

					allowListBoxEvents = false;
					// The combo is filled with events blocked, so load does not write a color.
					UpdateColorsCombo();
					allowListBoxEvents = true;

					LoadSyntaxTab();

					CheckDataFocus.Checked = CConfig.ConfigZenrara.IsDataFocus;
					// MeIsLoaded is set only after LoadSyntaxTab, so theme selection events raised
					// during loading are ignored.
					MeIsLoaded = true;
					allowListBoxEvents = true;
				}
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}

		private string GetCmdStanLocationFromRegistry()
		{
			return CConfig.ConfigZenrara.CmdStanLocation;
		}

		private double GetDoubleFromTextbox(TextBox x, double xmin, double xmax)
		{
			// The inch limits are converted to display units, the text is clamped to that range,
			// and the result is parsed and converted back to inches.
			return PropLayout.Inches_from_aunits(double.Parse(Globe.StrForceRange(x.Text, PropLayout.Aunits_from_inches(xmin), PropLayout.Aunits_from_inches(xmax))));
		}

		private string GetStanSummaryFilePath()
		{
			return GetStanSummaryFilePath(GetCmdStanLocationFromRegistry());
		}

		private string GetStanSummaryFilePath(string cmdStanRootDirectory)
		{
			// The executable path is built from the CmdStan root. For example, C:\cmdstan gives
			// C:\cmdstan\bin\stansummary.exe.
			return cmdStanRootDirectory + @"\bin\stansummary.exe";
		}

		private void HandleHelpRequested(object sender, HelpEventArgs hlpevent)
		{
			HelpHelper.HandleHelpRequestedGEHandler(HelpPrefix, sender, hlpevent);
		}

		private void InitializeInstanceFields()
		{
			// There are ten sizes in inches: five portrait sizes, then the same five in landscape
			// with width and height swapped. Each label combines the orientation text with the
			// size name.
			PaperSizes = new PaperSize[]{new PaperSize(Su.Macro("%1 - A4", strPortrait), 8.26771653543307d, 11.692913385826772d), new PaperSize(Su.Macro("%1 - A5", strPortrait), 5.826771653543307d, 8.26771653543307d), new PaperSize(Su.Macro("%1 - A6", strPortrait), 4.133858267716535d, 5.826771653543307d), new PaperSize(Su.Macro("%1 - Legal", strPortrait), 8.5d, 14d), new PaperSize(Su.Macro("%1 - Letter", strPortrait), 8.5d, 11d), new PaperSize(Su.Macro("%1 - A4", strLandscape), 11.692913385826772d, 8.26771653543307d), new PaperSize(Su.Macro("%1 - A5", strLandscape), 8.26771653543307d, 5.826771653543307d), new PaperSize(Su.Macro("%1 - A6", strLandscape), 5.826771653543307d, 4.133858267716535d), new PaperSize(Su.Macro("%1 - Legal", strLandscape), 14d, 8.5d), new PaperSize(Su.Macro("%1 - Letter", strLandscape), 11d, 8.5d)};
		}
	}
}
