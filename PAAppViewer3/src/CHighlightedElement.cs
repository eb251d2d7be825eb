/*
 * Tracks the HTML element currently under focus in an MSHTML document and works out which help
 * context ID applies to it. Setting Ee runs NewEE, which caches the enclosing table parts for a td
 * cell and then finds an ID in this order: the element's own or an ancestor's "h" attribute, then
 * the column header's "colhelp", then the table's "inasentence" value. An element with a non-zero
 * ID and visible text is styled as a link. ShowPopup and HidePopup use the shared Module1 popup
 * form and remember which element owns the open popup, so its styling survives when focus moves
 * away. Col, M, RowLabel and ColumnLabel read cell text through the cached table parts.
 */
using System;
using System.Diagnostics; //Debug
using System.Windows.Forms; //MessageBox
using mshtml;             //HTMLHELp

namespace PAAppViewer3
{
    internal class CHighlightedElement
    {
        private mshtml.IHTMLElement m_ee;
        /// <summary>
        /// Assigning the same element again returns early, so nothing is recomputed or restyled.
        /// Otherwise the help lookup runs first, because the link styling depends on the m_HelpID
        /// it sets.
        /// </summary>
        public mshtml.IHTMLElement Ee
        {
            get { return m_ee; }
            set
            {
                if ((value == m_ee))
                {
                    return;
                }
                mshtml.IHTMLElement OldEE;
                OldEE = m_ee;
                m_ee = value;
                NewEE();
                if (m_ee is object)
                {
                    if (m_HelpID != 0)
                    {
                        // Only space characters are trimmed here, and IsNullOrWhiteSpace also
                        // treats a null innerText as empty, so such elements get no link styling.
                        if (!(string.IsNullOrWhiteSpace(m_ee.innerText?.Trim(new char[] { ' ' }))))
                        {
                            m_ee.style.color = "blue";
                            m_ee.style.textDecorationUnderline = true;
                            m_ee.style.cursor = "hand";
                        }
                    }
                }
                if (OldEE is object)
                {
                    // The element whose popup is showing keeps its styling until HidePopup clears
                    // it.
                    if ((OldEE != ElementThatHasHelpPoppedUp))
                    {

                        ClearFormatting(OldEE);
                    }
                }
            }

        }

        /// <summary>
        /// Undoes the styling the Ee setter applies, by resetting colour and cursor to empty
        /// strings and turning the underline off; a null element is ignored.
        /// </summary>
        private void ClearFormatting(mshtml.IHTMLElement e)
        {

            if (e is object)
            {
                e.style.color = "";
                e.style.textDecorationUnderline = false;
                e.style.cursor = "";
            }
        }
        /// <summary>
        /// m_HelpID is the numeric form of m_SHelpID; NewEE keeps them in step, with an empty
        /// string matching 0.
        /// </summary>
        private int m_HelpID;
        private string m_SHelpID;

        public string SHelpID()
        {
            return m_SHelpID;
        }

        internal void SetSHelpID(string value)
        {
            m_SHelpID = value;
        }

        /// <summary>
        /// Does nothing unless this element has a non-blank help ID. The popup is opened with the
        /// ID of Module1.gClickedElement, and this element is recorded as the one whose popup is
        /// showing.
        /// </summary>
        public void ShowPopup()
        {
            if (!string.IsNullOrWhiteSpace(SHelpID()))
            {
                Module1.frmPopup.ShowPopupByContextID(Module1.gClickedElement.SHelpID());
                ElementThatHasHelpPoppedUp = m_ee;
            }

        }
        /// <summary>
        /// Hides the shared popup form and removes the styling from the element recorded by
        /// ShowPopup, then clears that record.
        /// </summary>
        public void HidePopup()
        {
            Module1.frmPopup.Hide();
            ClearFormatting(ElementThatHasHelpPoppedUp);
            ElementThatHasHelpPoppedUp = null;

        }

        /// <summary>
        /// The cached table parts are cleared first so that a non-cell element leaves them null.
        /// For a td, the parent chain cell, row, body, table is assumed, the table's second child
        /// is taken as the head, and its first child node as the colgroup.
        /// </summary>
        private void NewEE()
        {
            RowElement = null;
            TableElement = null;
            THeadElement = null;
            TBodyElement = null;
            ColGroupElement = null;
            if (m_ee is object && string.Equals(m_ee.tagName, "td", StringComparison.OrdinalIgnoreCase))
            {
                RowElement = m_ee.parentElement;
                TBodyElement = RowElement.parentElement;
                TableElement = TBodyElement.parentElement;
                THeadElement = TableElement.children[1];
                ColGroupElement = (mshtml.IHTMLElement)((mshtml.IHTMLDOMNode)TableElement).firstChild;

            }
            m_HelpID = 0;
            SetSHelpID("");
            // When there is no help file, the ID stays 0 and "" and nothing is highlighted.
            if (Module1.ContextHelper.HaveHelpFile())
            {

                mshtml.IHTMLElement CurrentAncestor;
                CurrentAncestor = m_ee;
                SetSHelpID(ModUtilities.GetTheAttribute(CurrentAncestor, "h"));
                // A value of "-1" means "inherit", so the search walks up to the parent and reads
                // its "h" attribute again. The first ancestor with any other value, including an
                // empty one, ends the loop.
                while ((string.Equals(m_SHelpID, "-1", StringComparison.OrdinalIgnoreCase)))
                {
                    CurrentAncestor = CurrentAncestor.parentElement;
                    SetSHelpID(ModUtilities.GetTheAttribute(CurrentAncestor, "h"));
                }
                if (string.IsNullOrEmpty(m_SHelpID))
                {
                    m_HelpID = 0;
                }
                else
                {
                    // int.Parse throws on text that is not a number, and nothing in this method
                    // catches it.
                    m_HelpID = int.Parse(m_SHelpID);
                }


                if ((!string.IsNullOrEmpty(m_SHelpID)))
                {
                    HighlightElement(m_ee);
                }
                else
                {

                    int n;
                    n = ColHelpIDFromElement(m_ee);
                    if ((n != 0))
                    {
                        // Header-row cells never take the column's help ID; only body cells do.
                        if (!IsInHead())
                        {
                            m_HelpID = n;
                            SetSHelpID(m_HelpID.ToString());
                            HighlightElement(m_ee);
                        }
                    }
                    else
                    {
                        n = MatrixHelpIDFromElement(m_ee);
                        if ((n > 0))
                        {
                            // The first column and the header row are left out, so only the data
                            // cells of an in-a-sentence table get an ID.
                            if (!IsInFirstColumn() && !IsInHead())
                            {
                                m_HelpID = InASentenceID(n);
                                if (m_HelpID == 0)
                                {
                                    SetSHelpID("");
                                }
                                else
                                {
                                    SetSHelpID(m_HelpID.ToString());
                                }
                                if (m_HelpID != 0)
                                {
                                    HighlightElement(m_ee);
                                }
                            }
                        }
                    }
                }

            }


        }


        /// <summary>
        /// Maps a table's in-a-sentence ID to the help ID that is shown. For example, 776 gives
        /// 779, 778 gives 781, and 5 gives 1005 by the default +1000. The checked addition throws
        /// OverflowException for values above int.MaxValue - 1000.
        /// </summary>
        private int InASentenceID(int HelpID)
        {
            switch (HelpID)
            {
                case 0:
                    {
                        return 0;
                    }

                case 776:
                    {
                        return 779;
                    }

                case 777:
                    {
                        return 780;
                    }

                case 778:
                    {
                        return 781;
                    }

                default:
                    {
                        return checked(HelpID + 1000);
                    }
            }

        }


        private readonly int m_inasentence;
        private void HighlightElement(mshtml.IHTMLElement e)
        {
        }


        private mshtml.IHTMLElement TableElement;

        private mshtml.IHTMLElement THeadElement;
        private mshtml.IHTMLElement TBodyElement;
        private mshtml.IHTMLElement ColGroupElement;
        private mshtml.IHTMLElement RowElement;
        private mshtml.IHTMLElement ElementThatHasHelpPoppedUp;


        /// <summary>
        /// Reads the "colhelp" attribute of the header cell in the same column: the head's first
        /// child is the header row, indexed by ColumnNumber. Any failure, such as a missing child
        /// or a non-numeric value, is swallowed and gives 0.
        /// </summary>
        private int ColHelpIDFromElement(mshtml.IHTMLElement OutputElement)
        {
            int result = 0;
            try
            {
                if (THeadElement is object)
                {
                    mshtml.IHTMLElement TableHeadHtmlElement = THeadElement.children[0];
                    mshtml.IHTMLElement ColumnHeadElement = TableHeadHtmlElement.children[ColumnNumber()];
                    if (ColumnHeadElement is object)
                    {
                        string sColHelpContextID = ModUtilities.GetTheAttribute(ColumnHeadElement, "colhelp");
                        if ((!string.IsNullOrEmpty(sColHelpContextID)))
                        {
                            result = int.Parse(sColHelpContextID);
                        }
                    }
                }
            }
            catch (Exception)
            {
            }

            return result;
        }
        /// <summary>
        /// Walks three parents up from a td to reach the table and parses its "inasentence"
        /// attribute. A non-td element, an empty attribute or any exception gives 0.
        /// </summary>
        private int MatrixHelpIDFromElement(mshtml.IHTMLElement OutputElement)
        {
            int result = 0;
            try
            {
                mshtml.IHTMLElement TableElement = null;

                if (OutputElement is object)
                {
                    if ((string.Equals(OutputElement.tagName, "TD", StringComparison.OrdinalIgnoreCase)))
                    {
                        TableElement = OutputElement.parentElement.parentElement.parentElement;
                        var sInASentenceHelpID = ModUtilities.GetTheAttribute(TableElement, "inasentence");


                        if ((!string.IsNullOrEmpty(sInASentenceHelpID)))
                        {
                            result = int.Parse(sInASentenceHelpID);
                        }
                    }
                }
            }
            catch
            {
            }
            return result;
        }

        /// <summary>
        /// Looks up a cell of the current row. A numeric argument is a 1-based position, so "2"
        /// returns the second cell's innerHTML, and a number past the row's end returns the marker
        /// "abc". Any other argument is matched case-insensitively against the colgroup children's
        /// "colid" attributes, and the matching index selects the cell; with no match the marker
        /// "xxxx" is returned.
        /// </summary>
        private string ColumnID(string sAttribute)
        {

            string ret = "";
            int count, i;

            if (NumericHelper.IsNumeric(sAttribute))
            {
                int colnum = int.Parse(sAttribute);
                if (colnum <= RowElement.children.length)
                {
                    ret = RowElement.children[colnum - 1].innerHTML;
                }
                else
                {
                    ret = "abc";
                    return ret;
                }
            }
            else
            {
                count = ColGroupElement.children.length;
                for (i = 0; i < count; i++)
                {
                    if (string.Equals(ModUtilities.GetTheAttribute(ColGroupElement.children[i], "colid"), sAttribute, StringComparison.OrdinalIgnoreCase))
                    {
                        break;
                    }
                }
                if (i == count)
                {
                    ret = "xxxx";
                    return ret;
                }
                else
                {

                    ret = RowElement.children[i].innerHTML;
                }
            }
            return ret;
        }

        /// <summary>
        /// Compares object references: true only when the current element is the row's first child
        /// node.
        /// </summary>
        private bool IsInFirstColumn()
        {
            return (object)m_ee == (object)((mshtml.IHTMLDOMNode)RowElement).firstChild;
        }

        /// <summary>
        /// True when the current row is the first child node of the head element, meaning the cell
        /// sits in the header row.
        /// </summary>
        private bool IsInHead()
        {
            return (object)((mshtml.IHTMLDOMNode)THeadElement).firstChild == (object)RowElement;
        }

        public string Col(string S)
        {
            {
                return ColumnID(S);
            }
        }


        /// <summary>
        /// Returns the visible text of the current element.
        /// </summary>
        public string M()
        {

            return m_ee.innerText;
        }


        /// <summary>
        /// Takes the body row at the current row's index and returns the text of its first child
        /// node, which is the row's label cell. It returns "" when the body is not cached.
        /// </summary>
        public string RowLabel()
        {

            long r = RowNumber();
            if (r != -1L)
            {
                mshtml.IHTMLElement rw = TBodyElement.children[RowNumber()];
                return ((IHTMLElement)((IHTMLDOMNode)rw).firstChild).innerText;
            }
            else
            {
                return "";
            }
        }

        /// <summary>
        /// Uses the current cell's index in its row to pick the matching cell of the head's first
        /// row, and returns its text. It returns "" when no row is cached.
        /// </summary>
        public string ColumnLabel()
        {

            long c = ColumnNumber();
            if (c != -1L)
                return ((mshtml.IHTMLElement)((mshtml.IHTMLDOMNode)THeadElement).firstChild).children[(int)c].innerText;
            else
            {
                return "";
            }
        }

        private int RowNumber()
        {
            int result;

            result = TBodyElement is null ? -1 : ChildNumber(TBodyElement, RowElement);
            return result;
        }

        private int ColumnNumber()
        {
            int result;
            result = RowElement is null ? -1 : ChildNumber(RowElement, m_ee);
            return result;
        }

        /// <summary>
        /// Method by which Child is found in Parent
        /// </summary>
        /// <param name="Parent"></param>
        /// <param name="Child"></param>
        /// <returns></returns>
        private int ChildNumber(mshtml.IHTMLElement Parent, mshtml.IHTMLElement Child)
        {
            int i;
            int cNChildren;

            cNChildren = Parent.children.length - 1;
            for (i = 0; i <= cNChildren; i++)
            {
                if (Parent.children[i] == Child)
                {
                    return i;
                }
            }
            return 0;
        }

        /// <summary>
        /// m_ee already starts out null, so this assignment hits the setter's early return and no
        /// lookup or styling runs.
        /// </summary>
        public CHighlightedElement() : base()
        {
            Ee = null;
        }
    }
}
