// Stand-in for the browser control that the output viewer (016) hosts. Rendering HTML is not rebuilt: the
// control loads the file into the DOM stand-in (mshtml.HTMLDocument), raises Navigating, Navigated and
// DocumentCompleted, and shows the visible text plainly (what display:none hides is left out; cells are
// separated by tabs, blocks by line breaks). A click, mouse-up, key-up or mouse-over on the text is
// raised as a DOM event at the element under it. ExecWB copies the selected text, and prints, previews or
// sets up the page through a PrintDocument of that text, or reports that there is no printer.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using mshtml;

namespace SHDocVw
{
    public class WebBrowser : Control, IDocumentView
    {
        private const int OLECMDID_PRINT = 6, OLECMDID_PRINTPREVIEW = 7, OLECMDID_PAGESETUP = 8, OLECMDID_COPY = 12;
        private const int OLECMDEXECOPT_DONTPROMPTUSER = 2;

        private readonly RichTextBox view;
        private readonly List<TextRun> runs = new List<TextRun>();
        private readonly PageSettings pageSettings = new PageSettings();
        private HTMLDocument dom;
        private Uri pendingUrl;
        private int shownVersion = -1, shownStyleVersion = -1;
        private HTMLNode lastHover;

        public WebBrowser()
        {
            view = new RichTextBox { Dock = DockStyle.Fill, ReadOnly = true, BackColor = SystemColors.Window, DetectUrls = false, HideSelection = false, WordWrap = false };
            Controls.Add(view);
            view.MouseUp += (s, e) =>
            {
                HTMLNode node = NodeAt(e.Location);
                // Every button but the right one is reported as 1, so a middle-button release
                // reads as a left one here, while the browser's event.button gives 4 for the
                // middle button.
                dom?.FireEvent("mouseup", node, e.Button == MouseButtons.Right ? 2 : 1, 0);
                if (e.Button == MouseButtons.Left && dom != null && view.SelectionLength == 0)
                {
                    dom.FireEvent("click", node, 1, 0);
                    FollowLink(node);
                }
            };
            view.MouseMove += (s, e) =>
            {
                HTMLNode node = NodeAt(e.Location);
                if (node == lastHover) return;
                lastHover = node;
                // Only mouseover is raised when the node under the pointer changes; no mouseout
                // reaches the element the pointer leaves, as it would in the browser.
                dom?.FireEvent("mouseover", node, 0, 0);
            };
            view.KeyUp += (s, e) => dom?.FireEvent("keyup", (HTMLNode)dom.activeElement, 0, (int)e.KeyCode);
            view.GotFocus += (s, e) => OnGotFocus(e);
            view.LostFocus += (s, e) => OnLostFocus(e);
            view.PreviewKeyDown += (s, e) => OnPreviewKeyDown(e);
            ActiveXInstance = new WebBrowserActiveX(this);
            Application.Idle += ShowChanges;
        }

        public event WebBrowserNavigatingEventHandler Navigating;
        public event WebBrowserNavigatedEventHandler Navigated;
        public event WebBrowserDocumentCompletedEventHandler DocumentCompleted;

        public Uri Url { get; private set; }
        public HtmlDocument Document => dom == null ? null : new HtmlDocument(dom, this);
        public object ActiveXInstance { get; }
        /// <summary>
        /// Both flags are only stored and nothing here reads them, whereas the real control acts on
        /// them: it navigates to files dropped on it and shows its own context menu.
        /// </summary>
        public bool AllowWebBrowserDrop { get; set; }
        public bool IsWebBrowserContextMenuEnabled { get; set; }

        /// <summary>Loads the page after the current message (as the browser did); a cancelled Navigating stops it.</summary>
        public void Navigate(Uri url)
        {
            pendingUrl = url;
            if (IsHandleCreated) BeginInvoke((Action)LoadPending);
        }

        public void Navigate(string url)
        {
            Navigate(new Uri(url));
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            if (pendingUrl != null) BeginInvoke((Action)LoadPending);
        }

        protected override void Dispose(bool disposing)
        {
            Application.Idle -= ShowChanges;
            base.Dispose(disposing);
        }

        private void LoadPending()
        {
            Uri url = pendingUrl;
            pendingUrl = null;
            if (url == null) return;
            var navigating = new WebBrowserNavigatingEventArgs(url, "");
            Navigating?.Invoke(this, navigating);
            if (navigating.Cancel) return;
            string html;
            try
            {
                // Any address that is not a local file gets an error page instead of being
                // fetched, where the real control would load http and https addresses.
                html = url.IsFile ? File.ReadAllText(url.LocalPath) : CannotShow(url, "only local files are shown");
            }
            catch (Exception ex)
            {
                html = CannotShow(url, ex.Message);
            }
            if (dom != null) dom.View = null;
            dom = HTMLDocument.Parse(html);
            dom.View = this;
            Url = url;
            lastHover = null;
            ShowChanges(this, EventArgs.Empty);
            Navigated?.Invoke(this, new WebBrowserNavigatedEventArgs(url));
            DocumentCompleted?.Invoke(this, new WebBrowserDocumentCompletedEventArgs(url));
        }

        private static string CannotShow(Uri url, string reason)
        {
            return "<html><body><p>The page " + System.Net.WebUtility.HtmlEncode(url.ToString()) + " cannot be shown: " + System.Net.WebUtility.HtmlEncode(reason) + "</p></body></html>";
        }

        private void FollowLink(HTMLNode node)
        {
            for (HTMLNode n = node; n != null; n = n.Up)
            {
                string href = n.NodeName == "a" ? n.GetAttr("href") : null;
                // A link whose href starts with # is passed over and the search goes on up the
                // tree, so no in-page jump happens, unlike the browser, which scrolls to the named
                // target.
                if (string.IsNullOrEmpty(href) || href.StartsWith("#")) continue;
                if (Uri.TryCreate(Url, href, out Uri target)) Navigate(target);
                return;
            }
        }

        // ---- showing the text

        private struct TextRun
        {
            public int Start, End;
            public HTMLNode Node;
        }

        private static readonly HashSet<string> Hidden = new HashSet<string> { "head", "style", "script", "title", "#comment" };
        private static readonly HashSet<string> Blocks = new HashSet<string> { "html", "body", "div", "p", "h1", "h2", "h3", "h4", "h5", "h6", "table", "caption", "thead", "tbody", "tfoot", "tr", "ul", "ol", "li", "pre", "hr", "br", "blockquote", "center" };

        private void ShowChanges(object sender, EventArgs e)
        {
            if (dom == null || IsDisposed) return;
            if (dom.Version != shownVersion)
            {
                shownVersion = dom.Version;
                shownStyleVersion = -1;
                int top = view.TextLength > 0 ? view.GetCharIndexFromPosition(new Point(1, 1)) : 0;
                var text = new StringBuilder();
                runs.Clear();
                Render((HTMLNode)dom.body, text);
                view.Text = text.ToString();
                view.Select(Math.Min(top, view.TextLength), 0);
                view.ScrollToCaret();
            }
            if (dom.StyleVersion != shownStyleVersion)
            {
                shownStyleVersion = dom.StyleVersion;
                ShowStyles();
            }
        }

        private void Render(HTMLNode node, StringBuilder text)
        {
            if (Hidden.Contains(node.NodeName)) return;
            if (node.NodeName == HTMLNode.TextName)
            {
                string s = string.Join(" ", node.NodeText.Split(new[] { ' ', '\t', '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries));
                if (node.NodeText.Length > 0 && char.IsWhiteSpace(node.NodeText[0]) && text.Length > 0 && !char.IsWhiteSpace(text[text.Length - 1])) text.Append(' ');
                runs.Add(new TextRun { Start = text.Length, End = text.Length + s.Length, Node = node.Up });
                text.Append(s);
                return;
            }
            // Only an inline display:none hides an element here; display values set by style-sheet
            // rules, which the browser applies, have no effect on what is shown.
            if (string.Equals(CssDeclarations.Parse(node.GetAttr("style")).Get("display"), "none", StringComparison.OrdinalIgnoreCase)) return;
            bool block = Blocks.Contains(node.NodeName);
            if (block) NewLine(text);
            if ((node.NodeName == "td" || node.NodeName == "th") && node.previousSibling != null)
            {
                // The tab stands for the cell's padding: a click on it is a click on the cell.
                runs.Add(new TextRun { Start = text.Length, End = text.Length + 1, Node = node });
                text.Append('\t');
            }
            foreach (HTMLNode child in node.Nodes) Render(child, text);
            if (block) NewLine(text);
        }

        private static void NewLine(StringBuilder text)
        {
            if (text.Length > 0 && text[text.Length - 1] != '\n') text.Append('\n');
        }

        /// <summary>Colours and underlines the text of elements whose inline style asks for it.</summary>
        private void ShowStyles()
        {
            int start = view.SelectionStart, length = view.SelectionLength;
            view.SelectAll();
            view.SelectionColor = ForeColor;
            view.SelectionFont = Font;
            foreach (TextRun run in runs)
            {
                for (HTMLNode n = run.Node; n != null && n.IsElement; n = n.Up)
                {
                    string style = n.GetAttr("style");
                    if (string.IsNullOrEmpty(style)) continue;
                    var declarations = CssDeclarations.Parse(style);
                    Color color = ColorOf(declarations.Get("color"));
                    bool underline = declarations.Get("text-decoration").Contains("underline");
                    if (color.IsEmpty && !underline) continue;
                    view.Select(run.Start, run.End - run.Start);
                    if (!color.IsEmpty) view.SelectionColor = color;
                    if (underline) view.SelectionFont = new Font(Font, FontStyle.Underline);
                    break;
                }
            }
            view.Select(start, length);
        }

        private static Color ColorOf(string css)
        {
            try
            {
                return string.IsNullOrEmpty(css) ? Color.Empty : ColorTranslator.FromHtml(css);
            }
            catch (Exception)
            {
                return Color.Empty;
            }
        }

        private HTMLNode NodeAt(Point p)
        {
            if (dom == null || view.TextLength == 0) return null;
            int index = view.GetCharIndexFromPosition(p);
            foreach (TextRun run in runs)
            {
                if (index >= run.Start && index < run.End) return run.Node;
            }
            return (HTMLNode)dom.body;
        }

        // ---- what the document asks of its view

        void IDocumentView.FocusView()
        {
            view.Focus();
        }

        void IDocumentView.DragText(string text)
        {
            view.DoDragDrop(text ?? "", DragDropEffects.Copy);
        }

        void IDocumentView.SelectNode(HTMLNode node)
        {
            ShowChanges(this, EventArgs.Empty);
            TextRun[] inside = runs.Where(r => r.Node != null && r.Node.IsInside(node)).ToArray();
            if (inside.Length == 0) return;
            int start = inside.Min(r => r.Start);
            view.Select(start, inside.Max(r => r.End) - start);
        }

        string IDocumentView.SelectionType()
        {
            return view.SelectionLength > 0 ? "Text" : "None";
        }

        void IDocumentView.EmptySelection()
        {
            view.Select(view.SelectionStart, 0);
        }

        internal void FocusDocument()
        {
            view.Focus();
        }

        // ---- commands

        internal int QueryStatus(int command)
        {
            bool enabled;
            switch (command)
            {
                case OLECMDID_PRINT:
                case OLECMDID_PRINTPREVIEW:
                case OLECMDID_PAGESETUP:
                    enabled = dom != null && PrinterSettings.InstalledPrinters.Count > 0;
                    break;
                case OLECMDID_COPY:
                    enabled = view.SelectionLength > 0;
                    break;
                default:
                    // Every other command reports 0, that is not supported, here, though the
                    // browser's QueryStatusWB reports many more as supported, such as select-all.
                    return 0;
            }
            return enabled ? 3 : 1;
        }

        internal void Exec(int command, int option)
        {
            if (command == OLECMDID_COPY)
            {
                if (view.SelectionLength > 0) Clipboard.SetText(view.SelectedText);
                return;
            }
            if (command != OLECMDID_PRINT && command != OLECMDID_PRINTPREVIEW && command != OLECMDID_PAGESETUP) return;
            if (PrinterSettings.InstalledPrinters.Count == 0)
            {
                MessageBox.Show(this, "There is no printer, so the page cannot be printed.");
                return;
            }
            if (command == OLECMDID_PAGESETUP)
            {
                using (var dialog = new PageSetupDialog { PageSettings = pageSettings }) dialog.ShowDialog(this);
                return;
            }
            using (PrintDocument document = CreatePrintDocument())
            {
                if (command == OLECMDID_PRINTPREVIEW)
                {
                    using (var dialog = new PrintPreviewDialog { Document = document }) dialog.ShowDialog(this);
                    return;
                }
                if (option != OLECMDEXECOPT_DONTPROMPTUSER)
                {
                    using (var dialog = new PrintDialog { Document = document })
                    {
                        if (dialog.ShowDialog(this) != DialogResult.OK) return;
                    }
                }
                document.Print();
            }
        }

        private PrintDocument CreatePrintDocument()
        {
            var document = new PrintDocument { DefaultPageSettings = pageSettings, DocumentName = Url?.ToString() ?? "" };
            string[] lines = view.Text.Split('\n');
            int next = 0;
            document.BeginPrint += (s, e) => next = 0;
            document.PrintPage += (s, e) =>
            {
                float lineHeight = Font.GetHeight(e.Graphics);
                float y = e.MarginBounds.Top;
                var format = new StringFormat();
                format.SetTabStops(0, new float[] { 80 });
                while (next < lines.Length && y + lineHeight <= e.MarginBounds.Bottom)
                {
                    e.Graphics.DrawString(lines[next], Font, Brushes.Black, new PointF(e.MarginBounds.Left, y), format);
                    y += lineHeight;
                    next++;
                }
                e.HasMorePages = next < lines.Length;
            };
            return document;
        }
    }

    /// <summary>What the page's ActiveX object offered: ExecWB and QueryStatusWB (OLECMDID numbers).</summary>
    public class WebBrowserActiveX
    {
        private readonly WebBrowser browser;

        internal WebBrowserActiveX(WebBrowser browser)
        {
            this.browser = browser;
        }

        public void ExecWB(int cmdID, int cmdexecopt)
        {
            browser.Exec(cmdID, cmdexecopt);
        }

        /// <summary>1 = supported, 2 = enabled.</summary>
        public int QueryStatusWB(int cmdID)
        {
            return browser.QueryStatus(cmdID);
        }
    }

    /// <summary>The control's view of the loaded page, as the WinForms browser gave it.</summary>
    public class HtmlDocument
    {
        private readonly WebBrowser browser;

        internal HtmlDocument(HTMLDocument dom, WebBrowser browser)
        {
            DomDocument = dom;
            this.browser = browser;
        }

        public object DomDocument { get; }
        public HtmlElement Body => HtmlElement.Of((HTMLNode)((HTMLDocument)DomDocument).body);
        public HtmlElement ActiveElement => HtmlElement.Of((HTMLNode)((HTMLDocument)DomDocument).activeElement);

        public void Focus()
        {
            browser.FocusDocument();
        }
    }

    public class HtmlElement
    {
        private readonly HTMLNode node;

        private HtmlElement(HTMLNode node)
        {
            this.node = node;
        }

        internal static HtmlElement Of(HTMLNode node)
        {
            return node == null ? null : new HtmlElement(node);
        }

        public object DomElement => node;
        public HtmlElement Parent => node.Up != null && node.Up.IsElement ? Of(node.Up) : null;
        public HtmlElementCollection Children => new HtmlElementCollection(node.Nodes.Where(n => n.IsElement).Select(Of).ToList());
        public string OuterHtml => node.outerHTML;

        public string InnerHtml
        {
            get { return node.innerHTML; }
            set { node.innerHTML = value; }
        }

        /// <summary>The attribute's value, or "" when it is absent ("className" is the class attribute).</summary>
        public string GetAttribute(string attributeName)
        {
            return Convert.ToString(node.getAttribute(attributeName)) ?? "";
        }

        public override bool Equals(object obj)
        {
            return obj is HtmlElement other && other.node == node;
        }

        public override int GetHashCode()
        {
            return node.GetHashCode();
        }
    }

    public class HtmlElementCollection : IEnumerable
    {
        private readonly List<HtmlElement> elements;

        internal HtmlElementCollection(List<HtmlElement> elements)
        {
            this.elements = elements;
        }

        public int Count => elements.Count;
        public HtmlElement this[int index] => elements[index];

        public IEnumerator GetEnumerator()
        {
            return elements.GetEnumerator();
        }
    }
}
