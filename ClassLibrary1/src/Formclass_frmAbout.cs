using ClassLibrary1;
using Microsoft.VisualBasic;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace ClassLibrary1;

/// <summary>
/// This is the About dialog. Its body text is built at load time, so the designer text "Label2" is
/// never shown.
/// </summary>
[EditorBrowsable(EditorBrowsableState.Advanced)]
public class Formclass_frmAbout : Form, Rr.IZenraraForm
{
	private IContainer components;
	public ToolTip ToolTip1;
	public Button cmdCopyrights;
	public Button cmdOK;
	public PictureBox Image1;
	public Label AboutLabel;
	private Formclass_frmCopyrights frmCopyrights;

	/// <summary>
	/// Passed to the help helper for both F1 and the title-bar help button.
	/// </summary>
	private const string HelpPrefix = "c1-about-";
	public Formclass_frmAbout()
	{
		InitializeComponent();
	}

    protected override void Dispose(bool Disposing)
	{
		if (Disposing && components != null)
		{
			components.Dispose();
		}
		base.Dispose(Disposing);
	}

	/// <summary>
	/// cmdOK is both AcceptButton and CancelButton with DialogResult.Cancel, so Enter and Esc both
	/// close the dialog.
	/// </summary>
	[DebuggerStepThrough]
	private void InitializeComponent()
	{
		components = new System.ComponentModel.Container();
		System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Formclass_frmAbout));
		ToolTip1 = new ToolTip(components);
		cmdCopyrights = new Button();
		cmdCopyrights.Click += new System.EventHandler(CmdCopyrights_Click);
        cmdOK = new Button();
		cmdOK.Click += new System.EventHandler(CmdOK_Click);
        Image1 = new PictureBox();
		AboutLabel = new Label();
		((System.ComponentModel.ISupportInitialize)Image1).BeginInit();
		SuspendLayout();
		cmdCopyrights.BackColor = SystemColors.Control;
		cmdCopyrights.Cursor = Cursors.Default;
		cmdCopyrights.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
		cmdCopyrights.ForeColor = SystemColors.ControlText;
		cmdCopyrights.Location = new System.Drawing.Point(355, 134);
		cmdCopyrights.Name = "cmdCopyrights";
		cmdCopyrights.RightToLeft = RightToLeft.No;
		cmdCopyrights.Size = new System.Drawing.Size(105, 33);
		cmdCopyrights.TabIndex = 1;
		cmdCopyrights.Tag = "/0/3461/View additional copyright information";
		cmdCopyrights.Text = "&Copyrights";
		ToolTip1.SetToolTip(cmdCopyrights, "View additional copyright information");
		cmdCopyrights.UseVisualStyleBackColor = false;
		cmdCopyrights.Visible = false;
		cmdOK.BackColor = SystemColors.Control;
		cmdOK.Cursor = Cursors.Default;
		cmdOK.DialogResult = DialogResult.Cancel;
		cmdOK.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
		cmdOK.ForeColor = SystemColors.ControlText;
		cmdOK.Location = new System.Drawing.Point(355, 92);
		cmdOK.Name = "cmdOK";
		cmdOK.RightToLeft = RightToLeft.No;
		cmdOK.Size = new System.Drawing.Size(105, 33);
		cmdOK.TabIndex = 0;
		cmdOK.Tag = "/58/3462/Save changes and close";
		cmdOK.Text = "&OK";
		ToolTip1.SetToolTip(cmdOK, "Save changes and close");
		cmdOK.UseVisualStyleBackColor = false;
		Image1.Cursor = Cursors.Default;
		Image1.Image = (System.Drawing.Image)resources.GetObject("Image1.Image");
		Image1.Location = new System.Drawing.Point(391, 43);
		Image1.Name = "Image1";
		Image1.Size = new System.Drawing.Size(32, 32);
		Image1.TabIndex = 6;
		Image1.TabStop = false;
		Image1.Tag = "//999/";
		AboutLabel.BackColor = SystemColors.Control;
		AboutLabel.Cursor = Cursors.Default;
		AboutLabel.Font = new Font("Arial", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
		AboutLabel.ForeColor = SystemColors.ControlText;
		AboutLabel.Location = new System.Drawing.Point(24, 24);
		AboutLabel.Name = "AboutLabel";
		AboutLabel.RightToLeft = RightToLeft.No;
		AboutLabel.Size = new System.Drawing.Size(304, 368);
		AboutLabel.TabIndex = 3;
		AboutLabel.Tag = "///";
		AboutLabel.Text = "Label2";
		base.AcceptButton = cmdOK;
		base.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
		BackColor = SystemColors.Control;
		base.CancelButton = cmdOK;
		base.ClientSize = new System.Drawing.Size(486, 393);
		Controls.Add(cmdCopyrights);
		Controls.Add(cmdOK);
		Controls.Add(Image1);
		Controls.Add(AboutLabel);
		base.Cursor = Cursors.Default;
		Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
		base.FormBorderStyle = FormBorderStyle.FixedDialog;
		base.HelpButton = true;
		base.Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
		base.KeyPreview = true;
		base.Location = new System.Drawing.Point(349, 182);
		base.MaximizeBox = false;
		base.MinimizeBox = false;
		base.Name = "formclass_frmAbout";
		RightToLeft = RightToLeft.No;
		base.StartPosition = FormStartPosition.CenterScreen;
		base.Tag = "/3460";
		Text = "About Zenrara";
		((System.ComponentModel.ISupportInitialize)Image1).EndInit();
		ResumeLayout(false);
		Load += new System.EventHandler(Formclass_frmAbout_Load);
		KeyUp += new KeyEventHandler(Form_KeyUp);
	}

	private void CmdCopyrights_Click(object eventSender, System.EventArgs eventArgs)
	{
		try
		{
			if (frmCopyrights == null)
			{
				frmCopyrights = new Formclass_frmCopyrights();
			}
			// Passing this as owner keeps the child dialog modal above the About form.
			frmCopyrights.ShowDialog(this);
		}
		catch (Exception ex)
		{
			GEHandlerModule.GEHandler(ex);
		}
	}

	private void CmdOK_Click(object eventSender, System.EventArgs eventArgs)
	{
		try
		{
			// Hide keeps the instance and its handle for another showing. Under ShowDialog the
			// button's DialogResult already ends the modal loop; Hide also covers a modeless Show.
			Hide();
		}
		catch (Exception ex)
		{
			GEHandlerModule.GEHandler(ex);
		}
	}

	private void Formclass_frmAbout_Load(object eventSender, System.EventArgs eventArgs)
	{
		try
		{
			// After a leading blank line, the first line reads the name and full version, then the
			// translated build word and build number in parentheses.
			AboutLabel.Text =
				"\r\n" +
				"IBM® SPSS® Zenrara™ " +
				ModBuildNumber.GetFullVersionForDisplay();

			AboutLabel.Text +=
				" (" + Rr.Translate("341_Build") + " " +
				ModBuildNumber.GetBuildNumberInSource().ToString() + ")";

			// Fixed legal text, not passed through Rr.Translate.
			string copyright =
				"© Copyright IBM Corporation and its licensors 1983, 2026. " +
				"IBM, IBM logo, ibm.example, and SPSS are trademarks or registered trademarks of International Business Machines Corp., " +
				"registered in many jurisdictions worldwide. " +
				"A current list of IBM trademarks is available on the Web at www.ibm.example/legal/copytrade.shtml. " +
				"Other product and service names might be trademarks of IBM or other companies. " +
				"This Program is licensed under the terms of the license agreement accompanying the Program. " +
				"This license agreement may be either located in a Program directory folder or library identified as " +
				"\"License\" or \"Non_IBM_License\", if applicable, or provided as a printed license agreement. " +
				"Please read the agreement carefully before using the Program. By using the Program you agree to these terms.";

			AboutLabel.Text += "\r\n\r\n" + copyright;

			// The runtime version is read from the current process at display time.
			AboutLabel.Text +=
				"\r\n\r\n" +
				Rr.XrMacro("11854_.NET CLR Version %1", Convert.ToString(Environment.Version.ToString()));

			// This newline and the one that leads the next line together give one blank line
			// before the contact block.
			AboutLabel.Text += "\r\n";
			AboutLabel.Text += "\r\n" + "Zenrara Development Corporation";
			AboutLabel.Text += "\r\n" + "100 Example Street Suite 1";
			AboutLabel.Text += "\r\n" + "Springfield, VA 00000 USA";
			AboutLabel.Text += "\r\n" + "http://amosdevelopment.example";

			// This runs after the text is assembled, so localization sees the final control
			// contents.
			Rr.LocalizeControls(this);

			// Load fires once per window handle, and Hide keeps that handle, so these handlers are
			// added once per instance.
			HelpHelper.AddHelpRequestedHandlers(this, HandleHelpRequested);
		}
		catch (Exception e)
		{
			// Errors go to the shared handler instead of escaping the Load event.
			GEHandlerModule.GEHandler(e);
		}
	}

	/// <summary>
	/// Satisfies Rr.IZenraraForm, and CContextHelper.TooltipProviderFromForm finds this form's
	/// tooltips through it.
	/// </summary>
	public ToolTip GetTooltipProvider()
	{
		return ToolTip1;
	}

	/// <summary>
	/// KeyPreview is set, so a key released in any child control reaches this handler first.
	/// </summary>
	private void Form_KeyUp(object sender, KeyEventArgs e)
	{
		HelpHelper.KeyUpHelpGEHandler(this, HelpPrefix, e);
	}

	/// <summary>
	/// Attached in Load through HelpHelper.AddHelpRequestedHandlers. The sender is whichever
	/// control raised the request.
	/// </summary>
	private void HandleHelpRequested(object sender, HelpEventArgs hlpevent)
	{
		HelpHelper.HandleHelpRequestedGEHandler(HelpPrefix, sender, hlpevent);
	}
}
