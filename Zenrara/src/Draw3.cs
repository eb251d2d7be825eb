/*
 * Geometry and text helpers for drawing and labelling. The geometry part moves points along or
 * across a unit direction, tests whether an angle lies on an arc, and, while a box or ellipse is
 * dragged, forces square or golden (0.618) proportions according to which of ADRAW.zbutton[54] and
 * [55] is not in state 1. The text part expands backslash macros in a title: one pass fills date,
 * time and file names through ReplaceSpecificTextMacro, the other fills values from a found_macros
 * string of $name=value entries and steps over the names IsReplaceMacroLast lists.
 */
using ActiproSoftware.Text.Utility;
using ClassLibrary1;
using Microsoft.VisualBasic;
using System;
using System.Printing;
using System.Windows;
using System.Windows.Forms;

namespace Zenrara
{
    internal static class Draw3
    {
        public static void Advance_along_line(double dcosx, double dcosy, double x0, double y0, double distance, ref double X1, ref double Y1)
        {
            // Moves from (x0, y0) by distance along the unit direction: direction (0.6, 0.8) and
            // distance 5 from the origin land on (3, 4).
            X1 = x0 + dcosx * distance;
            Y1 = y0 + dcosy * distance;
        }


        public static void Advance_perp_to_line(double dcosx, double dcosy, double x0, double y0, double distance, ref double X1, ref double Y1)
        {
            // Uses the direction turned a quarter turn, (dcosy, -dcosx), the same turn as
            // DRAW1.WalkIn: direction (1, 0) and distance 2 from the origin land on (0, -2).
            Advance_along_line(dcosy, -dcosx, x0, y0, distance, ref X1, ref Y1);
        }


        public static bool Between(double theta, double astart, double astop)
        {
            // Angles are in radians with 6.28318 as a full turn. An arc that wraps past zero has
            // its end pushed up a turn, and an angle below the start is pushed up a turn too, so
            // one comparison with the end decides. Example: start 5.5, stop 0.5 becomes 6.78318;
            // theta 0.2 becomes 6.48318 and lies inside. Theta equal to the start counts as
            // inside, equal to the stop as outside.
            if (astop < astart)
            {
                astop = astop + 6.28318;
            }
            if (theta < astart)
            {
                theta = theta + 6.28318;
            }
            return theta < astop;
        }

        public static void ReplaceTextMacrosThatRequireFittingModel(ref string TITLE, string found_macros)
        {
            // Positions here are 1-based: IndexOf results get one added so 0 means not found, and
            // Substring calls subtract one. format_string starts from the default decimal places,
            // and \dp can override it for one macro.
            int APos = Strings.Asc("a");
            int ZPos = Strings.Asc("z");
            int startpos = 1;
            int lDECplaces = ADRAW.prof_decimal_places;
            string format_string = DRAW1.Format_string_fun(lDECplaces);
            while (true)
            {
                int Lthelength = TITLE.Length;
                if (Lthelength == 0) break;
                // Stops when no backslash remains at or after startpos, or when the backslash is
                // the last character.
                int textSlashPos = TITLE.IndexOf(@"\", startpos - 1) + 1;
                if (textSlashPos == 0) break;
                if (textSlashPos >= Lthelength) break;
                textSlashPos++;
                int textEndPos = textSlashPos;
                // Scans the run of letters after the backslash, ignoring case; textEndPos ends one
                // past the last letter. Asc reads the first character of the lowercased remainder.
                while (true)
                {
                    if (textEndPos > Lthelength) break;
                    int AscV = Strings.Asc(TITLE.Substring(textEndPos - 1).ToLower());
                    if (AscV < APos || AscV > ZPos) break;
                    textEndPos++;
                }
                // A backslash with no letter after it ends the whole scan, so anything later in
                // the title is left as it is.
                if (textEndPos == textSlashPos) break;
                string macroName = TITLE.Substring(textSlashPos - 1, textEndPos - textSlashPos).ToLower();

                // Date, time and file name macros belong to the other replacement pass, so they
                // are stepped over and left in place.
                if (IsReplaceMacroLast(macroName))
                {
                    startpos = textSlashPos + 1;
                    continue;
                }

                string s;
                // Handles \dp, optionally followed by spaces and one digit: "\dp 2\mean" loses its
                // "\dp 2" and the next macro is formatted with 2 decimals. Only one digit is read,
                // so 0 to 9 places. If the title ends after the spaces, everything from the
                // backslash on is cut. startpos is unchanged, so the search resumes where the
                // removed text began.
                if (string.Equals(macroName, "dp", StringComparison.OrdinalIgnoreCase))
                {
                    while (true)
                    {
                        if (textEndPos > Lthelength)
                        {
                            TITLE = TITLE.Substring(0, textSlashPos - 2);
                            break;
                        }
                        s = TITLE.Substring(textEndPos - 1, 1);
                        if (string.Equals(s, " ", StringComparison.OrdinalIgnoreCase))
                        {
                            textEndPos++;
                            continue;
                        }
                        if (String.Compare(s, "0", StringComparison.OrdinalIgnoreCase) >= 0 && String.Compare(s, "9", StringComparison.OrdinalIgnoreCase) <= 0)
                        {
                            lDECplaces = Strings.Asc(s) - Strings.Asc("0");
                            format_string = DRAW1.Format_string_fun(lDECplaces);
                            textEndPos++;
                        }
                        else
                            lDECplaces = ADRAW.prof_decimal_places;
                        TITLE = TITLE.Substring(0, textSlashPos - 2) + TITLE.Substring(textEndPos-1);
                        break;
                    }
              
                }
                else
                {
                    // ' change or modify the substitution string with any
                    // ' user defined format.
                    macroName = "$" + macroName + "=";
                    // ' look for type of variable in the documents ADRAW.found_macro AMW variable
                    // ' and inset contents of the variable into inserted document string
                    int VarPos = found_macros.IndexOf(macroName) + 1;
                    string macroActualValue;
                    // The lookup is a case-sensitive search for "$name=" with the lowercased name,
                    // so found_macros must hold its names in lower case. An unknown name shows the
                    // undefined text and moves startpos past the backslash.
                    if (VarPos == 0)
                    {
                        startpos = textSlashPos + 1;
                        if (startpos > Lthelength) break;
                        macroActualValue = TextUndefined();
                    }
                    else
                    {
                        // The value runs from just after "$name=" to the next "$": in
                        // "$r=12.3456$n=10" the value of \r is 12.3456.
                        VarPos = VarPos + macroName.Length;
                        int EndOfVarPos = found_macros.IndexOf("$", VarPos - 1) + 1;
                        // These four macros get no decimals by default, but a \dp given just
                        // before them still applies.
                        if (string.Equals(macroName, "$npar=", StringComparison.OrdinalIgnoreCase) || string.Equals(macroName, "$df=", StringComparison.OrdinalIgnoreCase) || string.Equals(macroName, "$hone=", StringComparison.OrdinalIgnoreCase) || string.Equals(macroName, "$hfive=", StringComparison.OrdinalIgnoreCase))
                        {
                            if (lDECplaces == ADRAW.prof_decimal_places)
                            {
                                lDECplaces = 0;
                                format_string = Zenrara.DRAW1.Format_string_fun(lDECplaces);
                            }
                        }
                        macroActualValue = found_macros.Substring(VarPos - 1, EndOfVarPos - VarPos);
                        if (!string.IsNullOrEmpty(format_string))
                        {
                            // The value is formatted only if it parses as a number; text that does
                            // not parse, or a number below -1.7e+308, shows the undefined text
                            // instead. With 3 decimal places, 12.3456 becomes 12.346.
                            bool parsedSuccessfully = double.TryParse(macroActualValue, out double parsedValue);
                            if (parsedSuccessfully)
                            {
                                if (parsedValue < -1.7e+308)
                                {
                                    macroActualValue = TextUndefined();
                                }
                                else
                                {
                                    macroActualValue = Strings.Format(parsedValue, format_string);
                                }
                            }
                            else
                                macroActualValue = TextUndefined();
                        }
                    }
                    // The backslash and name are replaced by the value; startpos is not moved, so
                    // the next search restarts from the same place.
                    TITLE = TITLE.Substring(0, textSlashPos - 2) + macroActualValue + TITLE.Substring(textEndPos - 1);
                    // A \dp override lasts for one macro only; the default places are restored
                    // here.
                    if (lDECplaces != ADRAW.prof_decimal_places)
                    {
                        lDECplaces = ADRAW.prof_decimal_places;
                        format_string = Zenrara.DRAW1.Format_string_fun(lDECplaces);
                    }
                }
            }

        }

        static string TextUndefined()
        {
            return Rr.Xr("986_Undefined");
        }


        public static void Bottom_center_to_top_left(double dcosx, double dcosy, double xHeight, double xWidth, double X, double Y)
        {
            // Goes back half the width along the direction, then the height across it through
            // DRAW1.WalkIn.
            DRAW1.WalkLeft(dcosx, dcosy, xWidth / 2.0, ref X, ref Y);
            DRAW1.WalkIn(dcosx, dcosy, xHeight, ref X, ref Y);
        }


        public static void Cursor_square_golden()
        {


            // Cursor slots 101 and 2 of ADRAW.pbut_curse get the square and circle cursors while
            // the Square button is checked, and rectangle and ellipse otherwise;
            // DRAW1.Make_p_lastb later picks a slot by button.
            if (ADRAW.mf_wpf.Cmd054_Square_Button.IsChecked == true)
            {
                ADRAW.pbut_curse[101] = ADRAW.curse_square;
                ADRAW.pbut_curse[2] = ADRAW.curse_circle;
            }
            else
            {
                ADRAW.pbut_curse[101] = ADRAW.curse_rectangle;
                ADRAW.pbut_curse[2] = ADRAW.curse_ellipse;
            }
        }

        public static void SquareOrGolden(double cornerX, double cornerY, ref double newX, ref double newY)
        {
            // Button 55 is tested first, so when neither is in state 1 the golden ratio wins; when
            // both are in state 1 the point is left unchanged.
            if (ADRAW.zbutton[55].State != 1)
            {
                SquareOrGolden(cornerX, cornerY, ref newX, ref newY, 0.618);
            }
            else if (ADRAW.zbutton[54].State != 1)
            {
                SquareOrGolden(cornerX, cornerY, ref newX, ref newY, 1.0);
            }
        }


        public static void SquareOrGolden(double cornerX, double cornerY, ref double newX, ref double newY, double ARatio)
        {


            double tempx;
            double tempy;
            double x;
            double y;
            double absolutex;
            double absolutey;
            tempx = newX;
            tempy = newY;
            try
            {
                x = 0.0;
                y = 0.0;
                absolutex = 0.0;
                absolutey = 0.0;
                x = newX - cornerX;
                y = newY - cornerY;
                absolutex = Math.Abs(x);
                absolutey = Math.Abs(y);
                // Keeps the corner fixed and grows the shorter side so that height equals ARatio
                // times width, keeping the drag's signs. Example: corner (0,0), ARatio 0.618: drag
                // (10, 2) becomes (10, 6.18) and drag (2, 10) becomes (16.18, 10). A drag exactly
                // along an axis has sign 0 on the other axis, so that coordinate stays at the
                // corner.
                if (absolutey < ARatio * absolutex)
                {
                    absolutey = ARatio * absolutex;
                }
                else
                {
                    absolutex = absolutey / ARatio;
                }
                //'  .             sign(n) = 1 when n is greater than 0; -1 when n  is less than 0; and 0 when n is equal to 0.
                newY = cornerY + absolutey * Math.Sign(y);
                newX = cornerX + absolutex * Math.Sign(x);
            }
            catch (Exception ex)
            {
                newX = tempx;
                newY = tempy;
            }
            return;
        } // End SquareOrGolden

        public static void SquareOrGoldenOrigin(double originX, double originY, ref double newx, ref double newy)
        {
            // Same precedence as SquareOrGolden: button 55 gives the golden ratio before button 54
            // gives a square.
            if (ADRAW.zbutton[55].State != 1)
            {
                SquareOrGoldenOrigin(originX, originY, ref newx, ref newy, 0.618);
            }
            else if (ADRAW.zbutton[54].State != 1)
            {
                SquareOrGoldenOrigin(originX, originY, ref newx, ref newy, 1.0);
            }

        }

        public static void SquareOrGoldenOrigin(double originX, double originY, ref double newX, ref double newY, double ARatio)
        {


            double tempx;
            double tempy;

            tempx = newX;
            tempy = newY;

            try
            {
                double x = originX;
                double y = originY;
                double dx = 0.0;
                double dy = 0.0;
                double absolutedx = 0.0;
                double absolutedy = 0.0;
                dx = newX - x;
                dy = newY - y;
                absolutedx = Math.Abs(dx);
                absolutedy = Math.Abs(dy);
                // Same rule as SquareOrGolden, with the origin as the fixed point.
                if (absolutedy < ARatio * absolutedx)
                {
                    absolutedy = ARatio * absolutedx;
                }
                else
                {
                    absolutedx = absolutedy / ARatio;
                }
                //'  .             sign(n) = 1 when n is greater than 0; -1 when n  is less than 0; and 0 when n is equal to 0.
                newY = y + absolutedy * Math.Sign(dy);
                newX = x + absolutedx * Math.Sign(dx);
            }
            catch (Exception ex)
            {
                newX = tempx;
                newY = tempy;
            }
            return;
            }    // End SquareOrGoldenOrigin
        public static void Draw_box(ref double LCenterX, ref double LCenterY, ref double newx, ref double newy, bool boolFill)
        {
            //               Check if start x and y and end x and y are the same
            if (newx == LCenterX && newy == LCenterY)
            {
                return;
            }
            //               Rectangle between points

            double x2 = LCenterX + LCenterX - newx;
            // (x2, y2) mirrors the dragged corner through the centre, giving the opposite corner
            // of the box.
            double y2 = LCenterY + LCenterY - newy;

            // Proportions are forced only during a real draw that is not rubber banding. For
            // Observed the opposite corner is the anchor and the centre moves; for Shape the
            // centre is the anchor and the opposite corner is mirrored again. Example: centre
            // (5,5), drag (8,6), golden ratio: Shape gives corner (8, 6.854) with the centre
            // unchanged; Observed anchors (2,4), gives (8, 7.708) and centre (5, 5.854).
            if (ADRAW.drawnow == true)
            {
                if (!ADRAW.rubber_banding_now)
                {
                    if (ADRAW.LastButton == ADRAW.Cmd.Observed)
                    {
                        if (ADRAW.zbutton[55].State != 1)
                        {
                            SquareOrGolden(x2, y2, ref newx, ref newy, 0.618);
                        }
                        else if (ADRAW.zbutton[54].State != 1)
                        {
                            SquareOrGolden(x2, y2, ref newx, ref newy, 1.0);
                        }
                    }
                    else if (ADRAW.LastButton == ADRAW.Cmd.Shape)
                    {
                        if (ADRAW.zbutton[55].State != 1)
                        {
                            SquareOrGolden(LCenterX, LCenterY, ref newx, ref newy, 0.618);
                        }
                        else if (ADRAW.zbutton[54].State != 1)
                        {
                            SquareOrGolden(LCenterX, LCenterY, ref newx, ref newy, 1.0);
                        }
                        x2 = LCenterX + LCenterX - newx;
                        y2 = LCenterY + LCenterY - newy;

                    }
                }
            }
            // The new centre is the midpoint of the two opposite corners.
            LCenterX = (x2 + newx) * 0.5;
            LCenterY = (y2 + newy) * 0.5;

            return;

        } // End Draw_box

        public static void Draw_ellipse(ref double LCenterX, ref double LCenterY, ref double newx, ref double newy)
        {
            try
            {
                // As in Draw_box, (x2, y2) is the dragged corner mirrored through the centre, and
                // the axes are the full bounding-box width and height.
                double x2 = LCenterX + LCenterX - newx;
                double y2 = LCenterY + LCenterY - newy;
                double hor_axes = newx - x2;
                double ver_axes = newy - y2;
                double xAbsolute = Math.Abs(hor_axes);
                double yAbsolute = Math.Abs(ver_axes);

                // A zero width or height leaves every argument as it was.
                if (xAbsolute == 0.0 || yAbsolute == 0.0)
                {
                    return;
                }
                double L = xAbsolute;

                if (yAbsolute > xAbsolute)
                    L = yAbsolute;

                //               SET BOUNDARIES OF ELLIPSE

                if (ADRAW.drawnow == true)
                {
                    if (!ADRAW.rubber_banding_now)
                    {
                        if (ADRAW.LastButton == ADRAW.Cmd.Unobserved || ADRAW.LastButton == ADRAW.Cmd.Shape)
                        {
                            // The box is first grown as in SquareOrGolden, after which the width
                            // is always the longer side, so the ellipse comes out wide with height
                            // 0.618 of width. Example: centre (0,0), drag (3,1): width 6, height 2
                            // grows to about 3.708, and for Shape the corner becomes about (3,
                            // 1.854).
                            if (ADRAW.zbutton[55].State != 1)
                            {
                                if (yAbsolute < 0.618 * xAbsolute)
                                    yAbsolute = 0.618f * xAbsolute;
                                else
                                    xAbsolute = yAbsolute / 0.618f;

                                L = xAbsolute;
                                if (yAbsolute > xAbsolute)
                                    L = yAbsolute;
                                xAbsolute = L;
                                yAbsolute = 0.618f * L;
                                // Unobserved keeps the opposite corner fixed and puts the dragged
                                // corner a full axis away; Shape keeps the centre fixed, so it
                                // uses half of each axis and mirrors a new opposite corner.
                                if (ADRAW.LastButton == ADRAW.Cmd.Unobserved)
                                {
                                    newx = x2 + xAbsolute * Math.Sign(hor_axes);
                                    newy = y2 + yAbsolute * Math.Sign(ver_axes);
                                }
                                else if (ADRAW.LastButton == ADRAW.Cmd.Shape)
                                {
                                    newx = LCenterX + xAbsolute * Math.Sign(hor_axes) / 2.0;
                                    newy = LCenterY + yAbsolute * Math.Sign(ver_axes) / 2.0;
                                    x2 = LCenterX + LCenterX - newx;
                                    y2 = LCenterY + LCenterY - newy;
                                }
                            }
                            else if (ADRAW.zbutton[54].State != 1)
                            {
                                // For a circle both axes take the longer of the two, so the shape
                                // grows to cover the drag.
                                xAbsolute = L;
                                yAbsolute = L;
                                if (ADRAW.LastButton == ADRAW.Cmd.Unobserved)
                                {
                                    newx = x2 + xAbsolute * Math.Sign(hor_axes);
                                    newy = y2 + yAbsolute * Math.Sign(ver_axes);
                                }
                                else if (ADRAW.LastButton == ADRAW.Cmd.Shape)
                                {
                                    newx = LCenterX + xAbsolute * Math.Sign(hor_axes) / 2.0;
                                    newy = LCenterY + yAbsolute * Math.Sign(ver_axes) / 2.0;
                                    x2 = LCenterX + LCenterX - newx;
                                    y2 = LCenterY + LCenterY - newy;
                                }
                            }
                        }
                    }
                }

                LCenterX = (x2 + newx) * 0.5;
                LCenterY = (y2 + newy) * 0.5;
            }
            catch (Exception ex)
            {
                return;
            }
        } // End Draw_ellipse

        /// <summary>
        /// Replaces every occurrence of a text macro.
        /// </summary>
        /// <param name="tmixed">text in its original case</param> 
        /// <param name="tlower">lower case copy of the text</param> 
        /// <param name="old">macro to replace</param>
        /// <param name="xnew">replacement value</param>
        /// <param name="format_string">number format for the replacement value, or empty</param>
        public static void ReplaceSpecificTextMacro(ref string tmixed, ref string tlower, string old, string xnew, string format_string)
        {
            // tlower is rebuilt from tmixed so positions in both strings line up; old must be
            // lower case to be found. Each pass replaces the first remaining match at the same
            // spot in both strings, until none is left.
            tlower = tmixed.ToLower();
            while (true)
            {
                int pos = tlower.IndexOf(old) + 1;
                if (pos == 0) break;
                string use_string;
                // With a format string the replacement is parsed as a number and formatted, so
                // xnew must then be numeric text.
                if (string.IsNullOrEmpty(format_string))
                    use_string = xnew;
                else
                    use_string = Strings.Format(double.Parse(xnew), format_string);
                int macroLength = old.Length;
                // The four branches splice the value into the middle, at the end, at the start, or
                // as the whole text: "File: \filename" with value run1 becomes "File: run1".
                if (pos > 1 && pos + macroLength <= tmixed.Length)
                {
                    tmixed = tmixed.Substring(0, pos - 1) + use_string + tmixed.Substring(pos + macroLength - 1);
                    tlower = tlower.Substring(0, pos - 1) + use_string.ToLower() + tlower.Substring(pos + macroLength - 1);
                }
                else if (pos > 1)
                {
                    tmixed = tmixed.Substring(0, pos - 1) + use_string;
                    tlower = tlower.Substring(0, pos - 1) + use_string.ToLower();
                }
                else if (pos + macroLength <= tmixed.Length)
                {
                    tmixed = use_string + tmixed.Substring(pos + macroLength - 1);
                    tlower = use_string.ToLower() + tlower.Substring(pos + macroLength - 1);
                }
                else
                {
                    tmixed = use_string;
                    tlower = use_string.ToLower();
                }
            }
        } // end replace

        internal static bool IsReplaceMacroLast(string macroName)
        {
            // These are the nine names that ReplaceTextMacrosThatDoNotRequireFittingModel
            // replaces, so the other pass leaves them for it.
            switch (macroName.ToLower())
            {
                    case "date":
                    case "time":
                    case "longdate":
                    case "longtime":
                    case "filename":
                    case "longfilename":
                    case "datafilename":
                    case "longdatafilename":
                    case "datatablename":
                        return true;
                    default:
                        return false;
            }
        }

        internal static void ReplaceTextMacrosThatDoNotRequireFittingModel(ref string t, ref string tlower)
        {
            // macros to be handled //
            // the lower case is the standard version of the macro
            tlower = t.ToLower();
            // Each macro is searched in the lowercased text, so any case in the title matches;
            // every replacement also updates tlower for the next test.
            if (tlower.IndexOf(@"\date") + 1 > 0)
            {
                ReplaceSpecificTextMacro(ref t, ref tlower, @"\date", SDate(), "");
            }
            if (tlower.IndexOf(@"\time") + 1 > 0)
            {
                ReplaceSpecificTextMacro(ref t, ref tlower, @"\time", STime(), "");
            }
            if (tlower.IndexOf(@"\longdate") + 1 > 0)
            {
                ReplaceSpecificTextMacro(ref t, ref tlower, @"\longdate", LDate(), "");
            }
            if (tlower.IndexOf(@"\longtime") + 1 > 0)
            {
                ReplaceSpecificTextMacro(ref t, ref tlower, @"\longtime", LTime(), "");
            }
            if (tlower.IndexOf(@"\filename") + 1 > 0)
            {
                ReplaceSpecificTextMacro(ref t, ref tlower, @"\filename", SProjectName(), "");
            }
            if (tlower.IndexOf(@"\longfilename") + 1 > 0)
            {
                ReplaceSpecificTextMacro(ref t, ref tlower, @"\longfilename", LProjectName(), "");
            }
            if (tlower.IndexOf(@"\datafilename") + 1 > 0)
            {
                // The data file macros read the current group's database info from
                // CPublicVariables.dbGraphics; the short form keeps only the name part from
                // CPathDivide.
                CPathDivide pd = new CPathDivide(CPublicVariables.dbGraphics.ag[ADRAW.gCurrentGroup].Dbci.FileName);
                ReplaceSpecificTextMacro(ref t, ref tlower, @"\datafilename", pd.NameOnly, "");
            }
            if (tlower.IndexOf(@"\longdatafilename") + 1 > 0)
            {
                
                ReplaceSpecificTextMacro(ref t, ref tlower, @"\longdatafilename", CPublicVariables.dbGraphics.ag[ADRAW.gCurrentGroup].Dbci.FileName, "");
            }
            if (tlower.IndexOf(@"\datatablename") + 1 > 0)
            {
                ReplaceSpecificTextMacro(ref t, ref tlower, @"\datatablename", LD.DbfileModuleCommon.RemoveTrailingPunctuation(CPublicVariables.dbGraphics.ag[ADRAW.gCurrentGroup].Dbci.TableName), "");
            }
        }

        static string  SDate()
        {
            
            try
            {
                // Formats ADRAW.CaptionDateTime; if that throws, the no-date text from Rr.Xr is
                // returned instead.
                return ADRAW.CaptionDateTime.ToShortDateString();
            }
            catch
            {
                return Rr.Xr("415_No file date");
            }
        }

        static string LDate()
        {
            
            try
            {
                return ADRAW.CaptionDateTime.ToLongDateString();
            }
            catch
            {
                return Rr.Xr("415_No file date");
            }
        }

        static string STime()
        {
            try
            {
                return ADRAW.CaptionDateTime.ToShortTimeString();
            }
            catch
            {
                return Rr.Xr("416_No file time");
            }
        }

        static string LTime()
        {
            try
            {
                return ADRAW.CaptionDateTime.ToLongTimeString();
            }
            catch
            {
                return Rr.Xr("416_No file time");
            }
        }

        static string LProjectName()
        {
            // A null or empty project name shows the no-name text instead.
            string ret_val = string.IsNullOrEmpty(ADRAW.project_name) ? Rr.Xr("417_No file name") : ADRAW.project_name;
            return ret_val;
        }

        static string SProjectName()
        {
           return string.IsNullOrEmpty(ADRAW.short_project_name) ? Rr.Xr("417_No file name") :ADRAW.short_project_name;
         }
    }
}
