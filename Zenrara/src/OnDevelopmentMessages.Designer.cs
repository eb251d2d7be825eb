using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace Zenrara;

public class OnDevelopmentMessages : Form
{
	private IContainer components;

	internal Label Label1;

	public OnDevelopmentMessages()
	{
		InitializeComponent();
	}

	[DebuggerNonUserCode]
	protected override void Dispose(bool disposing)
	{
		try
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
		}
		finally
		{
			base.Dispose(disposing);
		}
	}

	[DebuggerStepThrough]
	private void InitializeComponent()
	{
		Label1 = new Label();
		SuspendLayout();
		Label1.AutoSize = true;
		Label1.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Bold | FontStyle.Underline, GraphicsUnit.Point, (byte)0);
		Label1.ForeColor = Color.Red;
		Label1.Location = new Point(116, 62);
		Label1.Name = "Label1";
		Label1.Size = new Size(73, 13);
		Label1.TabIndex = 0;
		Label1.Text = "LICENSING";
		AutoScaleDimensions = new SizeF(6f, 13f);
		AutoScaleMode = AutoScaleMode.Font;
		ClientSize = new Size(284, 137);
		Controls.Add(Label1);
		Name = "OnDevelopmentMessages";
		Text = "OnDevelopmentMessages";
		ResumeLayout(false);
		PerformLayout();
	}
}
