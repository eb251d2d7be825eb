/*
 * Implements the application's interface-properties window, a tabbed WinForms dialog covering page
 * layout, typefaces, pen width, decimal places, snapping, colours, syntax highlighting and
 * miscellaneous options. Most handlers follow one pattern: they return early while the form is
 * still being built or while a programmatic refresh is suppressing responses, copy the control's
 * value into shared application state, and then log the action. Page-size edits are checked
 * against the PaperSizes table so that the paper-size combo follows the typed width and height.
 * Syntax-style edits change the shared CSyntaxHighlight style for the selected list row, tell the
 * main WPF window to restyle, and then refresh the theme name and the list's check marks.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Runtime.CompilerServices;
using ClassLibrary1;
using Zenrara;
using Microsoft.VisualBasic.CompilerServices;
using VB = Microsoft.VisualBasic;

namespace Zenrara
{
    internal partial class Formclass_InterfacePropertiesForm : System.Windows.Forms.Form, Rr.IZenraraForm
    {
        /// <summary>
        /// Prefix for this form's help topic identifiers.
        /// </summary>
        private const string HelpPrefix = "ag-ip-";

        /// <summary>
        /// Multiplying millimetres by this gives inches. For example, 210 mm * (1 / 25.4) ≈ 8.27
        /// in.
        /// </summary>
        private const double imm = 1d / 25.4d;             // millimeters to inches

        /// <summary>
        /// Step size for the pen-width spinner.
        /// </summary>
        private const double PENWIDTH_INCREMENT = 0.01;     // Should be maintained at 0.01, to coincide with just two decimal places. Otherwise, weirdness may be seen 
                                                            // when double-clicking the down-arrow of NUpDownPenWidth.
        private const double PENWIDTH_MAX = 10;

        /// <summary>
        /// Flag named for the typefaces combo's change handler. It is not read by any code in this
        /// part of the class.
        /// </summary>
        private bool _TypefacesCombo_SelectedIndexChanged_Busy;

        // Private variables:

        private Zenrara.CColors Colors;

        private bool ColorsCombo1_SelectedIndexChanged_Busy;

        private bool ComboDplaces_SelectedIndexChanged_Busy;

        private bool ComboDplacesGeneral_SelectedIndexChanged_Busy;

        /// <summary>
        /// Table of named paper sizes, each with Height and Width in inches. GetPaperSizeName and
        /// UpdateComboPaperSize search it with a rough-equality test rather than exact comparison.
        /// </summary>
        private Formclass_InterfacePropertiesForm.PaperSize[] PaperSizes;

        private System.Windows.Forms.Keys prKeyCode;

        private bool snapcombosnap_SelectedIndexChanged_Busy;

        internal CheckBox CheckDataFocus;
        /// <summary>
        /// Typeface settings object. InitializePropertiesForProject asks it to push its values into
        /// the typeface controls.
        /// </summary>
        private Zenrara.CTypefaces typefaces;

        public Label _Label1_0;

        public System.Windows.Forms.Label _LabelLayout_7;

        public System.Windows.Forms.Label _PenwidthLabel_4;

        public System.Windows.Forms.Label _PenwidthLabel_5;

        public System.Windows.Forms.Label _TypefacesLabel_0;

        public System.Windows.Forms.Label _TypefacesLabel_1;

        public System.Windows.Forms.Label _TypefacesLabel_2;

        public System.Windows.Forms.Label _TypefacesSampleLabel_0;

        public System.Windows.Forms.Label _TypefacesSampleLabel_1;

        public System.Windows.Forms.Label _TypefacesSampleLabel_2;

        public System.Windows.Forms.CheckBox CheckBoxShowStatusBar;

        public System.Windows.Forms.CheckBox CheckBoxShowTabs;

        public System.Windows.Forms.CheckBox chkColorAlternative;

        public System.Windows.Forms.CheckBox chkDisplayVariableLabels;

        public System.Windows.Forms.ComboBox ColorsCombo1;

        public System.Windows.Forms.Button ColorsMore;

        public System.Windows.Forms.PictureBox ColorsPictureBox1;

        public System.Windows.Forms.ComboBox ComboDplaces;

        public System.Windows.Forms.ComboBox ComboDplacesGeneral;

        public System.Windows.Forms.ComboBox ComboTypefaces_Captions;

        public System.Windows.Forms.ComboBox ComboTypefaces_ParameterValues;

        public System.Windows.Forms.ComboBox ComboTypefaces_VariableNames;

        public System.Windows.Forms.CheckBox DistinctCheck;

        public System.Windows.Forms.Label Label2;

        public System.Windows.Forms.Label LabelDplaces;

        public System.Windows.Forms.Label LabelDplacesGeneral;

        public System.Windows.Forms.Label LabelLayoutHeight;

        public System.Windows.Forms.Label LabelLayoutWidth;

        public System.Windows.Forms.Label LabelMarginBottom;

        public System.Windows.Forms.Label LabelMarginLeft;

        public System.Windows.Forms.Label LabelMarginRight;

        public System.Windows.Forms.Label LabelMarginTop;

        public System.Windows.Forms.ComboBox LoupeCombo;

        public System.Windows.Forms.Label LoupeLabel;

        public System.Windows.Forms.CheckBox MiscOptCheck1;

        public System.Windows.Forms.CheckBox MiscOptCheck2;

        public System.Windows.Forms.CheckBox MiscOptCheck3;

        public System.Windows.Forms.CheckBox MiscOptCheck4;

        public System.Windows.Forms.ComboBox MiscOptCombo;

        public System.Windows.Forms.Label MiscOptLabel1;

        public System.Windows.Forms.RadioButton OptionColors_Background;

        public System.Windows.Forms.RadioButton OptionColors_Highlighted;

        public System.Windows.Forms.RadioButton OptionColors_Selected;

        public System.Windows.Forms.RadioButton OptionUnits_Centimeters;

        public System.Windows.Forms.RadioButton OptionUnits_Inches;

        public System.Windows.Forms.RadioButton RadioManual;

        public System.Windows.Forms.RadioButton RadioSnapshotWhenSave;

        public System.Windows.Forms.ComboBox SnapComboSnap;

        public System.Windows.Forms.Label SnapLabel1;

        public System.Windows.Forms.Button StylesDelete;

        public System.Windows.Forms.Button StylesNew;

        public System.Windows.Forms.TextBox TextLayoutHeight;

        public System.Windows.Forms.TextBox TextLayoutWidth;

        public System.Windows.Forms.TextBox TextMarginBottom;

        public System.Windows.Forms.TextBox TextMarginLeft;

        public System.Windows.Forms.TextBox TextMarginRight;

        public System.Windows.Forms.TextBox TextMarginTop;

        public System.Windows.Forms.ToolTip ToolTip1;
        /// <summary>
        /// Adds a syntax colour theme named by the text typed into ComboThemes. See
        /// ButtonAddTheme0.
        /// </summary>
        internal System.Windows.Forms.Button ButtonAddTheme;

        internal System.Windows.Forms.Button ButtonCmdStanLocation;

        internal System.Windows.Forms.Button ButtonDeleteTheme;

        internal System.Windows.Forms.Button ButtonRStudioLocation;

        internal System.Windows.Forms.Button ButtonSyntaxBackground;

        internal System.Windows.Forms.Button ButtonSyntaxDefaultBackground;

        internal System.Windows.Forms.Button ButtonSyntaxDefaultForeground;

        internal System.Windows.Forms.Button ButtonSyntaxForeground;

        internal System.Windows.Forms.CheckBox CheckAutoShowGraphicsOutput;

        internal System.Windows.Forms.CheckBox CheckAutoShowTextOutput;

        internal System.Windows.Forms.CheckBox CheckBoxAskStanFolder;

        internal System.Windows.Forms.CheckBox CheckBoxSyntaxBold;

        internal System.Windows.Forms.CheckBox CheckBoxSyntaxBorder;

        internal System.Windows.Forms.CheckBox CheckBoxSyntaxItalic;

        internal System.Windows.Forms.CheckBox CheckBoxSyntaxUnderline;

        /// <summary>
        /// One row per CSyntaxHighlight.HType. The selected row's index is cast to HType and
        /// selects which style the syntax checkboxes and colour buttons edit.
        /// </summary>
        internal System.Windows.Forms.CheckedListBox CheckedListBoxSyntax;

        internal System.Windows.Forms.CheckBox CheckPreferAngleBrackets;

        internal System.Windows.Forms.CheckBox CheckPreferAsterisk;

        internal System.Windows.Forms.CheckBox CheckPreferParentheses;

        internal System.Windows.Forms.CheckBox CheckPreferPlus;

        internal System.Windows.Forms.CheckBox CheckSyntaxBackColor;

        internal System.Windows.Forms.CheckBox CheckSyntaxForeColor;

        internal System.Windows.Forms.ColorDialog ColorDialog1;

        internal System.Windows.Forms.ComboBox ComboBoxFocusRectangle;

        internal System.Windows.Forms.ComboBox ComboPaperSize;

        internal System.Windows.Forms.ComboBox ComboThemes;

        internal System.Windows.Forms.DataGridView DataGridView1;

        internal System.Windows.Forms.Label Label1;

        internal System.Windows.Forms.Label Label3;

        internal System.Windows.Forms.Label LabelCmdStanLocation;

        internal System.Windows.Forms.Label LabelDefaultColors;

        internal System.Windows.Forms.Label LabelFocusRectangle;

        internal System.Windows.Forms.Label LabelPaperSize;

        internal System.Windows.Forms.Label LabelRStudioLocation;

        internal System.Windows.Forms.Label LabelStanAfter;

        internal System.Windows.Forms.Label LabelStanBefore;

        internal System.Windows.Forms.Label LabelThemes;

        internal System.Windows.Forms.NumericUpDown NUpDownArrowHeadWidth;

        /// <summary>
        /// Pen-width spinner, stepped by PENWIDTH_INCREMENT and capped by PENWIDTH_MAX.
        /// </summary>
        internal System.Windows.Forms.NumericUpDown NUpDownPenWidth;

        internal System.Windows.Forms.Panel PanelUnits;

        internal System.Windows.Forms.RadioButton RadioCmdStan;

        internal System.Windows.Forms.RadioButton RadioCommandPrompt;

        internal System.Windows.Forms.RadioButton RadioFileExplorer;

        internal System.Windows.Forms.RadioButton RadioRStudio;

        internal System.Windows.Forms.TabPage TabAccessibility;

        internal System.Windows.Forms.TabPage TabColors;

        internal System.Windows.Forms.TabControl TabControl1;

        internal System.Windows.Forms.TabPage TabExport;

        internal System.Windows.Forms.TabPage TabFormats;

        internal System.Windows.Forms.TabPage TabMisc;

        internal System.Windows.Forms.TabPage TabMore;

        internal System.Windows.Forms.TabPage TabPageLayout;

        internal System.Windows.Forms.TabPage TabPenWidth;

        internal System.Windows.Forms.TabPage TabSyntax;

        internal System.Windows.Forms.TabPage TabTypefaces;

        internal System.Windows.Forms.TabPage TabVersions;

        internal System.Windows.Forms.TextBox TextBoxCmdStanLocation;

        internal System.Windows.Forms.TextBox TextBoxRStudioLocation;

        // Required by the Windows Form Designer

        private System.ComponentModel.IContainer components;

        private System.Windows.Forms.Label LabelWhenTakeSnapshot;

        private System.Windows.Forms.Panel panel1;

        /// <summary>
        /// Looks for a table entry whose height and width roughly equal the current target page
        /// size. On a match it reports the text after the dash and the following space as the name,
        /// and reports landscape when the entry's name starts with "Landscape". The loop does not
        /// break, so if several entries match, the last one wins. If nothing matches, both ref
        /// arguments keep the values the caller passed in.
        /// </summary>
        public void GetPaperSizeName(ref string name, ref bool isLandscape)
        {
            foreach (Formclass_InterfacePropertiesForm.PaperSize paperSize in PaperSizes)
            {
                if (Su.AreRoughlyEqual(paperSize.Height, ADRAW.target_page_height) && Su.AreRoughlyEqual(paperSize.Width, ADRAW.target_page_width))
                {
                    // Position of the dash. Skipping it plus one more character drops the
                    // separator. For example, "Portrait - Letter" has its dash at index 9, so
                    // Substring(11) yields "Letter".
                    int len = paperSize.Name.IndexOf('-');
                    isLandscape = paperSize.Name.StartsWith("Landscape");
                    name = paperSize.Name.Substring(len + 2);
                }
            }
        }
        /// <summary>
        /// Exposes this form's ToolTip so shared code can attach tips to its controls.
        /// </summary>
        public ToolTip GetTooltipProvider()
        {
            return ToolTip1;
        }
        /// <summary>
        /// Pushes the current project's settings into every tab's controls. Call it whenever a
        /// project is loaded so that the form reflects that project rather than the previous one.
        /// </summary>
        public void InitializePropertiesForProject()
        {
            PropLayout.SetControls();
            typefaces.SetControls();
            Penwidth.SetControls();
            MDplaces.SetControls();
            MSnap.SetControls();
            Misc2Opt.SetControls();
            MiscOpt.SetControls();
        }

        /// <summary>
        /// Hides the form rather than closing it, so its controls and state survive. It also clears
        /// the matching toggle on the main window's menu and logs the hide.
        /// </summary>
        public void MakeInvisible()
        {
            this.Hide();
            Module1d.ButtonOutMenuUncheck(ADRAW.Cmd.PropInterface);
            MControls.NewLog(typeof(M.View.InterfaceProperties), "Hide", this);
        }
        /// <summary>
        /// Shows the form over the main window and logs the action. If the main window is in syntax
        /// view, it jumps straight to the Syntax tab.
        /// </summary>
        public void MakeVisible()
        {
            MODULE1.Show_wf_over_mainform(this);
            MControls.NewLog(typeof(M.View.InterfaceProperties), "Show", this);
            if (ADRAW.mf_wpf.IsSyntaxView()) { TabControl1.SelectedTab = TabSyntax; }
        }


        /// <summary>
        /// Commits an edited page height. It does nothing unless the text differs from the stored
        /// height. Otherwise it marks the project dirty, normalises the textbox, resets the top and
        /// bottom margins, stores the new height, redraws the page, and re-syncs the paper-size
        /// combo. Any parse failure goes to the general exception handler, so an invalid entry
        /// leaves the stored height unchanged.
        /// </summary>
        public void TestWhetherTextLayoutHeightChanged()
        {
            try
            {
                // Compares with a tolerance, so reformatting the same number (for example "11"
                // versus "11.00") does not count as a change.
                if (NearlyEqual(ADRAW.target_page_height, TextLayoutHeight.Text))
                    return;
                Module1d.Make_dirty(1);
                double x = 0;
                // The textbox may be rewritten here, so its text is parsed only after this call.
                PropLayout.SetTextboxAndShadow(TextLayoutHeight, 0, 0, 14);
                x = double.Parse(TextLayoutHeight.Text);
                // A height of zero falls back to the printer's page height, so margins are derived
                // from a real size.
                if (x == 0)
                    x = TemporaryModule.PrinterPageHeight();
                // Each margin becomes half the height minus 0.5, clamped at zero. For example, a
                // height of 11 gives margins of 5. A height of 0.6 gives -0.2, which is clamped to
                // 0.
                x = x / 2 - 0.5d;
                if (x < 0)
                    x = 0;
                PropLayout.SetTextboxAndShadow(TextMarginTop, 2, 0, x);
                PropLayout.SetTextboxAndShadow(TextMarginBottom, 3, 0, x);
                // The stored height is assigned only after the margins are set, and before
                // Portland redraws and the combo is re-matched, because both of those read the new
                // size.
                ADRAW.target_page_height = GetDoubleFromTextbox(TextLayoutHeight, 0, 14);
                DRAW1.Portland(false);
                UpdateComboPaperSize(TextLayoutHeight);
                MControls.NewLog(typeof(M.View.InterfaceProperties.PageLayout), "Height", TextLayoutHeight);
            }
            catch (Exception e)
            {
                GEHandlerModule.GEHandler(e);
            }
        }

        /// <summary>
        /// Width counterpart of TestWhetherTextLayoutHeightChanged. It follows the same steps, but
        /// drives the left and right margins and falls back to the printer's page width.
        /// </summary>
        public void TestWhetherTextLayoutWidthChanged()
        {
            try
            {
                if (NearlyEqual(ADRAW.target_page_width, TextLayoutWidth.Text))
                    return;
                Module1d.Make_dirty(1);
                double x = 0;
                PropLayout.SetTextboxAndShadow(TextLayoutWidth, 1, 0, 14);
                x = double.Parse(TextLayoutWidth.Text);
                if (x == 0)
                    x = TemporaryModule.PrinterPageWidth();
                // For example, a width of 8.5 gives left and right margins of 3.75 each.
                x = x / 2 - 0.5d;
                if (x < 0)
                    x = 0;
                PropLayout.SetTextboxAndShadow(TextMarginLeft, 4, 0, x);
                PropLayout.SetTextboxAndShadow(TextMarginRight, 5, 0, x);
                ADRAW.target_page_width = GetDoubleFromTextbox(TextLayoutWidth, 0, 14);
                DRAW1.Portland(false);
                UpdateComboPaperSize(TextLayoutWidth);
                MControls.NewLog(typeof(M.View.InterfaceProperties.PageLayout), "Width", TextLayoutWidth);
            }
            catch (Exception e)
            {
                GEHandlerModule.GEHandler(e);
            }
        }
        /// <summary>
        /// Selects the ColorsCombo1 entry matching the working colour that Colors.JColorIndex
        /// points at. Call it after that index or that colour changes.
        /// </summary>
        internal void UpdateColorsCombo()
        {
            ColorLister.TryToMatchComboBoxToColor(Module1_wpf.WindowsMediaColorFromString(CColors.WorkingJcolors[Colors.JColorIndex]), ColorsCombo1);
        }
        /// <summary>
        /// Selects the paper-size entry whose height and width roughly match the two layout
        /// textboxes, or clears the selection when none does. The textbox values are converted to
        /// inches first, because the table is stored in inches. The counter stays raised for the
        /// whole search and is lowered in finally, so an exception cannot leave it raised.
        /// </summary>
        internal void UpdateComboPaperSize(TextBox sender)
        {
            ComboPaperSizeSuppressCount += 1;
            try
            {
                foreach (Formclass_InterfacePropertiesForm.PaperSize paperSize in PaperSizes)
                {
                    if (Su.AreRoughlyEqual(paperSize.Height, PropLayout.Inches_from_aunits(DoubleFromTextBox(TextLayoutHeight, -1))))
                    {
                        if (Su.AreRoughlyEqual(paperSize.Width, PropLayout.Inches_from_aunits(DoubleFromTextBox(TextLayoutWidth, -1))))
                        {
                            // Leaves the selection alone when it already names the same size,
                            // compared ignoring case, so that a matching selection is not
                            // reassigned.
                            if (ComboPaperSize.SelectedItem != null && string.Equals(((Formclass_InterfacePropertiesForm.PaperSize)ComboPaperSize.SelectedItem).Name, paperSize.Name, StringComparison.OrdinalIgnoreCase))
                            {
                            }
                            else
                            {
                                ComboPaperSize.SelectedItem = paperSize;
                            }

                            // Stops at the first entry that matches both dimensions, so the final
                            // null assignment is reached only when nothing matches.
                            return;
                        }
                    }
                }

                ComboPaperSize.SelectedItem = null;
            }
            finally
            {
                ComboPaperSizeSuppressCount -= 1;
            }
        }

        private void ButtonAddTheme_Click(object sender, EventArgs e)
        {
            ButtonAddTheme0();
        }
        /// <summary>
        /// Creates a theme only when the typed name is a valid script identifier. Otherwise it
        /// shows an error message with the name substituted for the placeholder, and nothing is
        /// created or logged.
        /// </summary>
        private void ButtonAddTheme0()
        {
            if (CyveTia.FrmScript.IsValidIdentifier(ComboThemes.Text))
            {
                CreateNewTheme(ComboThemes.Text);
                MControls.NewLog(typeof(M.View.InterfaceProperties.Syntax.ColorThemes), "Add", ButtonAddTheme);
            }
            else
                Su.WinformsErrorMessageBox(Rr.XrMacro("11622_The name [%1] is not a valid symbol.", ComboThemes.Text));
        }

        /// <summary>
        /// After the folder is chosen, the CmdStan location is also written to the registry. The
        /// RStudio button does not do this.
        /// </summary>
        private void ButtonCmdStanLocation_Click(object sender, EventArgs e)
        {
            FolderDialogToTextBox(ButtonCmdStanLocation, TextBoxCmdStanLocation);
            SaveCmdStanDirectoryTextBoxToRegistry();
        }

        /// <summary>
        /// Removes the selected theme from the shared configuration list. Setting DataSource to
        /// null and then back makes the combo re-read the list; assigning the same list object
        /// again without the null step would not refresh the items. Nothing happens when no theme
        /// is selected.
        /// </summary>
        private void ButtonDeleteTheme_Click(object sender, EventArgs e)
        {
            var theme = (CSyntaxTheme)ComboThemes.SelectedItem;
            if (theme != null)
            {
                CConfig.ConfigZenrara.SyntaxThemes.Remove(theme);
                ComboThemes.DataSource = null;
                ComboThemes.DataSource = CConfig.ConfigZenrara.SyntaxThemes;
                MControls.NewLog(typeof(M.View.InterfaceProperties.Syntax.ColorThemes), "Delete", ButtonDeleteTheme);
            }
        }

        private void ButtonRStudioLocation_Click(object sender, EventArgs e)
        {
            FolderDialogToTextBox(ButtonRStudioLocation, TextBoxRStudioLocation);
        }

        /// <summary>
        /// Lets the user pick a background colour for the selected syntax style. The dialog starts
        /// at the style's current colour. On OK the colour is stored and the main window restyles
        /// that HType. UpdateThemeName runs even when the dialog is cancelled. Nothing happens when
        /// no style row is selected.
        /// </summary>
        private void ButtonSyntaxBackground_Click(object sender, EventArgs e)
        {
            if (CheckedListBoxSyntax.SelectedIndex == -1)
                return;
            MControls.NewLog(typeof(M.View.InterfaceProperties.Syntax.SyntaxHighlighting), "BackgroundColorButton", ButtonSyntaxBackground);
            CSyntaxHighlight.HType index = (CSyntaxHighlight.HType)CheckedListBoxSyntax.SelectedIndex;
            CSyntaxHighlight HS = SavedHS();
            var d = new ColorDialog() { FullOpen = true, Color = Module1_wpf.DrawingColorFromString(HS.BackColor) };
            if (d.ShowDialog(this) == DialogResult.OK)
            {
                HS.BackColor = Module1_wpf.StringFromDrawingColor(d.Color);
                ADRAW.mf_wpf.UpdateStyleBackcolor(index);
            }

            UpdateThemeName();
        }

        /// <summary>
        /// Edits the default syntax background shared by all styles, not the selected style. The
        /// dialog opens at the current default, and the main window's defaults and the theme name
        /// are refreshed only when the user presses OK.
        /// </summary>
        private void ButtonSyntaxDefaultBackground_Click(object sender, EventArgs e)
        {
            var d = new ColorDialog() { FullOpen = true, Color = Module1_wpf.DrawingColorFromString(CSyntaxHighlight.DefaultBackcolor) };
            MControls.NewLog(typeof(M.View.InterfaceProperties.Syntax.DefaultColors), "BackgroundColor", ButtonSyntaxDefaultBackground);
            if (d.ShowDialog(this) == DialogResult.OK)
            {
                CSyntaxHighlight.DefaultBackcolor = Module1_wpf.StringFromDrawingColor(d.Color);
                ADRAW.mf_wpf.UpdateDefaultColors();
                UpdateThemeName();
            }
        }

        /// <summary>
        /// Edits the default syntax foreground. It follows the same flow as the default background
        /// button: the window and theme name are refreshed only on OK.
        /// </summary>
        private void ButtonSyntaxDefaultForeground_Click(object sender, EventArgs e)
        {
            var d = new ColorDialog() { FullOpen = true, Color = Module1_wpf.DrawingColorFromString(CSyntaxHighlight.DefaultForecolor) };
            MControls.NewLog(typeof(M.View.InterfaceProperties.Syntax.DefaultColors), "ForgroundColor", ButtonSyntaxDefaultForeground);
            if (d.ShowDialog(this) == DialogResult.OK)
            {
                CSyntaxHighlight.DefaultForecolor = Module1_wpf.StringFromDrawingColor(d.Color);
                ADRAW.mf_wpf.UpdateDefaultColors();
                UpdateThemeName();
            }
        }

        /// <summary>
        /// Foreground counterpart of ButtonSyntaxBackground_Click. It stores the chosen colour on
        /// the selected style and restyles only that HType.
        /// </summary>
        private void ButtonSyntaxForeground_Click(object sender, EventArgs e)
        {
            if (CheckedListBoxSyntax.SelectedIndex == -1)
                return;
            MControls.NewLog(typeof(M.View.InterfaceProperties.Syntax.SyntaxHighlighting), "ForegroundColorButton", ButtonSyntaxForeground);
            CSyntaxHighlight.HType index = (CSyntaxHighlight.HType)CheckedListBoxSyntax.SelectedIndex;
            CSyntaxHighlight HS = SavedHS();
            var d = new ColorDialog() { FullOpen = true, Color = Module1_wpf.DrawingColorFromString(HS.ForeColor) };
            if (d.ShowDialog(this) == DialogResult.OK)
            {
                HS.ForeColor = Module1_wpf.StringFromDrawingColor(d.Color);
                ADRAW.mf_wpf.UpdateStyleForecolor(index);
            }

            UpdateThemeName();
        }

        /// <summary>
        /// Copies the four working colours into the live drawing colours. Entry 0 then drives both
        /// the listbox colour and the canvas background. Every drawing element is asked to refresh
        /// its highlighted and selected look, so existing objects pick up the new colours
        /// immediately.
        /// </summary>
        private void ChangePDColors()
        {
            ADRAW.jcolors[0] = CColors.WorkingJcolors[0];
            ADRAW.jcolors[1] = CColors.WorkingJcolors[1];
            ADRAW.jcolors[2] = CColors.WorkingJcolors[2];
            ADRAW.jcolors[3] = CColors.WorkingJcolors[3];
            MformCode.SetListboxColors(CColors.WorkingJcolors[0]);
            foreach (PDElement e in ADRAW.Objects)
            {
                e.UpdateUIHighlightedOrSelected();
            }
            ADRAW.mf_wpf.Canvas1.Background = new System.Windows.Media.SolidColorBrush(Module1_wpf.WindowsMediaColorFromString(ADRAW.jcolors[0]));
        }

        /// <summary>
        /// Reads the ask-for-Stan-folder option into settings and logs it. Unlike most handlers
        /// here, it checks only MeIsConstructed, not ResponseSuppressor.
        /// </summary>
        private void CheckBoxAskStanFolder_CheckStateChanged(object sender, EventArgs e)
        {
            try
            {
                if (!MeIsConstructed)
                    return;
                MiscOpt.ReadControls_CheckBoxAskStanFolder();
                MControls.NewLog(typeof(M.View.InterfaceProperties.Stan), "AskWhere", CheckBoxAskStanFolder);
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// This and the handlers below share one guard pair. They return while the form is still
        /// being constructed, and again while ResponseSuppressor is set, so programmatic control
        /// updates are not read back as user edits.
        /// </summary>
        private void CheckBoxShowStatusBar_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                if (!MeIsConstructed)
                    return;
                if (ResponseSuppressor.SuppressResponse)
                    return;
                MiscOpt.ReadControls_CheckBoxShowStatusBar();
                MControls.NewLog(typeof(M.View.InterfaceProperties.Misc), "ShowTheStatusBar", CheckBoxShowStatusBar);
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        private void CheckBoxShowTabs_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                if (!MeIsConstructed)
                    return;
                if (ResponseSuppressor.SuppressResponse)
                    return;
                MiscOpt.ReadControls_CheckBoxShowTabs();
                MControls.NewLog(typeof(M.View.InterfaceProperties.Misc), "ShowTabs", CheckBoxShowTabs);
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// Stores the bold flag on the selected style and asks the main window to restyle it. It
        /// then refreshes the list's check marks, because boldness can change whether the style
        /// counts as highlighted.
        /// </summary>
        private void CheckBoxSyntaxBold_CheckedChanged(object sender, EventArgs e)
        {
            if (CheckedListBoxSyntax.SelectedIndex == -1)
                return;
            SavedHS().Bold = CheckBoxSyntaxBold.Checked;
            ADRAW.mf_wpf.UpdateStyleBold(CheckedListBoxSyntax.SelectedIndex);
            UpdateCheckedListBoxCheckBoxes();
            MControls.NewLog(typeof(M.View.InterfaceProperties.Syntax.SyntaxHighlighting), "Bold", CheckBoxSyntaxBold);
        }

        /// <summary>
        /// The selected index is cast to HType before the test. When nothing is selected, the cast
        /// holds -1, and converting it back to an int still catches that case.
        /// </summary>
        private void CheckBoxSyntaxBorder_CheckedChanged(object sender, EventArgs e)
        {
            CSyntaxHighlight.HType index = (CSyntaxHighlight.HType)CheckedListBoxSyntax.SelectedIndex;
            if (Convert.ToInt32(index) == -1)
                return;
            SavedHS().Border = CheckBoxSyntaxBorder.Checked;
            ADRAW.mf_wpf.UpdateStyleBorder(index);
            UpdateCheckedListBoxCheckBoxes();
            MControls.NewLog(typeof(M.View.InterfaceProperties.Syntax.SyntaxHighlighting), "Border", CheckBoxSyntaxBorder);
        }

        private void CheckBoxSyntaxItalic_CheckedChanged(object sender, EventArgs e)
        {
            if (CheckedListBoxSyntax.SelectedIndex == -1)
                return;
            SavedHS().Italic = CheckBoxSyntaxItalic.Checked;
            ADRAW.mf_wpf.UpdateStyleItalic(CheckedListBoxSyntax.SelectedIndex);
            UpdateCheckedListBoxCheckBoxes();
            MControls.NewLog(typeof(M.View.InterfaceProperties.Syntax.SyntaxHighlighting), "Italic", CheckBoxSyntaxItalic);
        }

        private void CheckBoxSyntaxUnderline_CheckedChanged(object sender, EventArgs e)
        {
            CSyntaxHighlight.HType index = (CSyntaxHighlight.HType)CheckedListBoxSyntax.SelectedIndex;
            if (Convert.ToInt32(index) == -1)
                return;
            SavedHS().Underline = CheckBoxSyntaxUnderline.Checked;
            ADRAW.mf_wpf.UpdateStyleUnderline(index);
            UpdateCheckedListBoxCheckBoxes();
            MControls.NewLog(typeof(M.View.InterfaceProperties.Syntax.SyntaxHighlighting), "Underline", CheckBoxSyntaxUnderline);
        }

        /// <summary>
        /// Overrides every check change so the box state reflects the style rather than the click.
        /// A style with any highlighting shows Indeterminate; otherwise the box is Unchecked.
        /// Because of this, clicking can never leave a row Checked.
        /// </summary>
        private void CheckedListBoxSyntax_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            if (e.Index == -1)
                return;
            if (CSyntaxHighlight.HStyles[e.Index].IsHighlighted())
            {
                e.NewValue = CheckState.Indeterminate;
            }

            else
            {
                e.NewValue = CheckState.Unchecked;
            }
        }

        /// <summary>
        /// Logs which style row was chosen and refreshes the Syntax tab's controls to show that
        /// style. Indices outside 0 to 5 are not logged, but the tab is still refreshed. Nothing
        /// happens before the form has loaded.
        /// </summary>
        private void CheckedListBoxSyntax_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!MeIsLoaded)
                return;
            switch (CheckedListBoxSyntax.SelectedIndex)
            {
                case 0:
                    {
                        MControls.NewLog(typeof(M.View.InterfaceProperties.Syntax.SyntaxHighlighting), "LatentVariables", CheckedListBoxSyntax);
                        break;
                    }
                case 1:
                    {
                        MControls.NewLog(typeof(M.View.InterfaceProperties.Syntax.SyntaxHighlighting), "UniqueVariables", CheckedListBoxSyntax);
                        break;
                    }
                case 2:
                    {
                        MControls.NewLog(typeof(M.View.InterfaceProperties.Syntax.SyntaxHighlighting), "ObservedVariables", CheckedListBoxSyntax);
                        break;
                    }
                case 3:
                    {
                        MControls.NewLog(typeof(M.View.InterfaceProperties.Syntax.SyntaxHighlighting), "Parameters", CheckedListBoxSyntax);
                        break;
                    }
                case 4:
                    {
                        MControls.NewLog(typeof(M.View.InterfaceProperties.Syntax.SyntaxHighlighting), "MatchingStrings", CheckedListBoxSyntax);
                        break;
                    }
                case 5:
                    {
                        MControls.NewLog(typeof(M.View.InterfaceProperties.Syntax.SyntaxHighlighting), "Comments", CheckedListBoxSyntax);
                        break;
                    }
            }

            UpdateSyntaxTab();
        }

        /// <summary>
        /// Reads the angle-bracket syntax preference into settings. Its guards match the status-bar
        /// handler.
        /// </summary>
        private void CheckPreferAngleBrackets_CheckStateChanged(object sender, EventArgs e)
        {
            try
            {
                if (!MeIsConstructed)
                    return;
                if (ResponseSuppressor.SuppressResponse)
                    return;
                MiscOpt.ReadControls_CheckPreferAngleBrackets();
                MControls.NewLog(typeof(M.View.InterfaceProperties.Syntax.SyntaxPreferences), "AngleBrackets", CheckPreferAngleBrackets);
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        private void CheckPreferAsterisk_CheckStateChanged(object sender, EventArgs e)
        {
            try
            {
                if (!MeIsConstructed)
                    return;
                if (ResponseSuppressor.SuppressResponse)
                    return;
                MiscOpt.ReadControls_CheckPreferAsterisk();
                MControls.NewLog(typeof(M.View.InterfaceProperties.Syntax.SyntaxPreferences), "Asterisk", CheckPreferAsterisk);
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        private void CheckPreferParentheses_CheckStateChanged(object sender, EventArgs e)
        {
            try
            {
                if (!MeIsConstructed)
                    return;
                if (ResponseSuppressor.SuppressResponse)
                    return;
                MiscOpt.ReadControls_CheckPreferParentheses();
                MControls.NewLog(typeof(M.View.InterfaceProperties.Syntax.SyntaxPreferences), "Parentheses", CheckPreferParentheses);
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        private void CheckPreferPlus_CheckStateChanged(object sender, EventArgs e)
        {
            try
            {
                if (!MeIsConstructed)
                    return;
                if (ResponseSuppressor.SuppressResponse)
                    return;
                MiscOpt.ReadControls_CheckPreferPlus();
                MControls.NewLog(typeof(M.View.InterfaceProperties.Syntax.SyntaxPreferences), "Plus", CheckPreferPlus);
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// Reads the option that automatically shows graphics output, with the usual construction
        /// and suppression guards.
        /// </summary>
        private void CheckShowGraphicsOutputAutomatically_CheckStateChanged(object sender, EventArgs e)
        {
            try
            {
                if (!MeIsConstructed)
                    return;
                if (ResponseSuppressor.SuppressResponse)
                    return;
                MiscOpt.ReadControls_CheckShowGraphicsOutputAutomatically();
                MControls.NewLog(typeof(M.View.InterfaceProperties.More), "ShowGraphicsOutputAutomatically", CheckAutoShowGraphicsOutput);
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        private void CheckShowTextOutputAutomatically_CheckStateChanged(object sender, EventArgs e)
        {
            try
            {
                if (!MeIsConstructed)
                    return;
                if (ResponseSuppressor.SuppressResponse)
                    return;
                MiscOpt.ReadControls_CheckShowTextOutputAutomatically();
                MControls.NewLog(typeof(M.View.InterfaceProperties.More), "ShowTextOutputAutomatically", CheckAutoShowTextOutput);
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// Reads the data-focus option into settings, with the usual guards.
        /// </summary>
        private void CheckDataFocus_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                if (!MeIsConstructed)
                    return;
                if (ResponseSuppressor.SuppressResponse)
                    return;
                MiscOpt.ReadControls_CheckDataFocus();
                MControls.NewLog(typeof(M.View.InterfaceProperties.More), "DataFocus", CheckDataFocus);
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// Turns background colouring on or off for the selected style without changing the stored
        /// colour. The main window is restyled, and the check marks are refreshed because this can
        /// change the highlighted state.
        /// </summary>
        private void CheckSyntaxBackColor_CheckedChanged(object sender, EventArgs e)
        {
            CSyntaxHighlight.HType index = (CSyntaxHighlight.HType)CheckedListBoxSyntax.SelectedIndex;
            if (Convert.ToInt32(index) == -1)
                return;
            SavedHS().UseBackColor = CheckSyntaxBackColor.Checked;
            ADRAW.mf_wpf.UpdateStyleBackcolor(index);
            UpdateCheckedListBoxCheckBoxes();
            MControls.NewLog(typeof(M.View.InterfaceProperties.Syntax.SyntaxHighlighting), "BackgroundColor", CheckSyntaxBackColor);
        }

        /// <summary>
        /// Foreground counterpart of CheckSyntaxBackColor_CheckedChanged.
        /// </summary>
        private void CheckSyntaxForeColor_CheckedChanged(object sender, EventArgs e)
        {
            CSyntaxHighlight.HType index = (CSyntaxHighlight.HType)CheckedListBoxSyntax.SelectedIndex;
            if (Convert.ToInt32(index) == -1)
                return;
            SavedHS().UseForeColor = CheckSyntaxForeColor.Checked;
            ADRAW.mf_wpf.UpdateStyleForecolor(index);
            UpdateCheckedListBoxCheckBoxes();
            MControls.NewLog(typeof(M.View.InterfaceProperties.Syntax.SyntaxHighlighting), "ForegroundColor", CheckSyntaxForeColor);
        }

        /// <summary>
        /// Only logs the toggle once construction is done. It does not write any setting here.
        /// </summary>
        private void ChkColorAlternative_CheckStateChanged(object sender, EventArgs e)
        {
            try
            {
                if (!MeIsConstructed)
                    return;
                MControls.NewLog(typeof(M.View.InterfaceProperties.Accessibility), "AlternativeToColor", chkColorAlternative);
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }
    }
}
