/*
 * The Options dialog's radio buttons read and write two settings held in Module1, and each
 * button's position in its array is the stored value. After any change, the main form redraws its
 * variable names. The constructor checks the stored choices before it enables the handlers.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using ClassLibrary1;

namespace PAAppViewer3
{
	/// <summary>
	/// The viewer's Options dialog: text case (tab 0) and variable names or labels (tab 1). A choice
	/// sets Module1.gPersistCase or gPersistNamesLabels and redisplays the variable names of the
	/// page. It is created once and only hidden when closed. While IgnoreEvents is set, checking
	/// a radio button from code changes nothing.
	/// </summary>
	internal class Formclass_frmOptions : Form
	{
		public TabControl TabControl1;
		private RadioButton[] RadioCase = new RadioButton[4];
		private RadioButton[] RadioNameLabel = new RadioButton[4];
		private Button cmdClose;
		public bool IgnoreEvents;

		public Formclass_frmOptions()
		{
			InitializeComponent();
			// While this flag is set, the handlers return early when buttons are checked from
			// code, so start-up neither rewrites the settings nor triggers a redisplay.
			IgnoreEvents = true;
			// The stored value is used as the array index, so it must be 0 to 3; any other value
			// throws.
			GetRadioCase(Module1.gPersistCase).Checked = true;
			GetRadioNameLabel(Module1.gPersistNamesLabels).Checked = true;
			IgnoreEvents = false;
			Rr.LocalizeControls(this);
		}

		private void InitializeComponent()
		{
			string[] cases = { "As is", "Upper case", "Lower case", "Title case" };
			string[] namesLabels = { "Variable names", "Variable labels", "Name (label)", "Label (name)" };
			TabControl1 = new TabControl { Location = new Point(8, 8), Size = new Size(276, 160) };
			TabControl1.TabPages.Add(Rr.NoTranslate("Text"));
			TabControl1.TabPages.Add(Rr.NoTranslate("Variables"));
			for (int i = 0; i <= 3; i++)
			{
				RadioCase[i] = new RadioButton { Text = Rr.NoTranslate(cases[i]), Location = new Point(16, 12 + 28 * i), Size = new Size(220, 24) };
				RadioCase[i].CheckedChanged += RadioCase_CheckedChanged;
				TabControl1.TabPages[0].Controls.Add(RadioCase[i]);
				RadioNameLabel[i] = new RadioButton { Text = Rr.NoTranslate(namesLabels[i]), Location = new Point(16, 12 + 28 * i), Size = new Size(220, 24) };
				RadioNameLabel[i].CheckedChanged += RadioNameLabel_CheckedChanged;
				TabControl1.TabPages[1].Controls.Add(RadioNameLabel[i]);
			}
			cmdClose = new Button { Text = Rr.NoTranslate("&Close"), Location = new Point(196, 176), Size = new Size(88, 28), DialogResult = DialogResult.Cancel };
			cmdClose.Click += (s, e) => Hide();
			Controls.Add(TabControl1);
			Controls.Add(cmdClose);
			CancelButton = cmdClose;
			ClientSize = new Size(292, 212);
			Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			Name = "Formclass_frmOptions";
			Text = Rr.NoTranslate("Options");
			FormClosing += Formclass_frmOptions_FormClosing;
		}

		public RadioButton GetRadioCase(int i)
		{
			return RadioCase[i];
		}

		public RadioButton GetRadioNameLabel(int i)
		{
			return RadioNameLabel[i];
		}

		private void RadioCase_CheckedChanged(object sender, EventArgs e)
		{
			// Checking one button unchecks its sibling, which also raises CheckedChanged, so only
			// the newly checked button acts.
			if (IgnoreEvents || !((RadioButton)sender).Checked) return;
			// The array order matches the constants: "Lower case" at index 2 stores CASE_LOWER.
			Module1.gPersistCase = Array.IndexOf(RadioCase, sender);
			Module1.frmMain.DisplayVariableNamesOrLabels();
		}

		private void RadioNameLabel_CheckedChanged(object sender, EventArgs e)
		{
			if (IgnoreEvents || !((RadioButton)sender).Checked) return;
			Module1.gPersistNamesLabels = Array.IndexOf(RadioNameLabel, sender);
			Module1.frmMain.DisplayVariableNamesOrLabels();
		}

		private void Formclass_frmOptions_FormClosing(object sender, FormClosingEventArgs e)
		{
			// Only a close by the user is turned into a hide, so shutting down the application
			// still closes the form.
			if (e.CloseReason == CloseReason.UserClosing)
			{
				Hide();
				e.Cancel = true;
			}
		}
	}
}
