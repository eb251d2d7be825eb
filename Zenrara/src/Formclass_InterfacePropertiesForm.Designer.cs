using System.Drawing;
using System.Windows.Forms;
using ClassLibrary1;

namespace Zenrara
{
    internal partial class Formclass_InterfacePropertiesForm
    {
        /// <summary>
        /// Makes and lays out the controls that the other parts of the form declare, one tab page
        /// for each group of settings (the pages that M.View.InterfaceProperties names), and
        /// wires their handlers. Combo boxes whose items the setting modules do not fill (decimal
        /// places, number of backups) get them here.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            ToolTip1 = new ToolTip(components);
            ColorDialog1 = new ColorDialog();
            TabControl1 = new TabControl { Location = new Point(0, 0), Size = new Size(560, 440) };

            // Page layout
            TabPageLayout = Page("Page Layout");
            LabelMarginTop = Caption(TabPageLayout, "Top", 16, 20);
            TextMarginTop = Box(TabPageLayout, 120, 17, 70);
            LabelMarginBottom = Caption(TabPageLayout, "Bottom", 16, 50);
            TextMarginBottom = Box(TabPageLayout, 120, 47, 70);
            LabelMarginLeft = Caption(TabPageLayout, "Left", 16, 80);
            TextMarginLeft = Box(TabPageLayout, 120, 77, 70);
            LabelMarginRight = Caption(TabPageLayout, "Right", 16, 110);
            TextMarginRight = Box(TabPageLayout, 120, 107, 70);
            _LabelLayout_7 = Caption(TabPageLayout, "Margins", 220, 20);
            LabelLayoutHeight = Caption(TabPageLayout, "Height", 16, 160);
            TextLayoutHeight = Box(TabPageLayout, 120, 157, 70);
            LabelLayoutWidth = Caption(TabPageLayout, "Width", 16, 190);
            TextLayoutWidth = Box(TabPageLayout, 120, 187, 70);
            LabelPaperSize = Caption(TabPageLayout, "Paper Size", 16, 230);
            ComboPaperSize = new ComboBox { Location = new Point(120, 227), Width = 300 };
            TabPageLayout.Controls.Add(ComboPaperSize);
            PanelUnits = new Panel { Location = new Point(220, 150), Size = new Size(200, 60) };
            OptionUnits_Inches = new RadioButton { Text = Rr.NoTranslate("Inches"), Location = new Point(0, 5), AutoSize = true };
            OptionUnits_Centimeters = new RadioButton { Text = Rr.NoTranslate("Centimeters"), Location = new Point(0, 30), AutoSize = true };
            PanelUnits.Controls.Add(OptionUnits_Inches);
            PanelUnits.Controls.Add(OptionUnits_Centimeters);
            TabPageLayout.Controls.Add(PanelUnits);
            foreach (TextBox box in new[] { TextMarginTop, TextMarginBottom, TextMarginLeft, TextMarginRight, TextLayoutHeight, TextLayoutWidth })
            {
                box.Enter += TextLayout_Enter;
                box.KeyPress += TextLayout_KeyPress;
            }
            TextMarginTop.KeyUp += TextMarginTop_KeyUp;
            TextMarginTop.Leave += TextMarginTop_Leave;
            TextMarginBottom.KeyUp += TextMarginBottom_KeyUp;
            TextMarginBottom.Leave += TextMarginBottom_Leave;
            TextMarginLeft.KeyUp += TextMarginLeft_KeyUp;
            TextMarginLeft.Leave += TextMarginLeft_Leave;
            TextMarginRight.KeyUp += TextMarginRight_KeyUp;
            TextMarginRight.Leave += TextMarginRight_Leave;
            TextLayoutHeight.KeyUp += TextLayoutHeight_KeyUp;
            TextLayoutHeight.Leave += TextLayoutHeight_Leave;
            TextLayoutWidth.KeyUp += TextLayoutWidth_KeyUp;
            TextLayoutWidth.Leave += TextLayoutWidth_Leave;
            ComboPaperSize.SelectedIndexChanged += ComboPaperSize_SelectedIndexChanged;
            OptionUnits_Inches.CheckedChanged += OptionUnits_Inches_CheckedChanged;
            OptionUnits_Centimeters.CheckedChanged += OptionUnits_Centimeters_CheckedChanged;

            // Formats
            TabFormats = Page("Formats");
            DataGridView1 = new DataGridView { Location = new Point(8, 8), Size = new Size(536, 340) };
            StylesNew = Push(TabFormats, "New Format", 8, 360);
            StylesDelete = Push(TabFormats, "Remove Format", 140, 360);
            TabFormats.Controls.Add(DataGridView1);
            DataGridView1.CellBeginEdit += DataGridView1_CellBeginEdit;
            DataGridView1.CellEndEdit += DataGridView1_CellEndEdit;
            StylesNew.Click += StylesNew_Click;
            StylesDelete.Click += Stylesdelete_Click;

            // Colors
            TabColors = Page("Colors");
            OptionColors_Highlighted = new RadioButton { Text = Rr.NoTranslate("Highlighted"), Location = new Point(16, 16), AutoSize = true };
            OptionColors_Selected = new RadioButton { Text = Rr.NoTranslate("Selected"), Location = new Point(16, 42), AutoSize = true };
            OptionColors_Background = new RadioButton { Text = Rr.NoTranslate("Background"), Location = new Point(16, 68), AutoSize = true };
            ColorsCombo1 = new ComboBox { Location = new Point(16, 100), Width = 180, DropDownStyle = ComboBoxStyle.DropDownList };
            ColorsMore = Push(TabColors, "More Colors...", 16, 135);
            ColorsPictureBox1 = new PictureBox { Location = new Point(240, 16), Size = new Size(125, 129) };
            TabColors.Controls.AddRange(new Control[] { OptionColors_Highlighted, OptionColors_Selected, OptionColors_Background, ColorsCombo1, ColorsPictureBox1 });
            OptionColors_Highlighted.CheckedChanged += ColorsOption_1_CheckedChanged;
            OptionColors_Selected.CheckedChanged += ColorsOption_2_CheckedChanged;
            OptionColors_Background.CheckedChanged += ColorsOption_3_CheckedChanged;
            ColorsCombo1.SelectedIndexChanged += ColorsCombo1_SelectedIndexChanged;
            ColorsMore.Click += ColorsMore_Click;

            // Typefaces
            TabTypefaces = Page("Typefaces");
            _TypefacesLabel_0 = Caption(TabTypefaces, "Variable names", 16, 20);
            ComboTypefaces_VariableNames = Combo(TabTypefaces, 140, 17, 220);
            _TypefacesSampleLabel_0 = Caption(TabTypefaces, "AaBbCc", 380, 20);
            _TypefacesLabel_1 = Caption(TabTypefaces, "Parameter values", 16, 70);
            ComboTypefaces_ParameterValues = Combo(TabTypefaces, 140, 67, 220);
            _TypefacesSampleLabel_1 = Caption(TabTypefaces, "1.23", 380, 70);
            _TypefacesLabel_2 = Caption(TabTypefaces, "Figure captions", 16, 120);
            ComboTypefaces_Captions = Combo(TabTypefaces, 140, 117, 220);
            _TypefacesSampleLabel_2 = Caption(TabTypefaces, "AaBbCc", 380, 120);
            foreach (ComboBox combo in new[] { ComboTypefaces_VariableNames, ComboTypefaces_ParameterValues, ComboTypefaces_Captions })
            {
                combo.SelectedIndexChanged += TypefacesCombo_SelectedIndexChanged;
            }

            // Pen width
            TabPenWidth = Page("Pen Width");
            _PenwidthLabel_4 = Caption(TabPenWidth, "Pen width", 16, 20);
            NUpDownPenWidth = new NumericUpDown { Location = new Point(160, 17), Width = 70 };
            _PenwidthLabel_5 = Caption(TabPenWidth, "Arrowhead width", 16, 60);
            NUpDownArrowHeadWidth = new NumericUpDown { Location = new Point(160, 57), Width = 70 };
            TabPenWidth.Controls.Add(NUpDownPenWidth);
            TabPenWidth.Controls.Add(NUpDownArrowHeadWidth);
            NUpDownPenWidth.ValueChanged += NUpDownPenWidth_0_ValueChanged;
            NUpDownArrowHeadWidth.ValueChanged += NUpDownPenWidth_0_ValueChanged;

            // Misc
            TabMisc = Page("Misc");
            MiscOptLabel1 = Caption(TabMisc, "Number of backups", 16, 20);
            MiscOptCombo = Combo(TabMisc, 220, 17, 80);
            LabelDplacesGeneral = Caption(TabMisc, "Decimal places (general)", 16, 50);
            ComboDplacesGeneral = Combo(TabMisc, 220, 47, 80);
            LabelDplaces = Caption(TabMisc, "Decimal places (estimates)", 16, 80);
            ComboDplaces = Combo(TabMisc, 220, 77, 80);
            SnapLabel1 = Caption(TabMisc, "Snap spacing", 16, 110);
            SnapComboSnap = Combo(TabMisc, 220, 107, 80);
            for (int k = 0; k <= 9; k++)
            {
                MiscOptCombo.Items.Add(k.ToString());
                ComboDplacesGeneral.Items.Add(k.ToString());
                ComboDplaces.Items.Add(k.ToString());
            }
            MiscOptCheck1 = Check(TabMisc, "Touch up major changes", 16, 145);
            MiscOptCheck4 = Check(TabMisc, "Touch up every change", 16, 170);
            MiscOptCheck2 = Check(TabMisc, "Give warnings", 16, 195);
            MiscOptCheck3 = Check(TabMisc, "Show arrowheads on covariances", 16, 220);
            DistinctCheck = Check(TabMisc, "Allow different path diagrams for different groups", 16, 245);
            chkDisplayVariableLabels = Check(TabMisc, "Display variable labels", 16, 270);
            CheckBoxShowTabs = Check(TabMisc, "Show tabs", 16, 295);
            CheckBoxShowStatusBar = Check(TabMisc, "Show status bar", 16, 320);
            MiscOptCombo.SelectedIndexChanged += MiscOptCombo_SelectedIndexChanged;
            ComboDplacesGeneral.SelectedIndexChanged += ComboDplacesGeneral_SelectedIndexChanged;
            ComboDplaces.SelectedIndexChanged += ComboDplaces_SelectedIndexChanged;
            SnapComboSnap.SelectedIndexChanged += Snapcombosnap_SelectedIndexChanged;
            MiscOptCheck1.CheckStateChanged += MiscOptCheck1_CheckStateChanged;
            MiscOptCheck2.CheckStateChanged += MiscOptCheck2_CheckStateChanged;
            MiscOptCheck3.CheckStateChanged += MiscOptCheck3_CheckStateChanged;
            MiscOptCheck4.CheckStateChanged += MiscOptCheck4_CheckStateChanged;
            DistinctCheck.CheckStateChanged += DistinctCheck_CheckStateChanged;
            chkDisplayVariableLabels.CheckStateChanged += ChkDisplayVariableLabels_CheckStateChanged;
            CheckBoxShowTabs.CheckedChanged += CheckBoxShowTabs_CheckedChanged;
            CheckBoxShowStatusBar.CheckedChanged += CheckBoxShowStatusBar_CheckedChanged;

            // More
            TabMore = Page("More");
            CheckAutoShowGraphicsOutput = Check(TabMore, "Show the output path diagram after estimation", 16, 20);
            CheckAutoShowTextOutput = Check(TabMore, "Show the text output after estimation", 16, 45);
            CheckDataFocus = Check(TabMore, "List only the model files that use the current data", 16, 70);
            CheckAutoShowGraphicsOutput.CheckStateChanged += CheckShowGraphicsOutputAutomatically_CheckStateChanged;
            CheckAutoShowTextOutput.CheckStateChanged += CheckShowTextOutputAutomatically_CheckStateChanged;
            CheckDataFocus.CheckedChanged += CheckDataFocus_CheckedChanged;

            // Accessibility
            TabAccessibility = Page("Accessibility");
            LoupeLabel = Caption(TabAccessibility, "Loupe magnification", 16, 20);
            LoupeCombo = Combo(TabAccessibility, 200, 17, 80);
            LabelFocusRectangle = Caption(TabAccessibility, "Focus rectangle thickness", 16, 50);
            ComboBoxFocusRectangle = Combo(TabAccessibility, 200, 47, 80);
            chkColorAlternative = Check(TabAccessibility, "Alternative colors", 16, 85);
            LoupeCombo.SelectedIndexChanged += LoupeCombo_SelectedIndexChanged;
            ComboBoxFocusRectangle.SelectedIndexChanged += ComboBoxFocusRectangle_SelectedIndexChanged;
            chkColorAlternative.CheckStateChanged += ChkColorAlternative_CheckStateChanged;

            // Syntax
            TabSyntax = Page("Syntax");
            Label3 = Caption(TabSyntax, "Highlighting", 16, 8);
            CheckedListBoxSyntax = new CheckedListBox { Location = new Point(16, 28), Size = new Size(180, 110) };
            TabSyntax.Controls.Add(CheckedListBoxSyntax);
            CheckSyntaxForeColor = Check(TabSyntax, "Foreground", 210, 28);
            ButtonSyntaxForeground = Push(TabSyntax, "...", 320, 25);
            CheckSyntaxBackColor = Check(TabSyntax, "Background", 210, 56);
            ButtonSyntaxBackground = Push(TabSyntax, "...", 320, 53);
            CheckBoxSyntaxBold = Check(TabSyntax, "Bold", 210, 84);
            CheckBoxSyntaxItalic = Check(TabSyntax, "Italic", 290, 84);
            CheckBoxSyntaxUnderline = Check(TabSyntax, "Underline", 210, 108);
            CheckBoxSyntaxBorder = Check(TabSyntax, "Border", 310, 108);
            LabelDefaultColors = Caption(TabSyntax, "Default colors", 16, 150);
            ButtonSyntaxDefaultForeground = Push(TabSyntax, "Foreground", 16, 170);
            ButtonSyntaxDefaultBackground = Push(TabSyntax, "Background", 120, 170);
            LabelThemes = Caption(TabSyntax, "Themes", 16, 210);
            ComboThemes = new ComboBox { Location = new Point(16, 230), Width = 200 };
            TabSyntax.Controls.Add(ComboThemes);
            ButtonAddTheme = Push(TabSyntax, "Add", 230, 228);
            ButtonDeleteTheme = Push(TabSyntax, "Delete", 320, 228);
            Label1 = Caption(TabSyntax, "Write", 16, 270);
            CheckPreferAsterisk = Check(TabSyntax, "a * b", 16, 290);
            CheckPreferPlus = Check(TabSyntax, "a + b", 120, 290);
            CheckPreferAngleBrackets = Check(TabSyntax, "a <> b", 224, 290);
            CheckPreferParentheses = Check(TabSyntax, "(a)", 328, 290);
            Label2 = Caption(TabSyntax, "", 16, 320);
            _Label1_0 = Caption(TabSyntax, "", 16, 340);
            CheckedListBoxSyntax.ItemCheck += CheckedListBoxSyntax_ItemCheck;
            CheckedListBoxSyntax.SelectedIndexChanged += CheckedListBoxSyntax_SelectedIndexChanged;
            CheckSyntaxForeColor.CheckedChanged += CheckSyntaxForeColor_CheckedChanged;
            CheckSyntaxBackColor.CheckedChanged += CheckSyntaxBackColor_CheckedChanged;
            CheckBoxSyntaxBold.CheckedChanged += CheckBoxSyntaxBold_CheckedChanged;
            CheckBoxSyntaxItalic.CheckedChanged += CheckBoxSyntaxItalic_CheckedChanged;
            CheckBoxSyntaxUnderline.CheckedChanged += CheckBoxSyntaxUnderline_CheckedChanged;
            CheckBoxSyntaxBorder.CheckedChanged += CheckBoxSyntaxBorder_CheckedChanged;
            ButtonSyntaxForeground.Click += ButtonSyntaxForeground_Click;
            ButtonSyntaxBackground.Click += ButtonSyntaxBackground_Click;
            ButtonSyntaxDefaultForeground.Click += ButtonSyntaxDefaultForeground_Click;
            ButtonSyntaxDefaultBackground.Click += ButtonSyntaxDefaultBackground_Click;
            ComboThemes.SelectedIndexChanged += ComboThemes_SelectedIndexChanged;
            ComboThemes.TextChanged += ComboThemes_TextChanged;
            ButtonAddTheme.Click += ButtonAddTheme_Click;
            ButtonDeleteTheme.Click += ButtonDeleteTheme_Click;
            CheckPreferAsterisk.CheckStateChanged += CheckPreferAsterisk_CheckStateChanged;
            CheckPreferPlus.CheckStateChanged += CheckPreferPlus_CheckStateChanged;
            CheckPreferAngleBrackets.CheckStateChanged += CheckPreferAngleBrackets_CheckStateChanged;
            CheckPreferParentheses.CheckStateChanged += CheckPreferParentheses_CheckStateChanged;
            TabSyntax.Click += TabSyntax_Click;

            // Export (Stan)
            TabExport = Page("Stan");
            LabelStanBefore = Caption(TabExport, "After exporting to Stan, open", 16, 16);
            RadioFileExplorer = Radio(TabExport, "The folder of the Stan files", 16, 40);
            RadioCommandPrompt = Radio(TabExport, "A command prompt", 16, 65);
            RadioCmdStan = Radio(TabExport, "CmdStan", 16, 90);
            RadioRStudio = Radio(TabExport, "RStudio", 16, 115);
            LabelStanAfter = Caption(TabExport, "", 16, 140);
            CheckBoxAskStanFolder = Check(TabExport, "Ask for the folder of the Stan files", 16, 160);
            LabelCmdStanLocation = Caption(TabExport, "CmdStan location", 16, 200);
            TextBoxCmdStanLocation = Box(TabExport, 16, 220, 420);
            ButtonCmdStanLocation = Push(TabExport, "...", 445, 218);
            LabelRStudioLocation = Caption(TabExport, "RStudio location", 16, 255);
            TextBoxRStudioLocation = Box(TabExport, 16, 275, 420);
            ButtonRStudioLocation = Push(TabExport, "...", 445, 273);
            RadioFileExplorer.CheckedChanged += RadioFileExplorer_CheckedChanged;
            RadioCommandPrompt.CheckedChanged += RadioCommandPrompt_CheckedChanged;
            RadioCmdStan.CheckedChanged += RadioCmdStan_CheckedChanged;
            RadioRStudio.CheckedChanged += RadioRStudio_CheckedChanged;
            CheckBoxAskStanFolder.CheckStateChanged += CheckBoxAskStanFolder_CheckStateChanged;
            TextBoxCmdStanLocation.KeyUp += TextBoxCmdStanLocation_KeyUp;
            TextBoxCmdStanLocation.Leave += TextBoxCmdStanLocation_Leave;
            TextBoxRStudioLocation.KeyUp += TextBoxRStudioLocation_KeyUp;
            TextBoxRStudioLocation.Leave += TextBoxRStudioLocation_Leave;
            ButtonCmdStanLocation.Click += ButtonCmdStanLocation_Click;
            ButtonRStudioLocation.Click += ButtonRStudioLocation_Click;

            // Versions
            TabVersions = Page("Versions");
            LabelWhenTakeSnapshot = Caption(TabVersions, "Record a version", 16, 16);
            panel1 = new Panel { Location = new Point(16, 40), Size = new Size(300, 60) };
            RadioSnapshotWhenSave = new RadioButton { Text = Rr.NoTranslate("Each time the model is saved"), Location = new Point(0, 5), AutoSize = true };
            RadioManual = new RadioButton { Text = Rr.NoTranslate("Only when asked to"), Location = new Point(0, 30), AutoSize = true };
            panel1.Controls.Add(RadioSnapshotWhenSave);
            panel1.Controls.Add(RadioManual);
            TabVersions.Controls.Add(panel1);
            RadioSnapshotWhenSave.CheckedChanged += RadioAlwaysRecord_CheckedChanged;
            RadioManual.CheckedChanged += RadioManual_CheckedChanged;

            TabControl1.TabPages.AddRange(new[] { TabPageLayout, TabFormats, TabColors, TabTypefaces, TabPenWidth, TabMisc, TabMore, TabAccessibility, TabSyntax, TabExport, TabVersions });
            TabControl1.Click += TabControl1_Click;
            TabControl1.SelectedIndexChanged += TabControl1_SelectedIndexChanged;

            Text = Rr.NoTranslate("Interface Properties");
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            KeyPreview = true;
            ClientSize = TabControl1.Size;
            Controls.Add(TabControl1);
            Activated += Formclass_InterfacePropertiesForm_Activated;
            Closing += Formclass_InterfacePropertiesForm_Closing;
            Deactivate += Formclass_InterfacePropertiesForm_Deactivate;
            KeyDown += Formclass_InterfacePropertiesForm_KeyDown;
            KeyPress += Formclass_InterfacePropertiesForm_KeyPress;
            Load += Formclass_InterfacePropertiesForm_Load;
        }

        private static TabPage Page(string text)
        {
            return new TabPage(Rr.NoTranslate(text)) { UseVisualStyleBackColor = true };
        }

        private static Label Caption(Control page, string text, int x, int y)
        {
            var label = new Label { Text = Rr.NoTranslate(text), Location = new Point(x, y), AutoSize = true };
            page.Controls.Add(label);
            return label;
        }

        private static TextBox Box(Control page, int x, int y, int width)
        {
            var box = new TextBox { Location = new Point(x, y), Width = width };
            page.Controls.Add(box);
            return box;
        }

        private static ComboBox Combo(Control page, int x, int y, int width)
        {
            var combo = new ComboBox { Location = new Point(x, y), Width = width, DropDownStyle = ComboBoxStyle.DropDownList };
            page.Controls.Add(combo);
            return combo;
        }

        private static CheckBox Check(Control page, string text, int x, int y)
        {
            var check = new CheckBox { Text = Rr.NoTranslate(text), Location = new Point(x, y), AutoSize = true };
            page.Controls.Add(check);
            return check;
        }

        private static RadioButton Radio(Control page, string text, int x, int y)
        {
            var radio = new RadioButton { Text = Rr.NoTranslate(text), Location = new Point(x, y), AutoSize = true };
            page.Controls.Add(radio);
            return radio;
        }

        private static Button Push(Control page, string text, int x, int y)
        {
            var button = new Button { Text = Rr.NoTranslate(text), Location = new Point(x, y), AutoSize = true };
            page.Controls.Add(button);
            return button;
        }
    }
}
