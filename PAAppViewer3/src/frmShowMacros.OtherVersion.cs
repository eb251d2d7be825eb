/*
 * Fills a list box with macro names and their current values for the HTML element held in
 * Module1.gClickedElement.ee. ListMacros is the entry point. It clears the list, then adds column
 * macros built from the heading row's colid attributes paired with the clicked row's cells. After
 * those it adds attribute values found by walking up from the clicked element. On resize the list
 * is stretched to fill the form, and double-clicking reads the macro name from the chosen line.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Diagnostics;
using System.Windows.Forms;
using mshtml;


namespace PAAppViewer3
{
	internal class frmShowMacros : System.Windows.Forms.Form
	{

		// This form is currently not used, but is useful for finding custom macros in specific sites.


		[System.Diagnostics.DebuggerNonUserCode()]
		public frmShowMacros()
		{
			InitializeComponent();
		}

		//Form overrides dispose to clean up the component list.
		[System.Diagnostics.DebuggerNonUserCode()]
		protected override void Dispose(bool Disposing)
		{
			if (Disposing) {
				if ((components != null)) {
					components.Dispose();
				}
			}
			base.Dispose(Disposing);
		}

		//Required by the Windows Form Designer
		private System.ComponentModel.IContainer components;
	public System.Windows.Forms.ToolTip ToolTip1;
	public System.Windows.Forms.ListBox List1;
		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		[System.Diagnostics.DebuggerStepThrough()]private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(frmShowMacros));
			this.components = new System.ComponentModel.Container();
			//ToolTip1 created earlier to stop duplicate ambient properties error in MS help.
			this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.List1 = new System.Windows.Forms.ListBox();
			this.SuspendLayout();
			this.ToolTip1.Active = true;
			this.Text = "Macros";
			this.ClientSize = new System.Drawing.Size(165, 231);
			this.Location = new System.Drawing.Point(5, 29);
			this.Icon = (System.Drawing.Icon)resources.GetObject("frmShowMacros.Icon");
			this.StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultLocation;
			this.Font = new System.Drawing.Font("Arial", 8, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)0));
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.BackColor = System.Drawing.SystemColors.Control;
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable;
			this.ControlBox = true;
			this.Enabled = true;
			this.KeyPreview = false;
			this.MaximizeBox = true;
			this.MinimizeBox = true;
			this.Cursor = System.Windows.Forms.Cursors.Default;
			this.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.ShowInTaskbar = true;
			this.HelpButton = false;
			this.WindowState = System.Windows.Forms.FormWindowState.Normal;
			this.Name = "frmShowMacros";
			this.List1.Font = new System.Drawing.Font("Arial", 9.6f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)0));
			this.List1.Size = new System.Drawing.Size(82, 88);
			this.List1.Location = new System.Drawing.Point(30, 10);
			this.List1.TabIndex = 0;
			this.List1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.List1.BackColor = System.Drawing.SystemColors.Window;
			this.List1.CausesValidation = true;
			this.List1.Enabled = true;
			this.List1.ForeColor = System.Drawing.SystemColors.WindowText;
			this.List1.IntegralHeight = true;
			this.List1.Cursor = System.Windows.Forms.Cursors.Default;
			this.List1.SelectionMode = System.Windows.Forms.SelectionMode.One;
			this.List1.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.List1.Sorted = false;
			this.List1.TabStop = true;
			this.List1.Visible = true;
			this.List1.MultiColumn = false;
			this.List1.Name = "List1";
			this.Controls.Add(List1);
			this.ResumeLayout(false);
			this.PerformLayout();
			this.Resize += new System.EventHandler(this.frmShowMacros_Resize);
			List1.DoubleClick += new System.EventHandler(this.List1_DoubleClick);
		}

		private void frmShowMacros_Resize(System.Object eventSender, System.EventArgs eventArgs)
		{
			try {
				// Fills the whole client area with the list; any exception from SetBounds is
				// ignored.
				List1.SetBounds(0, 0, ClientRectangle.Width, ClientRectangle.Height, System.Windows.Forms.BoundsSpecified.All);
			} catch (System.Exception) {
			}
		}

		public void ListMacros()
		{
			List1.Items.Clear();
			// With no clicked element the list stays empty, since it was already cleared above.
			if (Module1.gClickedElement.ee == null) {
				return;
			}
			List1.Items.Add("() =");
			// Blank items separate the groups of entries.
			List1.Items.Add("");
			ListColumnIDMacros();
			List1.Items.Add("");

			ListSeeAboveMacros();
		}

		private void ListColumnIDMacros()
		{
			IHTMLElement eXlatTable = null;
			IHTMLElement eXlatRow = null;
			IHTMLElement eOneOutputRow = null;
			string sCol = null;
			int i = 0;
			checked {

				// The clicked element is taken to be a cell, so its parent is the output row, and
				// two levels above that row is the table whose first row holds the headings.
				eOneOutputRow = Module1.gClickedElement.ee.parentElement;

				// Get table containing the row above this output row:
				eXlatTable = eOneOutputRow.parentElement.parentElement;

				// First row in that table:
				eXlatRow = (IHTMLElement)((IHTMLDOMNode)eXlatTable).firstChild;
				int nChildren = eXlatRow.children.length;
				// Pairs each heading cell with the output row's cell at the same index, skipping
				// headings without a colid. For colid "amt" over a cell holding "12" the item is
				// "col(amt) = 12", and a null cell gives "col(amt) =". The checked block makes
				// arithmetic overflow throw.
				for (i = 0; i < nChildren; i++) {
					// This is the colid's for the column headings, so get the language for this column heading, not the guts of the column:
					string sColid = modUtilities.GetTheAttribute(eXlatRow.children(i), "colid");
					if (!string.IsNullOrEmpty(sColid)) {
						sCol = "col(" + sColid + ")";
						if (eOneOutputRow.children(i) == null) {
							sCol += " =";
						} else {
							sCol = sCol + " = " + eOneOutputRow.children(i).innerHTML;
						}
						List1.Items.Add(sCol);
					}
				}
			}
		     }

		private bool ListSeeAboveMacros_BeenHere;
		private string[] ListSeeAboveMacros_sMacrosToSearchFor;
		private int ListSeeAboveMacros_N;
		private void ListSeeAboveMacros()
		{
			IHTMLElement eThis = null;
			string sAttr = null;
			int i = 0;
			// The three attribute names are set up once per form instance and kept in these fields
			// for later calls.
			if (!ListSeeAboveMacros_BeenHere) {
				ListSeeAboveMacros_BeenHere = true;
				ListSeeAboveMacros_N = 3;
				ListSeeAboveMacros_sMacrosToSearchFor = new string[ListSeeAboveMacros_N];
				ListSeeAboveMacros_sMacrosToSearchFor[0] = "xxxxx";
				ListSeeAboveMacros_sMacrosToSearchFor[1] = "depvar";
				ListSeeAboveMacros_sMacrosToSearchFor[2] = "yyyyy";
			}
			eThis = Module1.gClickedElement.ee;
			// Walks from the clicked element up through each ancestor until parentElement returns
			// null. It adds "SeeAbove(name) = value" for every listed attribute that is non-empty,
			// so nearer elements appear first and one name can appear at several levels.
			while (true) {
				if (eThis == null) {
					break;
				} else {
					for (i = 0; i <= ListSeeAboveMacros_N - 1; i += 1) {
						sAttr = modUtilities.GetTheAttribute(eThis, ListSeeAboveMacros_sMacrosToSearchFor[i]);
						if (!string.IsNullOrEmpty(sAttr)) {
							List1.Items.Add("SeeAbove(" + ListSeeAboveMacros_sMacrosToSearchFor[i] + ") = " + sAttr);
						}
					}
					eThis = eThis.parentElement;
				}
			}
		}
		
		private void List1_DoubleClick(System.Object eventSender, System.EventArgs eventArgs)
		{
			string S = null;
			int i = 0;
			try {
				if (!string.IsNullOrEmpty(List1.Text)) {
					// Keeps the text up to and including the first ")" and prefixes "%", so
					// "col(amt) = 12" becomes "%col(amt)"; text with no ")" gives -1 + 1 = 0 and
					// is skipped.
					i = List1.Text.IndexOf(")") + 1;
					if (i > 0) {
						S="%" + List1.Text.Substring(0, i);

					}
				}
			} catch {
				// Failures are reported with the form name and handler name instead of being
				// thrown.
				YHandler.PushReport(Name, "List1_DblClick");
			}
		}
	}
}
