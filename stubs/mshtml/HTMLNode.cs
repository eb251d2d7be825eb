// Stand-in for the browser's HTML DOM (mshtml), used by the output viewer (016): the one node class.
// Elements, text and comments are all HTMLNode; attribute names are matched without regard to case, as the
// browser did. Every change bumps the document's version, so the browser stand-in shows the new state.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;

namespace mshtml
{
    public class HTMLNode : HTMLBody, HTMLHtmlElement
    {
        internal const string TextName = "#text";
        internal const string CommentName = "#comment";

        internal HTMLDocument Owner;
        internal readonly string NodeName;
        internal string NodeText;
        internal HTMLNode Up;
        internal readonly List<HTMLNode> Nodes = new List<HTMLNode>();
        internal readonly List<KeyValuePair<string, string>> Attrs = new List<KeyValuePair<string, string>>();

        internal HTMLNode(HTMLDocument owner, string name)
        {
            Owner = owner;
            NodeName = name;
        }

        internal static HTMLNode Create(HTMLDocument owner, string name)
        {
            name = name.ToLowerInvariant();
            if (name == "div") return new HTMLDivNode(owner);
            if (name.Length == 2 && name[0] == 'h' && name[1] >= '1' && name[1] <= '6') return new HTMLHeaderNode(owner, name);
            return new HTMLNode(owner, name);
        }

        internal bool IsElement => NodeName[0] != '#';

        // ---- IHTMLDOMNode

        public IHTMLDOMNode firstChild => Nodes.Count > 0 ? Nodes[0] : null;
        public IHTMLDOMNode nextSibling => Sibling(1);
        public IHTMLDOMNode previousSibling => Sibling(-1);
        public IHTMLDOMNode parentNode => Up;
        public IHTMLDOMChildrenCollection childNodes => new NodeList(() => Nodes);

        public IHTMLDOMNode appendChild(IHTMLDOMNode newChild)
        {
            return insertBefore(newChild, null);
        }

        public IHTMLDOMNode insertBefore(IHTMLDOMNode newChild, object refChild = null)
        {
            var child = (HTMLNode)newChild;
            for (HTMLNode a = this; a != null; a = a.Up)
            {
                if (a == child) throw new InvalidOperationException("A node cannot be inserted into itself.");
            }
            child.Detach();
            // A refChild that is null or is not a child of this node puts the new node last. The
            // browser inserts at the end only for null and throws for a node that is not a child.
            int at = refChild is HTMLNode before && before.Up == this ? Nodes.IndexOf(before) : Nodes.Count;
            Nodes.Insert(at, child);
            child.Up = this;
            child.Adopt(Owner);
            Owner?.Changed();
            return child;
        }

        public IHTMLDOMNode cloneNode(bool fDeep)
        {
            HTMLNode copy = Create(Owner, NodeName);
            copy.NodeText = NodeText;
            copy.Attrs.AddRange(Attrs);
            if (fDeep)
            {
                foreach (HTMLNode child in Nodes)
                {
                    var childCopy = (HTMLNode)child.cloneNode(true);
                    childCopy.Up = copy;
                    copy.Nodes.Add(childCopy);
                }
            }
            return copy;
        }

        /// <summary>Takes the node out of the tree; without fDeep its children stay in its place.</summary>
        public IHTMLDOMNode removeNode(bool fDeep = false)
        {
            HTMLNode parent = Up;
            if (parent != null)
            {
                int at = parent.Nodes.IndexOf(this);
                Detach();
                if (!fDeep)
                {
                    foreach (HTMLNode child in Nodes.ToArray())
                    {
                        parent.Nodes.Insert(at++, child);
                        child.Up = parent;
                    }
                    Nodes.Clear();
                }
                Owner?.Changed();
            }
            return this;
        }

        // ---- IHTMLElement

        public object getAttribute(string strAttributeName, int lFlags = 0)
        {
            return GetAttr(AttributeName(strAttributeName));
        }

        public void setAttribute(string strAttributeName, object AttributeValue, int lFlags = 1)
        {
            string name = AttributeName(strAttributeName);
            SetAttr(name, Convert.ToString(AttributeValue, System.Globalization.CultureInfo.InvariantCulture));
            if (string.Equals(name, "style", StringComparison.OrdinalIgnoreCase)) Owner?.Changed();
        }

        public bool removeAttribute(string strAttributeName, int lFlags = 1)
        {
            string name = AttributeName(strAttributeName);
            return Attrs.RemoveAll(a => string.Equals(a.Key, name, StringComparison.OrdinalIgnoreCase)) > 0;
        }

        public IHTMLElement parentElement => Up != null && Up.IsElement ? Up : null;
        public IHTMLElementCollection children => new ElementList(() => Nodes.Where(n => n.IsElement));
        public IHTMLElementCollection all => new ElementList(() => Descendants().Where(n => n.IsElement));
        public string tagName => IsElement ? NodeName.ToUpperInvariant() : NodeName;

        public string className
        {
            get { return GetAttr("class") ?? ""; }
            set { SetAttr("class", value); }
        }

        public string innerText
        {
            get
            {
                if (!IsElement) return NodeText;
                var text = new StringBuilder();
                // Only br yields a line break here. The browser's innerText also breaks lines
                // around block elements such as div and p, so the same tree can read differently.
                foreach (HTMLNode n in Descendants())
                {
                    if (n.NodeName == TextName) text.Append(n.NodeText);
                    else if (n.NodeName == "br") text.Append("\r\n");
                }
                return text.ToString();
            }
            set
            {
                if (!IsElement)
                {
                    NodeText = value;
                }
                else
                {
                    // The text goes in as one text node, line breaks included, whereas the browser
                    // turns them into br elements.
                    ClearNodes();
                    if (!string.IsNullOrEmpty(value)) appendChild(new HTMLNode(Owner, TextName) { NodeText = value });
                }
                Owner?.Changed();
            }
        }

        public string innerHTML
        {
            get
            {
                var html = new StringBuilder();
                foreach (HTMLNode n in Nodes) n.Write(html);
                return html.ToString();
            }
            set
            {
                ClearNodes();
                foreach (HTMLNode n in HTMLDocument.ParseFragment(Owner, value)) appendChild(n);
                Owner?.Changed();
            }
        }

        public string outerHTML
        {
            get
            {
                var html = new StringBuilder();
                Write(html);
                return html.ToString();
            }
        }

        public IHTMLStyle style => new HTMLStyle(this);

        /// <summary>Parses the HTML and puts its nodes at "beforeBegin", "afterBegin", "beforeEnd" or "afterEnd".</summary>
        public void insertAdjacentHTML(string where, string html)
        {
            List<HTMLNode> nodes = HTMLDocument.ParseFragment(Owner, html);
            switch (where.ToLowerInvariant())
            {
                case "beforebegin":
                    foreach (HTMLNode n in nodes) Up.insertBefore(n, this);
                    break;
                case "afterbegin":
                    object first = firstChild;
                    foreach (HTMLNode n in nodes) insertBefore(n, first);
                    break;
                case "beforeend":
                    foreach (HTMLNode n in nodes) appendChild(n);
                    break;
                case "afterend":
                    object next = nextSibling;
                    foreach (HTMLNode n in nodes) Up.insertBefore(n, next);
                    break;
                default:
                    throw new ArgumentException("Unknown position: " + where);
            }
        }

        public IHTMLElementCollection getElementsByTagName(string v)
        {
            string name = v.ToLowerInvariant();
            return new ElementList(() => Descendants().Where(n => n.NodeName == name || (name == "*" && n.IsElement)));
        }

        public void focus()
        {
            if (Owner != null)
            {
                Owner.Active = this;
                Owner.View?.FocusView();
            }
        }

        /// <summary>Drags the element's text out of the browser.</summary>
        public bool dragDrop()
        {
            Owner?.View?.DragText(innerText);
            return true;
        }

        public IHTMLTxtRange createTextRange()
        {
            // The range always starts on the body, whatever element it is made from, while the
            // browser offers createTextRange only on body and text controls.
            return new HTMLTxtRange(Owner);
        }

        // ---- inside the stand-in

        internal string GetAttr(string name)
        {
            foreach (var a in Attrs)
            {
                if (string.Equals(a.Key, name, StringComparison.OrdinalIgnoreCase)) return a.Value;
            }
            return null;
        }

        internal void SetAttr(string name, string value)
        {
            int at = Attrs.FindIndex(a => string.Equals(a.Key, name, StringComparison.OrdinalIgnoreCase));
            var pair = new KeyValuePair<string, string>(name, value);
            if (at < 0) Attrs.Add(pair);
            else Attrs[at] = pair;
        }

        internal IEnumerable<HTMLNode> Descendants()
        {
            foreach (HTMLNode child in Nodes.ToArray())
            {
                yield return child;
                foreach (HTMLNode d in child.Descendants()) yield return d;
            }
        }

        internal bool IsInside(HTMLNode ancestor)
        {
            for (HTMLNode a = this; a != null; a = a.Up)
            {
                if (a == ancestor) return true;
            }
            return false;
        }

        private static string AttributeName(string name)
        {
            return string.Equals(name, "className", StringComparison.OrdinalIgnoreCase) ? "class" : name;
        }

        private IHTMLDOMNode Sibling(int step)
        {
            if (Up == null) return null;
            int at = Up.Nodes.IndexOf(this) + step;
            return at >= 0 && at < Up.Nodes.Count ? Up.Nodes[at] : null;
        }

        private void Detach()
        {
            Up?.Nodes.Remove(this);
            Up = null;
        }

        private void ClearNodes()
        {
            foreach (HTMLNode n in Nodes) n.Up = null;
            Nodes.Clear();
        }

        private void Adopt(HTMLDocument owner)
        {
            Owner = owner;
            foreach (HTMLNode n in Nodes) n.Adopt(owner);
        }

        private static readonly HashSet<string> VoidElements = new HashSet<string> { "br", "img", "meta", "link", "hr", "input", "col", "area", "base", "param" };

        internal void Write(StringBuilder html)
        {
            if (NodeName == TextName)
            {
                html.Append(Escape(NodeText, false));
                return;
            }
            if (NodeName == CommentName)
            {
                html.Append("<!--").Append(NodeText).Append("-->");
                return;
            }
            html.Append('<').Append(NodeName);
            foreach (var a in Attrs) html.Append(' ').Append(a.Key).Append("=\"").Append(Escape(a.Value, true)).Append('"');
            html.Append('>');
            if (VoidElements.Contains(NodeName)) return;
            bool raw = NodeName == "style" || NodeName == "script";
            foreach (HTMLNode n in Nodes)
            {
                if (raw && n.NodeName == TextName) html.Append(n.NodeText);
                else n.Write(html);
            }
            html.Append("</").Append(NodeName).Append('>');
        }

        private static string Escape(string s, bool attribute)
        {
            s = (s ?? "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;");
            return attribute ? s.Replace("\"", "&quot;") : s;
        }
    }

    public class HTMLDivNode : HTMLNode, HTMLDivElement
    {
        internal HTMLDivNode(HTMLDocument owner) : base(owner, "div")
        {
        }
    }

    public class HTMLHeaderNode : HTMLNode, HTMLHeaderElement
    {
        internal HTMLHeaderNode(HTMLDocument owner, string name) : base(owner, name)
        {
        }
    }

    /// <summary>A live list of elements: it is read again from the tree on every use.</summary>
    public class ElementList : IHTMLElementCollection
    {
        private readonly Func<IEnumerable<HTMLNode>> source;

        internal ElementList(Func<IEnumerable<HTMLNode>> source)
        {
            this.source = source;
        }

        public int length => source().Count();

        public IHTMLElement item(int index)
        {
            return index >= 0 ? source().ElementAtOrDefault(index) : null;
        }

        [IndexerName("ElementAt")]
        public IHTMLElement this[long index] => item((int)index);

        public IEnumerator GetEnumerator()
        {
            return source().ToList().GetEnumerator();
        }
    }

    /// <summary>A live list of child nodes.</summary>
    public class NodeList : IHTMLDOMChildrenCollection
    {
        private readonly Func<List<HTMLNode>> source;

        internal NodeList(Func<List<HTMLNode>> source)
        {
            this.source = source;
        }

        public int length => source().Count;

        public IHTMLDOMNode item(int index)
        {
            List<HTMLNode> nodes = source();
            return index >= 0 && index < nodes.Count ? nodes[index] : null;
        }

        [IndexerName("NodeAt")]
        public IHTMLDOMNode this[int index] => item(index);

        public IEnumerator GetEnumerator()
        {
            return source().ToArray().GetEnumerator();
        }
    }
}
