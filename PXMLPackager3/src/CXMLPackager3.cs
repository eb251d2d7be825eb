/*
 * Builds an HTML report as an XmlDocument and saves it to disk. OpenAppNode must run first: it
 * creates the document, the head and body, a top div that becomes the root node, and a summary
 * section. The public builders then append sections, headings, lines, text pieces, tables, rows
 * and cells under elements the caller passes in, and mostly return the new element so more
 * children or attributes can be added to it. Once SuppressOutput is called, every public builder
 * checks the shared flag and returns null without touching the tree. Variable labels gathered
 * through StartGroup and VariableNameAndLabel are written under the root node by Save, just before
 * the file is written.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using ClassLibrary1;

namespace PXMLPackager3
{
    /// <summary>
    /// The fields below hold state shared by all calls, so OpenAppNode, the builders, the label
    /// calls and Save must all run on the same instance.
    /// </summary>
    public class CXMLPackager3
    {
        /// <summary>
        /// Written into the top div as its version attribute by OpenAppNode.
        /// </summary>
        private const int VERSION_NUMBER = 10;

        /// <summary>
        /// Set by SuppressOutput and never cleared in this class; every public builder reads it
        /// through SkipOutput.
        /// </summary>
        private bool bSuppressOutput;
        /// <summary>
        /// Returned by NumberCharacter; nothing else in this class reads it.
        /// </summary>
        private const string m_NumberCharacter = "~";
        /// <summary>
        /// Directory plus bare file name of LongAppName, set in OpenAppNode; Save adds "." and
        /// AMO_EXT to it to get the output path.
        /// </summary>
        private string LongProjectName;

        /// <summary>
        /// The top div created by OpenAppNode; it is the same element as m_RootNode.
        /// </summary>
        private XmlElement elNodeTop;
        private const bool UseNumberAttribute = true;
        /// <summary>
        /// Attribute that FPrint, FPrintSingle and FPrintMacro1 use to keep the unformatted value
        /// next to the text rounded by FormattedNumber.
        /// </summary>
        private const string NUMBER_ATTRIBUTE = "x";
        /// <summary>
        /// Attribute that carries a nonzero HelpID on lines, headings, pieces and cells; a HelpID
        /// of zero adds no attribute.
        /// </summary>
        private const string HELPID_ATTRIBUTE = "h";
        /// <summary>
        /// Extension that Save appends to LongProjectName.
        /// </summary>
        private const string AMO_EXT = "ZenraraOutput";

        /// <summary>
        /// Created only in OpenAppNode; every method that builds elements needs it, so none of them
        /// may run before that call.
        /// </summary>
        private XmlDocument objDOM;

        /// <summary>
        /// Top div with ntype "top"; StartSection falls back to it for a null parent, and
        /// GetGroupModelNames stops its upward walk there.
        /// </summary>
        private XmlElement m_RootNode;

        /// <summary>
        /// colGroups and colGroupNames are parallel 1-based collections: entry G of one holds a
        /// group's labels and entry G of the other holds that group's name, both added together in
        /// StartGroup.
        /// </summary>
        private VBCollection colGroups;
        private VBCollection colGroupNames;
        /// <summary>
        /// Label collection of the most recent group; StartGroup replaces it and
        /// VariableNameAndLabel adds to it.
        /// </summary>
        private VBCollection colVariableLabels;

        /// <summary>
        /// Decimal places read from the configuration at construction; NumberFormat is derived from
        /// it, e.g. 3 gives ".000".
        /// </summary>
        private int NDecimals;
        private string NumberFormat;

        /// <summary>
        /// Help id for pieces whose help comes from the enclosing line; -1 is nonzero, so AddPiece
        /// still writes h="-1" on any element it creates with it.
        /// </summary>
        public int HelpSeeAbove()
        {
            return -1;
        }

        public XmlDocument GetDOM()
        {
            return objDOM;
        }

        public string NumberCharacter()
        {
            return m_NumberCharacter;
        }

        /// <summary>
        /// One-way switch: after this call the builders return null, so callers must tolerate null
        /// results.
        /// </summary>
        public void SuppressOutput()
        {
            bSuppressOutput = true;
        }

        private bool SkipOutput()
        {
            return bSuppressOutput;
        }

        /// <summary>
        /// Starts an inline span to which pieces can be appended, as FPrintMacro1 does.
        /// </summary>
        public XmlElement OpenLine(XmlElement ToNode, int HelpID)
        {
            XmlElement openLine = null;
            if (SkipOutput())
            {
                return openLine;
            }

            openLine = AddElement(ToNode, "span", "");
            if (HelpID != 0)
            {
                openLine.SetAttribute(HELPID_ATTRIBUTE, HelpID.ToString());
            }
            return openLine;
        }

        /// <summary>
        /// A nonempty S becomes a div holding that text; a null or empty S inserts a br instead and
        /// returns null, so a caller that sets attributes on the result must check it, as
        /// AddLineBold does.
        /// </summary>
        public XmlElement AddLine(XmlElement ToNode, string S, int HelpID = 0)
        {
            XmlElement addLine = null;
            if (SkipOutput())
            {
                return addLine;
            }

            if (!string.IsNullOrEmpty(S))
            {
                addLine = AddElement(ToNode, "div", S);
                if (HelpID != 0)
                {
                    addLine.SetAttribute(HELPID_ATTRIBUTE, HelpID.ToString());
                }
            }
            else
            {
                AddElement(ToNode, "br", "");
                addLine = null;
            }
            return addLine;
        }

        /// <summary>
        /// Not gated by SkipOutput, so internal code such as OpenAppNode and StoreVariableLabels
        /// still builds elements after output is suppressed.
        /// </summary>
        private XmlElement AddElement(XmlElement ParentNode, string sTagName, string sText)
        {
            XmlElement newElement = objDOM.CreateElement(sTagName);
            // InnerText is skipped only for a td or th with empty text, so empty table cells get
            // no text node, while any other tag gets one even when the text is empty.
            if (!(string.Equals(sTagName, "td", StringComparison.OrdinalIgnoreCase) || string.Equals(sTagName, "th", StringComparison.OrdinalIgnoreCase))
                || !string.IsNullOrEmpty(sText))
            {
                newElement.InnerText = sText;
            }
            ParentNode.AppendChild(newElement);
            return newElement;
        }

        /// <summary>
        /// Gives callers AddElement with the suppression check added.
        /// </summary>
        public XmlElement PublicAddElement(XmlElement ParentNode, string sTagName, string sText)
        {
            if (SkipOutput())
            {
                return null;
            }
            return AddElement(ParentNode, sTagName, sText);
        }

        /// <summary>
        /// queryString must select an element; the cast fails for other node kinds, and a query
        /// that matches nothing returns null.
        /// </summary>
        public XmlElement SelectSingleNode(XmlElement ParentNode, string queryString)
        {
            return (XmlElement)ParentNode.SelectSingleNode(queryString);
        }

        /// <summary>
        /// Unlike AddElement, empty text never sets InnerText here, whatever the tag. The new
        /// element takes SiblingNode's place under the same parent, so SiblingNode must have a
        /// parent.
        /// </summary>
        private XmlElement InsertElementBefore(XmlElement SiblingNode, string sTagName, string sText)
        {
            XmlElement newElement = objDOM.CreateElement(sTagName);
            if (!string.IsNullOrEmpty(sText))
            {
                newElement.InnerText = sText;
            }
            SiblingNode.ParentNode.InsertBefore(newElement, SiblingNode);
            return newElement;
        }

        /// <summary>
        /// With an empty sTagName, S goes in as a bare text node, HelpID is ignored and null is
        /// returned; otherwise S is wrapped in the named element, which is returned.
        /// </summary>
        public XmlElement AddPiece(XmlElement ToNode, string sTagName, string S, int HelpID = 0)
        {
            XmlElement addPiece = null;
            if (SkipOutput())
            {
                return addPiece;
            }

            if (string.IsNullOrEmpty(sTagName)) // add the string without node
            {
                XmlText aTextNode = objDOM.CreateTextNode(S);
                ToNode.AppendChild(aTextNode);
            }
            else
            {
                addPiece = AddElement(ToNode, sTagName, S);
                if (HelpID != 0)
                {
                    addPiece.SetAttribute(HELPID_ATTRIBUTE, HelpID.ToString());
                }
            }
            return addPiece;
        }

        /// <summary>
        /// Always uses a span, so AddPiece returns an element here and vname can be set on it;
        /// vname repeats the name shown as text.
        /// </summary>
        public XmlElement AddPieceVariableName(XmlElement ToNode, string sVariableName, int HelpID)
        {
            if (SkipOutput())
            {
                return null;
            }

            XmlElement addPieceVariableName = AddPiece(ToNode, "span", sVariableName, HelpID);
            addPieceVariableName.SetAttribute("vname", sVariableName);
            return addPieceVariableName;
        }

        /// <summary>
        /// Bold comes from a style attribute on the div; an empty S yields only a br and a null
        /// result.
        /// </summary>
        public XmlElement AddLineBold(XmlElement ToNode, string S, int HelpID)
        {
            if (SkipOutput())
            {
                return null;
            }

            XmlElement addLineBold = AddLine(ToNode, S, HelpID);
            if (addLineBold != null)
            {
                addLineBold.SetAttribute("style", "font-weight:bold");
            }
            return addLineBold;
        }

        /// <summary>
        /// Top-level heading, used by OpenAppNode for the application name; tabindex makes it
        /// focusable. An empty S gives a br and null, as in AddLine.
        /// </summary>
        public XmlElement AddHead1(XmlElement ToNode, string S, int HelpID)
        {
            XmlElement addHead1 = null;
            if (SkipOutput())
            {
                return addHead1;
            }

            if (!string.IsNullOrEmpty(S))
            {
                addHead1 = AddElement(ToNode, "h1", S);
                AddTabIndex(addHead1);
                if (HelpID != 0)
                {
                    addHead1.SetAttribute(HELPID_ATTRIBUTE, HelpID.ToString());
                }
            }
            else
            {
                AddElement(ToNode, "br", "");
            }
            return addHead1;
        }

        /// <summary>
        /// Heading used by AddTitle, StartSectionBefore, GetIndentedParagraphNode and the table
        /// starters; the empty-text rule is the same as in AddHead1.
        /// </summary>
        public XmlElement AddHead2(XmlElement ToNode, string S, int HelpID)
        {
            XmlElement addHead2 = null;
            if (SkipOutput())
            {
                return addHead2;
            }

            if (!string.IsNullOrEmpty(S))
            {
                addHead2 = AddElement(ToNode, "h2", S);
                AddTabIndex(addHead2);
                if (HelpID != 0)
                {
                    addHead2.SetAttribute(HELPID_ATTRIBUTE, HelpID.ToString());
                }
            }
            else
            {
                AddElement(ToNode, "br", "");
            }
            return addHead2;
        }

        /// <summary>
        /// The cell builders are layered: SprintGeneric makes the td or th and adds the help id,
        /// the Left layer adds align="left", the VariableName layer adds vname, the Class layer
        /// adds class, and the header variants use th with scope col or row.
        /// </summary>
        public XmlElement SprintVariableName(XmlElement ToNode, string sVariableName, int HelpID)
        {
            if (SkipOutput())
            {
                return null;
            }
            return SprintVariableNameGeneric("td", ToNode, sVariableName, HelpID);
        }

        /// <summary>
        /// Sets vname to the same string shown as the cell text.
        /// </summary>
        private XmlElement SprintVariableNameGeneric(string tagName, XmlElement ToNode, string sVariableName, int HelpID)
        {
            if (SkipOutput())
            {
                return null;
            }

            XmlElement result = SprintGeneric(tagName, ToNode, sVariableName, HelpID);
            result.SetAttribute("vname", sVariableName);
            return result;
        }

        public XmlElement SprintVariableNameClass(XmlElement ToNode, string sVariableName, int HelpID, string sClassName)
        {
            if (SkipOutput())
            {
                return null;
            }
            return SprintVariableNameClassGeneric("td", ToNode, sVariableName, HelpID, sClassName);
        }

        /// <summary>
        /// A th for a column header; the null check keeps scope off when nothing was created.
        /// </summary>
        public XmlElement SprintVariableNameClassColumnHeader(XmlElement ToNode, string sVariableName, int HelpID, string sClassName)
        {
            if (SkipOutput())
            {
                return null;
            }

            XmlElement result = SprintVariableNameClassGeneric("th", ToNode, sVariableName, HelpID, sClassName);
            if (result != null)
            {
                result.SetAttribute("scope", "col");
            }
            return result;
        }

        /// <summary>
        /// Adds the class attribute on top of the vname cell.
        /// </summary>
        private XmlElement SprintVariableNameClassGeneric(string tagName, XmlElement ToNode, string sVariableName, int HelpID, string sClassName)
        {
            if (SkipOutput())
            {
                return null;
            }

            XmlElement result = SprintVariableNameGeneric(tagName, ToNode, sVariableName, HelpID);
            result.SetAttribute("class", sClassName);
            return result;
        }

        public XmlElement SprintVariableNameLeft(XmlElement ToNode, string sVariableName, int HelpID)
        {
            if (SkipOutput())
            {
                return null;
            }
            return SprintVariableNameLeftGeneric("td", ToNode, sVariableName, HelpID);
        }

        /// <summary>
        /// Left-aligned counterpart of SprintVariableNameGeneric: align="left" first, then vname.
        /// </summary>
        private XmlElement SprintVariableNameLeftGeneric(string theTag, XmlElement ToNode, string sVariableName, int HelpID)
        {
            if (SkipOutput())
            {
                return null;
            }

            XmlElement result = SprintLeftGeneric(theTag, ToNode, sVariableName, HelpID);
            result.SetAttribute("vname", sVariableName);
            return result;
        }

        public XmlElement SprintVariableNameLeftClass(XmlElement ToNode, string sVariableName, int HelpID, string sClassName)
        {
            if (SkipOutput())
            {
                return null;
            }
            return SprintVariableNameLeftClassGeneric("td", ToNode, sVariableName, HelpID, sClassName);
        }

        public XmlElement SprintVariableNameLeftClassRowHeader(XmlElement ToNode, string sVariableName, int HelpID, string sClassName)
        {
            if (SkipOutput())
            {
                return null;
            }

            XmlElement result = SprintVariableNameLeftClassGeneric("th", ToNode, sVariableName, HelpID, sClassName);
            if (result != null)
            {
                result.SetAttribute("scope", "row");
            }
            return result;
        }

        private XmlElement SprintVariableNameLeftClassGeneric(string theTag, XmlElement ToNode, string sVariableName, int HelpID, string sClassName)
        {
            if (SkipOutput())
            {
                return null;
            }

            XmlElement result = SprintVariableNameLeftGeneric(theTag, ToNode, sVariableName, HelpID);
            result.SetAttribute("class", sClassName);
            return result;
        }

        /// <summary>
        /// Plain td with no align attribute of its own; StartRow puts align="right" on the row.
        /// </summary>
        public XmlElement Sprint(XmlElement ToNode, string S, int HelpID = 0)
        {
            if (SkipOutput())
            {
                return null;
            }
            return SprintGeneric("td", ToNode, S, HelpID);
        }

        /// <summary>
        /// Has no SkipOutput check of its own; SprintGeneric returns null when output is
        /// suppressed, and the null check then skips scope.
        /// </summary>
        public XmlElement SprintColumnHeader(XmlElement ToNode, string S, int HelpID)
        {
            XmlElement result = SprintGeneric("th", ToNode, S, HelpID);
            if (result != null)
            {
                result.SetAttribute("scope", "col");
            }
            return result;
        }

        /// <summary>
        /// Same null handling as SprintColumnHeader, with scope="row".
        /// </summary>
        public XmlElement SprintRowHeader(XmlElement ToNode, string S, int HelpID = 0)
        {
            XmlElement result = SprintGeneric("th", ToNode, S, HelpID);
            if (result != null)
            {
                result.SetAttribute("scope", "row");
            }
            return result;
        }

        /// <summary>
        /// Every Sprint, IPrint and FPrint cell ends up here; this is the one place where a cell
        /// receives its help id.
        /// </summary>
        private XmlElement SprintGeneric(string theTag, XmlElement ToNode, string S, int HelpID)
        {
            if (SkipOutput())
            {
                return null;
            }

            XmlElement result = AddElement(ToNode, theTag, S);
            if (HelpID != 0)
            {
                result.SetAttribute(HELPID_ATTRIBUTE, HelpID.ToString());
            }
            return result;
        }

        public XmlElement SprintClass(XmlElement ToNode, string S, int HelpID, string sClassName)
        {
            if (SkipOutput())
            {
                return null;
            }
            return SprintClassGeneric("td", ToNode, S, HelpID, sClassName);
        }

        /// <summary>
        /// Checks suppression first, because SprintClassGeneric returns null then and scope is set
        /// below without a null check.
        /// </summary>
        public XmlElement SprintClassColumnHeader(XmlElement ToNode, string S, int HelpID, string sClassName)
        {
            if (SkipOutput())
            {
                return null;
            }

            XmlElement result = SprintClassGeneric("th", ToNode, S, HelpID, sClassName);
            result.SetAttribute("scope", "col");
            return result;
        }

        public XmlElement SprintClassRowHeader(XmlElement ToNode, string S, int HelpID, string sClassName)
        {
            if (SkipOutput())
            {
                return null;
            }

            XmlElement result = SprintClassGeneric("th", ToNode, S, HelpID, sClassName);
            result.SetAttribute("scope", "row");
            return result;
        }

        private XmlElement SprintClassGeneric(string theTag, XmlElement ToNode, string S, int HelpID, string sClassName)
        {
            if (SkipOutput())
            {
                return null;
            }

            XmlElement result = SprintGeneric(theTag, ToNode, S, HelpID);
            result.SetAttribute("class", sClassName);
            return result;
        }

        public XmlElement SprintLeft(XmlElement ToNode, string S, int HelpID = 0)
        {
            if (SkipOutput())
            {
                return null;
            }
            return SprintLeftGeneric("td", ToNode, S, HelpID);
        }

        /// <summary>
        /// Built on SprintRowHeader, so the result is a th with scope="row" plus align="left".
        /// </summary>
        public XmlElement SprintLeftRowHeader(XmlElement ToNode, string S, int HelpID = 0)
        {
            XmlElement result = SprintRowHeader(ToNode, S, HelpID);
            if (result != null)
            {
                result.SetAttribute("align", "left");
            }
            return result;
        }

        /// <summary>
        /// Every Left variant goes through here to get align="left".
        /// </summary>
        private XmlElement SprintLeftGeneric(string theTag, XmlElement ToNode, string S, int HelpID)
        {
            if (SkipOutput())
            {
                return null;
            }

            XmlElement result = SprintGeneric(theTag, ToNode, S, HelpID);
            result.SetAttribute("align", "left");
            return result;
        }

        public XmlElement SprintLeftClass(XmlElement ToNode, string S, int HelpID, string sClassName)
        {
            if (SkipOutput())
            {
                return null;
            }
            return SprintLeftClassGeneric("td", ToNode, S, HelpID, sClassName);
        }

        public XmlElement SprintLeftClassColumnHeader(XmlElement ToNode, string S, int HelpID, string sClassName)
        {
            XmlElement result = SprintLeftClassGeneric("th", ToNode, S, HelpID, sClassName);
            if (result != null)
            {
                result.SetAttribute("scope", "col");
            }
            return result;
        }

        public XmlElement SprintLeftClassRowHeader(XmlElement ToNode, string S, int HelpID, string sClassName)
        {
            XmlElement result = SprintLeftClassGeneric("th", ToNode, S, HelpID, sClassName);
            if (result != null)
            {
                result.SetAttribute("scope", "row");
            }
            return result;
        }

        /// <summary>
        /// Adds class to the left-aligned cell; the header variants above then add scope.
        /// </summary>
        private XmlElement SprintLeftClassGeneric(string theTag, XmlElement ToNode, string S, int HelpID, string sClassName)
        {
            if (SkipOutput())
            {
                return null;
            }

            XmlElement result = SprintLeftGeneric(theTag, ToNode, S, HelpID);
            result.SetAttribute("class", sClassName);
            return result;
        }

        /// <summary>
        /// Sprint returns null only under suppression, which is already checked above, so result is
        /// non-null here.
        /// </summary>
        public XmlElement SprintCenter(XmlElement ToNode, string S, int HelpID)
        {
            if (SkipOutput())
            {
                return null;
            }

            XmlElement result = Sprint(ToNode, S, HelpID);
            result.SetAttribute("align", "center");
            return result;
        }

        public XmlElement SprintLeftBold(XmlElement ToNode, string S, int HelpID)
        {
            if (SkipOutput())
            {
                return null;
            }

            XmlElement result = SprintLeft(ToNode, S, HelpID);
            result.SetAttribute("style", "font-weight:bold");
            return result;
        }

        public XmlElement SprintBold(XmlElement ToNode, string S, int HelpID)
        {
            if (SkipOutput())
            {
                return null;
            }

            XmlElement result = Sprint(ToNode, S, HelpID);
            result.SetAttribute("style", "font-weight:bold");
            return result;
        }

        /// <summary>
        /// Integer cell; LValue is written with int.ToString and does not go through NumberFormat.
        /// </summary>
        public XmlElement IPrint(XmlElement ToNode, int LValue, int HelpID = 0)
        {
            if (SkipOutput())
            {
                return null;
            }
            return IPrintGeneric("td", ToNode, LValue, HelpID);
        }

        public XmlElement IPrintRowHeader(XmlElement ToNode, int LValue, int HelpID)
        {
            XmlElement result = IPrintGeneric("th", ToNode, LValue, HelpID);
            if (result != null)
            {
                result.SetAttribute("scope", "row");
            }
            return result;
        }

        private XmlElement IPrintGeneric(string theTag, XmlElement ToNode, int LValue, int HelpID)
        {
            if (SkipOutput())
            {
                return null;
            }
            return SprintGeneric(theTag, ToNode, LValue.ToString(), HelpID);
        }

        public XmlElement IPrintClass(XmlElement ToNode, int LValue, int HelpID, string sClassName)
        {
            if (SkipOutput())
            {
                return null;
            }
            return IPrintClassGeneric("td", ToNode, LValue, HelpID, sClassName);
        }

        public XmlElement IPrintClassRowHeader(XmlElement ToNode, int LValue, int HelpID, string sClassName)
        {
            XmlElement result = IPrintClassGeneric("th", ToNode, LValue, HelpID, sClassName);
            if (result != null)
            {
                result.SetAttribute("scope", "row");
            }
            return result;
        }

        /// <summary>
        /// Same layering as SprintClassGeneric, applied to the integer text.
        /// </summary>
        private XmlElement IPrintClassGeneric(string theTag, XmlElement ToNode, int LValue, int HelpID, string sClassName)
        {
            if (SkipOutput())
            {
                return null;
            }

            XmlElement result = IPrintGeneric(theTag, ToNode, LValue, HelpID);
            result.SetAttribute("class", sClassName);
            return result;
        }

        /// <summary>
        /// Goes through SprintCenter, so the result is a td with align="center".
        /// </summary>
        public XmlElement IPrintCenter(XmlElement ToNode, int value, int HelpID)
        {
            if (SkipOutput())
            {
                return null;
            }
            return SprintCenter(ToNode, value.ToString(), HelpID);
        }

        /// <summary>
        /// Example with NDecimals 2: value -3.14159 is shown as "-3.14", gets nowrap because it is
        /// negative, and keeps x="-3.14159" from value.ToString().
        /// </summary>
        public XmlElement FPrint(XmlElement ToNode, double value, int HelpID = 0)
        {
            if (SkipOutput())
            {
                return null;
            }

            XmlElement fPrint = Sprint(ToNode, FormattedNumber(value), HelpID);

            if (value < 0)
            {
                fPrint.SetAttribute("nowrap", "");
            }

            fPrint.SetAttribute(NUMBER_ATTRIBUTE, value.ToString());
            return fPrint;
        }

        /// <summary>
        /// Same number handling as FPrint, but as an inline span added through AddPiece, and
        /// without nowrap.
        /// </summary>
        public XmlElement FPrintSingle(XmlElement ToNode, double value, int HelpID)
        {
            if (SkipOutput())
            {
                return null;
            }

            XmlElement fPrintSingle = AddPiece(ToNode, "span", FormattedNumber(value), HelpID);
            fPrintSingle.SetAttribute(NUMBER_ATTRIBUTE, value.ToString());
            return fPrintSingle;
        }

        /// <summary>
        /// S must contain "%1"; the formatted number replaces it inside one span line.
        /// </summary>
        public XmlElement FPrintMacro1(XmlElement ToNode, string S, double value, int HelpID = 0)
        {
            if (SkipOutput())
            {
                return null;
            }

            // Example: S = "Mean = %1 units" gives IndexOf 7, so k = 8; the prefix is Substring(0,
            // 7) = "Mean = " and the suffix is Substring(9) = " units". Without "%1", IndexOf is
            // -1, k is 0 and Substring(0, -1) throws.
            int k = S.IndexOf("%1") + 1; // location of the argument

            // The caller's help id goes on the enclosing span; the pieces inside get HelpSeeAbove.
            XmlElement aLine = OpenLine(ToNode, HelpID);

            // The text before "%1" becomes a bare text node, since the tag name is empty.
            AddPiece(aLine, "", S.Substring(0, k - 1), HelpSeeAbove());
            XmlElement numberPiece = AddPiece(aLine, "span", FormattedNumber(value), HelpSeeAbove());

            numberPiece.SetAttribute(NUMBER_ATTRIBUTE, value.ToString());

            AddPiece(aLine, "", S.Substring(k + 1), HelpSeeAbove());
            return aLine;
        }

        /// <summary>
        /// SetAttribute replaces the whole style, so any earlier style on XNode, such as the bold
        /// from AddLineBold, is lost. A null or empty Distance gives 10pt.
        /// </summary>
        public void SkipVertical(XmlElement XNode, string Distance)
        {
            if (SkipOutput())
            {
                return;
            }

            string sDistance = Distance;
            if (string.IsNullOrEmpty(sDistance))
            {
                sDistance = "10pt";
            }
            XNode.SetAttribute("style", "margin-top: " + sDistance);
        }

        /// <summary>
        /// A null ToNode means the root node, and a Caption of "same", in any case, copies
        /// NodeCaption. The section div records ntype, nodecaption and caption before AddTitle adds
        /// its heading.
        /// </summary>
        public XmlElement StartSection(XmlElement ToNode, string nType, string NodeCaption, string Caption, int HelpID)
        {
            if (SkipOutput())
            {
                return null;
            }

            XmlElement theNode = ToNode;
            if (theNode == null)
            {
                theNode = m_RootNode;
            }

            if (string.Equals(Caption, "same", StringComparison.OrdinalIgnoreCase))
            {
                Caption = NodeCaption;
            }

            XmlElement startSection = AddElement(theNode, "div", "");
            if (!string.IsNullOrEmpty(nType)) // don't need blank ntype
            {
                startSection.SetAttribute("ntype", nType);
            }
            startSection.SetAttribute("nodecaption", NodeCaption);
            startSection.SetAttribute("caption", Caption);

            // AddTitle runs after ntype is set, so the section's own type counts in
            // AugmentCaption: a "model" section named "Fit" with Caption "same" is headed "Fit
            // (Fit)".
            AddTitle(ref startSection, ref Caption, ref HelpID);
            return startSection;
        }

        /// <summary>
        /// The heading sits inside an extra div child of the section; an empty Caption leaves that
        /// div empty.
        /// </summary>
        private void AddTitle(ref XmlElement ToNode, ref string Caption, ref int HelpID)
        {
            XmlElement EmptyLine = AddElement(ToNode, "div", "");
            if (!string.IsNullOrEmpty(Caption))
            {
                AddHead2(EmptyLine, AugmentCaption(ref Caption, ref ToNode), HelpID);
            }
        }

        /// <summary>
        /// Appends the enclosing group and model names in brackets. Example: Caption "Tests" with
        /// group "Males" and model "M1" gives "Tests (Males -  M1)", with two spaces after the
        /// dash; group alone gives "Tests (Males)"; neither gives "Tests". Trim drops the leading
        /// space when Caption is empty, giving "(Males)".
        /// </summary>
        private string AugmentCaption(ref string Caption, ref XmlElement ToNode)
        {
            string GroupName = "";
            string ModelName = "";

            string OpenBracket = "(";
            string CloseBracket = ")";

            GetGroupModelNames(ref ToNode, ref GroupName, ref ModelName);

            string augmentCaption;
            if (!string.IsNullOrEmpty(GroupName) && string.IsNullOrEmpty(ModelName))
            {
                augmentCaption = Caption + " " + OpenBracket + GroupName + CloseBracket;
            }
            else if (string.IsNullOrEmpty(GroupName) && !string.IsNullOrEmpty(ModelName))
            {
                augmentCaption = Caption + " " + OpenBracket + ModelName + CloseBracket;
            }
            else if (!string.IsNullOrEmpty(GroupName) && !string.IsNullOrEmpty(ModelName))
            {
                augmentCaption = Caption + " " + OpenBracket + GroupName + " -  " + ModelName + CloseBracket;
            }
            else
            {
                augmentCaption = Caption;
            }

            return augmentCaption.Trim();
        }

        /// <summary>
        /// Walks from eNode up through its ancestors. Each group ancestor overwrites GroupName, so
        /// the outermost group below the stopping point wins. The walk stops at the first model
        /// ancestor, after taking its caption, or at a top ancestor; names not found keep the
        /// values passed in.
        /// </summary>
        private void GetGroupModelNames(ref XmlElement eNode, ref string GroupName, ref string ModelName)
        {
            XmlElement theNode = eNode;
            while (theNode != null)
            {
                string sNType = SAllowNullString(theNode.GetAttribute("ntype"));

                if (string.Equals(sNType, "group", StringComparison.OrdinalIgnoreCase))
                {
                    GroupName = SAllowNullString(theNode.GetAttribute("nodecaption"));
                }
                else if (string.Equals(sNType, "model", StringComparison.OrdinalIgnoreCase))
                {
                    ModelName = SAllowNullString(theNode.GetAttribute("nodecaption"));
                    break;
                }
                else if (string.Equals(sNType, "top", StringComparison.OrdinalIgnoreCase))
                {
                    break;
                }

                // The cast needs an element parent; nodes under the top div from OpenAppNode reach
                // that div and stop before the document level.
                theNode = (XmlElement)theNode.ParentNode;
            }
        }

        /// <summary>
        /// Returns "" for DBNull, null for null, and otherwise the value's string form;
        /// GetAttribute already yields "" for a missing attribute.
        /// </summary>
        private string SAllowNullString(object V)
        {
            if (Convert.IsDBNull(V))
            {
                return "";
            }
            return V == null ? null : Convert.ToString(V);
        }

        /// <summary>
        /// "*" picks the first child element and ignores text nodes. ToNode must not be null here,
        /// unlike in StartSection.
        /// </summary>
        public XmlElement StartSectionAsFirstChild(XmlElement ToNode, string nType, string NodeCaption, string Caption, int HelpID)
        {
            if (SkipOutput())
            {
                return null;
            }

            if (ToNode.SelectSingleNode("*") != null)
            {
                // The new section goes in front of the existing first child element.
                return StartSectionBefore((XmlElement)ToNode.SelectSingleNode("*"), nType, NodeCaption, Caption, HelpID);
            }
            else
            {
                return StartSection(ToNode, nType, NodeCaption, Caption, HelpID);
            }
        }

        /// <summary>
        /// Unlike StartSection, the heading is the caption as given, with no group or model suffix,
        /// and goes straight into the section rather than into an inner div. A null SiblingNode
        /// appends the section to the html element, not to the root node.
        /// </summary>
        public XmlElement StartSectionBefore(XmlElement SiblingNode, string nType, string NodeCaption, string Caption, int HelpID)
        {
            if (SkipOutput())
            {
                return null;
            }
            if (string.Equals(Caption, "same", StringComparison.OrdinalIgnoreCase))
            {
                Caption = NodeCaption;
            }

            XmlElement startSectionBefore;
            if (SiblingNode == null)
            {
                startSectionBefore = AddElement(objDOM.DocumentElement, "div", "");
            }
            else
            {
                startSectionBefore = InsertElementBefore(SiblingNode, "div", "");
            }

            if (!string.IsNullOrEmpty(nType))
            {
                startSectionBefore.SetAttribute("ntype", nType);
            }
            startSectionBefore.SetAttribute("nodecaption", NodeCaption);
            startSectionBefore.SetAttribute("caption", Caption);

            if (!string.IsNullOrEmpty(Caption))
            {
                AddHead2(startSectionBefore, Caption, HelpID);
            }
            return startSectionBefore;
        }

        /// <summary>
        /// Any heading goes into ToNode before the indented div; children added to the returned div
        /// are indented half an inch.
        /// </summary>
        public XmlElement GetIndentedParagraphNode(XmlElement ToNode, string NodeCaption, string Caption, int HelpID)
        {
            if (SkipOutput())
            {
                return null;
            }
            if (!string.IsNullOrEmpty(Caption))
            {
                AddHead2(ToNode, Caption, HelpID);
            }
            XmlElement indentedNode = AddElement(ToNode, "div", "");
            indentedNode.SetAttribute("style", "margin-left: .5in");
            return indentedNode;
        }

        /// <summary>
        /// Returns the tbody that rows go into; AboveTableNode and TableNode come back through ref.
        /// A nonempty NodeCaption wraps the heading and table in a focusable div carrying that
        /// caption; otherwise both go straight into ToNode.
        /// </summary>
        public XmlElement StartTable(XmlElement ToNode, ref XmlElement AboveTableNode, ref XmlElement TableNode, int NColumns, string NodeCaption, string Caption, int HelpID = 0)
        {
            if (SkipOutput())
            {
                return null;
            }

            if (string.Equals(Caption, "same", StringComparison.OrdinalIgnoreCase))
            {
                Caption = NodeCaption;
            }

            if (!string.IsNullOrEmpty(NodeCaption))
            {
                AboveTableNode = AddElement(ToNode, "div", "");
                AboveTableNode.SetAttribute("nodecaption", NodeCaption);
                AddTabIndex(AboveTableNode);
            }
            else
            {
                AboveTableNode = ToNode;
            }
            // The caption is augmented relative to ToNode, so the group and model names come from
            // ToNode and its ancestors; an empty result makes AddHead2 insert a br.
            AddHead2(AboveTableNode, AugmentCaption(ref Caption, ref ToNode), HelpID);

            TableNode = AddElement(AboveTableNode, "table", "");
            // The same augmented caption is stored in the table's summary attribute.
            TableNode.SetAttribute(TitleOrSummaryString(), AugmentCaption(ref Caption, ref ToNode));
            AddTabIndex(TableNode);
            // One col per column; NColumns of zero or less leaves the colgroup empty. SetColumnID
            // later finds these cols by index.
            XmlElement colgroupNode = AddElement(TableNode, "colgroup", "");
            for (int I = 1; I <= NColumns; I++)
            {
                AddElement(colgroupNode, "col", "");
            }

            XmlElement tbodyNode = AddElement(TableNode, "tbody", "");
            return tbodyNode;
        }

        /// <summary>
        /// Same as StartTable, with a thead placed between the colgroup and the tbody and returned
        /// through THeadNode.
        /// </summary>
        public XmlElement StartTableH(XmlElement ToNode, ref XmlElement AboveTableNode, ref XmlElement TableNode, ref XmlElement THeadNode, int NColumns, string NodeCaption, string Caption, int HelpID)
        {
            if (SkipOutput())
            {
                return null;
            }

            if (string.Equals(Caption, "same", StringComparison.OrdinalIgnoreCase))
            {
                Caption = NodeCaption;
            }

            if (!string.IsNullOrEmpty(NodeCaption))
            {
                AboveTableNode = AddElement(ToNode, "div", "");
                AboveTableNode.SetAttribute("nodecaption", NodeCaption);
                AddTabIndex(AboveTableNode);
            }
            else
            {
                AboveTableNode = ToNode;
            }
            AddHead2(AboveTableNode, AugmentCaption(ref Caption, ref ToNode), HelpID);
            TableNode = AddElement(AboveTableNode, "table", "");
            TableNode.SetAttribute(TitleOrSummaryString(), AugmentCaption(ref Caption, ref ToNode));
            AddTabIndex(TableNode);
            XmlElement colgroupNode = AddElement(TableNode, "colgroup", "");
            for (int I = 1; I <= NColumns; I++)
            {
                AddElement(colgroupNode, "col", "");
            }
            THeadNode = AddElement(TableNode, "thead", "");
            XmlElement tbodyNode = AddElement(TableNode, "tbody", "");
            return tbodyNode;
        }

        /// <summary>
        /// Name of the table attribute in which the table starters store the caption.
        /// </summary>
        private string TitleOrSummaryString()
        {
            return "summary";
        }

        /// <summary>
        /// For callers that need only the tbody; the wrapper and table elements are not returned.
        /// </summary>
        public XmlElement LittleStartTable(XmlElement ToNode, int NColumns, string NodeCaption, string Caption, int HelpID)
        {
            if (SkipOutput())
            {
                return null;
            }
            XmlElement AboveTableNode = null;
            XmlElement TableNode = null;
            return StartTable(ToNode, ref AboveTableNode, ref TableNode, NColumns, NodeCaption, Caption, HelpID);
        }

        /// <summary>
        /// Same as LittleStartTable, but the thead is still returned through THeadNode.
        /// </summary>
        public XmlElement LittleStartTableH(XmlElement ToNode, ref XmlElement THeadNode, int NColumns, string NodeCaption, string Caption, int HelpID)
        {
            if (SkipOutput())
            {
                return null;
            }
            XmlElement AboveTableNode = null;
            XmlElement TableNode = null;
            return StartTableH(ToNode, ref AboveTableNode, ref TableNode, ref THeadNode, NColumns, NodeCaption, Caption, HelpID);
        }

        public void SetColumnID(XmlElement TableNode, int ColumnNumber, string sColumnID)
        {
            if (SkipOutput())
            {
                return;
            }

            // The lookup relies on the colgroup that StartTable and StartTableH create in the
            // table. ColumnNumber is a 0-based index into the cols.
            XmlElement XcolgroupNode = (XmlElement)TableNode.SelectSingleNode("colgroup");
            XmlElement XcolNode = (XmlElement)XcolgroupNode.SelectNodes("col")[ColumnNumber];
            XcolNode.SetAttribute("colID", sColumnID);
        }

        /// <summary>
        /// Each row gets align="right" and a RowID attribute; cells from Sprint, IPrint and FPrint
        /// carry no align of their own.
        /// </summary>
        public XmlElement StartRow(XmlElement ToNode, string RowID)
        {
            if (SkipOutput())
            {
                return null;
            }
            XmlElement startRow = AddElement(ToNode, "tr", "");
            startRow.SetAttribute("align", "right");
            startRow.SetAttribute("RowID", RowID);
            return startRow;
        }

        /// <summary>
        /// Not gated by SkipOutput, so the file is written even when output is suppressed. Each
        /// call appends another variable-labels block before saving. Returns a boxed 0.
        /// </summary>
        public object Save()
        {
            StoreVariableLabels();

            // The path is LongProjectName followed by "." and AMO_EXT, so OpenAppNode must have
            // set LongProjectName.
            objDOM.Save(LongProjectName + "." + AMO_EXT);
            return 0;
        }

        /// <summary>
        /// Creates the group collections and derives NumberFormat; colVariableLabels stays null
        /// until StartGroup.
        /// </summary>
        private void Class_Initialize_Renamed()
        {
            Rr.Init("PXMLPackager");

            colGroups = new VBCollection();
            colGroupNames = new VBCollection();

            NDecimals = CConfigReadOnly.ConfigReadOnly.DecimalPlaces;
            // NDecimals 2 gives ".00", so 1234.567 prints as "1234.57" and 0.5 as ".50", with the
            // current culture's decimal separator and no leading zero, because the format has no
            // digit placeholder before the point.
            NumberFormat = "." + new string('0', NDecimals);
        }

        public CXMLPackager3()
        {
            Class_Initialize_Renamed();
        }

        public void OpenAppNode(string CurrentDatasetName, string CurrentFullFileName, string ShortAppName, string LongAppName, string HelpFileTitle, string DateTime1, string DateTime2, string DateTime3)
        {
            // P2k supplies the file name with extension for the page title.
            CPathDivide P2k = new CPathDivide(LongAppName);
            // The base path for Save is taken from LongAppName's directory and bare file name, with
            // either separator.
            string LongAppPath = LongAppName.Replace('\\', Path.DirectorySeparatorChar);
            // Example: "C:\Data\study.sav" on Windows gives "C:\Data\study". The fallback to ""
            // covers a root path, for which GetDirectoryName returns null.
            LongProjectName = Path.Combine(Path.GetDirectoryName(LongAppPath) ?? "", Path.GetFileNameWithoutExtension(LongAppPath));

            // Each call makes a new document, but colGroups and colGroupNames are not reset here.
            objDOM = new XmlDocument();

            XmlDocumentType docType = objDOM.CreateDocumentType("html", null, null, null);
            objDOM.AppendChild(docType);

            XmlElement rootNode = objDOM.CreateElement("html");
            objDOM.AppendChild(rootNode);

            XmlElement level2 = rootNode;

            // The lang attribute is "ja" when the current language is Japanese and "en" otherwise.
            if (string.Equals(Rr.CurrentLangNameInEnglish, "Japanese", StringComparison.OrdinalIgnoreCase))
            {
                level2.SetAttribute("lang", "ja");
            }
            else
            {
                level2.SetAttribute("lang", "en");
            }

            XmlElement level3 = AddElement(level2, "head", "");

            XmlElement level4 = AddElement(level3, "meta", "");
            level4.SetAttribute("charset", "utf-8");

            level4 = AddElement(level3, "title", P2k.NamePlusExtension);

            // The stylesheet is embedded as text in a style element; if the file is missing,
            // MOutputViewer.CreateStylesheetAndTemplate is called before it is read.
            string PathCSS = Su.GetAppDataPath() + "ZenraraOutput.css";
            if (!File.Exists(PathCSS))
            {
                MOutputViewer.CreateStylesheetAndTemplate();
            }
            string StyleSheetContent = Su.ReadStringFromFile(PathCSS);

            AddElement(level3, "style", StyleSheetContent);

            level3 = null;

            // The body gets one top div that carries the run's metadata as attributes and becomes
            // m_RootNode.
            XmlElement body = AddElement(level2, "body", "");

            level3 = AddElement(body, "div", "");
            elNodeTop = level3;
            elNodeTop.SetAttribute("nodecaption", FileNameFromPath(ref ShortAppName));
            level3.SetAttribute("datetime1", DateTime1);
            level3.SetAttribute("datetime2", DateTime2);
            level3.SetAttribute("datetime3", DateTime3);

            level3.SetAttribute("dataset", CurrentDatasetName);
            level3.SetAttribute("filename", CurrentFullFileName);
            level3.SetAttribute("appname", ShortAppName);

            level3.SetAttribute("caption", ShortAppName);
            level3.SetAttribute("helpfile", HelpFileTitle);
            // These come from the clock at this point, separately from the DateTime1 to DateTime3
            // arguments.
            level3.SetAttribute("date", DateTime.Now.ToLongDateString());
            level3.SetAttribute("time", DateTime.Now.ToLongTimeString());

            level3.SetAttribute("ntype", "top");

            level3.SetAttribute("version", VERSION_NUMBER.ToString());
            level3.SetAttribute("language", Rr.CurrentLangNameInEnglish);
            // Records 3.14 formatted with the current culture, next to the decimals setting.
            level3.SetAttribute("samplenumber", 3.14.ToString());
            level3.SetAttribute("decimals", NDecimals.ToString());
            // AddHead1 checks SkipOutput, so under suppression the head and body are still built
            // but this heading and the summary are not.
            AddHead1(level3, LongAppName, 0);

            // Set here and never changed; StartSection's null fallback, NodeFromPath and
            // StoreVariableLabels all use it.
            m_RootNode = level3;

            // Adds a summary section with a nested date-and-time section; "same" makes each
            // caption equal its node caption. AddTabIndex passes null through, so these calls
            // tolerate suppression.
            XmlElement summaryNode = AddTabIndex(StartSection(m_RootNode, "globalsummary", Rr.Xr("11101_Analysis Summary"), "same", 0));

            XmlElement level23 = AddTabIndex(StartSection(summaryNode, "", Rr.Xr("11102_Date and Time"), "same", 0));
            AddTabIndex(AddLine(level23, Rr.XrMacro("11106_Date: %1", DateTime.Now.ToLongDateString()), 0));
            AddTabIndex(AddLine(level23, Rr.XrMacro("11105_Time: %1", DateTime.Now.ToLongTimeString()), 0));
        }

        /// <summary>
        /// Accepts null and returns it unchanged, so it can wrap builders that may return null;
        /// otherwise it sets tabindex="1".
        /// </summary>
        public XmlElement AddTabIndex(XmlElement anElement)
        {
            if (SkipOutput())
            {
                return null;
            }

            if (anElement != null)
            {
                anElement.SetAttribute("tabindex", "1");
            }
            return anElement;
        }

        private string FileNameFromPath(ref string sPath)
        {
            CPathDivide P2k = new CPathDivide(sPath);
            return P2k.NamePlusExtension;
        }

        public XmlElement RootNode()
        {
            return m_RootNode;
        }

        /// <summary>
        /// Returns the text wrapped in b tags as a plain string; no element is created.
        /// </summary>
        public string Mbold(string S)
        {
            return "<b>" + S + "</b>";
        }

        /// <summary>
        /// The XPath is evaluated from the html element; when nothing matches, the root node is
        /// returned instead.
        /// </summary>
        public XmlElement NodeFromPath(string xpathString)
        {
            XmlElement nodeFromPath = (XmlElement)objDOM.DocumentElement.SelectSingleNode(xpathString);
            if (nodeFromPath == null)
            {
                nodeFromPath = RootNode();
            }
            return nodeFromPath;
        }

        /// <summary>
        /// Formats with NumberFormat; if that throws, the conversion is tried once more through
        /// FormattedNumberSecondTry.
        /// </summary>
        private string FormattedNumber(double value)
        {
            try
            {
                return value.ToString(NumberFormat);
            }
            catch (Exception)
            {
                return FormattedNumberSecondTry(value);
            }
        }

        /// <summary>
        /// Repeats the conversion; if it throws again, a message box shows the value and the error,
        /// and a fixed line of slashes is returned as the text.
        /// </summary>
        private string FormattedNumberSecondTry(double value)
        {
            try
            {
                return value.ToString(NumberFormat);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Conversion of number to string failed.[" + value.ToString() + "][" + value.ToString(NumberFormat) + "] Error description " + ex.Message);
                return "////////////////////////////////////////////////////////";
            }
        }

        /// <summary>
        /// Starts a new label group, and labels added afterwards go into it. The name, converted to
        /// a string, is the key in colGroups; the raw value is stored in colGroupNames at the same
        /// index.
        /// </summary>
        public void StartGroup(object sGroupName)
        {
            colVariableLabels = new VBCollection();
            colGroups.Add(colVariableLabels, Convert.ToString(sGroupName), null, null);
            colGroupNames.Add(sGroupName, null, null, null);
        }

        /// <summary>
        /// Variables with a null or empty label are not recorded. StartGroup must have run first,
        /// because colVariableLabels is created there; VName is the key within the current group.
        /// </summary>
        public void VariableNameAndLabel(string VName, string VLabel)
        {
            if (string.IsNullOrEmpty(VLabel))
            {
                return;
            }

            CVariable aV = new CVariable();
            aV.VName = VName;
            aV.VLabel = VLabel;

            colVariableLabels.Add(aV, VName, null, null);
        }

        /// <summary>
        /// Adds under the root node a span marked vlc="variablelabels", holding one span per group
        /// in StartGroup order, each with a varlab element per recorded variable.
        /// </summary>
        private void StoreVariableLabels()
        {
            XmlElement outerNode = AddElement(RootNode(), "span", "");
            outerNode.SetAttribute("vlc", "variablelabels");

            // The loops are 1-based, matching how colGroups, colGroupNames and the label
            // collections are indexed here.
            for (int G = 1; G <= colGroups.Count; G++)
            {
                VBCollection LabelsInNode = (VBCollection)colGroups[G];

                XmlElement Node1 = AddElement(outerNode, "span", "");
                Node1.SetAttribute("vlc", "groupvariablelabels");
                Node1.SetAttribute("groupname", colGroupNames[G].ToString());
                XmlElement vlNode;

                // An empty group still gets one varlab with empty vname and vlabel, so every group
                // span has at least one child.
                if (LabelsInNode.Count == 0)
                {
                    vlNode = AddElement(Node1, "varlab", "");
                    vlNode.SetAttribute("vname", "");
                    vlNode.SetAttribute("vlabel", "");
                }
                else
                {
                    for (int I = 1; I <= LabelsInNode.Count; I++)
                    {
                        CVariable V = (CVariable)LabelsInNode[I];

                        vlNode = AddElement(Node1, "varlab", "");
                        vlNode.SetAttribute("vname", V.VName);
                        vlNode.SetAttribute("vlabel", V.VLabel);
                    }
                }
            }
        }
    }
}
