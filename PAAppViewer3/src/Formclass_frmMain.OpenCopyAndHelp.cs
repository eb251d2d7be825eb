/*
 * Opens output files into the embedded browser, copies the selection or a tree node's element,
 * shows help and the about box, and sets table cell spacing. Opening checks the chosen file,
 * clears the four navigator trees and then navigates wb1 to it. Both copy paths select content in
 * hdoc through a text range or a clicked element, run the browser's copy command, and then empty
 * any selection they made themselves.
 */
using System;
using System.Windows.Forms;
using ClassLibrary1;
using mshtml;

namespace PAAppViewer3
{
	internal partial class Formclass_frmMain : Form
	{
		public string NextKey()
		{
			// checked makes overflow past int.MaxValue throw rather than wrap, so keys run "1",
			// "2", "3" and so on without repeating.
			NextKey_counter = checked(NextKey_counter + 1);
			return Convert.ToString(NextKey_counter);
		}

		public void NewHtmlString(string HtmlString)
		{
			TopElement.insertAdjacentHTML("beforeEnd", HtmlString);
			// NewHtmlNode becomes the body's first child element.
			NewHtmlNode = hdoc.body.children.item(0);
		}

		private void InitialReformatAfterLoad()
		{
			try
			{
				ReFormatNumbers(NewHtmlNode);
			}
			catch
			{
				YHandler.PushRaise(Name, "InitialReformatAfterLoad");
			}
		}

		private void DoPageSetup()
		{
			((dynamic)wb1.ActiveXInstance).ExecWB(OLECMDID_PAGESETUP, OLECMDEXECOPT_DODEFAULT);
		}

		private string GetFilter()
		{
			// Yields two filter entries: the translated label with (*.ZenraraOutput), then HTML
			// with *.html;*.htm.
			return Rr.Xr("11240_Zenrara Output") + " (*." + GetDefaultExtension() + ")|*." + GetDefaultExtension() + "|HTML (*.html;*.htm)|*.html;*.htm";
		}

		private string GetDefaultExtension()
		{
			return "ZenraraOutput";
		}

		private void DoOpenHtml()
		{
			try
			{
				cmdlg1Open.InitialDirectory = Config.InitDir;
				cmdlg1Save.InitialDirectory = Config.InitDir;
				cmdlg1Open.Filter = GetFilter();
				cmdlg1Save.Filter = GetFilter();
				cmdlg1Open.DefaultExt = GetDefaultExtension();
				cmdlg1Save.DefaultExt = GetDefaultExtension();
				if (cmdlg1Open.ShowDialog() == DialogResult.Cancel)
				{
					return;
				}
				// The save dialog then defaults to the file just opened.
				cmdlg1Save.FileName = cmdlg1Open.FileName;
				string fileName = cmdlg1Open.FileName;
				if (IsViewerFile(fileName))
				{
					ClearTreesAndNavigate(fileName);
				}
				else
				{
					MessageBox.Show(Rr.XrMacro("11242_%1 is not an Zenrara output file.", fileName));
				}
				// Runs whether or not the file was accepted, but is skipped on cancel.
				Config.InitDir = System.IO.Path.GetDirectoryName(cmdlg1Open.FileName);
			}
			catch
			{
				YHandler.PushReport(Name, "DoOpenHtml");
			}
		}

		public void ClearTreesAndNavigate(string sURL)
		{
			// Clearing first leaves no nodes from the previous document while the new page loads.
			ClearTrees();
			wb1.Navigate(new Uri(sURL));
		}

		private void ClearTrees()
		{
			// Clearing raises no AfterSelect; under Mono removing a selected node selects (and raises) the next one.
			TreeMatrix.SelectedNode = TreeBoot.SelectedNode = TreeGroups.SelectedNode = TreeModels.SelectedNode = null;
			TreeMatrix.Nodes.Clear();
			TreeBoot.Nodes.Clear();
			TreeGroups.Nodes.Clear();
			TreeModels.Nodes.Clear();
		}

		public void RefreshTrees()
		{
			ClearTrees();
			// Rebuilds the trees from the document already loaded, without navigating again.
			HtmlToNavigator(null);
		}

		private void RemoveAnyHighlighting()
		{
		}

		private int SelectSelectedTreeNode()
		{
			if (Hbody == null)
			{
				// Returns 1 when there is no body and 0 otherwise; CopyTreeNode ignores the value.
				return 1;
			}
			IHTMLTxtRange iHTMLTxtRange = Hbody.createTextRange();
			TreeNode selectedNode = TreeMatrix.SelectedNode;
			if (selectedNode != null)
			{
				IHTMLElement elementForModelGroupFromNode = GetElementForModelGroupFromNode(selectedNode);
				if (elementForModelGroupFromNode != null)
				{
					ShowElement(elementForModelGroupFromNode);
					iHTMLTxtRange.moveToElementText(elementForModelGroupFromNode);
					iHTMLTxtRange.select();
				}
			}
			return 0;
		}

		private void CopyTreeNode()
		{
			SelectSelectedTreeNode();
			((dynamic)wb1.ActiveXInstance).ExecWB(OLECMDID_COPY, OLECMDEXECOPT_DONTPROMPTUSER);
			// Clears the selection this method made, so none stays on screen after copying.
			hdoc.selection.empty();
		}

		public void DoEditCopy()
		{
			try
			{
				// Remembers whether the selection started empty, so that only a selection made
				// here is cleared afterwards.
				bool flag = string.Equals(hdoc.selection.type, "none", StringComparison.OrdinalIgnoreCase);
				if (flag)
				{
					SelectMostRecentlyClickedElement();
				}
				if (!string.Equals(hdoc.selection.type, "none", StringComparison.OrdinalIgnoreCase))
				{
					((dynamic)wb1.ActiveXInstance).ExecWB(OLECMDID_COPY, OLECMDEXECOPT_DONTPROMPTUSER);
				}
				if (flag)
				{
					hdoc.selection.empty();
				}
			}
			catch
			{
				YHandler.PushReport(Name, "DoEditCopy");
			}
		}

		private void DoHelpContents()
		{
			try
			{
				Module1.ContextHelper.ShowByContextID("11200");
			}
			catch
			{
				YHandler.PushReport(Name, "DoHelpContents");
			}
		}

		private void DoHelpAbout()
		{
			// Any earlier about form is disposed before a new one is shown modally.
			Module1.frmAbout?.Dispose();
			Module1.frmAbout = new Formclass_frmAbout();
			Module1.frmAbout.ShowDialog(this);
		}

		public void SetSpacing()
		{
			string text = ComboBoxSpacing.Text.Trim(' ');
			if (text == "")
			{
				return;
			}
			IHTMLRuleStyle iHTMLRuleStyle = StyleFromSelector("TD");
			if (iHTMLRuleStyle == null)
			{
				return;
			}
			// For example, "4" becomes "4pt" on both left and right padding of the TD rule, and
			// the stylesheet is then saved.
			string text2 = text + "pt";
			iHTMLRuleStyle.paddingLeft = text2;
			iHTMLRuleStyle.paddingRight = text2;
			SaveStylesheet();
		}
	}
}
