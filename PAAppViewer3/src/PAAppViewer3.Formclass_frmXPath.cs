/*
 * A fixed-size dialog with a rich text box and Help, Copy and Close buttons. InitializeComponent
 * creates and lays out the controls, then attaches the click, KeyUp and Load handlers. On load,
 * the text box font is resized, key preview is switched on so the form's KeyUp can route keys to
 * the help handler, and the controls are localized. The Close, Copy, Help and Load handlers catch
 * any exception and report it through YHandler.PushReport, passing the form name and the handler
 * name.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using static PAAppViewer3.Lib_WhatsThis;

namespace PAAppViewer3
{
	/// <summary>
	/// Dialog that shows an XPath expression in Rich1 and lets the user copy it.
	/// </summary>
	class Formclass_frmXPath : Form
	{
		private System.ComponentModel.IContainer components;
		public System.Windows.Forms.ToolTip ToolTip1;
		public System.Windows.Forms.Button cmdHelp;
		public System.Windows.Forms.Button cmdCopy;
		public System.Windows.Forms.Button cmdClose;
		public System.Windows.Forms.RichTextBox Rich1;

		/// <summary>
		/// Passed to the key-up help handler to build help topic ids for this dialog.
		/// </summary>
		private const string HelpPrefix = "tv-xp-";
		[DebuggerNonUserCode()]
		public Formclass_frmXPath()
		{
			InitializeComponent();
		}

		
        [DebuggerNonUserCode()]
		protected override void Dispose(bool Disposing)
		{
			if (Disposing)
			{
				// components is only assigned inside InitializeComponent, so this check covers a
				// form whose setup never reached that point.
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(Disposing);
		}

		[System.Diagnostics.DebuggerStepThrough()]
		void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Formclass_frmXPath));
			this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.cmdHelp = new System.Windows.Forms.Button();
			this.cmdCopy = new System.Windows.Forms.Button();
			this.cmdClose = new System.Windows.Forms.Button();
			this.Rich1 = new System.Windows.Forms.RichTextBox();
			base.SuspendLayout();
			this.cmdHelp.BackColor = System.Drawing.SystemColors.Control;
			this.cmdHelp.Cursor = System.Windows.Forms.Cursors.Default;
			this.cmdHelp.Font = new System.Drawing.Font("Arial", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			this.cmdHelp.ForeColor = System.Drawing.SystemColors.ControlText;
			this.cmdHelp.Location = new System.Drawing.Point(40, 200);
			this.cmdHelp.Name = "cmdHelp";
			this.cmdHelp.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.cmdHelp.Size = new System.Drawing.Size(122, 42);
			this.cmdHelp.TabIndex = 0;
			this.cmdHelp.Tag = "/11290/3109/";
			this.cmdHelp.Text = "&Help";
			this.ToolTip1.SetToolTip(this.cmdHelp, "Display help for this dialog");
			this.cmdHelp.UseVisualStyleBackColor = false;
			this.cmdCopy.BackColor = System.Drawing.SystemColors.Control;
			this.cmdCopy.Cursor = System.Windows.Forms.Cursors.Default;
			this.cmdCopy.Font = new System.Drawing.Font("Arial", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			this.cmdCopy.ForeColor = System.Drawing.SystemColors.ControlText;
			this.cmdCopy.Location = new System.Drawing.Point(170, 200);
			this.cmdCopy.Name = "cmdCopy";
			this.cmdCopy.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.cmdCopy.Size = new System.Drawing.Size(122, 42);
			this.cmdCopy.TabIndex = 1;
			this.cmdCopy.Tag = "/11290/11291/";
			this.cmdCopy.Text = "C&opy";
			this.ToolTip1.SetToolTip(this.cmdCopy, "Copy the XPath expression to the clipboard");
			this.cmdCopy.UseVisualStyleBackColor = false;
			this.cmdClose.BackColor = System.Drawing.SystemColors.Control;
			this.cmdClose.Cursor = System.Windows.Forms.Cursors.Default;
			this.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.cmdClose.Font = new System.Drawing.Font("Arial", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			this.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText;
			this.cmdClose.Location = new System.Drawing.Point(300, 200);
			this.cmdClose.Name = "cmdClose";
			this.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.cmdClose.Size = new System.Drawing.Size(122, 42);
			this.cmdClose.TabIndex = 2;
			this.cmdClose.Tag = "/11290/3142/";
			this.cmdClose.Text = "&Close";
			this.ToolTip1.SetToolTip(this.cmdClose, "Close this dialog");
			this.cmdClose.UseVisualStyleBackColor = false;
			this.Rich1.Font = new System.Drawing.Font("Arial", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			this.Rich1.Location = new System.Drawing.Point(20, 10);
			this.Rich1.Name = "Rich1";
			this.Rich1.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical;
			this.Rich1.Size = new System.Drawing.Size(422, 172);
			this.Rich1.TabIndex = 3;
			this.Rich1.Tag = "/11290//";
			this.Rich1.Text = "RichTextBox1";
			this.AcceptButton = this.cmdClose;
			base.AutoScaleDimensions = new System.Drawing.SizeF(6f, 14f);
			base.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.BackColor = System.Drawing.SystemColors.Control;
			this.CancelButton = this.cmdClose;
			base.ClientSize = new System.Drawing.Size(462, 258);
			base.Controls.Add(this.cmdHelp);
			base.Controls.Add(this.cmdCopy);
			base.Controls.Add(this.cmdClose);
			base.Controls.Add(this.Rich1);
			this.Cursor = System.Windows.Forms.Cursors.Default;
			this.Font = new System.Drawing.Font("Arial", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			base.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
			base.Location = new System.Drawing.Point(4, 36);
			base.MaximizeBox = false;
			base.MinimizeBox = false;
			base.Name = "formclass_frmXPath";
			this.RightToLeft = System.Windows.Forms.RightToLeft.No;
			base.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.Tag = "/11290//";
			this.Text = "XPath";
			base.ResumeLayout(false);
			this.cmdClose.Click += new System.EventHandler(this.CmdClose_Click);
			this.cmdCopy.Click += new System.EventHandler(this.CmdCopy_Click);
			this.cmdHelp.Click += new System.EventHandler(this.CmdHelp_Click);
			this.KeyUp += Formclass_frmXPath_KeyUp;
			base.Load += new System.EventHandler(this.FrmXPath_Load);
		}

		/// <summary>
		/// Runs for the button only, but Enter and Esc also close the dialog, because cmdClose is
		/// both AcceptButton and CancelButton and has DialogResult.Cancel.
		/// </summary>
		private void CmdClose_Click(object eventSender, System.EventArgs eventArgs)
		{
			try
			{
				this.Close();
			}
			catch
			{
				YHandler.PushReport(this.Name, "cmdClose_Click");
			}
		}

		private void CmdCopy_Click(object eventSender, System.EventArgs eventArgs)
		{
			try
			{
				// Cleared first, so if SetText throws (for example on empty text) the clipboard is
				// left empty rather than holding older content.
				System.Windows.Forms.Clipboard.Clear();
				// A selection takes priority over the whole text.
				if (!string.IsNullOrEmpty(this.Rich1.SelectedText))
				{
					System.Windows.Forms.Clipboard.SetText(this.Rich1.SelectedText);
				}
				else
				{
					System.Windows.Forms.Clipboard.SetText(this.Rich1.Text);
				}
			}
			catch
			{
				YHandler.PushReport(this.Name, "cmdCopy_Click");
			}
		}

		private void CmdHelp_Click(object eventSender, System.EventArgs eventArgs)
		{
			try
			{
				// "11290" is the same id that leads every Tag string on this form.
				Module1.ContextHelper.ShowByContextID("11290");
			}
			catch
			{
				YHandler.PushReport(this.Name, "cmdHelp_Click");
			}
		}

		private void Formclass_frmXPath_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			ClassLibrary1.HelpHelper.KeyUpHelpGEHandler(this, HelpPrefix, e);
		}

		private void FrmXPath_Load(object eventSender, System.EventArgs eventArgs)
		{
			try
			{
				// Keeps the designer's font family and replaces its 8-point size with 10.
				this.Rich1.Font = new Font(Rich1.Font.Name, 10);
				// Lets the form's KeyUp see keys pressed while a child control has focus.
				this.KeyPreview = true;
				ClassLibrary1.Rr.LocalizeControls(this);
			}
			catch
			{
				YHandler.PushReport(this.Name, "Form_Load");
			}
		}
	}
}
