/*
 * Event handlers and setup helpers for a tabbed options dialog: syntax-highlight list,
 * miscellaneous options, pen widths, page units and margins, version recording, Stan tool
 * locations and typefaces. Most handlers follow one path: return early until MeIsConstructed is
 * true and, in many, while ResponseSuppressor.SuppressResponse is set; then pass the control's
 * value to a helper object (MiscOpt, MSnap, Penwidth, PropLayout, typefaces, MStyles); then record
 * the change with MControls.NewLog under a category type and a setting name. Exceptions are passed
 * to GEHandlerModule.GEHandler rather than rethrown. MoreInitialization fills the controls inside
 * a ResponseSuppressor scope so that handlers which check the flag ignore the values set during
 * setup. The CmdStan and RStudio location boxes and the four margin boxes save on Leave, and the
 * Enter key runs the same code.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Zenrara
{

	internal partial class Formclass_InterfacePropertiesForm : Form, ClassLibrary1.Rr.IZenraraForm
	{
		/// <summary>
		/// Treats a folder as a CmdStan root only when the stan summary file exists at the path
		/// GetStanSummaryFilePath builds from it.
		/// </summary>
		private bool IsCmdStanDirectoryContents(string cmdStanRootDirectory)
		{
			return IsStanSummaryExists(cmdStanRootDirectory);
		}
		private bool IsStanSummaryExists(string cmdStanRootDirectory)
		{
			return File.Exists(GetStanSummaryFilePath(cmdStanRootDirectory));
		}
		/// <summary>
		/// Fills the six syntax categories and ticks each one whose style is highlighted, then
		/// centres three labels and binds the theme combo. List positions must match the
		/// CSyntaxHighlight.HStyles indexes, because SetIsHighlighted and SavedHS use the same
		/// index in both.
		/// </summary>
		private void LoadSyntaxTab()
		{
			int num;
			CheckedListBoxSyntax.Items.Clear();
			CheckedListBoxSyntax.Items.Add(ClassLibrary1.Rr.Xr("11601_Latent variables"));
			CheckedListBoxSyntax.Items.Add(ClassLibrary1.Rr.Xr("11602_Unique variables"));
			CheckedListBoxSyntax.Items.Add(ClassLibrary1.Rr.Xr("11603_Observed variables"));
			CheckedListBoxSyntax.Items.Add(ClassLibrary1.Rr.Xr("11604_Parameters"));
			CheckedListBoxSyntax.Items.Add(ClassLibrary1.Rr.Xr("11605_Matching strings"));
			CheckedListBoxSyntax.Items.Add(ClassLibrary1.Rr.Xr("11606_Comments"));
			CheckedListBoxSyntax.SelectedIndex = 0;
			// Each index from 0 to 5 is set once, so the order of these calls does not change the
			// result.
			this.SetIsHighlighted(0);
			this.SetIsHighlighted(4);
			this.SetIsHighlighted(2);
			this.SetIsHighlighted(3);
			this.SetIsHighlighted(1);
			this.SetIsHighlighted(5);
            checked
            {
                // num is the left edge of the foreground button plus the right edge of the
                // background button. Half of (num - label width) centres the label between those
                // edges. For example, foreground left 10, background left 100 and width 80 give
                // num 190; a 50-wide label gets Left 70, which puts its centre at 95.
                num = ButtonSyntaxDefaultForeground.Left + ButtonSyntaxDefaultBackground.Left + ButtonSyntaxDefaultBackground.Width;
                LabelDefaultColors.Left = Convert.ToInt32(((num - LabelDefaultColors.Width) * 0.5));
				// 2*Left + Width is the left edge plus the right edge, so the label is centred
				// over the combo in the same way.
				num = 2 * ComboThemes.Left + ComboThemes.Width;
				LabelThemes.Left = Convert.ToInt32(((num - LabelThemes.Width) * 0.5));
				num = 2 * CheckedListBoxSyntax.Left + CheckedListBoxSyntax.Width;
				checked
				{
					Label3.Left = Convert.ToInt32(((num - Label3.Width) * 0.5));
					// The theme list is bound before UpdateThemeName runs, so that call sees the
					// filled combo.
					ComboThemes.DataSource = (object)CConfig.ConfigZenrara.SyntaxThemes;
					ComboThemes.DropDownStyle = ComboBoxStyle.DropDown;
					UpdateThemeName();
				}
            }
        }
		/// <summary>
		/// Reads both the Misc2Opt and MLoupe controls before logging the magnification choice.
		/// </summary>
		private void LoupeCombo_SelectedIndexChanged(object eventSender, EventArgs eventArgs)
		{
			try
			{
				if (!MeIsConstructed)
				{
					return;
				}
				if (ResponseSuppressor.SuppressResponse)
				{
					return;
				}
				Misc2Opt.ReadControls();
				MLoupe.ReadControls();
				MControls.NewLog(typeof(M.View.InterfaceProperties.Accessibility), "MagnifierMagnification", LoupeCombo);
			}
			catch (Exception ex)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}
		private void MiscOptCheck1_CheckStateChanged(object eventSender, EventArgs eventArgs)
		{
			try
			{
				if (!MeIsConstructed)
				{
					return;
				}
				if (ResponseSuppressor.SuppressResponse)
				{
					return;
				}
				MiscOpt.ReadControls_MiscOptCheck1();
				MControls.NewLog(typeof(M.View.InterfaceProperties.Misc), "AllowArrowsToChangeSidesDuringTouchup", MiscOptCheck1);
			}
			catch (Exception ex)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}
		/// <summary>
		/// Unlike the Check1 handler, this handler and the next two do not check
		/// ResponseSuppressor, so they also react to values set while a suppressor is active.
		/// </summary>
		private void MiscOptCheck2_CheckStateChanged(object eventSender, EventArgs eventArgs)
		{
			try
			{
				if (!MeIsConstructed)
				{
					return;
				}
				MiscOpt.ReadControls_MiscOptCheck2();
				MControls.NewLog(typeof(M.View.InterfaceProperties.Misc), "GiveWarningMessages", MiscOptCheck2);
			}
			catch (Exception ex)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}
		private void MiscOptCheck3_CheckStateChanged(object eventSender, EventArgs eventArgs)
		{
			try
			{
				if (!MeIsConstructed)
				{
					return;
				}
				MiscOpt.ReadControls_MiscOptCheck3();
				MControls.NewLog(typeof(M.View.InterfaceProperties.Misc), "DisplayDoubleArrowheads", MiscOptCheck3);
			}
			catch (Exception ex)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}
		/// <summary>
		/// Stores the option but writes no log entry, unlike the other MiscOpt checkbox handlers.
		/// </summary>
		private void MiscOptCheck4_CheckStateChanged(object eventSender, EventArgs eventArgs)
		{
			try
			{
				if (!MeIsConstructed)
				{
					return;
				}
				MiscOpt.ReadControls_MiscOptCheck4();
			}
			catch (Exception ex)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}
		private void MiscOptCombo_SelectedIndexChanged(object eventSender, EventArgs eventArgs)
		{
			try
			{
				if (!MeIsConstructed)
				{
					return;
				}
				if (ResponseSuppressor.SuppressResponse)
				{
					return;
				}
				MiscOpt.ReadControls_MiscOptCombo();
				MControls.NewLog(typeof(M.View.InterfaceProperties.Misc), "NumberOfBackups", MiscOptCombo);
			}
			catch (Exception ex)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}
		/// <summary>
		/// Creates the colour and typeface helpers, then sets the initial control values while
		/// responses are suppressed, so that setting Value, Items and Text does not run the
		/// save-and-log handlers that check the flag.
		/// </summary>
		private void MoreInitialization()
		{
			Colors = new CColors(this);
			typefaces = new CTypefaces(this);
			checked
			{
				using (new ResponseSuppressor())
				{
					Colors.ColorsInitialize();
					typefaces.InitTypefaceCombos();
					// The pen width range is 1 to 10 and the arrowhead range is 1 to 30; both
					// start at 1.
					NUpDownPenWidthInit(NUpDownPenWidth, new decimal(10), decimal.One);
					NUpDownPenWidthInit(NUpDownArrowHeadWidth, new decimal(30), decimal.One);
					ComboPaperSize.DropDownStyle = ComboBoxStyle.DropDownList;
					ComboPaperSize.Items.Clear();
					foreach (PaperSize item in PaperSizes)
					{
						ComboPaperSize.Items.Add(item);
					}
					// Each margin box starts at "0". The margin handlers compare box text with the
					// stored margin, so a later Leave with no edit changes nothing when the stored
					// margin is also 0.
					TextMarginTop.Text = "0";
					TextMarginBottom.Text = "0";
					TextMarginLeft.Text = "0";
					TextMarginRight.Text = "0";
					ClassLibrary1.Rr.LocalizeControls(this);
				}
				// Runs after the suppressor scope has ended. allowListBoxEvents is passed by
				// reference so FillComboColor can switch it while it fills the combo.
				ColorLister.FillComboColor(ColorsCombo1, ref allowListBoxEvents);
			}
		}
		/// <summary>
		/// Returns true when the text parses to within 0.0001 of the value; for example, 1.00005
		/// and "1" match. Text that is not numeric, or that fails to parse, gives false, so callers
		/// treat it as a change.
		/// </summary>
		private bool NearlyEqual(double aDouble, string aString)
		{
			if (!NumericHelper.IsNumeric(aString))
			{
				return false;
			}
			bool result;
			try
			{
				result = (Math.Abs(aDouble - double.Parse(aString)) < 0.0001);
			}
			catch (Exception)
			{
				result = false;
			}
			return result;
		}
		/// <summary>
		/// Shared by the pen-width and arrowhead controls. The sender decides which working value
		/// is set and logged, and Penwidth.ReadControls then runs for either control.
		/// </summary>
		private void NUpDownPenWidth_0_ValueChanged(object sender, EventArgs e)
		{
			try
			{
				if (!MeIsConstructed)
				{
					return;
				}
				if (ResponseSuppressor.SuppressResponse)
				{
					return;
				}
				NumericUpDown upDown =(System.Windows.Forms.NumericUpDown)sender;
				double num = Convert.ToDouble(upDown.Value);
				if (sender == NUpDownPenWidth)
				{
					Penwidth.WorkingPrinterPenPixels = num;
					MControls.NewLog(typeof(M.View.InterfaceProperties.PenWidth), "PrinterPenWidth", NUpDownPenWidth);
				}
				else if (sender == NUpDownArrowHeadWidth)
				{
					Penwidth.WorkingPrinterAheadPixels = num;
					MControls.NewLog(typeof(M.View.InterfaceProperties.PenWidth), "ArrowheadSize", NUpDownArrowHeadWidth);
				}
				Penwidth.ReadControls();
			}
			catch (Exception ex)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}
		/// <summary>
		/// Minimum and Maximum are set before SetNumericUpDown so that the initial value is applied
		/// inside the new range. With DecimalPlaces 0 and Increment 1, only whole numbers are
		/// shown.
		/// </summary>
		private void NUpDownPenWidthInit(NumericUpDown NumericUpDown1, decimal maximum, decimal Initial)
		{
			NumericUpDown1.Increment = decimal.One;
			NumericUpDown1.Minimum = decimal.One;
			NumericUpDown1.Maximum = maximum;
			Penwidth.SetNumericUpDown(NumericUpDown1, Initial);
			NumericUpDown1.DecimalPlaces = 0;
		}
		/// <summary>
		/// CheckedChanged fires for the radio that is being unchecked as well as the one being
		/// checked. Testing Checked makes ChangeToNewUnits run once per switch, from the newly
		/// selected units.
		/// </summary>
		private void OptionUnits_Centimeters_CheckedChanged(object sender, EventArgs e)
		{
			try
			{
				if (!MeIsConstructed)
				{
					return;
				}
				if (ADRAW.InterfacePropertiesForm.OptionUnits_Centimeters.Checked)
				{
					PropLayout.ChangeToNewUnits();
					MControls.NewLog(typeof(M.View.InterfaceProperties.PageLayout), "Centimeters", OptionUnits_Centimeters);
				}
			}
			catch (Exception ex)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}
		private void OptionUnits_Inches_CheckedChanged(object sender, EventArgs e)
		{
			try
			{
				if (!MeIsConstructed)
				{
					return;
				}
				if (ADRAW.InterfacePropertiesForm.OptionUnits_Inches.Checked)
				{
					PropLayout.ChangeToNewUnits();
					MControls.NewLog(typeof(M.View.InterfaceProperties.PageLayout), "Inches", OptionUnits_Inches);
				}
			}
			catch (Exception ex)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}
		/// <summary>
		/// The action depends on RadioSnapshotWhenSave being checked. It then sets the plugin's
		/// RecordOption to Yes and logs under "SnapshotWhenSave".
		/// </summary>
		private void RadioAlwaysRecord_CheckedChanged(object sender, EventArgs e)
		{
			try
			{
				if (!MeIsConstructed)
				{
					return;
				}
				if (ADRAW.InterfacePropertiesForm.RadioSnapshotWhenSave.Checked)
				{
					VersionsOptionsLib.CVersionsOptionsPlugin.RecordOption = VersionsOptionsLib.CVersionsOptionsPlugin.RecordOptions.Yes;
					MControls.NewLog(typeof(M.View.InterfaceProperties.Versions), "SnapshotWhenSave", RadioSnapshotWhenSave);
				}
			}
			catch (Exception ex)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}
		/// <summary>
		/// This handler and the next three are the Stan-tab radio buttons. Each acts only when its
		/// own button becomes checked, so a switch is saved and logged once.
		/// </summary>
		private void RadioCmdStan_CheckedChanged(object sender, EventArgs e)
		{
			try
			{
				if (!MeIsConstructed)
				{
					return;
				}
				if (ADRAW.InterfacePropertiesForm.RadioCmdStan.Checked)
				{
					MiscOpt.ReadControls_RadioCmdStan();
					MControls.NewLog(typeof(M.View.InterfaceProperties.Stan), "IDE", RadioCmdStan);
				}
			}
			catch (Exception ex)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}
		private void RadioCommandPrompt_CheckedChanged(object sender, EventArgs e)
		{
			try
			{
				if (!MeIsConstructed)
				{
					return;
				}
				if (ADRAW.InterfacePropertiesForm.RadioCommandPrompt.Checked)
				{
					MiscOpt.ReadControls_RadioCommandPrompt();
					MControls.NewLog(typeof(M.View.InterfaceProperties.Stan), "CommandPrompt", RadioCommandPrompt);
				}
			}
			catch (Exception ex)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}
		private void RadioFileExplorer_CheckedChanged(object sender, EventArgs e)
		{
			try
			{
				if (!MeIsConstructed)
				{
					return;
				}
				if (ADRAW.InterfacePropertiesForm.RadioFileExplorer.Checked)
				{
					MiscOpt.ReadControls_RadioFileExplorer();
					MControls.NewLog(typeof(M.View.InterfaceProperties.Stan), "FileExplorer", RadioFileExplorer);
				}
			}
			catch (Exception ex)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}
		private void RadioManual_CheckedChanged(object sender, EventArgs e)
		{
			try
			{
				if (!MeIsConstructed)
				{
					return;
				}
				if (ADRAW.InterfacePropertiesForm.RadioManual.Checked)
				{
					VersionsOptionsLib.CVersionsOptionsPlugin.RecordOption = VersionsOptionsLib.CVersionsOptionsPlugin.RecordOptions.No;
					MControls.NewLog(typeof(M.View.InterfaceProperties.Versions), "Manual", RadioManual);
				}
			}
			catch (Exception ex)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}
		private void RadioRStudio_CheckedChanged(object sender, EventArgs e)
		{
			try
			{
				if (!MeIsConstructed)
				{
					return;
				}
				if (ADRAW.InterfacePropertiesForm.RadioRStudio.Checked)
				{
					MiscOpt.ReadControls_RadioRStudio();
					MControls.NewLog(typeof(M.View.InterfaceProperties.Stan), "RStudio", RadioRStudio);
				}
			}
			catch (Exception ex)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}
		/// <summary>
		/// Any failure while MiscOpt reads the text box is sent to the global handler, so callers
		/// continue.
		/// </summary>
		private void SaveCmdStanDirectoryTextBoxToRegistry()
		{
			try
			{
				MiscOpt.ReadControls_TextBoxCmdStanLocation();
			}
			catch (Exception ex)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}
		private void SaveRStudioDirectoryTextBoxToRegistry()
		{
			try
			{
				MiscOpt.ReadControls_TextBoxRStudioLocation();
			}
			catch (Exception ex)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}
		/// <summary>
		/// Writes straight to the config object. These two setters do not log, unlike the text box
		/// Leave path.
		/// </summary>
		private void SaveCmdStanLocationToRegistry(string newDirectory)
		{
			CConfig.ConfigZenrara.CmdStanLocation = newDirectory;
		}
		private void SaveRStudioLocationToRegistry(string newDirectory)
		{
			CConfig.ConfigZenrara.RStudioLocation = newDirectory;
		}
		/// <summary>
		/// Returns the style at the list's current selection, using the list-position to
		/// HStyles-index match set up in LoadSyntaxTab.
		/// </summary>
		private CSyntaxHighlight SavedHS()
		{
			return CSyntaxHighlight.HStyles[CheckedListBoxSyntax.SelectedIndex];
		}
		/// <summary>
		/// Saves the location before putting it in the text box. Because the box then matches the
		/// config, a later Leave on the box takes the "unchanged" exit and does not save or log
		/// again.
		/// </summary>
		private void SetCmdStanDirectory(string cmdStanRoot)
		{
			SaveCmdStanLocationToRegistry(cmdStanRoot);
			ADRAW.InterfacePropertiesForm.TextBoxCmdStanLocation.Text = cmdStanRoot;
		}
		private void SetIsHighlighted(int styleNumber)
		{
			CheckedListBoxSyntax.SetItemChecked(styleNumber, CSyntaxHighlight.HStyles[styleNumber].IsHighlighted());
		}
		/// <summary>
		/// The busy flag is set before MSnap.ReadControls, so a SelectedIndexChanged raised inside
		/// that call returns early instead of reading and logging again. finally clears the flag
		/// even when an exception occurs.
		/// </summary>
		private void Snapcombosnap_SelectedIndexChanged(object eventSender, EventArgs eventArgs)
		{
			checked
			{
				try
				{
					if (!MeIsConstructed)
					{
						return;
					}
					if (ResponseSuppressor.SuppressResponse)
					{
						return;
					}
					if (snapcombosnap_SelectedIndexChanged_Busy)
					{
						return;
					}
					snapcombosnap_SelectedIndexChanged_Busy = true;
					MSnap.ReadControls();
					MControls.NewLog(typeof(M.View.InterfaceProperties.Misc), "SnapSpacing", SnapComboSnap);
				}
				catch (Exception ex)
				{
					ClassLibrary1.GEHandlerModule.GEHandler(ex);
				}
				finally
				{
					snapcombosnap_SelectedIndexChanged_Busy = false;
				}
			}
		}
		/// <summary>
		/// Both style buttons save immediately after their change, so there is no separate apply
		/// step for styles.
		/// </summary>
		private void Stylesdelete_Click(object eventSender, EventArgs eventArgs)
		{
			try
			{
				MStyles.Stylesdelete_Click();
				MStyles.SaveChanges();
			}
			catch (Exception ex)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}
		private void StylesNew_Click(object eventSender, EventArgs eventArgs)
		{
			try
			{
				MStyles.Newstyle_Click();
				MStyles.SaveChanges();
			}
			catch (Exception ex)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}
		/// <summary>
		/// Moves focus to the grid when the tab at index 1 is clicked.
		/// </summary>
		private void TabControl1_Click(object sender, EventArgs e)
		{
			try
			{
				if (TabControl1.SelectedIndex == 1)
				{
					MODULE1.Set_focus(DataGridView1);
				}
			}
			catch (Exception ex)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}
		/// <summary>
		/// Matches the selected tab by name, ignoring case, and logs which tab was opened. Only the
		/// Formats tab refreshes its controls, and the Export tab is logged as "Stan" and then
		/// tries to detect CmdStan. Each earlier branch returns, so at most one branch runs.
		/// </summary>
		private void TabControl1_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (string.Equals(TabControl1.SelectedTab.Name, TabAccessibility.Name,StringComparison.OrdinalIgnoreCase))
			{
				MControls.NewLog(typeof(M.View.InterfaceProperties), "Accessibility", TabControl1);
				return;
			}
			if (string.Equals(TabControl1.SelectedTab.Name, TabColors.Name, StringComparison.OrdinalIgnoreCase))
			{
				MControls.NewLog(typeof(M.View.InterfaceProperties), "Colors", TabControl1);
				return;
			}
			if (string.Equals(TabControl1.SelectedTab.Name, TabFormats.Name, StringComparison.OrdinalIgnoreCase))
			{
				MStyles.SetControls();
				MControls.NewLog(typeof(M.View.InterfaceProperties), "Formats", TabControl1);
				return;
			}
			if (string.Equals(TabControl1.SelectedTab.Name, TabMisc.Name, StringComparison.OrdinalIgnoreCase))
			{
				MControls.NewLog(typeof(M.View.InterfaceProperties), "Misc", TabControl1);
				return;
			}
			if (string.Equals(TabControl1.SelectedTab.Name, TabPageLayout.Name, StringComparison.OrdinalIgnoreCase))
			{
				MControls.NewLog(typeof(M.View.InterfaceProperties), "PageLayout", TabControl1);
				return;
			}
			if (string.Equals(TabControl1.SelectedTab.Name, TabPenWidth.Name, StringComparison.OrdinalIgnoreCase))
			{
				MControls.NewLog(typeof(M.View.InterfaceProperties), "PenWidth", TabControl1);
				return;
			}
			if (string.Equals(TabControl1.SelectedTab.Name, TabTypefaces.Name, StringComparison.OrdinalIgnoreCase))
			{
				MControls.NewLog(typeof(M.View.InterfaceProperties), "Typefaces", TabControl1);
				return;
			}
			if (string.Equals(TabControl1.SelectedTab.Name, TabExport.Name, StringComparison.OrdinalIgnoreCase))
			{
				MControls.NewLog(typeof(M.View.InterfaceProperties), "Stan", TabControl1);
				TryToSetCmdStanDirectory();
			}
		}
		private void TabSyntax_Click(object sender, EventArgs e)
		{
		}
		/// <summary>
		/// Pressing Return saves the location in the same way as leaving the box.
		/// </summary>
		private void TextBoxCmdStanLocation_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Return)
			{
				TextBoxCmdStanLocation_Leave00();
			}
		}
		private void TextBoxCmdStanLocation_Leave(object sender, EventArgs e)
		{
			TextBoxCmdStanLocation_Leave00();
		}
		/// <summary>
		/// Saves and logs only when the text differs from the stored CmdStan location (an ordinal
		/// string comparison), so repeated Leave events without an edit do nothing.
		/// </summary>
		private void TextBoxCmdStanLocation_Leave00()
		{
			try
			{
				if (!MeIsConstructed)
				{
					return;
				}
				if (CConfig.ConfigZenrara.CmdStanLocation == ADRAW.InterfacePropertiesForm.TextBoxCmdStanLocation.Text)
				{
					return;
				}
				SaveCmdStanDirectoryTextBoxToRegistry();
				MControls.NewLog(typeof(M.View.InterfaceProperties.Stan), "LocationCmdStan", TextBoxCmdStanLocation);
			}
			catch (Exception ex)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}
		private void TextBoxRStudioLocation_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Return)
			{
				TextBoxRStudioLocation_Leave00();
			}
		}
		private void TextBoxRStudioLocation_Leave(object sender, EventArgs e)
		{
			TextBoxRStudioLocation_Leave00();
		}
		/// <summary>
		/// Same rule as the CmdStan box: the RStudio location is saved and logged only when the
		/// text differs from the stored value.
		/// </summary>
		private void TextBoxRStudioLocation_Leave00()
		{
			try
			{
				if (!MeIsConstructed)
				{
					return;
				}
				if (CConfig.ConfigZenrara.RStudioLocation == ADRAW.InterfacePropertiesForm.TextBoxRStudioLocation.Text)
				{
					return;
				}
				SaveRStudioDirectoryTextBoxToRegistry();
				MControls.NewLog(typeof(M.View.InterfaceProperties.Stan), "LocationRStudio", TextBoxRStudioLocation);
			}
			catch (Exception ex)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}
		/// <summary>
		/// Selects all text on entry, so the first key typed replaces the whole value.
		/// </summary>
		private void TextLayout_Enter(object sender, EventArgs e)
		{
			checked
			{
				try
				{
					TextBox textBox = (TextBox)sender;
					textBox.SelectionStart = 0;
					textBox.SelectionLength = textBox.Text.Length;
				}
				catch (Exception ex)
				{
					ClassLibrary1.GEHandlerModule.GEHandler(ex);
				}
			}
		}
		/// <summary>
		/// Filters keys for the layout boxes. A num of 0 marks the key as rejected, and setting
		/// Handled stops the character from being inserted.
		/// </summary>
		private void TextLayout_KeyPress(object sender, KeyPressEventArgs e)
		{
			try
			{
				int num = Strings.Asc(e.KeyChar);
				string text = null;
				float num2 = 0f;
				TextBox textBox = (TextBox)sender;
				text = Conversions.ToString(Strings.Chr(num));
				// For a digit, builds the text as it would read after the key replaces the
				// selection. For example, "12.5" with the caret at 2 and nothing selected, plus
				// "3", gives "123.5". The key is refused if that value is outside ±1E+30.
				if (string.Compare(text, "0", StringComparison.OrdinalIgnoreCase) >= 0 && !(string.Compare(text, "9", StringComparison.OrdinalIgnoreCase) > 0))
				{
					num2 = Convert.ToSingle(textBox.Text.Substring(checked(0), checked(textBox.SelectionStart)) + text + textBox.Text.Substring(checked(textBox.SelectionStart + textBox.SelectionLength)));
					checked
					{
						if (num2 > 1E+30f || num2 < -1E+30f)
						{
							num = 0;
						}
					}
				}
				else if (string.Equals(text, Module1c.DecimalSeparator(), StringComparison.OrdinalIgnoreCase))
				{
					// A decimal separator is refused if the box already contains one; IndexOf + 1
					// > 0 means it was found.
					if (checked(textBox.Text.IndexOf(text) + 1) > 0)
					{
						num = 0;
					}
				}
				else if (!string.Equals(text, "\b", StringComparison.OrdinalIgnoreCase))
				{
					num = 0;
				}
				if (num == 0)
				{
					e.Handled = true;
				}
			}
			catch (Exception ex)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}
		/// <summary>
		/// The page height and width boxes check for a change on Return or on Leave, like the
		/// margin boxes.
		/// </summary>
		private void TextLayoutHeight_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Return)
			{
				TestWhetherTextLayoutHeightChanged();
			}
		}
		private void TextLayoutHeight_Leave(object sender, EventArgs e)
		{
			TestWhetherTextLayoutHeightChanged();
		}
		private void TextLayoutWidth_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Return)
			{
				TestWhetherTextLayoutWidthChanged();
			}
		}
		private void TextLayoutWidth_Leave(object sender, EventArgs e)
		{
			TestWhetherTextLayoutWidthChanged();
		}
		private void TextMarginBottom_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Return)
			{
				TextMarginBottom_Leave00();
			}
		}
		private void TextMarginBottom_Leave(object sender, EventArgs e)
		{
			TextMarginBottom_Leave00();
		}
		/// <summary>
		/// Handles the bottom margin; the left, right and top handlers follow the same steps. An
		/// unchanged value returns at once. Otherwise the document is marked dirty first, before
		/// any parsing that could throw.
		/// </summary>
		private void TextMarginBottom_Leave00()
		{
			checked
			{
				try
				{
					if (NearlyEqual(ADRAW.bottom_margin, TextMarginBottom.Text))
					{
						return;
					}
					Module1d.Make_dirty(1);
					// The largest allowed margin is half the page dimension minus 0.5, with a
					// floor of 0. For example, a height of 11 allows up to 5.0, and 0.8 gives
					// -0.1, which becomes 0. When the height box holds 0, the printer page height
					// is used.
					double num = double.Parse(TextLayoutHeight.Text);
					if (num == 0.0)
					{
						num = TemporaryModule.PrinterPageHeight();
					}
					num = num / 2.0 - 0.5;
					if (num < 0.0)
					{
						num = 0.0;
					}
					// The box is bounded to 0..num first, and the bounded value is then read back
					// into the stored margin. The index passed here is 3 for bottom; top, left and
					// right use 2, 4 and 5.
					PropLayout.SetTextboxAndShadow(TextMarginBottom, 3, 0.0, num);
					ADRAW.bottom_margin = GetDoubleFromTextbox(TextMarginBottom, 0.0, num);
					// Called after the margin is stored, so Portland sees the new value.
					DRAW1.Portland(false);
					MControls.NewLog(typeof(M.View.InterfaceProperties.PageLayout), "Bottom", TextMarginBottom);
				}
				catch (Exception ex)
				{
					ClassLibrary1.GEHandlerModule.GEHandler(ex);
				}
			}
		}
		private void TextMarginLeft_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Return)
			{
				TextMarginLeft_Leave00();
			}
		}
		private void TextMarginLeft_Leave(object sender, EventArgs e)
		{
			TextMarginLeft_Leave00();
		}
		private void TextMarginLeft_Leave00()
		{
			checked
			{
				try
				{
					if (NearlyEqual(ADRAW.left_margin, TextMarginLeft.Text))
					{
						return;
					}
					Module1d.Make_dirty(1);
					// Left and right margins are limited by the page width; top and bottom are
					// limited by the height.
					double num = double.Parse(TextLayoutWidth.Text);
					if (num == 0.0)
					{
						num = TemporaryModule.PrinterPageWidth();
					}
					num = num / 2.0 - 0.5;
					if (num < 0.0)
					{
						num = 0.0;
					}
					PropLayout.SetTextboxAndShadow(TextMarginLeft, 4, 0.0, num);
					ADRAW.left_margin = GetDoubleFromTextbox(TextMarginLeft, 0.0, num);
					DRAW1.Portland(false);
					MControls.NewLog(typeof(M.View.InterfaceProperties.PageLayout), "Left", TextMarginLeft);
				}
				catch (Exception ex)
				{
					ClassLibrary1.GEHandlerModule.GEHandler(ex);
				}
			}
		}
		private void TextMarginRight_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Return)
			{
				TextMarginRight_Leave00();
			}
		}
		private void TextMarginRight_Leave(object sender, EventArgs e)
		{
			TextMarginRight_Leave00();
		}
		private void TextMarginRight_Leave00()
		{
			checked
			{
				try
				{
					if (NearlyEqual(ADRAW.right_margin, TextMarginRight.Text))
					{
						return;
					}
					Module1d.Make_dirty(1);
					double num = double.Parse(TextLayoutWidth.Text);
					if (num == 0.0)
					{
						num = TemporaryModule.PrinterPageWidth();
					}
					num = num / 2.0 - 0.5;
					if (num < 0.0)
					{
						num = 0.0;
					}
					PropLayout.SetTextboxAndShadow(TextMarginRight, 5, 0.0, num);
					ADRAW.right_margin = GetDoubleFromTextbox(TextMarginRight, 0.0, num);
					DRAW1.Portland(false);
					MControls.NewLog(typeof(M.View.InterfaceProperties.PageLayout), "Right", TextMarginRight);
				}
				catch (Exception ex)
				{
					ClassLibrary1.GEHandlerModule.GEHandler(ex);
				}
			}
		}
		private void TextMarginTop_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Return)
			{
				TextMarginTop_Leave00();
			}
		}
		private void TextMarginTop_Leave(object sender, EventArgs e)
		{
			TextMarginTop_Leave00();
		}
		private void TextMarginTop_Leave00()
		{
			checked
			{
				try
				{
					if (NearlyEqual(ADRAW.top_margin, TextMarginTop.Text))
					{
						return;
					}
					Module1d.Make_dirty(1);
					double num = double.Parse(TextLayoutHeight.Text);
					if (num == 0.0)
					{
						num = TemporaryModule.PrinterPageHeight();
					}
					num = num / 2.0 - 0.5;
					if (num < 0.0)
					{
						num = 0.0;
					}
					PropLayout.SetTextboxAndShadow(TextMarginTop, 2, 0.0, num);
					ADRAW.top_margin = GetDoubleFromTextbox(TextMarginTop, 0.0, num);
					DRAW1.Portland(false);
					MControls.NewLog(typeof(M.View.InterfaceProperties.PageLayout), "Top", TextMarginTop);
				}
				catch (Exception ex)
				{
					ClassLibrary1.GEHandlerModule.GEHandler(ex);
				}
			}
		}
		/// <summary>
		/// Acts only when no CmdStan location is stored. It first tries the fixed cmdstan folder on
		/// drive C and then its subfolders named "cmdstan-*".
		/// </summary>
		private void TryToSetCmdStanDirectory()
		{
			if (string.IsNullOrWhiteSpace(GetCmdStanLocationFromRegistry()))
			{
				if (IsCmdStanDirectoryContents("c:\\cmdstan"))
				{
					SetCmdStanDirectory("c:\\cmdstan");
					return;
				}
				string[] directories;
				try
				{
					// Listing can throw, for example when the folder is missing; in that case the
					// method returns without setting anything.
					directories = Directory.GetDirectories("c:\\cmdstan", "cmdstan-*");
				}
				catch (Exception)
				{
					return;
				}
				string[] array = directories;
				int i = 0;
				// The loop ends after its first pass, so only the first matching subfolder in the
				// order GetDirectories returns them is used. An empty result leaves the location
				// unset.
				while (i < checked(array.Length))
				{
					string cmdStanRoot = array[i];
					SetCmdStanDirectory(cmdStanRoot);
					break;
				}
			}
		}
		/// <summary>
		/// The sender chooses the sample label, the setting that is read and the log name. Any
		/// combo other than the variable-name and parameter-value combos takes the captions branch.
		/// The busy flag stops nested change events while the settings are read.
		/// </summary>
		private void TypefacesCombo_SelectedIndexChanged(object sender, EventArgs e)
		{
			checked
			{
				try
				{
					int selectedIndex = 0;
					if (!MeIsConstructed)
					{
						return;
					}
					if (ResponseSuppressor.SuppressResponse)
					{
						return;
					}
					if (_TypefacesCombo_SelectedIndexChanged_Busy)
					{
						return;
					}
					_TypefacesCombo_SelectedIndexChanged_Busy = true;
					Label label = null;
					ComboBox comboBox = (ComboBox)sender;
					if (comboBox == ComboTypefaces_VariableNames)
					{
						label = _TypefacesSampleLabel_0;
						typefaces.ReadControls_VariableNames();
						MControls.NewLog(typeof(M.View.InterfaceProperties.Typefaces), "VariableNames", ComboTypefaces_VariableNames);
					}
					else if (comboBox == ComboTypefaces_ParameterValues)
					{
						label = _TypefacesSampleLabel_1;
						typefaces.ReadControls_ParameterValues();
						MControls.NewLog(typeof(M.View.InterfaceProperties.Typefaces), "ParameterValues", ComboTypefaces_ParameterValues);
					}
					else
					{
						label = _TypefacesSampleLabel_2;
						typefaces.ReadControls_Captions();
						MControls.NewLog(typeof(M.View.InterfaceProperties.Typefaces), "FigureCaptions", ComboTypefaces_Captions);
					}
					selectedIndex = comboBox.SelectedIndex;
					// With no selection (index -1), the sample label's font is left unchanged.
					if (selectedIndex != -1)
					{
						// For the Japanese resource, the font is built with an explicit GDI
						// character set byte (0x80); otherwise the default character set is used.
						if (CTypefaces.IsJapaneseResource())
						{
							label.Font = new Font(typefaces.ActualVariableNameTypeface(Conversions.ToString(ComboTypefaces_VariableNames.Items[selectedIndex])), label.Font.Size, FontStyle.Regular, label.Font.Unit, 0x80);
						}
						else
						{
							label.Font = new Font(typefaces.ActualVariableNameTypeface(Conversions.ToString(ComboTypefaces_VariableNames.Items[selectedIndex])), label.Font.Size);
						}
					}
				}
				catch (Exception ex)
				{
					ClassLibrary1.GEHandlerModule.GEHandler(ex);
				}
				finally
				{
					_TypefacesCombo_SelectedIndexChanged_Busy = false;
				}
			}
		}
		/// <summary>
		/// Updates the check state of the selected syntax item from its style, then asks the main
		/// WPF window to refresh highlighting for that category. A SelectedIndex of -1 means
		/// nothing is selected and nothing is done.
		/// </summary>
		private void UpdateCheckedListBoxCheckBoxes()
		{
			CSyntaxHighlight.HType hType = (CSyntaxHighlight.HType)CheckedListBoxSyntax.SelectedIndex;
			checked
			{
				if (Convert.ToInt32(hType) != -1)
				{
					// A highlighted style is shown as Indeterminate rather than Checked, and one
					// that is not highlighted is shown as Unchecked.
					if (CSyntaxHighlight.HStyles[(int)hType].IsHighlighted())
					{
						CheckedListBoxSyntax.SetItemCheckState((int)hType, CheckState.Indeterminate);
					}
					else
					{
						CheckedListBoxSyntax.SetItemCheckState((int)hType, CheckState.Unchecked);
					}
					// Only five categories have a refresh call; any other value reaches no case.
					switch (hType)
					{
					case CSyntaxHighlight.HType.HIGHLIGHT_LATENT:
						ADRAW.mf_wpf.UpdateHighlightLatent();
						break;
					case CSyntaxHighlight.HType.HIGHLIGHT_UNIQUE:
						ADRAW.mf_wpf.UpdateHighlightUnique();
						break;
					case CSyntaxHighlight.HType.HIGHLIGHT_OBSERVED:
						ADRAW.mf_wpf.UpdateHighlightObserved();
						break;
					case CSyntaxHighlight.HType.HIGHLIGHT_PARAMETERS:
						ADRAW.mf_wpf.UpdateHighlightParameters();
						break;
					case CSyntaxHighlight.HType.HIGHLIGHT_MATCHING:
						ADRAW.mf_wpf.UpdateHighlightMatching();
						break;
					}
				}
			}
		}
	}
}
