// Stand-in for the browser's HTML DOM (mshtml), used by the output viewer (016): the interfaces its code
// casts to. One concrete node class (HTMLNode) implements all of the node and element interfaces; the
// div and header subclasses only add their type markers. Collections are live views of the tree.
using System.Collections;
using System.Runtime.CompilerServices;

namespace mshtml
{
    public interface IHTMLDOMNode
    {
        IHTMLDOMNode firstChild { get; }
        IHTMLDOMNode nextSibling { get; }
        IHTMLDOMNode previousSibling { get; }
        IHTMLDOMNode parentNode { get; }
        IHTMLDOMChildrenCollection childNodes { get; }
        IHTMLDOMNode appendChild(IHTMLDOMNode newChild);
        IHTMLDOMNode insertBefore(IHTMLDOMNode newChild, object refChild = null);
        IHTMLDOMNode cloneNode(bool fDeep);
        IHTMLDOMNode removeNode(bool fDeep = false);
    }

    /// <summary>
    /// In this stub IHTMLElement inherits IHTMLDOMNode, so an element can use node members such as
    /// firstChild or appendChild directly. The real mshtml IHTMLElement does not derive from
    /// IHTMLDOMNode, so code against the real library must cast the element to IHTMLDOMNode first.
    /// </summary>
    public interface IHTMLElement : IHTMLDOMNode
    {
        object getAttribute(string strAttributeName, int lFlags = 0);
        void setAttribute(string strAttributeName, object AttributeValue, int lFlags = 1);
        bool removeAttribute(string strAttributeName, int lFlags = 1);
        IHTMLElement parentElement { get; }
        IHTMLElementCollection children { get; }
        IHTMLElementCollection all { get; }
        string tagName { get; }
        string className { get; set; }
        string innerText { get; set; }
        string innerHTML { get; set; }
        string outerHTML { get; }
        IHTMLStyle style { get; }
        void insertAdjacentHTML(string where, string html);
        IHTMLElementCollection getElementsByTagName(string v);
        void focus();
        bool dragDrop();
    }

    public interface HTMLBody : IHTMLElement
    {
        IHTMLTxtRange createTextRange();
    }

    public interface HTMLHtmlElement : IHTMLElement
    {
    }

    public interface HTMLDivElement : IHTMLElement
    {
    }

    public interface HTMLHeaderElement : IHTMLElement
    {
    }

    public interface IHTMLElementCollection : IEnumerable
    {
        int length { get; }
        IHTMLElement item(int index);

        [IndexerName("ElementAt")]
        IHTMLElement this[long index] { get; }
    }

    public interface IHTMLDOMChildrenCollection : IEnumerable
    {
        int length { get; }
        IHTMLDOMNode item(int index);

        [IndexerName("NodeAt")]
        IHTMLDOMNode this[int index] { get; }
    }

    public interface IHTMLStyle
    {
        string color { get; set; }
        bool textDecorationUnderline { get; set; }
        string cursor { get; set; }
        string display { get; set; }
        string overflow { get; set; }
        string backgroundColor { get; set; }
    }

    public interface IHTMLRuleStyle
    {
        string paddingLeft { get; set; }
        string paddingRight { get; set; }
        string borderBottomStyle { get; set; }
        string borderRightStyle { get; set; }
        string borderStyle { get; set; }
        string background { get; set; }
    }

    public interface IHTMLStyleSheetRule
    {
        string selectorText { get; }
        IHTMLRuleStyle style { get; }
    }

    public interface IHTMLStyleSheet
    {
        IHTMLStyleSheetRulesCollection rules { get; }
        string cssText { get; }
    }

    public interface IHTMLStyleSheetRulesCollection
    {
        int length { get; }
        IHTMLStyleSheetRule item(int index);
    }

    public interface IHTMLTxtRange
    {
        void moveToElementText(IHTMLElement element);
        void select();
    }

    public interface IHTMLEventObj
    {
        IHTMLElement srcElement { get; }
        bool cancelBubble { get; set; }
        object returnValue { get; set; }
        int button { get; }
        int keyCode { get; }
        string type { get; }
    }
}
