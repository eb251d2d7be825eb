/*
 * Handles the main form's toolbar and shortcut commands, builds an XPath-style path to the focused
 * element of the displayed HTML document, edits table rules in that document's first stylesheet,
 * and performs form setup and the load-time search for external viewers. The XPath code climbs
 * from hdoc.activeElement through parents, and XPathFromParentToChild turns each parent/child pair
 * into one step. The table commands locate a rule with StyleFromSelector, change its style and
 * then call SaveStylesheet. MyInitialize clears bFinishedLoading and FrmMain_Load sets it once the
 * .docx, .xlsx and .html viewer lookups have run.
 */
using System;
using System.IO;
using ClassLibrary1;
using mshtml;

namespace PAAppViewer3
{
    internal partial class Formclass_frmMain : System.Windows.Forms.Form
    {
        /// <summary>
        /// Appends a deep clone of eParent2's first child to eParent1, then moves up to N further
        /// children across. Each appendChild removes the moved node from eParent2, so item(1) is
        /// the next remaining child every time, while the first child stays in place. i is clamped
        /// to length - 1 so an item(1) exists on every pass. Example: four children and N = 10 give
        /// i = 3, so the clone of child 0 is added and children 1, 2 and 3 are moved.
        /// </summary>
        private void MoveChildren(IHTMLElement eParent1, IHTMLElement eParent2, int N)
        {
            int i;
            i = N;
            if (i > ((IHTMLDOMNode)eParent2).childNodes.length - 1)
                i = ((IHTMLDOMNode)eParent2).childNodes.length - 1;
            ((IHTMLDOMNode)eParent1).appendChild(((IHTMLDOMNode)eParent2).firstChild.cloneNode(true));
            for (int c = 1, loopTo = i; c <= loopTo; c++)
                ((IHTMLDOMNode)eParent1).appendChild(((IHTMLDOMNode)eParent2).childNodes.item(1));
        }
        /// <summary>
        /// Creates the shared options form only on first use, shows it owned by this form and opens
        /// its second tab (index 1).
        /// </summary>
        private void DoVariableID()
        {
            if (Module1.frmOptions == null)
                Module1.frmOptions = new Formclass_frmOptions();
            {
                Module1.frmOptions.Show(this);
                Module1.frmOptions.TabControl1.SelectTab(1);
            }                
        }
        private void SelectMostRecentlyClickedElement()
        {
            // Any exception while building or selecting the range is swallowed, so the command
            // then does nothing.
            try
            {
                IHTMLTxtRange e;
                e = Hbody.createTextRange();
                e.moveToElementText(gMostRecentlyClickedElement);
                e.select();
            }
            catch
            {
            }
        }
        private void SelectAnElement(IHTMLElement e)
        {
            // Selects the text of e the same way as SelectMostRecentlyClickedElement and ignores
            // any exception.
            try
            {
                IHTMLTxtRange x;
                x = Hbody.createTextRange();
                x.moveToElementText(e);
                x.select();
            }
            catch
            {
            }
        }
        /// <summary>
        /// Shared click handler: sender is compared by reference with each button, and the first
        /// match runs its action and returns. The cast requires the sender to be a ToolStripButton.
        /// </summary>
        private void ToolStripButton1_Click(object sender, EventArgs e)
        {
            System.Windows.Forms.ToolStripButton ts;
            ts = (System.Windows.Forms.ToolStripButton)sender;

            if (ts == ButtonCopy)
            {
                DoEditCopy();
                return;
            }
            if (ts == ButtonHelpAbout)
            {
                DoHelpAbout();
                return;
            }
            if (ts == ButtonHelpContents)
            {
                DoHelpContents();
                return;
            }
            if (ts == ButtonOpen)
            {
                DoOpenHtml();
                return;
            }
            if (ts == ButtonOptions)
            {
                if (Module1.frmOptions == null)
                    Module1.frmOptions = new Formclass_frmOptions();
                {
                    Module1.frmOptions.Show(this);
                }
                return;
            }
            if (ts == ButtonPageSetup)
            {
                DoPageSetup();
                return;
            }
            if (ts == ButtonPrint)
            {
                DoPrint();
                return;
            }
            if (ts == ButtonPrintPreview)
            {
                PreviewPage();
                return;
            }
            if (ts == ButtonTableBorder)
            {
                // Checked is flipped before the stylesheet is changed, so the rule always follows
                // the new check state.
                ts.Checked = !ts.Checked;
                ShowOrHideTableBorder(ts.Checked);
                return;
            }
            if (ts == ButtonTableColor)
            {
                ChangeTableBackground("table");
                return;
            }
            if (ts == ButtonTableHeadingColor)
            {
                ChangeTableBackground("thead");
                return;
            }
            if (ts == ButtonTableRules)
            {
                ts.Checked = !ts.Checked;
                ShowOrHideTableRules(ts.Checked);
                return;
            }
            // Reached only for a button that none of the comparisons above matched.
            System.Diagnostics.Trace.Assert(false, "Should never occur in " + System.Reflection.MethodBase.GetCurrentMethod().Name);
        }
        /// <summary>
        /// Ctrl+O opens, Ctrl+P prints and Ctrl+V previews. The key is still passed to the base
        /// class and its return value is used, so this override does not mark the key as handled.
        /// </summary>
        protected override bool ProcessCmdKey(ref System.Windows.Forms.Message msg, System.Windows.Forms.Keys keyData)
        {
            switch (keyData)
            {
                case System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.O:
                    DoOpenHtml();
                    break;
                case System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.P:
                    DoPrint();
                    break;
                case System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.V:
                    PreviewPage();
                    break;
            }
            return base.ProcessCmdKey(ref msg, keyData);
        }
        /// <summary>
        /// Builds a path from the focused element upward and shows it in a new XPath window.
        /// Nothing happens when there is no active element or when that element itself has ntype
        /// "top".
        /// </summary>
        private void DoShowXPath()
        {
            string s;
            IHTMLElement parentElement;
            IHTMLElement childElement;
            string childXPath;

            s = "";
            childElement = hdoc.activeElement;
            if (childElement == null)
                return;

            if (string.Equals(ModUtilities.GetTheAttribute(childElement,"ntype"), "top", StringComparison.OrdinalIgnoreCase))
                return;

            SelectAnElement(childElement);
            // Each pass prepends one step for the current element and moves to its parent. The
            // loop stops when there is no parent or when the current element has ntype "top", so
            // the top element and everything above it are left out.
            while (true)
            {
                parentElement = childElement.parentElement;
                if (parentElement == null)
                    break;

                if (string.Equals(ModUtilities.GetTheAttribute(childElement, "ntype"), "top", StringComparison.OrdinalIgnoreCase))
                    break;

                childXPath = XPathFromParentToChild(parentElement, childElement);
                s = "/" + childXPath + s;
                childElement = parentElement;
            }
            // The excluded part of the path is replaced by the fixed "body/div" prefix. Example: a
            // top div holding table > tr > td, with the td in the second tr, gives
            // "body/div/table/tr[position() = 2]/td".
            s = "body/div" + s;
            Module1.frmXPath = new Formclass_frmXPath();
            Module1.frmXPath.Rich1.Text = s;
            Module1.frmXPath.Show(this);
            // Focus goes back to the main form after the XPath window opens.
            ModUtilities.SafeSetFocus(this);
        }
        /// <summary>
        /// Returns one step that identifies eChild among eParent's element children. A step matched
        /// by ntype is preferred, then one matched by nodecaption, then one matched by the tag name
        /// alone. Positions are 1-based and count only the siblings that matched.
        /// </summary>
        private string XPathFromParentToChild(IHTMLElement eParent, IHTMLElement eChild)
        {
            string s;
            int i;
            int tagCount;
            int typeCount;
            int position;
            int typePosition;
            int captionCount;
            int captionPosition;
            int childrenCount;

            tagCount = 0;
            typeCount = 0;
            captionCount = 0;
            position = 0;
            typePosition = 0;
            captionPosition = 0;
            string strChildTagName;
            string strChildNode;
            strChildTagName = eChild.tagName.ToLower();
            strChildNode = ModUtilities.GetTheAttribute(eChild, "ntype");
            // children holds element nodes only, so text nodes do not affect the counts or
            // positions.
            childrenCount = (int)eParent.children.length;
            for (i = 0; i < childrenCount; i++)
            {
                IHTMLElement ee;
                ee = eParent.children[i];
                // Tag names are compared without regard to case, and the step itself uses the
                // lower-cased tag.
                if (string.Equals(ee.tagName, eChild.tagName, StringComparison.OrdinalIgnoreCase))
                {
                    tagCount = tagCount + 1;
                    if (ee == eChild)
                    {
                        position = tagCount;

                    }
                }

                if (!string.IsNullOrEmpty(strChildNode)) // not "top" or "bottom"
                {
                    if(string.Equals(ModUtilities.GetTheAttribute(ee, "ntype"), strChildNode, StringComparison.OrdinalIgnoreCase))
                    {
                        typeCount = typeCount + 1;
                        if (ee == eChild)
                        {
                            typePosition = typeCount;
                        }
                    }

                }
                // Caption matching only runs when the child's nodecaption is not blank, whereas
                // ntype matching only requires a non-empty value.
                if (!string.IsNullOrWhiteSpace(ModUtilities.GetTheAttribute(eChild, "nodecaption")))
                {
                    if (string.Equals(ModUtilities.GetTheAttribute(ee, "nodecaption"), ModUtilities.GetTheAttribute(eChild, "nodecaption"), StringComparison.OrdinalIgnoreCase))
                    {
                        captionCount++;
                        if( ee == eChild)
                        {
                            captionPosition = captionCount;
                        }
                    }
                }
            }
            if (typeCount > 0)
            {
                s = strChildTagName + "[@ntype='" + strChildNode + "']";
                // Group and model steps always carry a position, even when only one sibling has
                // that ntype. Example: a lone ntype "group" div yields
                // "div[@ntype='group'][position() = 1]".
                if (typeCount > 1 || string.Equals(strChildNode, "group", StringComparison.OrdinalIgnoreCase) || string.Equals(strChildNode, "model", StringComparison.OrdinalIgnoreCase))
                {
                    s = s + "[position() = " + typePosition.ToString() + "]";
                }
            }
            else if (captionCount > 0)
            {
                s = strChildTagName + "[@nodecaption='" + ModUtilities.GetTheAttribute(eChild, "nodecaption") + "']";
                if (captionCount > 1)
                {
                    s = s + "[position() = " + captionPosition.ToString() + "]";
                }
            }
            else if (tagCount > 0)
            {
                s = strChildTagName;
                if (tagCount > 1)
                {
                    s = s + "[position() = " + position.ToString() + "]";
                }
            }
            else
            {
                s = "";
            }
            return s;
        }
        /// <summary>
        /// Sets three rules to "solid" or "none": .B1 gets both bottom and right borders, .B2 only
        /// the bottom border and .B3 only the right border. Rules that are not found are skipped,
        /// and the stylesheet is saved in every case.
        /// </summary>
        private void ShowOrHideTableRules(bool ShowRules)
        {
            string strT;
            IHTMLRuleStyle rs;

            if (ShowRules)
            {
                strT = "solid";
            }
            else
            {
                strT = "none";
            }
            rs = StyleFromSelector(".B1");
            if (rs != null)
            {
                rs.borderBottomStyle = strT;
                rs.borderRightStyle = strT;
            }
            rs = StyleFromSelector(".B2");
            if (rs != null)
            {
                rs.borderBottomStyle = strT;
            }
            rs = StyleFromSelector(".B3");
            if (rs != null)
            {
                rs.borderRightStyle = strT;
            }
            SaveStylesheet();
        }
        /// <summary>
        /// Changes only the table rule's borderStyle and returns without saving when no table rule
        /// exists.
        /// </summary>
        private void ShowOrHideTableBorder(bool ShowBorder)
        {
            IHTMLRuleStyle rs;

            rs = StyleFromSelector("table");
            if (rs == null)
                return;

            if (ShowBorder)
            {
                rs.borderStyle = "solid";
            }
            else
            {
                rs.borderStyle = "none";
            }
            SaveStylesheet();
        }
        /// <summary>
        /// Searches only the document's first stylesheet (index 0, passed as a ref object as item
        /// requires). Selector text is compared without regard to case. The loop does not stop at a
        /// match, so the last matching rule wins. Any exception, such as an absent stylesheet,
        /// yields null.
        /// </summary>
        private IHTMLRuleStyle StyleFromSelector(string Selector)
        {
            IHTMLRuleStyle s;
            s = null;
            try
            {
                HTMLStyleSheetsCollection styleSheets;
                IHTMLStyleSheet _s2;
                int r3;
                object sheetIndex = 0;
                styleSheets = hdoc.styleSheets;
                _s2 = (IHTMLStyleSheet)styleSheets.item(ref sheetIndex);
                for (r3 = 0; r3 < _s2.rules.length; r3++)
                {
                    IHTMLStyleSheetRule r;
                    r = _s2.rules.item(r3);
                    if (string.Equals(r.selectorText, Selector, StringComparison.OrdinalIgnoreCase))
                    {
                        s = r.style;
                    }
                }
            }
            catch
            {
            }

            return s;
        }
        private void SetTableBackground(string Selector, string sColor)
        {
            IHTMLRuleStyle rs;
            
            rs = StyleFromSelector(Selector);
            if (rs == null)
                return;

            // Assigning the background and saving share one try block, so if the assignment
            // throws, the save is skipped.
            try
            {
                rs.background = sColor;
                SaveStylesheet();
            }
            catch
            {
            }

        }

        /// <summary>
        /// Reads the rule, opens the color dialog and writes the chosen color through
        /// SetTableBackground. It returns without change if the rule is missing or the dialog is
        /// cancelled.
        /// </summary>
        private void ChangeTableBackground(string Selector)
        {
            IHTMLRuleStyle rs;

            rs = StyleFromSelector(Selector);
            if (rs == null)
                return;

            TryToInitializeColor(rs.background);
            if (cmdlg1Color.ShowDialog() == System.Windows.Forms.DialogResult.Cancel)
                return;

            string s;
            // ToOle packs the color with red in the low byte, and the hex text has no leading
            // zeros, so pure red gives "FF". That text is passed through Module1.RGBReverse before
            // "#" is added.
            s = "#" + Module1.RGBReverse(Convert.ToString(System.Drawing.ColorTranslator.ToOle(cmdlg1Color.Color), 16).ToUpper());
            SetTableBackground(Selector, s);
        }
        private void TryToInitializeColor(string OriginalBackgroundColor)
        {
        }

        public void DoExperimental()
        {
        }
        /// <summary>
        /// Shows the form's own context menu at the screen cursor when the right button
        /// (event.button 2) is released. Failures are reported through YHandler rather than thrown.
        /// </summary>
        private void ColoredHtmlObject_onmouseup()
        {
            try
            {
                if (hdoc.parentWindow.@event.button == 2)
                    // right button
                    ContextMenuStrip1.Show(System.Windows.Forms.Cursor.Position);
            }
            catch
            {
                YHandler.PushReport(this.Name, "ColoredHtmlObject_onmouseup");
            }
        }
        /// <summary>
        /// Runs GotKeyPress on the character code and reports any exception through YHandler. The
        /// keystroke is marked handled only when the code is 0.
        /// </summary>
        private void FrmMain_KeyPress(object eventSender, System.Windows.Forms.KeyPressEventArgs eventArgs)
        {
            short KeyAscii;
            KeyAscii = (short)eventArgs.KeyChar;

            try
            {
                GotKeyPress(KeyAscii);
            }
            catch
            {
                YHandler.PushReport(this.Name, "Form_KeyPress");
            }

            eventArgs.KeyChar = (char)KeyAscii;
            if (KeyAscii == 0)
                eventArgs.Handled = true;
        }


        /// <summary>
        /// Sets up helper objects, trees, combo boxes, the initial URL path, the toolbar and the
        /// context menu, then localizes the form. Any exception goes to GEHandler, which leaves the
        /// remaining steps undone.
        /// </summary>
        private void MyInitialize()
        {
            try
            {
                VariableLabeler = new CVariableLabeler();
                Module1.ContextHelper = new ClassLibrary1.CContextHelper();
                Module1.ContextHelper.SetParentWindow(Handle.ToInt32(), this);

                Module1.ContextHelper.GetContextIDs("ZenraraReference");

                bFinishedLoading = false;
                // Dropping files and the browser's built-in context menu are turned off. Right
                // clicks are served instead by ColoredHtmlObject_onmouseup.
                wb1.AllowWebBrowserDrop = false;
                wb1.IsWebBrowserContextMenuEnabled = false;

                InitTree(TreeModels);
                InitTree(TreeGroups);
                InitTree(TreeBoot);
                InitTree(TreeMatrix);

                Module1.gPersistNamesLabels = Config.NamesLabels;

                Module1.gPersistCase = Config.Case;

                Module1.frmAbout = new ClassLibrary1.Formclass_frmAbout();
                ComboBoxSpacing.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
                ComboBoxDecimals.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
                ComboBoxColumns.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;


                int N;
                // Indices 0 to 17 give 18 entries labelled "1" to "18", so item k shows k + 1.
                for (N = 0; N <= 17; N++)
                    ComboBoxDecimals.Items.Add((N + 1).ToString());

                // Spacing lists "0" to "12" with no initial selection, while the columns list
                // below offers "0" to "25" and starts at "0".
                for (N = 0; N <= 12; N++)
                    ComboBoxSpacing.Items.Add(N.ToString());
                ComboBoxSpacing.SelectedIndex = -1;

                for (N = 0; N <= 25; N++)
                    ComboBoxColumns.Items.Add(N.ToString());
                ComboBoxColumns.SelectedIndex = 0;
                Module1.InitialURL1 = ClassLibrary1.Su.GetAppDataPath() + InitialURLFileName1;
                AbsoluteInitialURL1 = Module1.InitialURL1;
                InitializeToolbar();
                InitializeContextMenu();

                ClassLibrary1.Rr.LocalizeControls(this);
                // The saved size is restored after the localized font has rescaled the form (under Mono it widens it).
                CHouseKeep.Init(this);
                TranslatePopupHelp();
                Module1.frmPopup = new formclass_frmPopup();
                Module1.frmPopup.Initialize(); // call after the language probably

            }
            catch (Exception exc)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(exc);
            }
        }

        /// <summary>
        /// Finds the programs for Word, Excel and HTML files, setting each matching button's icon
        /// and enabled state. bFinishedLoading becomes true only if all three lookups return
        /// without throwing.
        /// </summary>
        private void FrmMain_Load(object eventSender, EventArgs eventArgs)
        {
            try
            {
                WordProgramPath = FindOtherViewer(".docx",ButtonOpenInWord);
                ExcelProgramPath = FindOtherViewer(".xlsx",ButtonOpenInExcel);
                BrowserProgramPath = FindOtherViewer(".html",ButtonOpenInBrowser);
                bFinishedLoading = true;
            }
            catch (Exception exc)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(exc);
            }
        }
        
        /// <summary>
        /// Returns the executable registered for the extension, or "" if none is found. A program
        /// is accepted only when both a shell icon and an executable are found for that extension.
        /// WordPad is then rejected, though the button keeps the icon already assigned to it. The
        /// button is enabled exactly when a path remains, and any exception gives "" and a disabled
        /// button.
        /// </summary>
        private string FindOtherViewer(string extension,System.Windows.Forms.ToolStripButton aToolStripButton)
        {
            string sProgramPath;
            sProgramPath = "";
            try
            {
                System.Drawing.Bitmap theBitmap;


                theBitmap = GetFileIcon(extension, IconSize.SHGFI_LARGEICON);
                if (theBitmap != null)
                {
                    string aFileName;
                    aFileName = GetExeFromDocumentExtension(extension);
                    if (!string.IsNullOrEmpty(aFileName))
                    {
                        aToolStripButton.Image = theBitmap;
                        sProgramPath = aFileName;
                    }
                }
                if (!string.IsNullOrEmpty(sProgramPath))
                {
                    ClassLibrary1.LogWriter.WriteLog("Program for opening " + extension + " files is " + sProgramPath + ".");
                }
                else
                {
                    ClassLibrary1.LogWriter.WriteLog("No program found for opening " + extension + " files.");
                }

                // Path.GetFileName of an empty path is empty, so this check is harmless when
                // nothing was found.
                if (string.Equals(Path.GetFileName(sProgramPath).ToLower(), "wordpad.exe", StringComparison.OrdinalIgnoreCase))
                {
                    ClassLibrary1.LogWriter.WriteLog(sProgramPath + " will not be used.");
                    sProgramPath = "";
                }
            }
            catch (Exception)
            {
                ClassLibrary1.LogWriter.WriteLog("An exception occurred in FindOtherViewer");
                sProgramPath = "";
            }
            aToolStripButton.Enabled = !string.IsNullOrEmpty(sProgramPath);
            return sProgramPath;
        }
        private void TranslatePopupHelp()
        {
        }
        /// <summary>
        /// The tooltip is the localized caption with its ampersand access-key markers removed.
        /// </summary>
        private void InitializeToolStripItem(System.Windows.Forms.ToolStripItem aToolStripItem, string Caption)
        {
            aToolStripItem.ToolTipText = this.RemoveAmpersand(Rr.Xr(Caption));
        }
        /// <summary>
        /// Removes every "&amp;" from s.
        /// </summary>
        private string RemoveAmpersand(string s)
        {
            return (ClassLibrary1.Su.Replace_every_string(s, "&", ""));
        }
    }
}
