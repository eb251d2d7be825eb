/*
 * Reads viewer settings back from the loaded HTML page into the form's controls, moves keyboard
 * focus among the trees, the browser and the toolbar, and saves the current page to a numbered
 * temp file that an external program opens. FirstPartOfDocumentComplete fills the shared hdoc,
 * Hbody and TopElement fields, rebuilds the top marker element if it is absent, then sets the
 * decimals, spacing and border controls from its attributes and from style rules. The combo-box
 * handlers act only after bFinishedLoading is set, so the control changes made while the page
 * loads don't re-apply settings. Ctrl+1 to Ctrl+6 on the form, and keys previewed in the browser,
 * go through SetFocus, and focus events darken the panel behind the focused control.
 * ButtonOpenGeneric moves the tree selection to the root node while it saves the page, then
 * restores it.
 */
using ClassLibrary1;
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using mshtml;

namespace PAAppViewer3
{
    internal partial class Formclass_frmMain : Form
    {
        /// <summary>
        /// Static, so every instance of the form shares one configuration; the page's decimals
        /// setting is copied into it when a document completes.
        /// </summary>
        internal static CConfig Config = CConfig.GetConfiguration();

        private void FirstPartOfDocumentComplete(object URL)
        {
            if (string.Equals(Convert.ToString(URL), "http:///", StringComparison.OrdinalIgnoreCase))
            {
                // we still cannot load dom here - it will cause JS error
            }
            else
            {
                // These fields are read by other handlers: Wb1_GotFocus compares the active
                // element to hdoc.body, and ButtonOpenGeneric saves only when hdoc is set.
                hdoc = (HTMLDocument)wb1.Document.DomDocument;

                Hbody = (HTMLBody)hdoc.body;

                // Searches the body for the element whose ntype attribute is "top"; the page-level
                // settings below are read from its attributes.
                TopElement = (HTMLHtmlElement)FindFirstChildByAttribute((IHTMLElement)Hbody, "ntype", "top");

                if (TopElement == null)
                {
                    // Re-create it if missing.
                    TopElement = (HTMLHtmlElement)hdoc.createElement("DIV");
                    // A rebuilt element has no Decimals attribute, so the decimals setting below
                    // falls back to "3".
                    TopElement.setAttribute("nodecaption", "Zenrara Applications");
                    TopElement.setAttribute("ntype", "top");
                    TopElement.setAttribute("helpfile", "ZenraraApps");
                    TopElement.setAttribute("version", MOutputViewer.ViewerVersionNumber().ToString());
                    Hbody.appendChild((IHTMLDOMNode)TopElement);
                }

                // The Decimals attribute is parsed as an integer, for example Decimals="2" gives 2
                // places, and the value goes both to the session setting and to the shared Config.
                Module1.Nonpersist.DecimalPlaces = int.Parse(GetAttributeWithDefault((IHTMLElement)TopElement, "Decimals", "3"));
                Config.DecimalPlaces = Module1.Nonpersist.DecimalPlaces;
                MakeFormatString();
                // The list index is the decimal count minus one: 1 place selects index 0 and 3
                // places select index 2.
                ComboBoxDecimals.SelectedIndex = Module1.Nonpersist.DecimalPlaces - 1;

                IHTMLRuleStyle rule = StyleFromSelector("TD");
                if (rule != null)
                {
                    // A left padding such as "7pt" is cut to "7" and selects spacing index 7. Any
                    // value that does not end in "pt", such as "7px", falls back to "5".
                    string s = Convert.ToString(rule.paddingLeft);
                    if (s.Length >= 2 && string.Equals(VB_Right(s, 2), "pt", StringComparison.OrdinalIgnoreCase))
                    {
                        s = VB_Left(s, s.Length - 2);
                    }
                    else
                    {
                        s = "5";
                    }

                    // Spacing changes only when the trimmed text is numeric; otherwise the combo
                    // box keeps its current selection.
                    if (NumericHelper.IsNumeric(s))
                    {
                        ComboBoxSpacing.SelectedIndex = int.Parse(s);
                    }
                }

                // The rules button is checked only when a .B2 rule exists and its bottom border is
                // solid; a missing rule leaves it unchecked.
                var bBorderOn = false;
                rule = StyleFromSelector(".B2");
                if (rule != null)
                {
                    if (string.Equals(rule.borderBottomStyle, "solid", StringComparison.OrdinalIgnoreCase))
                    {
                        bBorderOn = true;
                    }
                }

                ButtonTableRules.Checked = bBorderOn;
                // Cleared again so the result for .B2 does not carry over into the table-border
                // check.
                bBorderOn = false;
                rule = StyleFromSelector("Table");
                if (rule != null)
                {
                    if (string.Equals(rule.borderBottomStyle, "solid", StringComparison.OrdinalIgnoreCase))
                    {
                        bBorderOn = true;
                    }
                }

                ButtonTableBorder.Checked = bBorderOn;
            }
        }

        /// <summary>
        /// Returns the last k characters; k must not exceed the string's length, which the caller
        /// checks with its Length &gt;= 2 test.
        /// </summary>
        private string VB_Right(string s, int k)
        {
            return s.Substring(s.Length - k);
        }

        /// <summary>
        /// Returns the first k characters of s.
        /// </summary>
        private string VB_Left(string s, int k)
        {
            return s.Substring(0, k);
        }

        /// <summary>
        /// Ignored until loading has finished, because FirstPartOfDocumentComplete sets this index
        /// itself from the page.
        /// </summary>
        private void ComboBoxDecimals_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (bFinishedLoading)
            {
                SetDecimalPlaces();
            }
        }

        private void ComboBoxSpacing_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (bFinishedLoading)
            {
                SetSpacing();
            }
        }

        private void ComboBoxColumns_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (bFinishedLoading)
            {
                SetColumns();
            }
        }


        /// <summary>
        /// Picks the action from the menu item that is highlighted at click time: item 0 selects,
        /// item 1 copies, item 2 shows the path. Reordering the menu changes which action runs.
        /// </summary>
        private void ContextMenuStrip1_Click(object sender, EventArgs e)
        {

            if (ContextMenuStrip1.Items[0].Selected)
            {
                SelectMostRecentlyClickedElement();
            }
            else
            {
                if (ContextMenuStrip1.Items[1].Selected)
                {
                    DoEditCopy();
                }
                else if (ContextMenuStrip1.Items[2].Selected)
                {
                    DoShowXPath();
                }
            }
        }


        /// <summary>
        /// Key releases go to the shared help handler together with this form's HelpPrefix.
        /// </summary>
        private void Formclass_frmMain_KeyUp(object sender, KeyEventArgs e)
        {
            HelpHelper.KeyUpHelpGEHandler(this, HelpPrefix, e);
        }

        /// <summary>
        /// Every key previewed by the browser is offered to SetFocus, with no modifier check, and
        /// its return value is ignored here.
        /// </summary>
        private void Wb1_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {
            SetFocus(e.KeyCode);
        }

        /// <summary>
        /// Maps keys 1–6 to focus targets and returns true when the key was mapped, so the caller
        /// can mark it handled. Key 5 focuses the browser directly; every other mapped key first
        /// runs ConditionallySetFocusToBrowser.
        /// </summary>
        private bool SetFocus(Keys keyCode)
        {
            switch (keyCode)
            {
                case Keys.D1
             :
                    {
                        ConditionallySetFocusToBrowser();
                        TreeMatrix.Focus();
                        return true;
                    }

                case Keys.D2
             :
                    {
                        ConditionallySetFocusToBrowser();
                        TreeBoot.Focus();
                        return true;
                    }

                case Keys.D3
             :
                    {
                        ConditionallySetFocusToBrowser();
                        TreeGroups.Focus();
                        return true;
                    }

                case Keys.D4
             :
                    {
                        ConditionallySetFocusToBrowser();
                        TreeModels.Focus();
                        return true;
                    }

                case Keys.D5
             :
                    {
                        SetFocusToWebBrowser();
                        return true;
                    }

                case Keys.D6
             :
                    {
                        ConditionallySetFocusToBrowser();
                        ToolStrip1.Focus();
                        return true;
                    }

                default:
                    {
                        return false;
                    }
            }
        }

        /// <summary>
        /// Acts only while the flag set in Wb1_GotFocus is true: it focuses wb1 and clears the flag
        /// before the caller moves focus to another control.
        /// </summary>
        private void ConditionallySetFocusToBrowser()
        {
            if (BrowserHasFocus)
            {
                wb1.Focus();
                BrowserHasFocus = false;
            }
        }

        private void SetFocusToWebBrowser()
        {
            wb1.Focus();
        }

        private void TreeMatrix_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Enter in the matrix tree jumps to the browser, and Handled keeps the character from
            // reaching the tree.
            if (e.KeyChar == '\r')
            {
                SetFocusToWebBrowser();
                e.Handled = true;
            }
        }

        private void Wb1_GotFocus(object sender, EventArgs e)
        {
            BrowserHasFocus = true;
            // Panel5 sits behind the browser, so its dark back color frames the browser while it
            // has focus.
            Panel5.BackColor = SystemColors.ControlDarkDark;
            try
            {
                // When nothing inside the page has focus, or only the body does, the document is
                // focused and a Tab is sent so focus moves to the page's first tab stop. SendWait
                // blocks until the key has been processed.
                if (wb1.Document.ActiveElement is null || ReferenceEquals(wb1.Document.ActiveElement, hdoc.body))
                {
                    wb1.Document.Focus();
                    SendKeys.SendWait("{TAB}");
                }
            }
            catch (Exception ex)
            {
                // errors here are benign.
            }
        }

        private void Wb1_LostFocus(object sender, EventArgs e)
        {
            Panel5.BackColor = SystemColors.Control;
        }

        private void TreeMatrix_GotFocus(object sender, EventArgs e)
        {
            // Panels 1 to 4 frame the four trees the same way: dark while the tree has focus,
            // normal control color otherwise.
            Panel1.BackColor = SystemColors.ControlDarkDark;
        }

        private void TreeMatrix_LostFocus(object sender, EventArgs e)
        {
            Panel1.BackColor = SystemColors.Control;
        }

        private void TreeBoot_GotFocus(object sender, EventArgs e)
        {
            Panel2.BackColor = SystemColors.ControlDarkDark;
        }

        private void TreeBoot_LostFocus(object sender, EventArgs e)
        {
            Panel2.BackColor = SystemColors.Control;
        }

        private void TreeGroups_GotFocus(object sender, EventArgs e)
        {
            Panel3.BackColor = SystemColors.ControlDarkDark;
        }

        private void TreeGroups_LostFocus(object sender, EventArgs e)
        {
            Panel3.BackColor = SystemColors.Control;
        }

        private void TreeModels_GotFocus(object sender, EventArgs e)
        {
            Panel4.BackColor = SystemColors.ControlDarkDark;
        }

        private void TreeModels_LostFocus(object sender, EventArgs e)
        {
            Panel4.BackColor = SystemColors.Control;
        }

        private void ToolStrip1_GotFocus(object sender, EventArgs e)
        {
            // Focus that reaches the tool strip is handed to the print preview button, so keyboard
            // use starts there.
            ButtonPrintPreview.Select();
        }

        /// <summary>
        /// Asks the shell for the small or large icon of an extension; the USEFILEATTRIBUTES flag
        /// means no file with that extension has to exist.
        /// </summary>
        private Bitmap GetFileIcon(string fileExt, IconSize ICOsize = IconSize.SHGFI_SMALLICON)
        {
            SHFILEINFO SHFI;

            SHFI = default(SHFILEINFO);

            SHGetFileInfo(fileExt, FILE_ATTRIBUTE_NORMAL, ref SHFI, Marshal.SizeOf(SHFI), SHGFI_ICON | (int)ICOsize | (int)IconSize.SHGFI_USEFILEATTRIBUTES);

            var retval = Icon.FromHandle(SHFI.hIcon).ToBitmap();

            // The icon is copied into a new bitmap first, so its native handle can be destroyed
            // here without affecting the return value.
            DestroyIcon(SHFI.hIcon);

            return retval;
        }

        /// <summary>
        /// Looks up the program registered for the extension's "open" verb. It returns an empty
        /// string when the call throws, when it returns nonzero, or when the result is
        /// openwith.exe.
        /// </summary>
        private string GetExeFromDocumentExtension(string extension)
        {
            long lResult = 0L;
            int lenStatusString = 1041;
            var statusString = new StringBuilder(lenStatusString);

            try
            {
                uint z = (uint)lenStatusString;
                // z passes in the buffer capacity and comes back holding the length written.
                lResult = AssocQueryString(0U, 2U, extension, "open", statusString, ref z);
                lenStatusString = (int)z;
                                
            }
          
            catch (Exception ex)
            {
                Trace.WriteLine("An exception occurred in {0} when calling AssocQueryString\r\n" + ex.ToString(), "GetExeFromDocumentExtension");
                return "";
            }

            if (lResult != 0L)
            {
                // A nonzero result is only traced and then falls through to the empty return.
                Trace.WriteLine("AssocQueryString returned " + lResult.ToString());
            }
            else  if (string.Equals(Path.GetFileName(statusString.ToString()).ToLower(), "openwith.exe", StringComparison.OrdinalIgnoreCase))
            {
            }
            else
            {
                return statusString.ToString();
            }

            return "";
        }

        private void ButtonOpenInBrowser_Click(object sender, EventArgs e)
        {
            ButtonOpenGeneric(BrowserProgramPath);
        }

        private void ButtonOpenInExcel_Click(object sender, EventArgs e)
        {
            ButtonOpenGeneric(ExcelProgramPath);
        }

        private void ButtonOpenInWord_Click(object sender, EventArgs e)
        {
            ButtonOpenGeneric(WordProgramPath);
        }


        private void ButtonOpenGeneric(string programPath)
        {
            string baseName;

            try
            {
                // Takes the last URL segment without its extension, so ".../report.html" gives
                // "report". An unreadable URL or an empty result falls back to "base".
                baseName = Path.GetFileNameWithoutExtension(wb1.Url.AbsoluteUri);
            }
            
            catch (Exception ex)
            {
                baseName = "";
            }

            if (string.IsNullOrEmpty(baseName))
            {
                baseName = "base";
            }

            // The counter keeps increasing across calls and is padded to three digits, so the
            // third export of report.html writes "report-003.html" in the temp folder; after 999
            // the number grows to four digits.
            ButtonOpenGeneric_counter += 1L;
            string filepath = GetPaths.ZenraraTemp() + baseName + "-" + ButtonOpenGeneric_counter.ToString("000") + ".html";
            TreeNode currentNode = null;

            try
            {
                if (hdoc is object)
                {
                    currentNode = TreeMatrix.SelectedNode;

                    // The selection is moved to the root node while the HTML is saved (a page with
                    // no tree is saved as shown), and the user's node is restored in finally even
                    // if writing or launching fails.
                    if (TreeMatrix.Nodes.Count > 0) SelectElementForModelGroupFromNode(TreeMatrix.Nodes[0]);
                    
                    // The DOCTYPE line is added because the html element's OuterHtml does not
                    // include it. Body.Parent is the html element, and an existing file with the
                    // same name is overwritten.
                    using (var sw = new StreamWriter(filepath))
                        sw.Write("<!DOCTYPE html>\r\n" + wb1.Document.Body.Parent.OuterHtml);

                    // The path is quoted so that a path containing spaces reaches the program as a
                    // single argument.
                    Process.Start(programPath, "\"" + filepath + "\"");
                }
            }
          
            catch (Exception ex)
            {
                // Failures while saving or launching go to the shared error handler; the finally
                // block still restores the selection.
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
            finally
            {
                // currentNode stays null when hdoc was unset or no tree node was selected, and
                // then nothing is reselected.
                if (currentNode is object)
                {
                    SelectElementForModelGroupFromNode(currentNode);
                }
            }
        }

        private void Formclass_frmMain_Activated(object sender, EventArgs e)
        {
            // Each activation reads the focus rectangle thickness again and pads all five panels
            // by that amount, so the dark panel color shows as a frame of that width around each
            // child.
            Panel1.Padding = new Padding(CFocusRectangle.GetFocusRectangleThickness());
            Panel2.Padding = Panel1.Padding;
            Panel3.Padding = Panel1.Padding;
            Panel4.Padding = Panel1.Padding;
            Panel5.Padding = Panel1.Padding;
        }


        private void Formclass_frmMain_KeyDown(object sender, KeyEventArgs e)
        {
            {
                // Only Control on its own, without Shift or Alt, together with 1–6 is intercepted.
                // SuppressKeyPress keeps the digit from being typed into the focused control.
                if (e.Modifiers == Keys.Control)
                {
                    if (e.KeyCode == Keys.D1 || e.KeyCode == Keys.D2 || e.KeyCode == Keys.D3 || e.KeyCode == Keys.D4 || e.KeyCode == Keys.D5 || e.KeyCode == Keys.D6)
                    {
                        SetFocus(e.KeyCode);
                        e.Handled = true;
                        e.SuppressKeyPress = true;
                    }
                }
            }
        }
    }
}
