using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ClassLibrary1;
using mshtml;

namespace PAAppViewer3
{
    /// <summary>
    /// Loading a document into the navigator trees, showing the section a tree node stands for,
    /// the page's DHTML events, decimals, columns, names or labels, printing and closing.
    /// Comparisons of ntype values and captions ignore case.
    /// </summary>
    internal partial class Formclass_frmMain : Form
    {
        /// <summary>
        /// Ordinal comparison that ignores case, used for ntype values, captions and URLs alike, so
        /// "Group" matches "group". Two nulls count as equal, but null never equals "".
        /// </summary>
        private static bool Same(string a, string b)
        {
            return string.Equals(a, b, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Every tree walk in this file keys on this value. Callers compare it with Same, so an
        /// element without the attribute matches no ntype used here.
        /// </summary>
        private static string NType(IHTMLElement e)
        {
            return ModUtilities.GetTheAttribute(e, "ntype");
        }

        /// <summary>
        /// Always called in pairs, first with the form's handle and then with 0, around work that
        /// would otherwise repaint the form many times.
        /// </summary>
        private void LockWindowUpdate(int hwndLock)
        {
            // Windows only: holds off repainting; there is no such call elsewhere.
            if (Environment.OSVersion.Platform == PlatformID.Win32NT) Module1.LockWindowUpdate(hwndLock);
        }

        /// <summary>
        /// The comparison ignores case, and only this exact empty URL is stopped; every other
        /// navigation goes ahead.
        /// </summary>
        private void Wb1_Navigating(object eventSender, WebBrowserNavigatingEventArgs eventArgs)
        {
            // A click on an empty link is cancelled.
            if (Same(eventArgs.Url.ToString(), "http:///")) eventArgs.Cancel = true;
        }

        private void Wb1_Navigated(object eventSender, WebBrowserNavigatedEventArgs eventArgs)
        {
        }

        /// <summary>
        /// Called from WB1_DocumentCompleted for the template page with the pending gHtmlString.
        /// The HTML is handed to NewHtmlString first, then the form is repainted, and RefreshTrees
        /// runs last.
        /// </summary>
        public void AppendHtmlString(string S)
        {
            NewHtmlString(S);
            Refresh();
            RefreshTrees();
        }

        /// <summary>
        /// Runs after every finished navigation, including the template and the initial file. The
        /// early returns keep those pages from resetting options or rebuilding the trees.
        /// </summary>
        private void WB1_DocumentCompleted(object eventSender, WebBrowserDocumentCompletedEventArgs eventArgs)
        {
            try
            {
                string strUrl = eventArgs.Url.ToString();
                // An empty link or an empty URL leaves before FirstPartOfDocumentComplete runs.
                if (Same(strUrl, "http:///") || strUrl == "") return;
                FirstPartOfDocumentComplete(strUrl);
                // InitialURL1 goes through Uri first, so it has the same normalised form as
                // eventArgs.Url.ToString() before the two are compared.
                if (Same(strUrl, new Uri(Module1.InitialURL1).ToString()))
                {
                    // The template: only append the HTML waiting in gHtmlString, once.
                    if (!string.IsNullOrEmpty(gHtmlString))
                    {
                        AppendHtmlString(gHtmlString);
                        gHtmlString = "";
                    }
                    return;
                }
                // A page whose file name with its extension matches InitialURLFileName1 also
                // leaves the trees alone.
                if (Same(new CPathDivide(strUrl).NamePlusExtension, InitialURLFileName1)) return;
                // From here the page is a real output document, and the case and names-or-labels
                // choices go back to 0 for each new document.
                Module1.DocumentCompleted = true;
                Module1.gPersistCase = 0;
                Module1.gPersistNamesLabels = 0;
                // The Options form is created on first need, so the radios below always have a
                // form to live on.
                if (Module1.frmOptions == null) Module1.frmOptions = new Formclass_frmOptions();
                // The radios are set while IgnoreEvents is on, so the reset is not taken as a user choice.
                Module1.frmOptions.IgnoreEvents = true;
                // Each helper returns the radio for the value passed, here the reset value 0, and
                // that radio is checked.
                Module1.frmOptions.GetRadioCase(Module1.gPersistCase).Checked = true;
                Module1.frmOptions.GetRadioNameLabel(Module1.gPersistNamesLabels).Checked = true;
                Module1.frmOptions.IgnoreEvents = false;
                // The columns list goes back to its first entry for the new document.
                if (ComboBoxColumns.Items.Count > 0) ComboBoxColumns.SelectedIndex = 0;
                // Trees are built and the initial node is selected before the DHTML handlers are
                // attached, so those handlers are attached last.
                HtmlToNavigator(null);
                SelectInitialTreeNode();
                AddHandlers();
            }
            catch
            {
                // Any failure is reported through YHandler.PushReport under the form and method
                // name instead of reaching the browser control.
                YHandler.PushReport(Name, "WB1_DocumentCompleted");
            }
        }

        /// <summary>
        /// One handler object serves all four events, and WebBrowserGenericEvent tells them apart
        /// by the event's type. Nothing is attached while hdoc is null.
        /// </summary>
        private void AddHandlers()
        {
            if (hdoc == null) return;
            DHTMLEventHandler d = new DHTMLEventHandler(hdoc);
            d.Handler = WebBrowserGenericEvent;
            hdoc.onclick = d;
            hdoc.onkeyup = d;
            hdoc.onmouseover = d;
            hdoc.onmouseup = d;
        }

        private void WebBrowserGenericEvent(IHTMLEventObj e)
        {
            // Events are hooked at document level, so each is passed on only when its source lies
            // inside the element it is meant for.
            e.returnValue = true;
            // The browser's default action is left in place (returnValue true) before dispatch.
            // e.type holds the DOM event name without its "on" prefix, and it is compared exactly.
            switch (e.type)
            {
                case "click":
                    if (IsDescendantOf(e.srcElement, Hbody)) hbody_onclick();
                    break;
                case "keyup":
                    if (IsDescendantOf(e.srcElement, Hbody)) hbody_onkeyup();
                    break;
                case "mouseover":
                    // Mouseovers over TopElement or anything inside it reach the popup form's
                    // handler, and all others are dropped.
                    if (IsDescendantOf(e.srcElement, TopElement)) TopElement_onmouseover();
                    break;
                case "mouseup":
                    // Mouseup reaches ColoredHtmlObject_onmouseup only inside the highlighted
                    // element. While ColoredHtmlObject is null, IsDescendantOf gives false, so no
                    // mouseup is passed on.
                    if (IsDescendantOf(e.srcElement, ColoredHtmlObject)) ColoredHtmlObject_onmouseup();
                    break;
            }
        }

        /// <summary>
        /// The element counts as its own descendant; a null ancestor gives false.
        /// </summary>
        private bool IsDescendantOf(IHTMLElement possibleDescendant, IHTMLElement possibleAncestor)
        {
            // Climbs parentElement links until the root's parent, which is null. Each step
            // compares object references, not element content.
            for (IHTMLElement eTest = possibleDescendant; eTest != null; eTest = eTest.parentElement)
            {
                if ((object)eTest == (object)possibleAncestor) return true;
            }
            return false;
        }

        private void hbody_onkeyup()
        {
            try
            {
                // The key code is read from the window's current event. Any error is swallowed, so
                // a key press never raises a report.
                GotKeyPress(hdoc.parentWindow.@event.keyCode);
            }
            catch
            {
            }
        }

        private void GotKeyPress(int KeyCode)
        {
            // Only key code 27 hides the clicked element's popup; every other key does nothing
            // here.
            if (KeyCode == 27) Module1.gClickedElement.HidePopup();
        }

        private void TopElement_onmouseover()
        {
            try
            {
                // An error is reported under the name hdoc_onmouseover.
                Module1.frmPopup.MainFormOnMouseover();
            }
            catch
            {
                YHandler.PushReport(Name, "hdoc_onmouseover");
            }
        }

        private bool hbody_onclick()
        {
            try
            {
                // Clicks and mouseups share ClickOrMouseup. Errors go to YHandler.PushReport, so a
                // click on the page never surfaces an exception.
                ClickOrMouseup();
            }
            catch
            {
                YHandler.PushReport(Name, "hbody_onclick");
            }
            return false;
        }

        /// <summary>
        /// Clicks on elements with only whitespace text stop early. Otherwise the walk climbs to the
        /// first ancestor with a nodecaption and highlights it; the popup is shown in either case.
        /// </summary>
        private void ClickOrMouseup()
        {
            // The popup of the previous click is hidden before the new source element is examined.
            Module1.gClickedElement.HidePopup();
            DisplayAncestors(hdoc.parentWindow.@event.srcElement);
            IHTMLElement StartingElement = hdoc.parentWindow.@event.srcElement;
            // A whitespace-only element returns before the two trackers change, so they keep their
            // earlier elements and the popup stays hidden.
            if (string.IsNullOrWhiteSpace(StartingElement.innerText)) return;
            // Both trackers get the clicked element itself, not the captioned ancestor found
            // below, and ShowPopup works from them.
            Module1.gHighlightedElement.Ee = StartingElement;
            Module1.gClickedElement.Ee = StartingElement;
            while (StartingElement != null)
            {
                // gMostRecentlyClickedElement ends as the first captioned ancestor. When no
                // ancestor has a caption, it ends as the topmost element the walk reached.
                gMostRecentlyClickedElement = StartingElement;
                if (ModUtilities.GetTheAttribute(StartingElement, "nodecaption") != "")
                {
                    // Passes false for BringToTop. The loop stops at the first element with a
                    // nodecaption, so outer captioned sections are not highlighted.
                    HighlightOneElement(StartingElement, false);
                    break;
                }
                StartingElement = StartingElement.parentElement;
            }
            Module1.gClickedElement.ShowPopup();
        }

        private void DisplayAncestors(IHTMLElement e)
        {
            while (e != null && !Same(NType(e), "top")) e = e.parentElement;
        }

        /// <summary>
        /// ColoredHtmlObject remembers the one highlighted element, and it is also the element that
        /// mouseup events are routed to in WebBrowserGenericEvent.
        /// </summary>
        public void HighlightOneElement(IHTMLElement HtmlObj, bool BringToTop = true)
        {
            try
            {
                // On the first call only, the element captioned with the translated "execution
                // time" text is looked up among the children of the body's first child and kept in
                // HighlightOneElement_eBottom.
                if (!HighlightOneElement_BeenHere)
                {
                    HighlightOneElement_BeenHere = true;
                    HighlightOneElement_eBottom = FindFirstChildByAttribute((IHTMLElement)Hbody.firstChild, "nodecaption", Rr.Xr("11245_execution time"));
                }
                // A different element clears the old highlighting first. Calling again with the
                // same element only repeats the focus.
                if ((object)HtmlObj != (object)ColoredHtmlObject)
                {
                    RemoveAnyHighlighting();
                    ColoredHtmlObject = (HTMLHtmlElement)HtmlObj;
                }
                if (ColoredHtmlObject != null)
                {
                    // Redraw is held off while focus moves the view; errors from focus are ignored.
                    LockWindowUpdate(Handle.ToInt32());
                    try
                    {
                        ColoredHtmlObject.focus();
                    }
                    catch
                    {
                    }
                    LockWindowUpdate(0);
                }
            }
            catch
            {
                // Errors here go to YHandler.PushRaise, not to the PushReport used by the event
                // handlers.
                YHandler.PushRaise(Name, "HighlightOneElement");
            }
        }

        private void ExpandSomeMatrixTreeNodes()
        {
            // Needs at least one root in TreeMatrix; indexing an empty node collection throws.
            TreeMatrix.Nodes[0].Expand();
        }

        private bool IsViewerFile(string URL)
        {
            return true;
        }

        /// <summary>
        /// Files of an older format (a missing or lower version attribute) are not navigated.
        /// </summary>
        private bool FileVersionIsOK(IHTMLElement e)
        {
            string sVersion = ModUtilities.GetTheAttribute(e, "version");
            // Example: if ViewerVersionNumber returned 5, a file marked "5" or "7" passes, while
            // "4" or no attribute fails. A value that is not a number makes Convert.ToInt32 throw.
            return sVersion != "" && Convert.ToInt32(sVersion) >= MOutputViewer.ViewerVersionNumber();
        }

        /// <summary>
        /// null builds from the start of the body. The body's first child must carry a version not
        /// lower than the viewer's; otherwise no trees are built.
        /// </summary>
        public void HtmlToNavigator(IHTMLElement eBaseNode)
        {
            // The version is read from the body's first child, not from eBaseNode, even when a
            // base node is given.
            if (FileVersionIsOK((IHTMLElement)Hbody.firstChild))
            {
                HtmlToTree(eBaseNode);
                // Each tree gets a first selection, which raises its AfterSelect handler. The
                // bootstrap and contents trees select the first child of their first root, and the
                // groups and models trees select their first root.
                if (TreeBoot.Nodes.Count > 0) SelectNode(TreeBoot.Nodes[0].FirstNode);
                if (TreeGroups.Nodes.Count > 0) SelectNode(TreeGroups.Nodes[0]);
                if (TreeMatrix.Nodes.Count > 0) SelectNode(TreeMatrix.Nodes[0].FirstNode);
                if (TreeModels.Nodes.Count > 0) SelectNode(TreeModels.Nodes[0]);
                // Variable labels are read once the trees exist and before the first section is
                // shown.
                VariableLabeler.GetVariableLabels();
                // With a model and a group now selected, the first contents node is mapped and its
                // section shown.
                if (TreeMatrix.Nodes.Count > 0) SelectElementForModelGroupFromNode(TreeMatrix.Nodes[0].FirstNode);
                CountModelsAndGroups();
            }
            else
            {
                // The message only informs; the page stays as loaded and without trees.
                MessageBox.Show(Rr.Xr("11248_This output file is in an obsolete format. It can be viewed. However, some features of the output viewer will be unavailable."));
            }
        }

        /// <summary>
        /// Counts the groups and models, and whether the first model has bootstrap results, which
        /// decide whether a node needs the selected model and group to find its element.
        /// </summary>
        private void CountModelsAndGroups()
        {
            gNGroups = 0;
            // The path starts at the body, so top must be one of the body's direct children for
            // anything to be counted.
            IHTMLElement eGroups = NodeTypePath((IHTMLElement)Hbody, "top\\groups");
            if (eGroups != null)
            {
                // Only direct children with ntype group count. Example: a groups element holding
                // three group children and one other child gives gNGroups 3.
                foreach (IHTMLElement eGroup in eGroups.children)
                    if (Same(NType(eGroup), "group")) gNGroups++;
            }
            gNModels = 0;
            IHTMLElement eModels = NodeTypePath((IHTMLElement)Hbody, "top\\models");
            if (eModels != null)
            {
                foreach (IHTMLElement eModel in eModels.children)
                    if (Same(NType(eModel), "model")) gNModels++;
            }
            // Looks only for a bootstrap child of the first model reached by this path.
            gHaveBootstrapResults = NodeTypePath((IHTMLElement)Hbody, "top\\models\\model\\bootstrap") != null;
        }

        private void HtmlToTree(IHTMLElement eBaseNode)
        {
            // Repainting is held off while the contents tree is built node by node.
            LockWindowUpdate(Handle.ToInt32());
            HtmlToTree_0(eBaseNode);
            LockWindowUpdate(0);
        }

        private void HtmlToTree_0(IHTMLElement eBaseNode)
        {
            IHTMLElement e = eBaseNode;
            if (e == null)
            {
                // With no base node, the body's first child node is the start; an empty body
                // builds nothing.
                if (((IHTMLDOMNode)Hbody).childNodes.length == 0) return;
                e = (IHTMLElement)((IHTMLDOMNode)Hbody).childNodes.item(0);
            }
            // One recursive walk fills the contents, groups and models trees. The bootstrap tree
            // is added after it, and then the first contents root is expanded.
            AddBranchToMatrixTree(e, null);
            AddMoreBootNodes();
            ExpandSomeMatrixTreeNodes();
        }

        /// <summary>
        /// The bootstrap tree is built only when the first group of the first model has a bootstrap
        /// element. Its untagged first child stands for the plain estimates.
        /// </summary>
        private void AddMoreBootNodes()
        {
            // Starts at the body's first child, so the path begins at models and has no top
            // segment.
            IHTMLElement eBoot = NodeTypePath((IHTMLElement)Hbody.firstChild, "models\\model\\group\\bootstrap");
            if (eBoot == null) return;
            // The root gets a translated caption and an untagged "Estimates" child.
            // TreeBoot_AfterSelect sends any selection of the root to that first child.
            TreeNode nodeBoot = TreeBoot.Nodes.Add(Rr.Xr("11249_Estimates/Bootstrap"));
            nodeBoot.Expand();
            nodeBoot.Nodes.Add(Rr.Xr("11250_Estimates"));
            IHTMLElement eStandardErrors = NodeTypePath(eBoot, "bootstrapstandarderrors");
            // Standard errors become one tagged node, captioned with the element's nodecaption or
            // appname.
            if (eStandardErrors != null) AddNodeToTree(TreeBoot, eStandardErrors, nodeBoot);
            IHTMLElement eConfidenceIntervals = NodeTypePath(eBoot, "bootstrapconfidence");
            if (eConfidenceIntervals != null)
            {
                TreeNode nodeConfidence = AddNodeToTree(TreeBoot, eConfidenceIntervals, nodeBoot);
                // Bias-corrected intervals are added before percentile ones, each only if present.
                // Under each, the children of its first matrices\matrix element become leaves.
                foreach (string kind in new[] { "biascorrected", "percentile" })
                {
                    IHTMLElement eDistributionsNode = NodeTypePath(eConfidenceIntervals, kind);
                    if (eDistributionsNode != null)
                    {
                        TreeNode nodeDistributions = AddNodeToTree(TreeBoot, eDistributionsNode, nodeConfidence);
                        IHTMLElement eDistribution = NodeTypePath(eDistributionsNode, "matrices\\matrix");
                        if (eDistribution != null) AddChildrenToTree(TreeBoot, eDistribution, nodeDistributions);
                    }
                }
            }
        }

        /// <summary>
        /// Each segment of the backslash path selects the first child whose ntype matches; null once
        /// a step finds nothing.
        /// </summary>
        private IHTMLElement NodeTypePath(IHTMLElement StartingElement, string APath)
        {
            // Example: "models\model\group" gives the first models child, then that element's
            // first model, then that model's first group.
            IHTMLElement e = StartingElement;
            foreach (string step in APath.Split('\\'))
            {
                if (e == null) return null;
                e = FindFirstChildByAttribute(e, "ntype", step);
            }
            return e;
        }

        /// <summary>
        /// The same stepwise walk as NodeTypePath, matching nodecaption instead. Callers here pass
        /// one caption, which makes a single step.
        /// </summary>
        private IHTMLElement NodeCaptionPath(IHTMLElement StartingElement, string APath)
        {
            IHTMLElement e = StartingElement;
            foreach (string step in APath.Split('\\'))
            {
                if (e == null) return null;
                e = FindFirstChildByAttribute(e, "nodecaption", step);
            }
            return e;
        }

        /// <summary>
        /// The first child node whose attribute has the value; null when none does or on any error.
        /// </summary>
        private IHTMLElement FindFirstChildByAttribute(IHTMLElement StartingElement, string AttributeName, string AttributeValue)
        {
            try
            {
                // Children are checked in document order and the first match wins. A match is a
                // case-insensitive equality of the attribute value.
                foreach (object eChild in ((IHTMLDOMNode)StartingElement).childNodes)
                {
                    if (Same(ModUtilities.GetTheAttribute((IHTMLElement)eChild, AttributeName), AttributeValue)) return (IHTMLElement)eChild;
                }
            }
            catch
            {
            }
            return null;
        }

        private string GetAttributeWithDefault(IHTMLElement e, string sAttribute, string sDefault)
        {
            try
            {
                // Example: asking for "version" with default "0" gives "0" when the attribute is
                // missing, empty or unreadable.
                string x = ModUtilities.GetTheAttribute(e, sAttribute);
                return x == "" ? sDefault : x;
            }
            catch
            {
                return sDefault;
            }
        }

        /// <summary>
        /// Adds no node, and returns null, for an element with neither nodecaption nor appname. The
        /// element is kept in Tag so a selection can be mapped back to it.
        /// </summary>
        private TreeNode AddNodeToTree(TreeView TreeView1, IHTMLElement HtmlNode, TreeNode aTreeNode)
        {
            // nodecaption wins over appname when both are present.
            string NodeName = ModUtilities.GetTheAttribute(HtmlNode, "nodecaption");
            if (NodeName == "") NodeName = ModUtilities.GetTheAttribute(HtmlNode, "appname");
            if (NodeName == "") return null;
            // With aTreeNode null, the node goes among the tree's roots. It is created empty and
            // given its text afterwards.
            TreeNode SubNode = aTreeNode == null ? TreeView1.Nodes.Add("") : aTreeNode.Nodes.Add("");
            SubNode.Text = NodeName;
            SubNode.Tag = HtmlNode;
            return SubNode;
        }

        /// <summary>
        /// An element with neither nodecaption nor appname is skipped with its subtree; an error while
        /// adding one child leaves the others.
        /// </summary>
        private void AddBranchToTree(TreeView TreeView1, IHTMLElement HtmlNode, TreeNode aTreeNode)
        {
            // Depth-first: each tree node's children keep the page's order of child nodes.
            TreeNode NewTreeNode = AddNodeToTree(TreeView1, HtmlNode, aTreeNode);
            if (NewTreeNode == null) return;
            IHTMLDOMChildrenCollection hc = ((IHTMLDOMNode)HtmlNode).childNodes;
            for (int iChild = 0; iChild < hc.length; iChild++)
            {
                try
                {
                    AddBranchToTree(TreeView1, (IHTMLElement)hc.item(iChild), NewTreeNode);
                }
                catch
                {
                }
            }
        }

        /// <summary>
        /// Adds one level only. Grandchildren are not visited, unlike in AddBranchToTree.
        /// </summary>
        private void AddChildrenToTree(TreeView TreeView1, IHTMLElement eParent, TreeNode XNode)
        {
            IHTMLDOMChildrenCollection ichildren = ((IHTMLDOMNode)eParent).childNodes;
            for (int i = 0; i < ichildren.length; i++)
            {
                try
                {
                    AddNodeToTree(TreeView1, (IHTMLElement)ichildren.item(i), XNode);
                }
                catch
                {
                }
            }
        }

        private void AddDescendantsToMatrixTree(IHTMLElement eAncestor, TreeNode XNode)
        {
            // Visits direct child nodes only. AddBranchToMatrixTree calls back here for each
            // child, so the two methods walk the whole subtree together.
            IHTMLDOMChildrenCollection descendants = ((IHTMLDOMNode)eAncestor).childNodes;
            for (int i = 0; i < descendants.length; i++)
            {
                try
                {
                    // Text nodes are not elements and are skipped.
                    IHTMLElement el = descendants.item(i) as IHTMLElement;
                    if (el != null) AddBranchToMatrixTree(el, XNode);
                }
                catch (Exception)
                {
                    Trace.WriteLine("Should never occur in AddDescendantsToMatrixTree");
                }
            }
        }

        /// <summary>
        /// Elements of type models, groups, model and group get no node of their own: models and
        /// groups fill TreeModels and TreeGroups (groups only before the first models element), and
        /// their descendants fold into one contents tree by caption. Bootstrap summaries go under the
        /// first root. The counters start again at the top element.
        /// </summary>
        private void AddBranchToMatrixTree(IHTMLElement HtmlNode, TreeNode aTreeNode)
        {
            string NodeName = ModUtilities.GetTheAttribute(HtmlNode, "nodecaption");
            // An element with no nodecaption is skipped together with its whole subtree, even when
            // its children have captions.
            if (NodeName == "") return;
            string sType = NType(HtmlNode);
            if (Same(sType, "top"))
            {
                AddBranchToMatrixTree_NModelListsEncountered = 0;
                AddBranchToMatrixTree_NGroupListsEncountered = 0;
                AddBranchToMatrixTree_NModelsEncountered = 0;
                AddBranchToMatrixTree_NGroupsEncountered = 0;
            }
            if (Same(sType, "models"))
            {
                // Each models element counts one more list and restarts the model and group
                // counts. Its children go under the same tree node the models element received,
                // because models gets no node of its own.
                AddBranchToMatrixTree_NModelListsEncountered++;
                AddBranchToMatrixTree_NGroupsEncountered = 0;
                AddBranchToMatrixTree_NModelsEncountered = 0;
                AddDescendantsToMatrixTree(HtmlNode, aTreeNode);
            }
            else if (Same(sType, "groups"))
            {
                AddBranchToMatrixTree_NGroupListsEncountered++;
                AddDescendantsToMatrixTree(HtmlNode, aTreeNode);
            }
            else if (Same(sType, "model"))
            {
                AddBranchToMatrixTree_NModelsEncountered++;
                // Every model element adds a TreeModels root, in page order. SelectedNodeNumber
                // later turns the selected root back into this order number, which
                // FindSiblingByNumber then uses.
                TreeModels.Nodes.Add("").Text = NodeName;
                AddDescendantsToMatrixTree(HtmlNode, aTreeNode);
            }
            else if (Same(sType, "group"))
            {
                AddBranchToMatrixTree_NGroupsEncountered++;
                // Groups met inside a models list add no root. TreeGroups holds only the groups
                // listed before the first models element.
                if (AddBranchToMatrixTree_NModelListsEncountered == 0) TreeGroups.Nodes.Add("").Text = NodeName;
                AddDescendantsToMatrixTree(HtmlNode, aTreeNode);
            }
            else if (Same(sType, "bootstrap"))
            {
                // The bootstrap summaries appear once in the contents tree, however many bootstrap
                // elements are visited.
                foreach (string kind in new[] { "bootstrapsummary", "bollenstine", "bootstrapdistributions", "bootstrapdetails" })
                {
                    IHTMLElement eBootstrapSummary = FindFirstChildByAttribute(HtmlNode, "ntype", kind);
                    if (eBootstrapSummary != null)
                    {
                        // Any node of the same kind already under the first contents root is
                        // removed, so the later bootstrap element's branch replaces the earlier
                        // one. TreeMatrix.Nodes[0] must already exist here.
                        RemoveAnyExistingSubNode(TreeMatrix, TreeMatrix.Nodes[0], kind);
                        AddBranchToTree(TreeMatrix, eBootstrapSummary, TreeMatrix.Nodes[0]);
                    }
                }
            }
            else
            {
                // A node at root level is always new. Below it, FindChildNodeByText reuses a
                // sibling with the same caption, which is how a section captioned alike in every
                // model and group gets one node. Example: "Estimates" under model 1 and under
                // model 2 becomes a single node.
                TreeNode NewTreeNode = aTreeNode == null ? TreeMatrix.Nodes.Add("") : FindChildNodeByText(aTreeNode, NodeName);
                NewTreeNode.Text = NodeName;
                // A node merged across models or groups points at the last element seen;
                // GetElementForModelGroupFromNode finds the one for the selected model and group.
                NewTreeNode.Tag = HtmlNode;
                // Children are added under the shared node, so their captions merge again one
                // level down.
                AddDescendantsToMatrixTree(HtmlNode, NewTreeNode);
            }
        }

        private void RemoveAnyExistingSubNode(TreeView tv, TreeNode ParentNode, string sNType)
        {
            // Stops after the first child whose element has the ntype, so one call removes at most
            // one node.
            for (TreeNode NextNode = ParentNode.FirstNode; NextNode != null; NextNode = NextNode.NextNode)
            {
                if (Same(NType((IHTMLElement)NextNode.Tag), sNType))
                {
                    ParentNode.Nodes.RemoveAt(NextNode.Index);
                    return;
                }
            }
        }

        /// <summary>
        /// The child with this caption, or a new one. In viewer mode (bAsAppViewer) a new node is
        /// always added.
        /// </summary>
        private TreeNode FindChildNodeByText(TreeNode aTreeNode, string NodeCaption)
        {
            // The search runs only when the node has children and the viewer is not in
            // bAsAppViewer mode.
            if (aTreeNode.GetNodeCount(false) > 0 && !Module1.bAsAppViewer)
            {
                for (TreeNode NextNode = aTreeNode.FirstNode; NextNode != null; NextNode = NextNode.NextNode)
                {
                    // When siblings share a caption, the first one found is reused.
                    if (Same(NextNode.Text, NodeCaption)) return NextNode;
                }
            }
            TreeNode result = aTreeNode.Nodes.Add("");
            result.Text = NodeCaption;
            return result;
        }

        public mshtml.HTMLBody GetBodyNode()
        {
            try
            {
                // Reaches the body through the control's DOM document. Any failure, such as no
                // document yet, gives null.
                return (HTMLBody)((HTMLDocument)wb1.Document.DomDocument).body;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Maps a contents-tree node to the element of the selected model, group and bootstrap kind.
        /// Elements outside models, groups and estimates map to themselves. The captions from the
        /// node's element up to the top are followed down again from the top element, each model or
        /// group replaced by the sibling of the number selected in TreeModels or TreeGroups.
        /// </summary>
        private IHTMLElement GetElementForModelGroupFromNode(TreeNode Node)
        {
            // A null node gives null, and ShowElement treats null by hiding the body's first
            // child.
            if (Node == null) return null;
            try
            {
                List<string> CaptionColl = new List<string>();
                bool bInEstimates = false, bInModels = false, bInGroups = false;
                // CaptionColl is filled from the bottom up, with the node's own caption first and
                // top's caption last. Example: an element under top, models, model, group,
                // estimates and matrices gives seven captions, from the element's up to top's.
                for (IHTMLElement e0 = (IHTMLElement)Node.Tag; e0 != null; e0 = e0.parentElement)
                {
                    CaptionColl.Add(ModUtilities.GetTheAttribute(e0, "nodecaption"));
                    string s = NType(e0);
                    if (Same(s, "top")) break;
                    if (Same(s, "models")) bInModels = true;
                    if (Same(s, "groups")) bInGroups = true;
                    if (Same(s, "estimates")) bInEstimates = true;
                }
                // A node outside models, groups and estimates maps to its own element, since no
                // model or group choice applies to it.
                if (!bInModels && !bInGroups && !bInEstimates) return (IHTMLElement)Node.Tag;
                // With one group, one model and no bootstrap results, the shared node can only
                // mean its own element.
                if (!gHaveBootstrapResults && gNGroups == 1 && gNModels == 1) return (IHTMLElement)Node.Tag;
                int ModelNumber = SelectedNodeNumber(TreeModels);
                // If either tree has no selected root, the result is null and the page is hidden.
                if (ModelNumber == 0) return null;
                int GroupNumber = SelectedNodeNumber(TreeGroups);
                if (GroupNumber == 0) return null;
                IHTMLElement ElementForGroup = null, ScalarInGroup = null, MatrixInGroup = null, SampleMomentsElement = null;
                IHTMLElement e = TopElement;
                // The walk restarts at TopElement and skips the last caption, top's own, following
                // the captions back down. Example: with seven captions, itest runs from 5 down to
                // 0.
                for (int itest = CaptionColl.Count - 2; itest >= 0; itest--)
                {
                    e = FindFirstChildByAttribute(e, "nodecaption", CaptionColl[itest]);
                    if (e == null) return null;
                    // The caption match reaches some model, and FindSiblingByNumber then moves to
                    // the ModelNumber-th one. The model's own caption therefore does not decide
                    // which model is used.
                    if (Same(NType(e), "model")) e = FindSiblingByNumber(e, ModelNumber);
                    if (Same(NType(e), "group"))
                    {
                        e = FindSiblingByNumber(e, GroupNumber);
                        if (e == null)
                        {
                            Trace.Assert(false, "Should never occur in GetElementForModelGroupFromNode 2");
                            return null;
                        }
                        // ElementForGroup keeps the chosen group, and the bootstrap lookups below
                        // start from it.
                        ElementForGroup = e;
                    }
                    // On the way down, the last element of each of these three kinds is
                    // remembered. Below they are tried in the order matrices, scalars, sample
                    // moments.
                    if (Same(NType(e), "samplemoments")) SampleMomentsElement = e;
                    else if (Same(NType(e), "scalars")) ScalarInGroup = e;
                    else if (Same(NType(e), "matrices")) MatrixInGroup = e;
                }
                // The untagged first child of the bootstrap root, an empty or disabled bootstrap tree
                // all stand for the plain estimates.
                if (TreeBoot.Nodes.Count == 0 || !TreeBoot.Enabled || TreeBoot.SelectedNode == TreeBoot.Nodes[0].FirstNode) return e;
                // A bootstrap node other than the Estimates child is selected. Its element's ntype
                // decides the path inside the group's bootstrap element.
                IHTMLElement eTreeBootSelectedNode = (IHTMLElement)TreeBoot.SelectedNode.Tag;
                string sBootstrapType = NType(eTreeBootSelectedNode);
                // CaptionString is the caption of the selected bootstrap node, and caption is the
                // caption of the element found above. Both are used to find the matching item
                // under bootstrap.
                string CaptionString = ModUtilities.GetTheAttribute(eTreeBootSelectedNode, "nodecaption");
                string caption = ModUtilities.GetTheAttribute(e, "nodecaption");
                string sPath;
                if (Same(sBootstrapType, "bootstrapstandarderrors"))
                {
                    sPath = "bootstrap\\bootstrapstandarderrors\\";
                }
                else if (Same(sBootstrapType, "ppml") || Same(sBootstrapType, "biascorrected") || Same(sBootstrapType, "percentile"))
                {
                    // For a ppml node, its parent's element names the kind of interval.
                    string sBootstrapsSubType = Same(sBootstrapType, "ppml") ? NType((IHTMLElement)TreeBoot.SelectedNode.Parent.Tag) : sBootstrapType;
                    // Example: a percentile node gives
                    // "bootstrap\bootstrapconfidence\percentile\". A ppml node whose parent is the
                    // bias-corrected node gives the same path ending in "biascorrected\".
                    sPath = "bootstrap\\bootstrapconfidence\\" + sBootstrapsSubType + "\\";
                }
                else
                {
                    // Any other kind of bootstrap node has no matching element, so null is
                    // returned.
                    return null;
                }
                bool bConfidence = !Same(sBootstrapType, "bootstrapstandarderrors");
                IHTMLElement eBootElement;
                if (MatrixInGroup != null)
                {
                    // Example: for standard errors, a matrix captioned X under estimates is looked
                    // up as bootstrap\bootstrapstandarderrors\matrices, then as the child
                    // captioned X.
                    eBootElement = NodeCaptionPath(NodeTypePath(ElementForGroup, sPath + "matrices"), caption);
                    // A ppml selection goes one step further, to the child of that matrix whose
                    // caption is the selected bootstrap node's caption.
                    if (Same(sBootstrapType, "ppml")) eBootElement = NodeCaptionPath(eBootElement, CaptionString);
                }
                else if (ScalarInGroup != null)
                {
                    // Scalars have no ppml level; the caption of the element alone finds them.
                    eBootElement = NodeCaptionPath(NodeTypePath(ElementForGroup, sPath + "scalars"), caption);
                }
                else if (SampleMomentsElement != null)
                {
                    // Sample moments are looked up under the first model, in the selected group.
                    eBootElement = FindSiblingByNumber(NodeTypePath((IHTMLElement)Hbody, "top\\models\\model\\group"), GroupNumber);
                    eBootElement = NodeCaptionPath(NodeTypePath(eBootElement, sPath + "matrices"), caption);
                    if (Same(sBootstrapType, "ppml")) eBootElement = NodeCaptionPath(eBootElement, CaptionString);
                }
                else
                {
                    Trace.Assert(!bConfidence, "Should never occur in GetElementForModelGroupFromNode 3");
                    eBootElement = null;
                }
                return eBootElement;
            }
            catch
            {
                // Errors are reported and give null, so ShowElement hides the body's first child.
                YHandler.PushReport(Name, "GetElementForModelGroupFromNode");
                return null;
            }
        }

        /// <summary>
        /// The SiblingNumber-th (from 1) sibling with the ntype of eStarting, counted from the
        /// earliest one; null when there are fewer.
        /// </summary>
        private IHTMLElement FindSiblingByNumber(IHTMLElement eStarting, int SiblingNumber)
        {
            // The backward walk finds the earliest sibling with the same ntype, whatever other
            // elements lie between.
            string sType = NType(eStarting);
            IHTMLElement eLastSiblingSeen = eStarting;
            for (IHTMLDOMNode n = ((IHTMLDOMNode)eStarting).previousSibling; n != null; n = n.previousSibling)
            {
                if (Same(NType((IHTMLElement)n), sType)) eLastSiblingSeen = (IHTMLElement)n;
            }
            IHTMLElement result = eLastSiblingSeen;
            // Counting runs forward from that earliest sibling. Example: siblings group, scalars,
            // group, group, with SiblingNumber 2, give the third element. A number of 0 or less
            // never matches, and the walk ends in null.
            int SiblingCount = 1;
            while (SiblingCount != SiblingNumber)
            {
                result = (IHTMLElement)((IHTMLDOMNode)result).nextSibling;
                if (result == null) break;
                if (Same(NType(result), sType)) SiblingCount++;
            }
            return result;
        }

        /// <summary>
        /// The number (from 1) of the selected root node; 0 when none is selected.
        /// </summary>
        private int SelectedNodeNumber(TreeView Tree1)
        {
            // Only root nodes count, so a selected child node gives 0.
            for (int i = 0; i < Tree1.Nodes.Count; i++)
            {
                if (Tree1.Nodes[i].IsSelected) return i + 1;
            }
            return 0;
        }

        private void SelectElementForModelGroupFromNode(TreeNode Node)
        {
            ShowElement(GetElementForModelGroupFromNode(Node));
        }

        private void SelectNode(TreeNode aNode)
        {
            // Setting SelectedNode raises the tree's AfterSelect handler, which is how a selection
            // made in code updates the page.
            aNode.TreeView.SelectedNode = aNode;
        }

        internal void SelectInitialTreeNode()
        {
            try
            {
                // The "Notes for Model" node is chosen when present, and focus then goes to the
                // contents tree. Any error is ignored.
                TreeNode Node = GetNodeNotesForModel();
                if (Node != null) SelectNode(Node);
                TreeMatrix.Focus();
            }
            catch (Exception)
            {
            }
        }

        private TreeNode GetNodeNotesForModel()
        {
            try
            {
                // Only the direct children of the first contents root are searched, by translated
                // caption.
                foreach (TreeNode Node in TreeMatrix.Nodes[0].Nodes)
                {
                    if (Same(Node.Text, Rr.Xr("40879_Notes for Model"))) return Node;
                }
            }
            catch (Exception)
            {
            }
            return null;
        }

        /// <summary>
        /// Shows the element and hides the sibling divs and headers of it and each ancestor, so only
        /// the path from the top to it stays visible. null hides the first child of the body.
        /// </summary>
        public void ShowElement(IHTMLElement emain)
        {
            if (emain == null)
            {
                ((IHTMLElement)GetBodyNode().firstChild).style.display = "none";
            }
            else
            {
                // Descendants are shown before the ancestors' siblings are hidden. Setting display
                // to "" leaves each element's visibility to its style sheet.
                ShowElementAndChildren(emain);
                try
                {
                    HideSiblingsShowAncestors(emain);
                }
                catch (Exception ex)
                {
                    ShouldNeverOccur(MethodBase.GetCurrentMethod(), ex.Message);
                }
            }
            // gMostRecentlyClickedElement follows the element shown, null included.
            gMostRecentlyClickedElement = emain;
        }

        private void HideSiblingsShowAncestors(IHTMLElement emain)
        {
            // The recursion climbs to the root. At each level it shows the element and hides the
            // other div and header children of its parent; other kinds of element, such as tables
            // or spans, keep their state.
            emain.style.display = "";
            if (emain.parentElement == null) return;
            foreach (object sibling in emain.parentElement.children)
            {
                try
                {
                    if (sibling != emain && (sibling is HTMLDivElement || sibling is HTMLHeaderElement)) ((IHTMLElement)sibling).style.display = "none";
                }
                catch (Exception ex)
                {
                    ShouldNeverOccur(MethodBase.GetCurrentMethod(), ex.Message);
                }
            }
            HideSiblingsShowAncestors(emain.parentElement);
        }

        private void ShouldNeverOccur(MethodBase x, string message)
        {
            // The title names the method, and the message is the exception's own text.
            MessageBox.Show(message, "Should never occur in " + x.Name + "().");
        }

        /// <summary>
        /// Only div and header children are descended into.
        /// </summary>
        private void ShowElementAndChildren(IHTMLElement ee)
        {
            // Every div and header below is made visible again, which undoes earlier hiding for
            // the whole section.
            ee.style.display = "";
            foreach (object e in ((IHTMLDOMNode)ee).childNodes)
            {
                if (e is HTMLDivElement || e is HTMLHeaderElement)
                {
                    try
                    {
                        ShowElementAndChildren((IHTMLElement)e);
                    }
                    catch (Exception ex)
                    {
                        ShouldNeverOccur(MethodBase.GetCurrentMethod(), ex.Message);
                    }
                }
            }
        }

        private void TreeMatrix_AfterSelect(object sender, TreeViewEventArgs e)
        {
            try
            {
                Module1.gClickedElement.HidePopup();
                // The other trees are enabled or disabled for the new node first. That can reset
                // the bootstrap selection, whose own handler also shows an element, and then the
                // element is shown here once more.
                EnableDisableOtherTrees(e.Node);
                SelectElementForModelGroupFromNode(TreeMatrix.SelectedNode);
            }
            catch
            {
                YHandler.PushReport(Name, "TreeMatrix_AfterSelect");
            }
        }

        private void TreeBoot_AfterSelect(object sender, TreeViewEventArgs e)
        {
            TreeNode Node = e.Node;
            try
            {
                Module1.gClickedElement.HidePopup();
                if (Node.Level == 0)
                {
                    // A root only groups its children: its first child is selected instead.
                    SelectNode(Node.FirstNode);
                }
                else
                {
                    // A bootstrapconfidence node passes the selection on to its first child and
                    // takes that child's caption as its own text.
                    if (Node.Tag is HTMLDivElement && Same(NType((IHTMLElement)Node.Tag), "bootstrapconfidence"))
                    {
                        SelectNode(Node.FirstNode);
                        Node.Text = Node.FirstNode.Text;
                    }
                    // The contents node is mapped again with the new bootstrap choice, and then
                    // nodes with no match are greyed.
                    SelectElementForModelGroupFromNode(TreeMatrix.SelectedNode);
                    GrayOutSomeMatrixNodes();
                }
            }
            catch (Exception ex)
            {
                // Exceptions here go to GEHandlerModule.GEHandler, not YHandler.
                GEHandlerModule.GEHandler(ex);
            }
        }

        private void TreeGroups_AfterSelect(object sender, TreeViewEventArgs e)
        {
            // The groups and models trees share one handler, and its error report uses the
            // sender's name.
            TreeModels_AfterSelect(sender, e);
        }

        /// <summary>
        /// A new model or group changes which element the current contents node stands for.
        /// </summary>
        private void TreeModels_AfterSelect(object sender, TreeViewEventArgs e)
        {
            try
            {
                Module1.gClickedElement.HidePopup();
                SelectElementForModelGroupFromNode(TreeMatrix.SelectedNode);
                // Greying is redone because which scalars and matrices exist depends on the
                // selected model and group.
                GrayOutSomeMatrixNodes();
            }
            catch
            {
                YHandler.PushReport(Name, ((TreeView)sender).Name + "_AfterSelect");
            }
        }

        private void TreeMatrix_MouseDown(object sender, MouseEventArgs e)
        {
            try
            {
                // Selecting on mouse down makes the node under the pointer the selected node, so
                // TreeMatrix_MouseMove drags the node that was pressed.
                TreeNode Node = TreeMatrix.GetNodeAt(e.Location);
                if (Node != null) SelectNode(Node);
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// Dragging a contents node (after three moves) drags its section out of the page.
        /// </summary>
        private void TreeMatrix_MouseMove(object eventSender, MouseEventArgs eventArgs)
        {
            if (!bFinishedLoading) return;
            try
            {
                // NMouseMoves counts every move event, not only those with the left button down.
                // The fourth and later moves with the left button can start a drag.
                NMouseMoves++;
                if (NMouseMoves < 4 || eventArgs.Button != MouseButtons.Left) return;
                // The drag starts only when SelectSelectedTreeNode returns 0. dragDrop is called
                // late-bound, and the document selection it leaves is cleared afterwards.
                if (SelectSelectedTreeNode() != 0) return;
                IHTMLElement EdgDragSource = TreeMatrix.SelectedNode?.Tag as IHTMLElement;
                if (EdgDragSource != null)
                {
                    ((dynamic)EdgDragSource).dragDrop();
                    hdoc.selection.empty();
                }
            }
            catch
            {
                YHandler.PushReport(Name, "TreeMouseMove");
            }
        }

        /// <summary>
        /// The groups and models trees are enabled only where the node lies inside a group or model
        /// (and there is more than one); the bootstrap tree only inside estimates or sample moments.
        /// </summary>
        private void EnableDisableOtherTrees(TreeNode Node)
        {
            IHTMLElement ee = (IHTMLElement)Node.Tag;
            string sType = NType(ee);
            // The bootstrap tree starts disabled on every call and is enabled again only in the
            // last branch below.
            EnableDisableTree(TreeBoot, false);
            string GroupName = "", ModelName = "";
            // The upward walk stops at the first model, keeping the nearest group below it, or at
            // top. Example: a node under model, group and estimates fills both names, while one
            // under groups and group fills only GroupName.
            for (IHTMLElement e = ee; e != null; e = ((IHTMLDOMNode)e).parentNode as IHTMLElement)
            {
                string s = NType(e);
                if (Same(s, "group")) GroupName = ModUtilities.GetTheAttribute(e, "nodecaption");
                else if (Same(s, "model")) { ModelName = ModUtilities.GetTheAttribute(e, "nodecaption"); break; }
                else if (Same(s, "top")) break;
            }
            // A single group or model leaves its tree as it was instead of enabling it.
            if (GroupName != "") { if (TreeGroups.Nodes.Count > 1) EnableDisableTree(TreeGroups, true); }
            else EnableDisableTree(TreeGroups, false);
            if (ModelName != "") { if (TreeModels.Nodes.Count > 1) EnableDisableTree(TreeModels, true); }
            else EnableDisableTree(TreeModels, false);
            // Selecting the container itself (estimates, matrices, scalars or samplemoments)
            // resets the bootstrap tree to its Estimates child and leaves the tree disabled. Only
            // nodes deeper inside estimates or sample moments enable it.
            if (Same(sType, "estimates") || Same(sType, "matrices") || Same(sType, "scalars") || Same(sType, "samplemoments"))
            {
                if (TreeBoot.Nodes.Count > 0) TreeBoot.SelectedNode = TreeBoot.Nodes[0].FirstNode;
            }
            else if (InSubtree(ee, "estimates") || InSubtree(ee, "samplemoments"))
            {
                EnableDisableTree(TreeBoot, true);
            }
        }

        private bool InSubtree(IHTMLElement ehtml, string sNType)
        {
            // The element itself counts, and the search climbs to the root.
            for (IHTMLElement ee = ehtml; ee != null; ee = ee.parentElement)
            {
                if (Same(NType(ee), sNType)) return true;
            }
            return false;
        }

        /// <summary>
        /// Converted once through ColorTranslator.FromOle. EnableDisableTree and
        /// GrayOutSomeMatrixNodes use these two colours for enabled and greyed nodes.
        /// </summary>
        private static readonly Color WindowTextColor = ColorTranslator.FromOle(unchecked((int)0x80000008));
        private static readonly Color GrayTextColor = ColorTranslator.FromOle(unchecked((int)0x80000011));

        private void EnableDisableTree(TreeView tv, bool enable)
        {
            // Only a change of state acts. Only root nodes are recoloured, and this happens before
            // Enabled changes.
            if (tv.Enabled == enable) return;
            foreach (TreeNode Node in tv.Nodes) Node.ForeColor = enable ? WindowTextColor : GrayTextColor;
            tv.Enabled = enable;
        }

        /// <summary>
        /// Children of the scalars and matrices nodes under estimates turn grey when the selected
        /// model and group have no such element.
        /// </summary>
        private void GrayOutSomeMatrixNodes()
        {
            // Only children of the first contents root with ntype estimates are searched, and only
            // the children of their scalars and matrices nodes are tested. Each test runs the full
            // mapping through GetElementForModelGroupFromNode.
            foreach (TreeNode GroupNode in TreeMatrix.Nodes[0].Nodes)
            {
                if (!Same(NType(GroupNode.Tag as IHTMLElement), "estimates")) continue;
                for (TreeNode ElementNode = GroupNode.FirstNode; ElementNode != null; ElementNode = ElementNode.NextNode)
                {
                    string s = NType(ElementNode.Tag as IHTMLElement);
                    if (!Same(s, "scalars") && !Same(s, "matrices")) continue;
                    for (TreeNode Node = ElementNode.FirstNode; Node != null; Node = Node.NextNode)
                        Node.ForeColor = GetElementForModelGroupFromNode(Node) == null ? GrayTextColor : WindowTextColor;
                }
            }
        }

        /// <summary>
        /// The format string lives in Module1.gFormatString, where ReFormatNumbers reads it.
        /// </summary>
        private void MakeFormatString()
        {
            // For 3 places "#.000"; "#" drops a zero integer part, so 0.5 shows as ".500".
            Module1.gFormatString = "#." + new string('0', Module1.Nonpersist.DecimalPlaces);
        }

        private void SetDecimalPlaces()
        {
            // Text that is not a number makes Convert.ToInt32 throw. Values outside 0 to
            // MaxDecimalPlaces change nothing.
            int NewValue = Convert.ToInt32(ComboBoxDecimals.Text);
            if (NewValue >= 0 && NewValue <= MaxDecimalPlaces)
            {
                // The value goes to both the per-document Nonpersist and Config. The format string
                // is rebuilt before any number is rewritten.
                Module1.Nonpersist.DecimalPlaces = NewValue;
                Config.DecimalPlaces = Module1.Nonpersist.DecimalPlaces;
                MakeFormatString();
                ReFormatNumbers(Hbody);
            }
        }

        /// <summary>
        /// Cells and spans with an x attribute are rewritten from that raw value, so repeated
        /// reformatting does not compound rounding.
        /// </summary>
        private void ReFormatNumbers(IHTMLElement StartingElement)
        {
            try
            {
                if (StartingElement == null) return;
                foreach (string tag in new[] { "td", "span" })
                {
                    foreach (IHTMLElement eh in StartingElement.getElementsByTagName(tag))
                    {
                        string x = ModUtilities.GetTheAttribute(eh, "x");
                        // Example: x="0.12345" with 3 places shows ".123". The raw value is parsed
                        // with the current culture's number format, and an error stops the
                        // remaining cells.
                        if (x != "") eh.innerText = Convert.ToDouble(x).ToString(Module1.gFormatString);
                    }
                }
            }
            catch
            {
                YHandler.PushRaise(Name, "ReFormat");
            }
        }

        /// <summary>
        /// Splits every wide matrix of the sample moments, parameter pairs, estimates and bootstrap
        /// sections into blocks of at most the chosen number of columns (0 joins them again).
        /// </summary>
        public void SetColumns()
        {
            string sColumns = ComboBoxColumns.Text.Trim();
            // An empty entry changes nothing, and other text that is not a number makes
            // Convert.ToInt32 throw.
            if (sColumns == "") return;
            // The new count is stored in Module1.Nonpersist.columns before any matrix is visited.
            Module1.Nonpersist.columns = Convert.ToInt32(sColumns);
            // Only the direct sections of TopElement are searched, each through a fixed chain of
            // ntype levels. Matrices at other depths are not touched.
            foreach (IHTMLElement eSection in TopElement.children)
            {
                if (Same(NType(eSection), "groups"))
                {
                    // Sample-moment matrices: groups, group, samplemoments, then ppml or
                    // covariances.
                    foreach (IHTMLElement eGroup in ChildrenOfType(eSection, "group"))
                        foreach (IHTMLElement eTable in ChildrenOfType(eGroup, "samplemoments"))
                            foreach (IHTMLElement eCell in ChildrenOfType(eTable, "ppml", "covariances"))
                                RepartitionMatrix(eCell);
                }
                else if (Same(NType(eSection), "models"))
                {
                    foreach (IHTMLElement eModel in ChildrenOfType(eSection, "model"))
                    {
                        foreach (IHTMLElement eTable in eModel.children)
                        {
                            // Parameter pairs hang directly under a model.
                            if (Same(NType(eTable), "parameterpairs"))
                            {
                                foreach (IHTMLElement eCell in ChildrenOfType(eTable, "ppml")) RepartitionMatrix(eCell);
                            }
                            else if (Same(NType(eTable), "group"))
                            {
                                // Estimates: group, estimates, matrices, then ppml or covariances.
                                foreach (IHTMLElement eRow in ChildrenOfType(eTable, "estimates"))
                                    foreach (IHTMLElement eCell in ChildrenOfType(eRow, "matrices"))
                                        foreach (IHTMLElement eMatrix in ChildrenOfType(eCell, "ppml", "covariances"))
                                            RepartitionMatrix(eMatrix);
                                foreach (IHTMLElement eRow in ChildrenOfType(eTable, "bootstrap"))
                                {
                                    // Bootstrap standard errors: bootstrap,
                                    // bootstrapstandarderrors, matrices, ppml.
                                    foreach (IHTMLElement eCell in ChildrenOfType(eRow, "bootstrapstandarderrors"))
                                        foreach (IHTMLElement eBody in ChildrenOfType(eCell, "matrices"))
                                            foreach (IHTMLElement eBootMatrix in ChildrenOfType(eBody, "ppml"))
                                                RepartitionMatrix(eBootMatrix);
                                    // Confidence intervals go one level deeper, through a matrix
                                    // element: bootstrapconfidence, percentile or biascorrected,
                                    // matrices, matrix, ppml.
                                    foreach (IHTMLElement eCell in ChildrenOfType(eRow, "bootstrapconfidence"))
                                        foreach (IHTMLElement eBody in ChildrenOfType(eCell, "percentile", "biascorrected"))
                                            foreach (IHTMLElement eBootBody in ChildrenOfType(eBody, "matrices"))
                                                foreach (IHTMLElement eBootCell in ChildrenOfType(eBootBody, "matrix"))
                                                    foreach (IHTMLElement eBootMatrix in ChildrenOfType(eBootCell, "ppml"))
                                                        RepartitionMatrix(eBootMatrix);
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The element children of e whose ntype is one of the given types, taken before any is
        /// changed.
        /// </summary>
        private List<IHTMLElement> ChildrenOfType(IHTMLElement e, params string[] types)
        {
            List<IHTMLElement> result = new List<IHTMLElement>();
            foreach (IHTMLElement child in e.children)
            {
                // Example: with types "ppml" and "covariances", children of either kind are kept,
                // in page order.
                if (Array.Exists(types, t => Same(NType(child), t))) result.Add(child);
            }
            return result;
        }

        /// <summary>
        /// Writes the first style sheet's text to ZenraraOutput.css in the app data folder, which the
        /// packager embeds in the next output.
        /// </summary>
        public void SaveStylesheet()
        {
            // The COM item call takes its index by reference, so 0 is passed as a boxed object.
            object index = 0;
            IHTMLStyleSheet sst = (IHTMLStyleSheet)hdoc.styleSheets.item(ref index);
            try
            {
                // Only the first style sheet is written. A write failure shows a message through
                // Rr.NoTranslate.
                Su.WriteStringToFile(sst.cssText, Su.GetAppDataPath() + "ZenraraOutput.css");
            }
            catch
            {
                MessageBox.Show(Rr.NoTranslate("Cannot save modified style sheet."));
            }
        }

        private void DoPrint()
        {
            // Command 6 is print; bit 2 of its status means enabled.
            if ((((dynamic)wb1.ActiveXInstance).QueryStatusWB(OLECMDID_PRINT) & OLECMDF_ENABLED) != 0)
                ((dynamic)wb1.ActiveXInstance).ExecWB(OLECMDID_PRINT, OLECMDEXECOPT_DODEFAULT);
            else
                MessageBox.Show(Rr.Xr("11246_The Print command is unavailable."));
        }

        private void PreviewPage()
        {
            try
            {
                // A disabled command and any error both fall through to the same message below.
                if ((((dynamic)wb1.ActiveXInstance).QueryStatusWB(OLECMDID_PRINTPREVIEW) & OLECMDF_ENABLED) != 0)
                {
                    ((dynamic)wb1.ActiveXInstance).ExecWB(OLECMDID_PRINTPREVIEW, OLECMDEXECOPT_DODEFAULT);
                    return;
                }
            }
            catch
            {
            }
            MessageBox.Show(Rr.Xr("11247_The Print Preview command is unavailable."));
        }

        private void Timer1_Tick(object eventSender, EventArgs eventArgs)
        {
            try
            {
                // The timer is switched off first, so InitialReformatAfterLoad runs once for each
                // start of the timer, even when it fails.
                Timer1.Enabled = false;
                InitialReformatAfterLoad();
            }
            catch
            {
                YHandler.PushReport(Name, "Timer1_Timer");
            }
        }

        public string AdjustCase(string S)
        {
            // Example: CASE_UPPER turns "mean" into "MEAN". Any value not listed gives an empty
            // string.
            switch (Module1.gPersistCase)
            {
                case Module1.CASE_ASIS:
                    return S;
                case Module1.CASE_UPPER:
                    return S.ToUpper();
                case Module1.CASE_LOWER:
                    return S.ToLower();
                case Module1.CASE_TITLE:
                    // Only a space starts a word: "mean of x-y" becomes "Mean Of X-y".
                    char[] Temp = S.ToLower().ToCharArray();
                    for (int i = 0; i < Temp.Length; i++)
                    {
                        if (i == 0 || Temp[i - 1] == ' ') Temp[i] = char.ToUpper(Temp[i]);
                    }
                    return new string(Temp);
                default:
                    return "";
            }
        }

        /// <summary>
        /// Rewrites every variable name of the page (elements with vname) as the name, the label, or
        /// both, in the chosen case, from the labels the document lists for each group.
        /// </summary>
        public void DisplayVariableNamesOrLabels()
        {
            // When either setting is -1, the page is left unchanged.
            if (Module1.gPersistNamesLabels == -1 || Module1.gPersistCase == -1) return;
            Cursor.Current = Cursors.WaitCursor;
            // The search starts at the body with group number 1.
            FindGroupNodes0(1, (IHTMLElement)Hbody);
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// True when the element itself is a group; groups are numbered from 1 under each parent and
        /// no group inside a group is visited.
        /// </summary>
        private bool FindGroupNodes0(int GroupNumber, IHTMLElement e)
        {
            if (e == null) return false;
            if (Same(NType(e), "group"))
            {
                DisplayVariableNamesOrLabelsForGroup(GroupNumber, e);
                return true;
            }
            // Example: a parent with children group, scalars, group gives the two groups numbers 1
            // and 2; a child that is not a group uses up no number. The count restarts under each
            // parent.
            int GroupNum = 1;
            foreach (IHTMLElement EE in e.children)
            {
                if (FindGroupNodes0(GroupNum, EE)) GroupNum++;
            }
            return false;
        }

        private void DisplayVariableNamesOrLabelsForGroup(int GroupNumber, IHTMLElement eGroup)
        {
            // A captioned group selects its label set by number, and a group without a caption
            // uses the first set.
            if (ModUtilities.GetTheAttribute(eGroup, "nodecaption") != "")
                VariableLabeler.SelectGroupByNumber(GroupNumber);
            else
                VariableLabeler.SelectFirstGroup();
            // eGroup.all lists every descendant, so vname elements at any depth are rewritten.
            foreach (IHTMLElement EE in eGroup.all)
            {
                if (ModUtilities.GetTheAttribute(EE, "vname") == "") continue;
                string VarName = AdjustCase(ModUtilities.GetTheAttribute(EE, "vname"));
                // The label is looked up with the case-adjusted name, and the label's own case is
                // then adjusted too.
                string VarLabel = AdjustCase(VariableLabeler.LabelFromName(VarName));
                // With no label, the name is shown whatever the names-or-labels choice.
                if (VarLabel == "")
                {
                    EE.innerText = VarName;
                    continue;
                }
                switch (Module1.gPersistNamesLabels)
                {
                    case Module1.NL_NAME: EE.innerText = VarName; break;
                    case Module1.NL_LABEL: EE.innerText = VarLabel; break;
                    case Module1.NL_NAME_LABEL: EE.innerText = VarName + " (" + VarLabel + ")"; break;
                    // Example with the case left as is: name "x1" and label "Income" give "x1
                    // (Income)" for NL_NAME_LABEL and "Income (x1)" for NL_LABEL_NAME.
                    case Module1.NL_LABEL_NAME: EE.innerText = VarLabel + " (" + VarName + ")"; break;
                }
            }
        }

        private void InitializeToolbar()
        {
            // Each toolbar item is paired with its translation key through
            // InitializeToolStripItem.
            InitializeToolStripItem(ButtonPrintPreview, "11211_Print Preview");
            InitializeToolStripItem(ButtonPrint, "11212_&Print");
            InitializeToolStripItem(ButtonPageSetup, "11214_Pa&ge Setup");
            InitializeToolStripItem(ButtonOpen, "11215_Open");
            InitializeToolStripItem(ButtonCopy, "11217_C&opy to Clipboard");
            InitializeToolStripItem(ButtonOptions, "11218_Options");
            InitializeToolStripItem(ComboBoxDecimals, "11219_Decimals");
            InitializeToolStripItem(ComboBoxSpacing, "11220_Column Spacing");
            InitializeToolStripItem(ComboBoxColumns, "11231_Maximum number of table columns");
            InitializeToolStripItem(ButtonTableRules, "11221_Table Rules");
            InitializeToolStripItem(ButtonTableBorder, "11222_Table Border");
            InitializeToolStripItem(ButtonTableColor, "11223_Table Color");
            InitializeToolStripItem(ButtonTableHeadingColor, "11224_Table Heading Color");
            InitializeToolStripItem(ButtonOpenInWord, "11232_Microsoft Word");
            InitializeToolStripItem(ButtonOpenInExcel, "11233_Microsoft Excel");
            InitializeToolStripItem(ButtonOpenInBrowser, "11234_Web Browser");
            InitializeToolStripItem(ButtonHelpAbout, "11225_About this Application");
            InitializeToolStripItem(ButtonHelpContents, "11226_Help Contents");
        }

        /// <summary>
        /// The order is what ContextMenuStrip1_Click relies on: Select, Copy, Show Path.
        /// </summary>
        private void InitializeContextMenu()
        {
            ContextMenuStrip1.Items.Add(Rr.Xr("11227_&Select"));
            ContextMenuStrip1.Items.Add(Rr.Xr("11228_C&opy"));
            ContextMenuStrip1.Items.Add(Rr.Xr("11229_Show Path"));
        }

        private void InitTree(TreeView TreeView1)
        {
            // Settings shared by every navigator tree. With HideSelection off, each tree's
            // selection stays visible while another tree has focus.
            TreeView1.Indent = 8;
            TreeView1.LabelEdit = false;
            TreeView1.HideSelection = false;
            TreeView1.FullRowSelect = false;
            TreeView1.HotTracking = true;
        }

        /// <summary>
        /// Embedded in a host, a user's close only hides the viewer and its Options window.
        /// </summary>
        private void FrmMain_FormClosing(object eventSender, FormClosingEventArgs eventArgs)
        {
            try
            {
                Module1.gClickedElement.HidePopup();
                // Other close reasons, or a stand-alone viewer, let the form close. The popup is
                // hidden in every case.
                if (eventArgs.CloseReason == CloseReason.UserClosing && !Module1.bGlobalStandAlone)
                {
                    Module1.frmOptions?.Hide();
                    Hide();
                    eventArgs.Cancel = true;
                }
            }
            catch
            {
                YHandler.PushReport(Name, "FrmMain_FormClosing");
            }
        }

        private void FrmMain_FormClosed(object eventSender, FormClosedEventArgs eventArgs)
        {
            try
            {
                // Settings are saved through CHouseKeep once the form has really closed. A close
                // cancelled above does not reach this point.
                CHouseKeep.SaveMultipleSettings(this);
            }
            catch
            {
                YHandler.PushReport(Name, "Form_Unload");
            }
        }

        private enum IconSize
        {
            /// <summary>
            /// Flag values passed to SHGetFileInfo; they combine by bitwise or.
            /// </summary>
            SHGFI_LARGEICON = 0,
            SHGFI_SMALLICON = 1,
            SHGFI_USEFILEATTRIBUTES = 0x10
        }

        /// <summary>
        /// The layout passed to SHGetFileInfo; its size goes in cbFileInfo.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
        private struct SHFILEINFO
        {
            /// <summary>
            /// Field order and the fixed string lengths must match the native structure, because it
            /// is marshalled by value.
            /// </summary>
            public IntPtr hIcon;
            public int iIcon;
            public int dwAttributes;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
            public string szDisplayName;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 80)]
            public string szTypeName;
        }
    }
}
