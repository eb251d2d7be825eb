/*
 * Builds the caption dialog and copies the caption text and font size between its controls and
 * ADRAW. The caller must set ADRAW.Ftitle_initialization_flag before showing the dialog, because
 * the Activated handler fills the text box and size box only while that flag is set, and then
 * clears it. On close, only an OK result writes the text and a valid size back into ADRAW. The
 * bold, italic and alignment controls are public fields but are neither read nor written here.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using ClassLibrary1;

namespace Zenrara
{
    /// <summary>
    /// The caption dialog of the Title tool: the caption's text (ADRAW.OldFtitle), font size
    /// (ADRAW.titlef_fontsize), bold, italic and where it sits. The tool fills the controls before
    /// it shows the dialog (with Ftitle_initialization_flag set) and reads them after OK.
    /// </summary>
    internal class Formclass_titleform : Form
    {
        public TextBox Text1;
        public ComboBox ComboFontSize;
        public CheckBox check_bold;
        public CheckBox Check_italic;
        public RadioButton OptionHPosition_Center;
        public RadioButton OptionHPosition_Left;
        public RadioButton OptionHPosition_Right;
        public RadioButton OptionHPosition_CenterOnPage;

        public Formclass_titleform()
        {
            Text = Rr.NoTranslate("Figure Caption");
            ClientSize = new Size(480, 300);
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = false;
            MaximizeBox = false;
            Text1 = new TextBox { Multiline = true, AcceptsReturn = true, ScrollBars = ScrollBars.Vertical, Dock = DockStyle.Fill };
            ComboFontSize = new ComboBox { Width = 60 };
            // These sizes are only suggestions. The combo box keeps the default editable style, so
            // the user can type any other size, and closing parses whatever was typed.
            foreach (int size in new[] { 8, 10, 12, 14, 16, 18, 20, 24, 28, 32, 36, 48 })
            {
                // Uses the current culture to match the parse in the closing handler.
                ComboFontSize.Items.Add(size.ToString(CultureInfo.CurrentCulture));
            }
            check_bold = new CheckBox { Text = Rr.NoTranslate("Bold"), AutoSize = true };
            Check_italic = new CheckBox { Text = Rr.NoTranslate("Italic"), AutoSize = true };
            OptionHPosition_Center = new RadioButton { Text = Rr.NoTranslate("Center align"), AutoSize = true };
            OptionHPosition_Left = new RadioButton { Text = Rr.NoTranslate("Left align"), AutoSize = true };
            OptionHPosition_Right = new RadioButton { Text = Rr.NoTranslate("Right align"), AutoSize = true };
            OptionHPosition_CenterOnPage = new RadioButton { Text = Rr.NoTranslate("Center on page"), AutoSize = true };
            var options = new FlowLayoutPanel { Dock = DockStyle.Top, AutoSize = true };
            options.Controls.AddRange(new Control[] { OptionHPosition_Center, OptionHPosition_Left, OptionHPosition_Right, OptionHPosition_CenterOnPage });
            var font = new FlowLayoutPanel { Dock = DockStyle.Top, AutoSize = true };
            font.Controls.AddRange(new Control[] { new Label { Text = Rr.NoTranslate("Font size"), AutoSize = true }, ComboFontSize, check_bold, Check_italic });
            var ok = new Button { Text = Rr.NoTranslate("OK"), DialogResult = DialogResult.OK };
            var cancel = new Button { Text = Rr.NoTranslate("Cancel"), DialogResult = DialogResult.Cancel };
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, AutoSize = true };
            buttons.Controls.Add(cancel);
            buttons.Controls.Add(ok);
            Controls.Add(Text1);
            Controls.Add(font);
            Controls.Add(options);
            Controls.Add(buttons);
            // No AcceptButton is set, so Enter adds a new line in the multiline Text1
            // (AcceptsReturn) instead of confirming. Escape still cancels.
            CancelButton = cancel;
            Activated += Formclass_titleform_Activated;
            FormClosing += Formclass_titleform_FormClosing;
        }

        private void Formclass_titleform_Activated(object sender, EventArgs e)
        {
            // Activated fires each time the dialog regains focus. Clearing the flag means later
            // activations keep the user's edits.
            if (!ADRAW.Ftitle_initialization_flag)
            {
                return;
            }
            ADRAW.Ftitle_initialization_flag = false;
            Text1.Text = ADRAW.OldFtitle;
            // Set as text, so a stored size missing from the list, such as 11, still appears.
            ComboFontSize.Text = ADRAW.titlef_fontsize.ToString(CultureInfo.CurrentCulture);
            Text1.Focus();
        }

        private void Formclass_titleform_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Any result other than OK leaves OldFtitle and titlef_fontsize as they were.
            if (DialogResult != DialogResult.OK)
            {
                return;
            }
            ADRAW.OldFtitle = Text1.Text;
            // Text that does not parse, or a size of zero or less, keeps the old titlef_fontsize
            // while the new text is still saved. For example "0" or "abc" changes only the
            // caption.
            if (float.TryParse(ComboFontSize.Text, NumberStyles.Float, CultureInfo.CurrentCulture, out float size) && size > 0)
            {
                ADRAW.titlef_fontsize = size;
            }
        }
    }
}
