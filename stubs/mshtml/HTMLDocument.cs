// Stand-in for the browser's HTML DOM (mshtml), used by the output viewer (016): the document.
// It is parsed with HtmlAgilityPack; white space between tags is dropped, as the old browser did. The
// handlers put in onclick/onkeyup/onmouseover/onmouseup are called like the browser called them: a
// delegate directly, any other object through its [DispId(0)] method, with parentWindow.event set.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using HtmlAgilityPack;

namespace mshtml
{
    /// <summary>What the browser stand-in does for the document.</summary>
    internal interface IDocumentView
    {
        void FocusView();
        void DragText(string text);
        void SelectNode(HTMLNode node);
        string SelectionType();
        void EmptySelection();
    }

    public class HTMLDocument
    {
        internal readonly HTMLNode Root;
        internal HTMLNode Active;
        internal IDocumentView View;
        internal int Version;
        internal int StyleVersion;

        internal HTMLDocument(string html)
        {
            Root = new HTMLNode(this, "#document");
            foreach (HTMLNode n in ParseFragment(this, html)) Root.appendChild(n);
            HTMLNode htmlElement = Root.Nodes.FirstOrDefault(n => n.NodeName == "html");
            if (htmlElement == null)
            {
                htmlElement = HTMLNode.Create(this, "html");
                foreach (HTMLNode n in Root.Nodes.ToArray()) htmlElement.appendChild(n);
                Root.appendChild(htmlElement);
            }
            HTMLNode body = htmlElement.Nodes.FirstOrDefault(n => n.NodeName == "body");
            if (body == null)
            {
                body = HTMLNode.Create(this, "body");
                foreach (HTMLNode n in htmlElement.Nodes.Where(n => n.NodeName != "head").ToArray()) body.appendChild(n);
                htmlElement.appendChild(body);
            }
            parentWindow = new HTMLWindow();
            selection = new HTMLSelectionObject(this);
            styleSheets = new HTMLStyleSheetsCollection(this);
        }

        /// <summary>Reads an HTML or XHTML text into a document.</summary>
        public static HTMLDocument Parse(string html)
        {
            return new HTMLDocument(html);
        }

        public IHTMLElement body => Root.Descendants().FirstOrDefault(n => n.NodeName == "body");
        public IHTMLElement activeElement => Active != null && Active.IsInside(Root) ? Active : body;
        public IHTMLElementCollection all => new ElementList(() => Root.Descendants().Where(n => n.IsElement));
        public HTMLSelectionObject selection { get; }
        public HTMLStyleSheetsCollection styleSheets { get; }
        public HTMLWindow parentWindow { get; }
        public object onclick { get; set; }
        public object onkeyup { get; set; }
        public object onmouseover { get; set; }
        public object onmouseup { get; set; }

        public IHTMLElement createElement(string eTag)
        {
            return HTMLNode.Create(this, eTag);
        }

        internal void Changed()
        {
            Version++;
        }

        /// <summary>Raises a DOM event ("click", "keyup", "mouseover", "mouseup") at the document's handler.</summary>
        internal void FireEvent(string type, HTMLNode source, int button, int keyCode)
        {
            object handler = type == "click" ? onclick : type == "keyup" ? onkeyup : type == "mouseover" ? onmouseover : type == "mouseup" ? onmouseup : null;
            if (handler == null) return;
            parentWindow.@event = new HTMLEventObj(type, source, button, keyCode);
            try
            {
                if (handler is Delegate d)
                {
                    d.DynamicInvoke(d.Method.GetParameters().Length == 1 ? new object[] { parentWindow.@event } : new object[0]);
                }
                else
                {
                    MethodInfo call = handler.GetType().GetMethods().FirstOrDefault(m => m.GetCustomAttribute<DispIdAttribute>()?.Value == 0 && m.GetParameters().Length == 0);
                    call?.Invoke(handler, null);
                }
            }
            finally
            {
                parentWindow.@event = null;
            }
        }

        internal static List<HTMLNode> ParseFragment(HTMLDocument owner, string html)
        {
            var parsed = new HtmlDocument { OptionFixNestedTags = true };
            parsed.LoadHtml(html ?? "");
            return Convert(owner, parsed.DocumentNode.ChildNodes, false);
        }

        private static List<HTMLNode> Convert(HTMLDocument owner, HtmlNodeCollection nodes, bool raw)
        {
            var result = new List<HTMLNode>();
            foreach (HtmlNode n in nodes)
            {
                switch (n.NodeType)
                {
                    case HtmlNodeType.Element:
                        HTMLNode element = HTMLNode.Create(owner, n.Name);
                        foreach (HtmlAttribute a in n.Attributes) element.Attrs.Add(new KeyValuePair<string, string>(a.Name, HtmlEntity.DeEntitize(a.Value)));
                        bool rawText = element.NodeName == "style" || element.NodeName == "script";
                        foreach (HTMLNode child in Convert(owner, n.ChildNodes, rawText))
                        {
                            child.Up = element;
                            element.Nodes.Add(child);
                        }
                        result.Add(element);
                        break;
                    case HtmlNodeType.Text:
                        string text = ((HtmlTextNode)n).Text;
                        if (text.StartsWith("<!") || text.StartsWith("<?")) break;
                        if (!raw && string.IsNullOrWhiteSpace(text)) break;
                        result.Add(new HTMLNode(owner, HTMLNode.TextName) { NodeText = raw ? text : HtmlEntity.DeEntitize(text) });
                        break;
                    case HtmlNodeType.Comment:
                        string comment = ((HtmlCommentNode)n).Comment;
                        if (comment.StartsWith("<!--")) result.Add(new HTMLNode(owner, HTMLNode.CommentName) { NodeText = comment.Substring(4, Math.Max(0, comment.Length - 7)) });
                        break;
                }
            }
            return result;
        }
    }

    public class HTMLWindow
    {
        public IHTMLEventObj @event { get; internal set; }
    }

    public class HTMLEventObj : IHTMLEventObj
    {
        internal HTMLEventObj(string type, IHTMLElement source, int button, int keyCode)
        {
            this.type = type;
            srcElement = source;
            this.button = button;
            this.keyCode = keyCode;
        }

        public IHTMLElement srcElement { get; }
        /// <summary>
        /// cancelBubble and returnValue are stored but never read. Events reach only the document's
        /// handler and nothing is cancelled, whereas the browser stops bubbling or skips the
        /// default action when they are set.
        /// </summary>
        public bool cancelBubble { get; set; }
        public object returnValue { get; set; }
        public int button { get; }
        public int keyCode { get; }
        public string type { get; }
    }

    public class HTMLSelectionObject
    {
        private readonly HTMLDocument document;

        internal HTMLSelectionObject(HTMLDocument document)
        {
            this.document = document;
        }

        /// <summary>"Text" when text is selected in the browser, else "None".</summary>
        public string type => document.View?.SelectionType() ?? "None";

        public void empty()
        {
            document.View?.EmptySelection();
        }
    }

    public class HTMLTxtRange : IHTMLTxtRange
    {
        private readonly HTMLDocument document;
        private HTMLNode node;

        internal HTMLTxtRange(HTMLDocument document)
        {
            this.document = document;
            node = (HTMLNode)document.body;
        }

        public void moveToElementText(IHTMLElement element)
        {
            node = (HTMLNode)element ?? throw new ArgumentNullException(nameof(element));
        }

        public void select()
        {
            document.View?.SelectNode(node);
        }
    }
}
