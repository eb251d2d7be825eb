// Stand-in for the browser's HTML DOM (mshtml), used by the output viewer (016): inline styles, the
// document's style sheets and their rules. A style sheet is read from each <style> element; a rule is one
// selector with its declarations. Changing a rule changes the sheet's cssText.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace mshtml
{
    /// <summary>CSS declarations in their order; "border-style" is kept as the four side styles.</summary>
    internal class CssDeclarations
    {
        private static readonly string[] Sides = { "top", "right", "bottom", "left" };
        private readonly List<KeyValuePair<string, string>> items = new List<KeyValuePair<string, string>>();

        internal static CssDeclarations Parse(string text)
        {
            var result = new CssDeclarations();
            foreach (string part in (text ?? "").Split(';'))
            {
                int colon = part.IndexOf(':');
                if (colon > 0) result.Set(part.Substring(0, colon).Trim().ToLowerInvariant(), part.Substring(colon + 1).Trim());
            }
            return result;
        }

        internal string Get(string name)
        {
            if (name == "border-style")
            {
                string[] values = Sides.Select(s => Get("border-" + s + "-style")).Distinct().ToArray();
                return values.Length == 1 ? values[0] : "";
            }
            foreach (var item in items)
            {
                if (item.Key == name) return item.Value;
            }
            return "";
        }

        internal void Set(string name, string value)
        {
            if (name == "border-style")
            {
                foreach (string side in Sides) Set("border-" + side + "-style", value);
                return;
            }
            int at = items.FindIndex(i => i.Key == name);
            if (string.IsNullOrEmpty(value))
            {
                if (at >= 0) items.RemoveAt(at);
            }
            else if (at >= 0)
            {
                items[at] = new KeyValuePair<string, string>(name, value);
            }
            else
            {
                items.Add(new KeyValuePair<string, string>(name, value));
            }
        }

        public override string ToString()
        {
            return string.Join(" ", items.Select(i => i.Key + ": " + i.Value + ";"));
        }
    }

    /// <summary>An element's inline style (kept in its style attribute) or a style-sheet rule's style.</summary>
    public class HTMLStyle : IHTMLStyle, IHTMLRuleStyle
    {
        private readonly HTMLNode element;
        private readonly CssDeclarations rule;

        internal HTMLStyle(HTMLNode element)
        {
            this.element = element;
        }

        internal HTMLStyle(CssDeclarations rule)
        {
            this.rule = rule;
        }

        public string color { get { return Get("color"); } set { Set("color", value); } }
        public string cursor { get { return Get("cursor"); } set { Set("cursor", value); } }
        public string display { get { return Get("display"); } set { Set("display", value); } }
        public string overflow { get { return Get("overflow"); } set { Set("overflow", value); } }
        public string backgroundColor { get { return Get("background-color"); } set { Set("background-color", value); } }
        public string paddingLeft { get { return Get("padding-left"); } set { Set("padding-left", value); } }
        public string paddingRight { get { return Get("padding-right"); } set { Set("padding-right", value); } }
        public string borderBottomStyle { get { return Get("border-bottom-style"); } set { Set("border-bottom-style", value); } }
        public string borderRightStyle { get { return Get("border-right-style"); } set { Set("border-right-style", value); } }
        public string borderStyle { get { return Get("border-style"); } set { Set("border-style", value); } }
        public string background { get { return Get("background"); } set { Set("background", value); } }

        public bool textDecorationUnderline
        {
            get { return Get("text-decoration").Contains("underline"); }
            set { Set("text-decoration", value ? "underline" : ""); }
        }

        private CssDeclarations Declarations => rule ?? CssDeclarations.Parse(element.GetAttr("style"));

        private string Get(string name)
        {
            return Declarations.Get(name);
        }

        private void Set(string name, string value)
        {
            CssDeclarations declarations = Declarations;
            declarations.Set(name, value);
            if (element == null) return;
            element.SetAttr("style", declarations.ToString());
            if (element.Owner == null) return;
            if (name == "display") element.Owner.Changed();
            else element.Owner.StyleVersion++;
        }
    }

    public class HTMLStyleSheetRule : IHTMLStyleSheetRule
    {
        internal readonly CssDeclarations Declarations;

        internal HTMLStyleSheetRule(string selector, CssDeclarations declarations)
        {
            selectorText = selector;
            Declarations = declarations;
        }

        public string selectorText { get; }
        public IHTMLRuleStyle style => new HTMLStyle(Declarations);
    }

    public class HTMLStyleSheet : IHTMLStyleSheet, IHTMLStyleSheetRulesCollection
    {
        private readonly List<HTMLStyleSheetRule> list = new List<HTMLStyleSheetRule>();

        internal HTMLStyleSheet(string css)
        {
            int comment;
            while ((comment = css.IndexOf("/*", StringComparison.Ordinal)) >= 0)
            {
                int end = css.IndexOf("*/", comment + 2, StringComparison.Ordinal);
                css = css.Remove(comment, (end < 0 ? css.Length : end + 2) - comment);
            }
            foreach (string block in css.Split('}'))
            {
                int open = block.IndexOf('{');
                if (open < 0 || block.TrimStart().StartsWith("@")) continue;
                string declarations = block.Substring(open + 1);
                foreach (string selector in block.Substring(0, open).Split(','))
                {
                    if (selector.Trim().Length > 0) list.Add(new HTMLStyleSheetRule(selector.Trim(), CssDeclarations.Parse(declarations)));
                }
            }
        }

        public IHTMLStyleSheetRulesCollection rules => this;

        public string cssText
        {
            get
            {
                var text = new StringBuilder();
                foreach (HTMLStyleSheetRule r in list) text.Append(r.selectorText).Append(" { ").Append(r.Declarations).Append(" }\r\n");
                return text.ToString();
            }
        }

        public int length => list.Count;

        public IHTMLStyleSheetRule item(int index)
        {
            return list[index];
        }
    }

    /// <summary>The document's style sheets, one for each style element, read when first asked for.</summary>
    public class HTMLStyleSheetsCollection
    {
        private readonly HTMLDocument document;
        private List<HTMLStyleSheet> sheets;

        internal HTMLStyleSheetsCollection(HTMLDocument document)
        {
            this.document = document;
        }

        /// <summary>
        /// The list is filled once and then kept, so style elements added, removed or edited later
        /// never show in it, while the browser's styleSheets collection follows such changes.
        /// </summary>
        private List<HTMLStyleSheet> Sheets => sheets ?? (sheets = document.Root.Descendants()
            .Where(n => n.NodeName == "style")
            .Select(n => new HTMLStyleSheet(string.Concat(n.Nodes.Select(t => t.NodeText))))
            .ToList());

        public int length => Sheets.Count;

        public object item(ref object pvarIndex)
        {
            return Sheets[Convert.ToInt32(pvarIndex)];
        }
    }
}
