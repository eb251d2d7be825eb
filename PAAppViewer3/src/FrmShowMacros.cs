/*
 * Shows, in a list box, the macros that apply to the HTML element held in
 * Module1.gClickedElement.Ee. ListMacros clears the list and adds a header line and column entries
 * pairing the table's first-row colid attributes with the matching cells of the clicked element's
 * row. It then adds values of the searched attributes found on the element and on each of its
 * ancestors. Resizing stretches the list over the whole client area, and double-clicking an entry
 * reads its text up to the first closing parenthesis.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;

namespace PAAppViewer3
{
	internal class FrmShowMacros : Form
	{
		private IContainer components;
		public ToolTip ToolTip1;
		public ListBox List1;
		
		public FrmShowMacros()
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
		
		private void InitializeComponent()
		{
			ResourceManager resources = new ResourceManager(typeof(FrmShowMacros));
			this.components = new Container();
			this.ToolTip1 = new ToolTip(this.components);
			this.List1 = new ListBox();
			this.SuspendLayout();
			this.ToolTip1.Active = true;
			this.Text = "Macros";
			this.ClientSize = new Size(165, 231);
			this.Location = new Point(5, 29);
			this.Icon = (Icon)resources.GetObject("frmShowMacros.Icon");
			this.StartPosition = FormStartPosition.WindowsDefaultLocation;
			this.Font = new Font("Arial", 8F, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.BackColor = SystemColors.Control;
			this.FormBorderStyle = FormBorderStyle.Sizable;
			this.ControlBox = true;
			this.Enabled = true;
			this.KeyPreview = false;
			this.MaximizeBox = true;
			this.MinimizeBox = true;
			this.Cursor = Cursors.Default;
			this.RightToLeft = RightToLeft.No;
			this.ShowInTaskbar = true;
			this.HelpButton = false;
			this.WindowState = FormWindowState.Normal;
			this.Name = "frmShowMacros";
			this.List1.Font = new Font("Arial", 9.6F, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
			this.List1.Size = new Size(82, 88);
			this.List1.Location = new Point(30, 10);
			this.List1.TabIndex = 0;
			this.List1.BorderStyle = BorderStyle.Fixed3D;
			this.List1.BackColor = SystemColors.Window;
			this.List1.CausesValidation = true;
			this.List1.Enabled = true;
			this.List1.ForeColor = SystemColors.WindowText;
			this.List1.IntegralHeight = true;
			this.List1.Cursor = Cursors.Default;
			this.List1.SelectionMode = SelectionMode.One;
			this.List1.RightToLeft = RightToLeft.No;
			this.List1.Sorted = false;
			this.List1.TabStop = true;
			this.List1.Visible = true;
			this.List1.MultiColumn = false;
			this.List1.Name = "List1";
			this.Controls.Add(this.List1);
			this.ResumeLayout(false);
			this.PerformLayout();
			this.Resize += new EventHandler(FrmShowMacros_Resize);
			this.List1.DoubleClick += new EventHandler(List1_DoubleClick);
		}
		
		private void FrmShowMacros_Resize(object eventSender, EventArgs eventArgs)
		{
			
			try
			{
				
				List1.SetBounds(0, 0, ClientRectangle.Width, ClientRectangle.Height);
				
			}
			catch (Exception)
			{
				
			}
		}
		
		
		/// <summary>
		/// Callers must call this to refill the list; when there is no element the list is left
		/// empty.
		/// </summary>
		public void ListMacros()
		{
			List1.Items.Clear();
			
			if (Module1.gClickedElement.Ee == null)
			{
				return;
			}
			
			List1.Items.Add("() =");
			List1.Items.Add("");
			//list %colid7%
			ListColumnIDMacros();
			List1.Items.Add("");
			ListSeeAboveMacros();
		}
		
		private void ListColumnIDMacros()
		{
			//list colid macros like %colid7%
			mshtml.IHTMLElement eRow = Module1.gClickedElement.Ee.parentElement;
			// The row's grandparent must exist, or the cast on the next line yields null and
			// reading firstChild throws.
			mshtml.IHTMLElement eTable = eRow.parentElement.parentElement; //<TABLE><TBODY> X is anchor row <TR>
			mshtml.IHTMLElement eTheRow = (mshtml.IHTMLElement)((mshtml.IHTMLDOMNode)eTable).firstChild; //colid stuff is in the first child
			int N = ((dynamic)eTheRow.children).length;
			
			// Cell i of the first row is paired with cell i of the clicked row. For example, colid
			// "7" over a cell holding "abc" gives "col(7) = abc". Only cells with a non-empty
			// colid add an entry.
			for (int i = 0, loopTo = N - 1; i <= loopTo; i++)
			{
				string sColumnID = ModUtilities.GetTheAttribute(((dynamic)eTheRow.children)(i), "colid");
				if (!string.IsNullOrEmpty(sColumnID))
				{
					string s = "col(" + sColumnID + ")";
					if (((dynamic)eRow.children)(i) == null)
					{
						s = s + " =";
					}
					else
					{
						s = s + " = " + ((dynamic)eRow.children)(i).innerHTML;
					}
					List1.Items.Add(s);
				}
			}
		}
		
		/// <summary>
		/// These fields are filled on the first call and reused by later calls.
		/// </summary>
		int ListSeeAboveMacros_N;
		string[] ListSeeAboveMacros_sMacrosToSearchFor;
		bool ListSeeAboveMacros_BeenHere = false;
		
		private void ListSeeAboveMacros()
		{
			//list <seeabove>_("<macro>")
			if (!ListSeeAboveMacros_BeenHere)
			{
				ListSeeAboveMacros_BeenHere = true;
				ListSeeAboveMacros_N = 3;
				ListSeeAboveMacros_sMacrosToSearchFor = new string[ListSeeAboveMacros_N];
				ListSeeAboveMacros_sMacrosToSearchFor[0] = "xxxxx";
				ListSeeAboveMacros_sMacrosToSearchFor[1] = "depvar";
				ListSeeAboveMacros_sMacrosToSearchFor[2] = "yyyyy";
			}
			
			var element = Module1.gClickedElement.Ee;
			// The loop climbs through parentElement until it reaches null. It adds one entry for
			// each attribute found at each level, nearest first.
			while (true)
			{
				if (element == null)
				{
					break;
				}
				for (int i = 0; i < ListSeeAboveMacros_N; i++)
				{
					string sColumnID = ModUtilities.GetTheAttribute(element, ListSeeAboveMacros_sMacrosToSearchFor[i]);
					if (!string.IsNullOrEmpty(sColumnID))
					{
						
						List1.Items.Add("SeeAbove(" + ListSeeAboveMacros_sMacrosToSearchFor[i] + ") = " + sColumnID);
					}
				}
				element = element.parentElement;
			}
		}
		
		private void List1_DoubleClick(object eventSender, EventArgs eventArgs)
		{
			
			try
			{
				string sMacro = null;
				int i = 0;
				
				if (!string.IsNullOrEmpty(List1.Text))
				{
					// IndexOf returns -1 when there is no ")", which makes i 0, so such entries
					// are skipped. For example, "col(7) = abc" gives i = 6 and sMacro "%col(7)".
					i = List1.Text.IndexOf(")") + 1;
					if (i > 0)
					{
						sMacro = "%" + List1.Text.Substring(0, i); //embed returning symbol with the macro
					}
					
				}
				
			}
			catch
			{
                YHandler.PushReport(this.Name, "List1_DblClick");
			}
			
		}
	}
	
}
