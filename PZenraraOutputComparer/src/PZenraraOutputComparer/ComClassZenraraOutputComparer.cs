/*
 * Compares a baseline XML/HTML output file with a new one and reports whether they match, with a
 * text description of the difference. FilesMatchEx loads both documents, reads each file's
 * language and decimal separator to decide how numbers are parsed, and strips the titles.
 * MatchNode then walks both trees in lockstep, recursing into element children and handing text to
 * MatchText, which compares numbers with tolerance or exactly and labels through TranslationIsOk.
 * MatchText can excuse a failure through PrecisionMismatchIsAllowed. The walk records the current
 * element pair in m_Mismatch1 and m_Mismatch2 and appends findings to m_Description, which
 * GetMismatchDescription returns.
 */
using System;
using System.Windows.Forms;
using System.Xml;
using System.Globalization;
using System.Linq;
using PZenraraOutputComparer;

namespace PZenraraOutputComparer
{
    public class ComClassZenraraOutputComparer
    {
        #region "Interface GUIDs"
        public const string ClassId = "c2e43f06-99a3-412a-a5ec-2d56c011e9e2";
        public const string InterfaceId = "6f146c2d-79c6-44bf-9159-c7df691aab43";
        public const string EventsId = "657066da-ca86-4126-9614-cb7f35f2a69d";
        #endregion

        /// <summary>
        /// Result of the last FilesMatchEx call; it is false until a comparison has run.
        /// </summary>
        bool m_FilesMatch;
        /// <summary>
        /// Accumulates the report: MatchText appends to it, and FilesMatchEx prefixes both file
        /// names when the overall result is false.
        /// </summary>
        string m_Description;
        /// <summary>
        /// Set when the baseline writes numbers with '.' while the current culture uses another
        /// separator. Baseline numbers then go through NumericHelper.Val instead of double.Parse.
        /// </summary>
        bool bUseVal1;
        /// <summary>
        /// When false, TranslationIsOk accepts any pair of non-numeric texts, so labels are only
        /// compared when both files report the same language.
        /// </summary>
        bool bSameLanguage;

        XmlDocument objDOMOld;
        XmlDocument objDOMNew;
        /// <summary>
        /// The element pair MatchNode entered most recently. It serves as context for reports and
        /// for PrecisionMismatchIsAllowed.
        /// </summary>
        XmlElement m_Mismatch1;
        XmlElement m_Mismatch2;
        /// <summary>
        /// Bare file names plus the img markup expected for each. MatchNode tests the names for a
        /// few special files, and IsException ignores nodes equal to the markup.
        /// </summary>
        string m_AmwFile1;
        string m_AmwFile2;
        string m_TNPFile1;
        string m_TNPFile2;

        public ComClassZenraraOutputComparer()
        {
            Class_Initialize_Renamed();
        }

        /// <summary>
        /// Strict comparison: with AllowReducedPrecision false, PrecisionMismatchIsAllowed excuses
        /// nothing.
        /// </summary>
        public bool FilesMatch(string OldFile, string NewFile)
        {
            return FilesMatchEx(OldFile, NewFile, false);
        }

        public bool FilesMatchEx(string OldFile, string NewFile, bool AllowReducedPrecision)
        {
            CPathDivide xPath = new CPathDivide();
            xPath.Init(OldFile);
            m_AmwFile1 = xPath.NameOnly;
            // Example: a file named Ex01 gives <img src="Ex01.ZenraraTNP"/>. IsException compares
            // node markup against this without regard to case.
            m_TNPFile1 = @"<img src=""" + xPath.NameOnly + ".ZenraraTNP" + @"""/>";

            xPath.Init(NewFile);
            m_AmwFile2 = xPath.NameOnly;
            m_TNPFile2 = @"<img src=""" + xPath.NameOnly + ".ZenraraTNP" + @"""/>";

            objDOMOld = new XmlDocument();
            objDOMNew = new XmlDocument();

            string sLanguage1 = "";
            string sLanguage2 = "";
            string sDecimal1 = "";
            string sDecimal2 = "";

            try
            {
                // Load failures are rethrown with the path prepended, so the message names the
                // unreadable file. Only the original message text is kept.
                objDOMOld.Load(OldFile);
            }
            catch (Exception ex)
            {
                throw new System.Exception("In Zenrara Output Comparer, Could not read the baseline file, " + OldFile + "\r\n\r\n" + ex.Message);
            }
            try
            {
                objDOMNew.Load(NewFile);
            }
            catch (Exception ex)
            {
                throw new System.Exception("In Zenrara Output Comparer, Could not read the file, " + NewFile + "\r\n\r\n" + ex.Message);
            }

            GetLanguageAndDecimal(objDOMOld, ref sLanguage1, ref sDecimal1);
            GetLanguageAndDecimal(objDOMNew, ref sLanguage2, ref sDecimal2);
            bSameLanguage = sLanguage1 == sLanguage2;
            // The new file must use exactly the current culture's separator, because
            // DoubleFromString2 parses with double.Parse under that culture. Any other separator
            // stops the comparison with an exception.
            if (sCurrentDecimalSeparator() != sDecimal2)
            {
                throw new System.Exception("The system's current decimal separator is " + sCurrentDecimalSeparator() + " while the decimal separator in the new file is " + sDecimal2);
            }

            // The baseline may match the culture (parsed like the new file) or use '.' (parsed
            // through NumericHelper.Val). Example: on a culture using ',', a baseline with '.'
            // sets bUseVal1, while one with ';' throws.
            if (sDecimal1 == sCurrentDecimalSeparator())
            {
                bUseVal1 = false;
            }
            else if (sDecimal1 == ".")
            {
                bUseVal1 = true;
            }
            else
            {
                throw new System.Exception("The system's current decimal separator is " + sCurrentDecimalSeparator() + " while the decimal separator in the baseline file is " + sDecimal1);
            }

            // Reset per call, because MatchNode and MatchText only append to m_Description and
            // never restore the result.
            m_FilesMatch = true;
            m_Description = "";
            // Each document loses its first head/title below the document element, so titles never
            // take part in the comparison.
            RemoveSomeNodes(objDOMOld.DocumentElement, objDOMNew.DocumentElement);
            if (!MatchNode(objDOMOld.DocumentElement, objDOMNew.DocumentElement, AllowReducedPrecision))
            {
                m_FilesMatch = false;
                // An empty description means the failure came from structure (differing child
                // counts, node types or leaf/non-leaf shape), not from MatchText. In that case the
                // markup of the last entered element pair is reported, each cut by LimitLength.
                if (string.IsNullOrEmpty(m_Description))
                {
                    m_Description = "Old XML:\r\n" + LimitLength(m_Mismatch1.OuterXml) + "\r\n\r\nNew XML:\r\n" + LimitLength(m_Mismatch2.OuterXml);
                }
                m_Description = "Old file = [" + m_AmwFile1 + "]" + "\r\nNew file = [" + m_AmwFile2 + "]" + "\r\n\r\n" + m_Description;
            }

            return m_FilesMatch;
        }

        /// <summary>
        /// Strings under 5000 characters pass through unchanged; longer ones keep their first 5000
        /// characters plus "....".
        /// </summary>
        private string LimitLength(string S)
        {
            string tmp_LimitLength = null;
            if (S.Length < 5000)
            {
                tmp_LimitLength = S;
            }
            else
            {
                tmp_LimitLength = S.Substring((0), (5000)) + "....";
            }

            return tmp_LimitLength;
        }

        private string PathToNode(XmlElement element, ref VBCollection attributeNames, ref VBCollection previousCounts, ref VBCollection nextCounts)
        {
            // Each GenericPath call replaces the three collections, so after return they describe
            // the ntype path.
            return "nodecaption path " + GenericPath("nodecaption", element, ref attributeNames, ref previousCounts, ref nextCounts) + "\r\nntype path " + GenericPath("ntype", element, ref attributeNames, ref previousCounts, ref nextCounts);
        }

        /// <summary>
        /// Walks from element up through its ancestors, stopping before the first element named
        /// html, and builds a root-first path such as "[a (0,2)/b (1,0)]". The three collections
        /// are replaced with new ones filled leaf-first: index 1 is element itself, 2 its parent,
        /// and so on.
        /// </summary>
        private string GenericPath(string AttributeName, XmlElement element, ref VBCollection attributeNames, ref VBCollection previousCounts, ref VBCollection nextCounts)
        {
            XmlElement root;
            string sPath;
            string sItem;

            attributeNames = new VBCollection();
            previousCounts = new VBCollection();
            nextCounts = new VBCollection();

            sPath = "";
            root = element;
            while (root != null)
            {
                if (root.Name == "html")
                    break;
                sItem = sans(root.GetAttribute(AttributeName));
                // A missing attribute comes back from GetAttribute as an empty string and is shown
                // as x. PrecisionMismatchIsAllowed's shape tests compare names against this
                // placeholder.
                if (string.IsNullOrEmpty(sItem))
                {
                    sItem = "x";
                }

                attributeNames.Add(sItem);
                previousCounts.Add(PreviousSiblingCount(root));
                nextCounts.Add(NextSiblingCount(root));

                // Example: an element with one earlier sibling node and two later ones becomes
                // "name (1,2)".
                sItem = sItem + " (" + PreviousSiblingCount(root) + "," + NextSiblingCount(root) + ")";

                if (!string.IsNullOrEmpty(sPath))
                {
                    sPath = "/" + sPath;
                }

                sPath = sItem + sPath;

                // The cast needs every parent to be an element. Reaching the XmlDocument node
                // without passing an html element therefore throws.
                root = ((XmlElement)(root.ParentNode));
            }
            return "[" + sPath + "]";
        }

        /// <summary>
        /// Counts every preceding sibling node, text and comment nodes included, and returns the
        /// count as a string. NextSiblingCount does the same for following siblings.
        /// </summary>
        private string PreviousSiblingCount(XmlElement e)
        {
            int i = 0;
            XmlNode s = e;
            while (true)
            {
                s = s.PreviousSibling;
                if (s == null)
                    break;
                i = checked(i + 1);
            }
            return i.ToString();
        }
        private string NextSiblingCount(XmlElement e)
        {
            int i = 0;
            XmlNode s = e;
            while (true)
            {
                s = s.NextSibling;
                if (s == null)
                    break;
                i = checked(i + 1);
            }
            return i.ToString();
        }
        private string sCurrentDecimalSeparator()
        {
            return CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
        }

        /// <summary>
        /// Expects the document element's second child node to have an element as its first child.
        /// That element's language attribute defaults to English. The second character of its
        /// samplenumber becomes the decimal separator, so "1,5" gives ","; a missing samplenumber
        /// gives ".", and one shorter than two characters throws.
        /// </summary>
        private void GetLanguageAndDecimal(XmlDocument objDOM, ref string sLanguage, ref string sDecimalSeparator)
        {
            string samplenumber;
            var root = ((XmlElement)(objDOM.DocumentElement.ChildNodes[1]));
            XmlElement html = (XmlElement)root.FirstChild;
            sLanguage = sans(html.GetAttribute("language"));
            if (string.IsNullOrEmpty(sLanguage))
            {
                sLanguage = "English";
            }
            samplenumber = sans(html.GetAttribute("samplenumber"));
            if (string.IsNullOrEmpty(samplenumber))
            {
                sDecimalSeparator = ".";
            }
            else
            {
                sDecimalSeparator = samplenumber.Substring((1), (1));
            }
        }

        /// <summary>
        /// Maps DBNull to an empty string, null to null, and anything else to its string form.
        /// </summary>
        private string sans(object v)
        {
            string tmp_sans = null;
            if (Convert.IsDBNull(v))
            {
                tmp_sans = "";
            }
            else
            {
                tmp_sans = (v == null) ? null : Convert.ToString(v);
            }

            return tmp_sans;
        }

        /// <summary>
        /// Trims surrounding whitespace only from a fixed set of labels: "  Total: " becomes
        /// "Total:", while " Estimate " stays as it is. It then collapses the double space after a
        /// dash in the bound and significance labels, e.g. "-  Lower Bounds (PC)" becomes "- Lower
        /// Bounds (PC)".
        /// </summary>
        private string PossiblyTrim(string s)
        {
            string t;
            t = s.Trim();
            if (t != s)
            {
                // Some entries test the trimmed t and others the untrimmed s, so " (Default
                // model)" is trimmed only with exactly one leading space and nothing trailing.
                if (
                    t == "Number of distinct sample moments:"
                    || t == "Model"
                    || (s.StartsWith(" (Model ") && s.EndsWith(")"))
                    || s == " (Default model)"
                    || s == " (Unconstrained)"
                    || s == " (Constrained)"
                    || s == " (b2 fixed)"
                    || s == " (b1 fixed)"
                    || s == " Lower Bounds (PC)"
                    || s == " Lower Bounds (BC)"
                    || t == "Minimization:"
                    || t == "Miscellaneous:"
                    || t == "Bootstrap:"
                    || t == "Total:"
                )
                {
                    s = t;
                }
            }
            if (s.Contains("-  Lower Bounds (PC)"))
            {
                s = s.Replace("-  Lower Bounds (PC)", "- Lower Bounds (PC)");
            }
            if (s.Contains("-  Lower Bounds (BC)"))
            {
                s = s.Replace("-  Lower Bounds (BC)", "- Lower Bounds (BC)");
            }
            if (s.Contains("-  Upper Bounds (PC)"))
            {
                s = s.Replace("-  Upper Bounds (PC)", "- Upper Bounds (PC)");
            }
            if (s.Contains("-  Upper Bounds (BC)"))
            {
                s = s.Replace("-  Upper Bounds (BC)", "- Upper Bounds (BC)");
            }
            if (s.Contains("-  Two Tailed Significance (PC)"))
            {
                s = s.Replace("-  Two Tailed Significance (PC)", "- Two Tailed Significance (PC)");
            }
            if (s.Contains("-  Two Tailed Significance (BC)"))
            {
                s = s.Replace("-  Two Tailed Significance (BC)", "- Two Tailed Significance (BC)");
            }
            return s;
        }

        /// <summary>
        /// Decides whether two text-bearing nodes agree. An x attribute on the parent elements
        /// takes precedence over the text. Without x on either side, non-numeric texts go through
        /// TranslationIsOk and numeric texts must parse to exactly equal values.
        /// </summary>
        private bool MatchText(XmlNode SubNode1, XmlNode SubNode2, bool AllowReducedPrecision)
        {
            bool bRet = false;
            XmlElement nodex1;
            XmlElement nodex2;
            string sText1;
            string sText2;
            double val1 = 0;
            double val2 = 0;
            string sx1;
            string sx2;

            bRet = true;

            // Dates, times, drive paths to .amw files, the file's own img tag and values under
            // certain section labels count as equal without further checks.
            if (IsException(SubNode1, SubNode2))
            {
                return bRet;
            }

            sText1 = SubNode1.InnerText;
            sText2 = SubNode2.InnerText;

            // Only the baseline text is normalized here; TranslationIsOk normalizes both sides
            // again itself.
            sText1 = PossiblyTrim(sText1);

            nodex1 = ((XmlElement)(SubNode1.ParentNode));
            sx1 = sans(nodex1.GetAttribute("x"));

            nodex2 = ((XmlElement)(SubNode2.ParentNode));
            sx2 = sans(nodex2.GetAttribute("x"));

            // If both parents carry x, their values are compared with a tolerance relative to the
            // baseline value. If exactly one does, the pair fails whatever the text says.
            if (!string.IsNullOrEmpty(sx1) && !string.IsNullOrEmpty(sx2))
            {
                val1 = DoubleFromString1(sx1);
                val2 = DoubleFromString2(sx2);
                if (!RoughlyEqual(val1, val2))
                {
                    bRet = false;
                }
            }
            else if (string.IsNullOrEmpty(sx1) && string.IsNullOrEmpty(sx2))
            {
                // IsNumeric also accepts hex with a 0x or &H prefix and True/False. One side
                // numeric and the other not is a mismatch.
                if (!NumericHelper.IsNumeric(sText1) && !NumericHelper.IsNumeric(sText2))
                {
                    if (!TranslationIsOk(sText1, sText2))
                    {
                        bRet = false;
                    }
                }
                else if (NumericHelper.IsNumeric(sText1) && NumericHelper.IsNumeric(sText2))
                {
                    val1 = DoubleFromString1(sText1);
                    val2 = DoubleFromString2(sText2);
                    // Unlike the x branch, text values need exact equality, so 0.1235 against
                    // 0.1234 fails here.
                    if (val1 != val2)
                    {
                        bRet = false;
                    }
                }
                else
                {
                    bRet = false;
                }
            }
            else
            {
                bRet = false;
            }

            if (!bRet)
            {
                // A failure may still be excused when AllowReducedPrecision is set. The excuse is
                // logged with both texts and the ntype path of m_Mismatch1, and the walk carries
                // on as a match.
                if (PrecisionMismatchIsAllowed(AllowReducedPrecision))
                {
                    bRet = true;
                    m_Description = m_Description + "\r\nMismatch is allowed: Old and New:  [" + sText1 + "] [" + sText2 + "]";
                    m_Description = m_Description + "\r\n" + NTypePath();
                }
            }

            // The report lists both texts, both nodes, both context elements and the path to the
            // baseline context. This leaves m_Description non-empty, so FilesMatchEx adds no XML
            // dump of its own.
            if (!bRet)
            {
                m_Description = m_Description + "\r\n---> Old Text = [" + sText1 + "]";
                m_Description = m_Description + "\r\n---> New Text = [" + sText2 + "]";
                m_Description = m_Description + "\r\n---> Old Xml = [" + SubNode1.OuterXml + "]";
                m_Description = m_Description + "\r\n---> New Xml = [" + SubNode2.OuterXml + "]";
                m_Description = m_Description + "\r\n---> Old Context Xml = [" + m_Mismatch1.OuterXml + "]";
                m_Description = m_Description + "\r\n---> New Context Xml = [" + m_Mismatch2.OuterXml + "]";
                VBCollection attributeNames = null;
                VBCollection previousCounts = null;
                VBCollection nextCounts = null;
                m_Description = m_Description + "\r\n\r\n" + PathToNode(m_Mismatch1, ref attributeNames, ref previousCounts, ref nextCounts);
            }

            return bRet;
        }

        /// <summary>
        /// Only when AllowReducedPrecision is set and both contexts have identical ntype paths,
        /// sibling counts included, is the baseline path tested against six fixed shapes. Each
        /// shape checks ntype names and previous-sibling counts upward from the context (index 1 is
        /// the context itself). Four shapes also need both x values near zero, one needs both near
        /// 1, and one accepts any values.
        /// </summary>
        private bool PrecisionMismatchIsAllowed(bool AllowReducedPrecision)
        {
            bool tmp_PrecisionMismatchIsAllowed = false;
            VBCollection nameCollection1 = null;
            VBCollection prevSibCollection1 = null;
            VBCollection nextSibCollection1 = null;
            VBCollection nameCollection2 = null;
            VBCollection prevSibCollection2 = null;
            VBCollection nextSibCollection2 = null;
            string typepath1;
            string typepath2;

            double xVal1 = 0;
            double xVal2 = 0;

            tmp_PrecisionMismatchIsAllowed = false;
            if (!AllowReducedPrecision)
            {
                return tmp_PrecisionMismatchIsAllowed;
            }

            typepath1 = GenericPath("ntype", m_Mismatch1, ref nameCollection1, ref prevSibCollection1, ref nextSibCollection1);
            typepath2 = GenericPath("ntype", m_Mismatch2, ref nameCollection2, ref prevSibCollection2, ref nextSibCollection2);

            if (typepath1 == typepath2)
            {
                // Both x values are parsed, the baseline with DoubleFromString1 and the new one
                // with DoubleFromString2, before any shape is tested.
                object vx1 = m_Mismatch1.GetAttribute("x");
                if (Convert.IsDBNull(vx1)) {
                    return tmp_PrecisionMismatchIsAllowed;
                }
                xVal1 = DoubleFromString1((vx1 == null) ? null : Convert.ToString(vx1));
                object vx2 = m_Mismatch2.GetAttribute("x");
                if (Convert.IsDBNull(vx2)) {
                    return tmp_PrecisionMismatchIsAllowed;
                }
                xVal2 = DoubleFromString2((vx2 == null) ? null : Convert.ToString(vx2));

                // First shape: the context has six earlier siblings, grandparent two, level four
                // one, and level five is minimizationhistory; both values must be tiny and nearly
                // equal.
                if (nameCollection1[1].ToString() == "x")
                    if (Convert.ToInt32(prevSibCollection1[1]) == 6)
                        if (nameCollection1[2].ToString() == "x")
                            if (nameCollection1[3].ToString() == "x")
                                if (Convert.ToInt32(prevSibCollection1[3]) == 2)
                                    if (nameCollection1[4].ToString() == "x")
                                        if (Convert.ToInt32(prevSibCollection1[4]) == 1)
                                            if (nameCollection1[5].ToString() == "minimizationhistory")
                                                if (VeryRoughlyEqualAndCloseToZero(xVal1, xVal2))
                                                {
                                                    m_Description += "\r\nF COLUMN IN MINIMIZATION HISTORY";
                                                    return true;
                                                }

                // The same shape with three earlier siblings at the context accepts any pair of
                // values.
                if (nameCollection1[1].ToString() == "x")
                    if (Convert.ToInt32(prevSibCollection1[1]) == 3)
                        if (nameCollection1[2].ToString() == "x")
                            if (nameCollection1[3].ToString() == "x")
                                if (Convert.ToInt32(prevSibCollection1[3]) == 2)
                                    if (nameCollection1[4].ToString() == "x")
                                        if (Convert.ToInt32(prevSibCollection1[4]) == 1)
                                            if (nameCollection1[5].ToString() == "minimizationhistory")
                                            {
                                                m_Description += "\r\nCONDITION NUMBER";
                                                return true;
                                            }

                // This shape has result at level four, with two earlier siblings, under modelnotes
                // at level five.
                if (nameCollection1[1].ToString() == "x")
                    if (Convert.ToInt32(prevSibCollection1[1]) == 1)
                        if (nameCollection1[2].ToString() == "x")
                            if (Convert.ToInt32(prevSibCollection1[2]) == 0)
                                if (nameCollection1[3].ToString() == "x")
                                    if (Convert.ToInt32(prevSibCollection1[3]) == 2)
                                        if (nameCollection1[4].ToString() == "result")
                                            if (Convert.ToInt32(prevSibCollection1[4]) == 2)
                                                if (nameCollection1[5].ToString() == "modelnotes")
                                                    if (VeryRoughlyEqualAndCloseToZero(xVal1, xVal2))
                                                    {
                                                        m_Description += "\r\nMODEL NOTES";
                                                        return true;
                                                    }

                // The FMIN and CMIN shapes reach modelfit at level six and differ in the sibling
                // counts at levels one and five.
                if (nameCollection1[1].ToString() == "x")
                    if (Convert.ToInt32(prevSibCollection1[1]) == 1)
                        if (nameCollection1[2].ToString() == "x")
                            if (Convert.ToInt32(prevSibCollection1[2]) == 0)
                                if (nameCollection1[3].ToString() == "x")
                                    if (Convert.ToInt32(prevSibCollection1[3]) == 2)
                                        if (nameCollection1[4].ToString() == "x")
                                            if (Convert.ToInt32(prevSibCollection1[4]) == 1)
                                                if (nameCollection1[5].ToString() == "x")
                                                    if (Convert.ToInt32(prevSibCollection1[5]) == 6)
                                                        if (nameCollection1[6].ToString() == "modelfit")
                                                            if (VeryRoughlyEqualAndCloseToZero(xVal1, xVal2))
                                                            {
                                                                m_Description += "\r\nFMIN COLUMN";
                                                                return true;
                                                            }

                if (nameCollection1[1].ToString() == "x")
                    if (Convert.ToInt32(prevSibCollection1[1]) == 2)
                        if (nameCollection1[2].ToString() == "x")
                            if (Convert.ToInt32(prevSibCollection1[2]) == 0)
                                if (nameCollection1[3].ToString() == "x")
                                    if (Convert.ToInt32(prevSibCollection1[3]) == 2)
                                        if (nameCollection1[4].ToString() == "x")
                                            if (Convert.ToInt32(prevSibCollection1[4]) == 1)
                                                if (nameCollection1[5].ToString() == "x")
                                                    if (Convert.ToInt32(prevSibCollection1[5]) == 1)
                                                        if (nameCollection1[6].ToString() == "modelfit")
                                                            if (VeryRoughlyEqualAndCloseToZero(xVal1, xVal2))
                                                            {
                                                                m_Description += "\r\nCMIN COLUMN";
                                                                return true;
                                                            }

                // Both values must lie within 0.07 of 1: 0.95 and 1.04 pass, 0.92 does not.
                if (nameCollection1[1].ToString() == "x")
                    if (Convert.ToInt32(prevSibCollection1[1]) == 8)
                        if (nameCollection1[2].ToString() == "x")
                            if (nameCollection1[3].ToString() == "x")
                                if (Convert.ToInt32(prevSibCollection1[3]) == 2)
                                    if (nameCollection1[4].ToString() == "x")
                                        if (Convert.ToInt32(prevSibCollection1[4]) == 1)
                                            if (nameCollection1[5].ToString() == "minimizationhistory")
                                                if (Math.Abs(xVal1 - 1) < 0.07)
                                                    if (Math.Abs(xVal2 - 1) < 0.07)
                                                    {
                                                        m_Description += "\r\nFRATIO COLUMN";
                                                        return true;
                                                    }

                return tmp_PrecisionMismatchIsAllowed;
            }

            return tmp_PrecisionMismatchIsAllowed;
        }

        /// <summary>
        /// Both magnitudes must be below 5e-9 and the difference below 1e-11. So 1e-12 and 5e-12
        /// pass, while 1e-10 and 2e-10 fail on the difference.
        /// </summary>
        private bool VeryRoughlyEqualAndCloseToZero(double x1, double x2)
        {
            bool bRet = false;
            bRet = false;
            if (Math.Abs(x1) < 0.000000005d)
            {
                if (Math.Abs(x2) < 0.000000005d)
                {
                    if (Math.Abs(x1 - x2) < 0.00000000001d)
                    {
                        return true;
                    }
                }
            }

            return bRet;
        }

        /// <summary>
        /// Relative test against the first argument: 100 vs 100.0005 passes (5e-6), while 100 vs
        /// 100.002 fails (2e-5). When |Exact| is below 1e-12, an absolute limit of 1e-5 applies
        /// instead. Swapping the arguments can change the result.
        /// </summary>
        private bool RoughlyEqual(double Exact, double Approx)
        {
            bool bRet = false;
            double denominator = 0;
            double numerator = 0;

            bRet = true;
            denominator = Math.Abs(Exact);
            numerator = Math.Abs(Exact - Approx);
            if (denominator < 0.000000000001d)
            {
                if (numerator > 0.00001d)
                {
                    bRet = false;
                }
            }
            else
            {
                if (numerator / denominator > 0.00001d)
                {
                    bRet = false;
                }
            }

            return bRet;
        }

        /// <summary>
        /// Baseline numbers use NumericHelper.Val when bUseVal1 is set, otherwise the same culture
        /// parse as the new file.
        /// </summary>
        private double DoubleFromString1(string S)
        {
            double tmp_DoubleFromString1 = 0;
            if (bUseVal1)
            {
                tmp_DoubleFromString1 = NumericHelper.Val(S);
            }
            else
            {
                tmp_DoubleFromString1 = DoubleFromString2(S);
            }
            return tmp_DoubleFromString1;
        }
        /// <summary>
        /// Parses under the current culture. On failure it shows a modal message box with the
        /// exception and returns 0, so the comparison goes on with 0 in place of the value.
        /// </summary>
        private double DoubleFromString2(string S)
        {
            double tmp_DoubleFromString2 = 0;
            tmp_DoubleFromString2 = default;

            try
            {
                var result = double.Parse(S);
                tmp_DoubleFromString2 = result;
            }
            catch (Exception ex)
            {
                string msg;
                msg = "Cannot parse [" + S + "]";

                msg += Environment.NewLine;
                msg += Environment.NewLine;
                msg += ex.ToString();
                MessageBox.Show(msg);
            }

            return tmp_DoubleFromString2;
        }
        private bool IsVariableLabels(XmlElement nodex)
        {
            return sans(nodex.GetAttribute("vlc")) == "variablelabels";
        }
        private void RemoveSomeNodes(XmlElement node1, XmlElement node2)
        {
            RemoveNode(node1, "head/title");
            RemoveNode(node2, "head/title");
        }
        /// <summary>
        /// Removes only the first node the XPath matches below node; no match leaves node
        /// unchanged.
        /// </summary>
        private void RemoveNode(XmlElement node, string sXPath)
        {
            XmlElement child = ((XmlElement)(node.SelectSingleNode(sXPath)));
            if (child != null)
            {
                child.ParentNode.RemoveChild(child);
            }
        }

        /// <summary>
        /// Flattens br elements whose only child is a text node: the text becomes a following
        /// sibling and the br is emptied, so &lt;p&gt;a&lt;br&gt;b&lt;/br&gt;&lt;/p&gt; becomes
        /// &lt;p&gt;a&lt;br/&gt;b&lt;/p&gt;. The child list is copied first because the loop edits
        /// aNode's children.
        /// </summary>
        private void RemoveBR(XmlElement aNode, XmlDocument theDocument)
        {
            string innerText;

            foreach (object childObj in aNode.ChildNodes.Cast<object>().ToList())
            {
                if (childObj is XmlElement)
                {
                    XmlElement child = (XmlElement)childObj;
                    if (child.Name.ToLower() == "br")
                    {
                        switch (child.ChildNodes.Count)
                        {
                            case 0:
                                break;
                            case 1:
                                {
                                    if (child.ChildNodes[0].NodeType == XmlNodeType.Text)
                                    {
                                        innerText = child.ChildNodes[0].InnerText;
                                        // The insert must come before the replace, because
                                        // InsertAfter needs child still attached as its reference.
                                        aNode.InsertAfter(theDocument.CreateTextNode(innerText), child);
                                        aNode.ReplaceChild(theDocument.CreateElement("br"), child);
                                    }

                                    break;
                                }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Child lists must have equal length and matching node types at each position. Element
        /// children recurse, text children go to MatchText, and other node types such as comments
        /// are not compared. Two childless elements are compared as text.
        /// </summary>
        private bool MatchNode(XmlElement node1, XmlElement node2, bool AllowReducedPrecision)
        {
            // See FB.5.3-COMPARISON-SCATTER.amw
            // and the resulting Compare-HTML output to follow this
            // and earlier lines of code
            if (node1 != null && node2 != null)
            {
                // Labels with '.' in the baseline and ',' in the new file match outright, and the
                // rest of their subtree is skipped.
                if (node1.InnerText == "HOELTER.05")
                {
                    if (node2.InnerText == "HOELTER,05")
                        return true;
                }
                if (node1.InnerText == "HOELTER.01")
                {
                    if (node2.InnerText == "HOELTER,01")
                        return true;
                }
            }
            bool bRet = false;
            int i = 0;
            XmlNode subNode1;
            XmlNode subNode2;

            try
            {
                // Runs on every visited element, so both documents are changed in place just
                // before each level's children are compared.
                RemoveBR(node1, objDOMOld);
                RemoveBR(node2, objDOMNew);

                bRet = true;

                // Assigned before any check and not restored when a child returns, so after a
                // failure these point at the deepest pair entered.
                m_Mismatch1 = node1;
                m_Mismatch2 = node2;

                // Each side is tested separately, so a style may pair with a link; such pairs are
                // skipped whole.
                if (node1.Name.ToLower() == "style" || node1.Name.ToLower() == "link")
                {
                    if (node2.Name.ToLower() == "style" || node2.Name.ToLower() == "link")
                    {
                        return bRet;
                    }
                }

                if (node1.Name.ToLower() == "meta")
                {
                    if (node2.Name.ToLower() == "meta")
                    {
                        return bRet;
                    }
                }

                // Title nodes are skipped only for these names, the last of which is tested
                // against the new file.
                if ((m_AmwFile1 == "Ex24a") || (m_AmwFile1 == "Ex24b") || (m_AmwFile2 == "Ex25"))
                {
                    if (sans(node1.GetAttribute("nodecaption")) == "Title")
                    {
                        if (sans(node2.GetAttribute("nodecaption")) == "Title")
                        {
                            return bRet;
                        }
                    }
                }

                if (IsVariableLabels(node1))
                {
                    if (IsVariableLabels(node2))
                    {
                        return bRet;
                    }
                }

                if (node1.HasChildNodes && node2.HasChildNodes)
                {
                    if (node1.ChildNodes.Count == node2.ChildNodes.Count)
                    {
                        for (i = 0; i < node1.ChildNodes.Count; i++)
                        {
                            subNode1 = node1.ChildNodes[i];
                            subNode2 = node2.ChildNodes[i];

                            // This and the count mismatch fail without writing to m_Description,
                            // leaving the report to FilesMatchEx.
                            if (subNode1.NodeType != subNode2.NodeType)
                            {
                                return false;
                            }
                            switch (subNode1.NodeType)
                            {
                                case XmlNodeType.Element:
                                    if (!MatchNode((XmlElement)subNode1, (XmlElement)subNode2, AllowReducedPrecision))
                                    {
                                        return false;
                                    }
                                    break;
                                case XmlNodeType.Text:
                                    if (!MatchText(subNode1, subNode2, AllowReducedPrecision))
                                    {
                                        return false;
                                    }
                                    break;
                            }
                        }
                    }
                    else
                    {
                        return false;
                    }
                }
                else if (!node1.HasChildNodes && !node2.HasChildNodes)
                {
                    // Childless elements are passed to MatchText as the nodes themselves, so x is
                    // then read from their parents.
                    if (!MatchText(node1, node2, AllowReducedPrecision))
                    {
                        return false;
                    }
                }
                else
                {
                    return false;
                }
            }
            catch (Exception ex)
            {
                // Any exception from this level or deeper is shown in a modal message box and
                // becomes a plain mismatch for this pair.
                string msg = "In MatchNode";
                msg += Environment.NewLine;
                msg += ex.Message;
                msg += Environment.NewLine;
                msg += ex.StackTrace;
                MessageBox.Show(msg);
                bRet = false;
            }
            return bRet;
        }

        /// <summary>
        /// For text nodes, OuterXml is the escaped text itself, so these tests see the content. The
        /// drive test expects a colon at index 1, as in C:\dir\model.amw.
        /// </summary>
        private bool IsException(XmlNode node1, XmlNode node2)
        {
            if (node1.OuterXml.StartsWith("Date:"))
            {
                if (node2.OuterXml.StartsWith("Date:"))
                {
                    return true;
                }
            }
            else if (node1.OuterXml.StartsWith("Time:"))
            {
                if (node2.OuterXml.StartsWith("Time:"))
                {
                    return true;
                }
            }
            else if (node1.OuterXml.IndexOf(":") == 1)
            {
                if (node1.OuterXml.ToLower().EndsWith(".amw"))
                {
                    if (node2.OuterXml.IndexOf(":") == 1)
                    {
                        if (node2.OuterXml.ToLower().EndsWith(".amw"))
                        {
                            return true;
                        }
                    }
                }
            }
            if (node1.OuterXml.ToLower() == m_TNPFile1.ToLower())
            {
                if (node2.OuterXml.ToLower() == m_TNPFile2.ToLower())
                {
                    return true;
                }
            }

            // Otherwise the pair is ignored only if both parents have a previous sibling, their
            // texts pass TranslationIsOk, and the trimmed baseline text is one of four section
            // labels.
            if (node1.ParentNode == null)
            {
                return false;
            }
            else if (node1.ParentNode.PreviousSibling == null)
            {
                return false;
            }
            else if (node2.ParentNode == null)
            {
                return false;
            }
            else if (node2.ParentNode.PreviousSibling == null)
            {
                return false;
            }
            else
            {
                string s;
                // Attempt to work-around problems
                // when newer versions of the comparer
                // are compared to old baseline files.
                // Without this check, the old model for the last
                // difference is the start of the new model.
                // See Ch26.End.of.Model.7.amw
                // which runs without this problem
                // when it is compared to its baseline file
                // that was created on the same system
                // where everything was run.
                if (TranslationIsOk(node1.ParentNode.PreviousSibling.InnerText, node2.ParentNode.PreviousSibling.InnerText))
                {
                    s = node1.ParentNode.PreviousSibling.InnerText.Trim();
                    // End of work-around.
                    if
                    (
                        s == "Minimization:"
                        || s == "Miscellaneous:"
                        || s == "Bootstrap:"
                        || s == "Total:"
                    )
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Replaces every occurrence using one-based positions and resumes after the inserted text,
        /// so replacements are never rescanned. Example with "\r\n" to "\n": "a\r\nb\r\n" gives
        /// "a\nb\r\n" at posn 2; the search resumes at 3, and the hit at 4 gives "a\nb\n".
        /// </summary>
        private string replace_every_string(string Label, string OldString, string NewString)
        {
            string t;
            string r;
            int n;
            int posn;
            int nextposn;

            if (OldString == NewString)
            {
                return Label;
            }

            r = Label;
            n = OldString.Length;
            nextposn = 1;
            while (true)
            {
                posn = r.IndexOf(OldString, nextposn - 1) + 1;
                if (posn == 0)
                {
                    break;
                }
                if (posn > 1)
                {
                    t = r.Substring(0, posn - 1);
                }
                else
                {
                    t = "";
                }
                t = t + NewString;
                // When the match ends the string, as with posn 4 and n 2 in a 5-character string
                // (6 > 5), no tail is appended.
                if (checked(posn + n) <= r.Length)
                {
                    t = t + r.Substring(posn + n - 1);
                }
                r = t;
                nextposn = posn + NewString.Length;
            }

            return r;
        }

        /// <summary>
        /// When the files report different languages, every pair passes. Otherwise texts pass if
        /// they are equal after PossiblyTrim, if both read unidentified (ignoring case and trailing
        /// spaces), if the estimands tail matches the baseline end, or if they are equal once the
        /// baseline's \r\n pairs become \n.
        /// </summary>
        private bool TranslationIsOk(string EnglishString, string TranslatedString)
        {
            if (bSameLanguage)
            {
                if (PossiblyTrim(EnglishString) == PossiblyTrim(TranslatedString))
                {
                    return true;
                }
                else if ((EnglishString.ToLower().TrimEnd() == "unidentified") && (TranslatedString.ToLower().TrimEnd() == "unidentified"))
                {
                    return true;
                }
                else
                {
                    string tmp;
                    if (TranslatedString.StartsWith("User-defined estimands:"))
                    {
                        // Index 22 is the colon, so "User-defined estimands: A" leaves ": A",
                        // which the baseline must end with.
                        tmp = TranslatedString.Substring(22);
                        if (EnglishString.EndsWith(tmp))
                        {
                            return true;
                        }
                    }
                    // Deals with carriage returns vs newlines.
                    tmp = replace_every_string(EnglishString, "\r\n", "\n");
                    if (PossiblyTrim(tmp) == PossiblyTrim(TranslatedString))
                    {
                        return true;
                    }
                }
                return false;
            }
            else
            {
                return true;
            }
        }

        #region "Class Support Code"
        /// <summary>
        /// Returns the placeholder text until the first comparison, then the report of the last
        /// one, which is empty after a match unless a mismatch was excused.
        /// </summary>
        public string GetMismatchDescription()
        {
            return m_Description;
        }

        /// <summary>
        /// Describes m_Mismatch1, so it only means something after a comparison; elements without
        /// nodecaption show as x.
        /// </summary>
        public string NodeCaptionPath()
        {
            VBCollection nameCollection = null;
            VBCollection prevSibCollection = null;
            VBCollection nextSibCollection = null;
            return GenericPath("nodecaption", m_Mismatch1, ref nameCollection, ref prevSibCollection, ref nextSibCollection);
        }

        public string NTypePath()
        {
            VBCollection nameCollection = null;
            VBCollection prevSibCollection = null;
            VBCollection nextSibCollection = null;
            return GenericPath("ntype", m_Mismatch1, ref nameCollection, ref prevSibCollection, ref nextSibCollection);
        }
        /// <summary>
        /// Called from the constructor to set the result to false with a placeholder description.
        /// </summary>
        private void Class_Initialize_Renamed()
        {
            m_FilesMatch = false;
            m_Description = "No comparison has been performed.";
        }
        #endregion
    }

}
