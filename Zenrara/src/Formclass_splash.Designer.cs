using Zenrara;
using ClassLibrary1;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace Zenrara;

internal class Formclass_splash : Form, Rr.IZenraraForm
{
	private IContainer components;

	public ToolTip ToolTip1;

	internal Label Label1;

	internal PictureBox PictureEN17;

	public Formclass_splash()
	{
		InitializeComponent();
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
		ComponentResourceManager componentResourceManager = new ComponentResourceManager(typeof(Formclass_splash));
		ToolTip1 = new ToolTip(components);
		PictureEN17 = new PictureBox();
		Label1 = new Label();
		((ISupportInitialize)PictureEN17).BeginInit();
		SuspendLayout();
		PictureEN17.Image = (Image)componentResourceManager.GetObject("PictureEN17.Image");
		PictureEN17.Location = new Point(512, 100);
		PictureEN17.Name = "PictureEN17";
		PictureEN17.Size = new Size(650, 503);
		PictureEN17.SizeMode = PictureBoxSizeMode.AutoSize;
		PictureEN17.TabIndex = 4;
		PictureEN17.TabStop = false;
		Label1.AutoSize = true;
		Label1.Location = new Point(156, 100);
		Label1.Name = "Label1";
		Label1.Size = new Size(69, 23);
		Label1.TabIndex = 5;
		Label1.Text = "Label1";
		Label1.Visible = false;
		AutoScaleBaseSize = new Size(10, 23);
		BackColor = SystemColors.Control;
		ClientSize = new Size(676, 520);
		ControlBox = false;
		Controls.Add(Label1);
		Controls.Add(PictureEN17);
		Cursor = Cursors.Default;
		Font = new Font("Arial", 7.5f, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
		ForeColor = Color.Black;
		FormBorderStyle = FormBorderStyle.None;
		Icon = (Icon)componentResourceManager.GetObject("$this.Icon");
		Location = new Point(332, 192);
		MaximizeBox = false;
		MinimizeBox = false;
		Name = "Formclass_splash";
		RightToLeft = RightToLeft.No;
		ShowInTaskbar = false;
		StartPosition = FormStartPosition.Manual;
		Tag = "999";
		Load += Formclass_splash_Load;
		((ISupportInitialize)PictureEN17).EndInit();
		ResumeLayout(false);
		PerformLayout();
	}

	private void Formclass_splash_Load(object eventSender, EventArgs eventArgs)
	{
		PictureBox picture = null;
		try
		{
			PictureEN17.Visible = false;
			picture = PictureEN17;
			picture.Visible = true;
			picture.BorderStyle = BorderStyle.None;
			Width = picture.Width;
			Height = picture.Height;
			picture.Left = 0;
			picture.Top = 0;
			TestComplete.TestCompleteCenterForm(this);
			Label1.Text = "";
			Label1.Visible = false;
		}
		catch (Exception ex)
		{
			Exception ex2 = ex;
			GEHandlerModule.GEHandler(ex2);
		}
	}

	public ToolTip GetTooltipProvider()
	{
		return null;
	}
}
