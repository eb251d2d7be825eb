/*
 * Builds a lookup of variable labels from the page's DOM, grouped by group name, and answers label
 * queries against one chosen group. GetVariableLabels must fill the groups and a Select method
 * must pick one before LabelFromName can return anything but "".
 */
using System;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace PAAppViewer3
{
	/// <summary>
	/// One name and label pair, read from an element's vname and vlabel attributes.
	/// </summary>
	internal class CVariable
	{
		
		public object Name;
		public object Label;
	}


	class CVariableLabeler
	{
		
		public void SelectGroupByNumber(int GroupNumber)
		{
			CurrentGroup = (CGroup)cGroups[GroupNumber];
		}
		
		public void SelectFirstGroup()
		{
			CurrentGroup = (CGroup)cGroups[1];
		}
		
		/// <summary>
		/// Any failure, such as no selected group or an unknown name, yields "".
		/// </summary>
		public string LabelFromName(string VName)
		{
			string returnS = "";
			try {
				CVariable V = (CVariable)CurrentGroup.cVariables[VName];
				returnS = Convert.ToString(V.Label);
			}
			catch
			{
				returnS = "";
			}
			return returnS;
		}
		
		VBCollection cGroups = null;
		CGroup CurrentGroup= null;
		
		public void GetVariableLabels()
		{
			// Replaced before the early returns, so a page with no body leaves an empty
			// collection, while CurrentGroup keeps its earlier value.
			cGroups = new VBCollection();
			
			mshtml.HTMLBody theBody = Module1.frmMain.GetBodyNode();
			if (theBody == null)
			{
				return;
			}
			mshtml.IHTMLElement thebodyelement = (mshtml.IHTMLElement)theBody.firstChild;
			if (thebodyelement == null)
			{
				return;
			}
			foreach (dynamic a in thebodyelement.children)
			{
				mshtml.IHTMLElement tt = (mshtml.IHTMLElement)a;
				// Only direct children of the body's first child whose vlc attribute equals
				// "variablelabels", ignoring case, hold groups, and each of their children becomes
				// one group.
				if (string.Equals(ModUtilities.GetTheAttribute(tt, ("vlc")), "variablelabels", StringComparison.OrdinalIgnoreCase))
				{
					
					foreach (dynamic a2 in tt.children)
					{
						mshtml.IHTMLElement t2 = (mshtml.IHTMLElement)a2;
						CGroup G = new CGroup();
						VBCollection current = new VBCollection();
						G.Name = ModUtilities.GetTheAttribute(t2, ("groupname"));
						foreach (dynamic a3 in ((mshtml.IHTMLDOMNode)t2).childNodes)
						{
							// Non-element nodes such as text fail this cast and are skipped.
							mshtml.IHTMLElement t3 = a3 as mshtml.IHTMLElement;
							if (t3 == null)
							{
								continue;
							}
							{
								var withVar = new CVariable();
								withVar.Name = ModUtilities.GetTheAttribute(t3, ("vname"));
								withVar.Label = ModUtilities.GetTheAttribute(t3, ("vlabel"));
								// Variables with an empty vname are not stored.
								if (!string.IsNullOrEmpty(withVar.Name.ToString()))
								{
									current.Add(withVar, withVar.Name.ToString());
								}
							}
						}
						G.cVariables = current;
						cGroups.Add(G, G.Name);
					}
				}
			}
		}
	}
}
