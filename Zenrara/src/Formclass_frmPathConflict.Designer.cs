using Zenrara;
using ClassLibrary1;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace Zenrara;

internal class Formclass_frmPathConflict : Form, Rr.IZenraraForm
{
	private IContainer components;

	public ToolTip ToolTip1;

	public Button cmdOK;

	public RadioButton _Option1_1;

	public RadioButton _Option1_0;

	public GroupBox Frame1;

	public Label Label1;

	private int Result;

	private const string HelpPrefix = "ag-pc-";

	private bool MeIsLoaded = false;

	public Formclass_frmPathConflict()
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
		ToolTip1 = new ToolTip(components);
		cmdOK = new Button();
		Frame1 = new GroupBox();
		_Option1_1 = new RadioButton();
		_Option1_0 = new RadioButton();
		Label1 = new Label();
		Frame1.SuspendLayout();
		SuspendLayout();
		cmdOK.BackColor = SystemColors.Control;
		cmdOK.Cursor = Cursors.Default;
		cmdOK.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
		cmdOK.ForeColor = SystemColors.ControlText;
		cmdOK.Location = new Point(112, 224);
		cmdOK.Name = "cmdOK";
		cmdOK.RightToLeft = RightToLeft.No;
		cmdOK.Size = new Size(89, 25);
		cmdOK.TabIndex = 4;
		cmdOK.Tag = "/3750/3107/";
		cmdOK.Text = "OK";
		Frame1.BackColor = SystemColors.Control;
		Frame1.Controls.Add(_Option1_1);
		Frame1.Controls.Add(_Option1_0);
		Frame1.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
		Frame1.ForeColor = SystemColors.ControlText;
		Frame1.Location = new Point(8, 112);
		Frame1.Name = "Frame1";
		Frame1.RightToLeft = RightToLeft.No;
		Frame1.Size = new Size(297, 97);
		Frame1.TabIndex = 1;
		Frame1.TabStop = false;
		Frame1.Tag = "/0/0/";
		_Option1_1.BackColor = SystemColors.Control;
		_Option1_1.Cursor = Cursors.Default;
		_Option1_1.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
		_Option1_1.ForeColor = SystemColors.ControlText;
		_Option1_1.Location = new Point(16, 56);
		_Option1_1.Name = "_Option1_1";
		_Option1_1.RightToLeft = RightToLeft.No;
		_Option1_1.Size = new Size(257, 33);
		_Option1_1.TabIndex = 3;
		_Option1_1.TabStop = true;
		_Option1_1.Tag = "/0/3752/";
		_Option1_1.Text = "324 52345 234 5234 524 5234 5234 52 523 45234 523 5234 2345";
		_Option1_0.BackColor = SystemColors.Control;
		_Option1_0.Cursor = Cursors.Default;
		_Option1_0.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
		_Option1_0.ForeColor = SystemColors.ControlText;
		_Option1_0.Location = new Point(16, 16);
		_Option1_0.Name = "_Option1_0";
		_Option1_0.RightToLeft = RightToLeft.No;
		_Option1_0.Size = new Size(257, 33);
		_Option1_0.TabIndex = 2;
		_Option1_0.TabStop = true;
		_Option1_0.Tag = "/0/3751/";
		_Option1_0.Text = "123 123 123 123 123 123 123 123 123 123 123 123 123 123 123 123";
		Label1.BackColor = SystemColors.Control;
		Label1.Cursor = Cursors.Default;
		Label1.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
		Label1.ForeColor = SystemColors.ControlText;
		Label1.Location = new Point(8, 8);
		Label1.Name = "Label1";
		Label1.RightToLeft = RightToLeft.No;
		Label1.Size = new Size(297, 89);
		Label1.TabIndex = 0;
		Label1.Tag = "//0/";
		AcceptButton = cmdOK;
		AutoScaleBaseSize = new Size(5, 13);
		BackColor = SystemColors.Control;
		ClientSize = new Size(312, 258);
		Controls.Add(cmdOK);
		Controls.Add(Frame1);
		Controls.Add(Label1);
		Cursor = Cursors.Default;
		Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
		FormBorderStyle = FormBorderStyle.FixedSingle;
		HelpButton = true;
		KeyPreview = true;
		Location = new Point(3, 22);
		MaximizeBox = false;
		MinimizeBox = false;
		Name = "formclass_frmPathConflict";
		RightToLeft = RightToLeft.No;
		StartPosition = FormStartPosition.CenterParent;
		Tag = "/3750";
		Text = "Resolve Conflict";
		Frame1.ResumeLayout(false);
		ResumeLayout(false);
		cmdOK.Click += CmdOK_Click;
		Load += Formclass_frmPathConflict_Load;
		_Option1_0.CheckedChanged += Option1_CheckedChanged;
		_Option1_1.CheckedChanged += Option1_CheckedChanged;
		KeyUp += Form_KeyUp;
	}

	public bool OkToDrawArrowTo(int MoveOrDraw, PDElement DepVariable)
	{
		if (MoveOrDraw == 1)
		{
			Label1.Text = Rr.XrMacro("322_You are attempting to move an arrow so that it points to a variable whose variance (%1) is constrained. An endogenous variable is not allowed to have a constrained variance. Please select one of the following options.", DepVariable.Value1);
			_Option1_0.Text = Rr.Xr("323_Do not move the arrow.");
			_Option1_1.Text = Rr.Xr("324_Remove the constraint on the variance, and move the arrow.");
		}
		else if (MoveOrDraw == 2)
		{
			Label1.Text = Rr.XrMacro("325_You are attempting to draw an arrow that points to a variable whose variance (%1) is constrained. An endogenous variable is not allowed to have a constrained variance. Please select one of the following options.", DepVariable.Value1);
			_Option1_0.Text = Rr.Xr("326_Do not draw the arrow.");
			_Option1_1.Text = Rr.Xr("327_Remove the constraint on the variance, and draw the arrow.");
		}
		ShowDialog();
		int num = Result;
		if (num == 1)
		{
			global::Zenrara.MODULE1.SaveDo();
			DepVariable.Value1 = "";
			return true;
		}
		return false;
	}

	private void CmdOK_Click(object eventSender, EventArgs eventArgs)
	{
		try
		{
			Close();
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

	private void Formclass_frmPathConflict_Load(object eventSender, EventArgs eventArgs)
	{
		try
		{
			MeIsLoaded = true;
		}
		catch (Exception ex)
		{
			Exception ex2 = ex;
			GEHandlerModule.GEHandler(ex2);
		}
	}

	private void Option1_CheckedChanged(object sender, EventArgs e)
	{
		if (!MeIsLoaded)
		{
			return;
		}
		if (_Option1_0.Checked)
		{
			Result = 0;
		}
		else
		{
			Result = 1;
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
