using Zenrara;
using ClassLibrary1;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;

namespace Zenrara;

internal class Formclass_stringin : Form, Rr.IZenraraForm
{
	private IContainer components;

	public ToolTip ToolTip1;

	public Button cancel;

	public Button ok;

	public TextBox Text1;

	public Label Label1;

	private const string HelpPrefix = "ag-stringin-";

	public Formclass_stringin()
	{
		InitializeComponent();
		MoreInitialization();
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
	}

	[DebuggerStepThrough]
	private void InitializeComponent()
	{
		components = new Container();
		ResourceManager resources = new ResourceManager(typeof(Formclass_stringin));
		ToolTip1 = new ToolTip(components);
		cancel = new Button();
		ok = new Button();
		Text1 = new TextBox();
		Label1 = new Label();
		SuspendLayout();
		cancel.BackColor = SystemColors.Control;
		cancel.Cursor = Cursors.Default;
		cancel.DialogResult = DialogResult.Cancel;
		cancel.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
		cancel.ForeColor = SystemColors.ControlText;
		cancel.Location = new Point(120, 72);
		cancel.Name = "cancel";
		cancel.RightToLeft = RightToLeft.No;
		cancel.Size = new Size(81, 25);
		cancel.TabIndex = 3;
		cancel.Tag = "/3320/3108/Close without saving changes";
		cancel.Text = "Cancel";
		ToolTip1.SetToolTip(cancel, "Close without saving changes");
		ok.BackColor = SystemColors.Control;
		ok.Cursor = Cursors.Default;
		ok.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
		ok.ForeColor = SystemColors.ControlText;
		ok.Location = new Point(16, 72);
		ok.Name = "ok";
		ok.RightToLeft = RightToLeft.No;
		ok.Size = new Size(81, 25);
		ok.TabIndex = 2;
		ok.Tag = "/3320/3107/Save changes and close";
		ok.Text = "OK";
		ToolTip1.SetToolTip(ok, "Save changes and close");
		Text1.AcceptsReturn = true;
		Text1.AutoSize = false;
		Text1.BackColor = SystemColors.Window;
		Text1.Cursor = Cursors.IBeam;
		Text1.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
		Text1.ForeColor = SystemColors.WindowText;
		Text1.Location = new Point(16, 40);
		Text1.MaxLength = 0;
		Text1.Name = "Text1";
		Text1.RightToLeft = RightToLeft.No;
		Text1.Size = new Size(185, 25);
		Text1.TabIndex = 0;
		Text1.Tag = "/3320/3321/";
		Text1.Text = "";
		Label1.BackColor = SystemColors.Control;
		Label1.Cursor = Cursors.Default;
		Label1.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
		Label1.ForeColor = SystemColors.WindowText;
		Label1.Location = new Point(16, 8);
		Label1.Name = "Label1";
		Label1.RightToLeft = RightToLeft.No;
		Label1.Size = new Size(185, 25);
		Label1.TabIndex = 1;
		Label1.Tag = "//3321/";
		Label1.Text = "Label1";
		AcceptButton = ok;
		AutoScaleBaseSize = new Size(5, 13);
		BackColor = SystemColors.Control;
		CancelButton = cancel;
		ClientSize = new Size(220, 108);
		Controls.Add(cancel);
		Controls.Add(ok);
		Controls.Add(Text1);
		Controls.Add(Label1);
		Cursor = Cursors.Default;
		Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
		ForeColor = SystemColors.WindowText;
		FormBorderStyle = FormBorderStyle.FixedSingle;
		HelpButton = true;
		Icon = (Icon)resources.GetObject("$this.Icon");
		KeyPreview = true;
		Location = new Point(466, 220);
		MaximizeBox = false;
		MinimizeBox = false;
		Name = "formclass_stringin";
		RightToLeft = RightToLeft.No;
		StartPosition = FormStartPosition.CenterScreen;
		Tag = "/3320";
		Text = "Form1";
		ResumeLayout(false);
		cancel.Click += Cancel_Click;
		Activated += Formclass_stringin_Activated;
		Load += Formclass_stringin_Load;
		ok.Click += Ok_Click;
		KeyUp += Form_KeyUp;
	}

	private void Cancel_Click(object eventSender, EventArgs eventArgs)
	{
		try
		{
			Text1.Text = "";
			Hide();
		}
		catch (Exception ex)
		{
			Exception ex2 = ex;
			GEHandlerModule.GEHandler(ex2);
		}
	}

	private void Formclass_stringin_Activated(object eventSender, EventArgs eventArgs)
	{
		try
		{
			global::Zenrara.MODULE1.Set_focus(Text1);
		}
		catch (Exception ex)
		{
			Exception ex2 = ex;
			GEHandlerModule.GEHandler(ex2);
		}
	}

	private void MoreInitialization()
	{
		Rr.LocalizeControls(this);
		HelpHelper.AddHelpRequestedHandlers(this, HandleHelpRequested);
	}

	private void Formclass_stringin_Load(object eventSender, EventArgs eventArgs)
	{
		try
		{
		}
		catch (Exception ex)
		{
			Exception ex2 = ex;
			GEHandlerModule.GEHandler(ex2);
		}
	}

	private void Ok_Click(object eventSender, EventArgs eventArgs)
	{
		try
		{
			if (string.IsNullOrWhiteSpace(Text1.Text))
			{
				MessageBox.Show(Rr.Xr("1_Please enter a name for the new parameter format."), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			for (int column = 1; column <= ADRAW.InterfacePropertiesForm.DataGridView1.ColumnCount; column = checked(column + 1))
			{
				string source = Su.Replace_every_string(ADRAW.InterfacePropertiesForm.DataGridView1.Columns[checked(column - 1)].HeaderText, ADRAW.nl, " ");
				if (string.Equals(Text1.Text, source, StringComparison.OrdinalIgnoreCase))
				{
					MessageBox.Show(Rr.XrMacro("2_There is already a style called %1. Please choose another name.", source), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
					return;
				}
			}
			Hide();
		}
		catch (Exception ex)
		{
			Exception ex2 = ex;
			GEHandlerModule.GEHandler(ex2);
		}
	}

	public ToolTip GetTooltipProvider()
	{
		return ToolTip1;
	}

	private void Form_KeyUp(object sender, KeyEventArgs e)
	{
		HelpHelper.KeyUpHelpGEHandler(this, HelpPrefix, e);
	}

	private void HandleHelpRequested(object sender, HelpEventArgs hlpevent)
	{
		HelpHelper.HandleHelpRequestedGEHandler(HelpPrefix, sender, hlpevent);
	}
}
