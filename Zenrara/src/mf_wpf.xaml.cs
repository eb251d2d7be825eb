/*
 * Keeps the syntax editor's text in step with the path diagram, and applies the colour and style
 * settings used to highlight that text. SyntaxMatchesPathDiagram compares the parsed syntax with
 * lists of diagram elements in both directions and links each syntax element to its diagram
 * partner. When they match, UpdateSyntaxToMatchPD rewrites only the parameter text in place, at
 * offsets recorded by the parser. CopyPathDiagramToSynTaxStartFresh instead builds the whole text
 * from the diagram. For highlighting, saved settings in CSyntaxHighlight.HStyles are copied into
 * the editor's ambient style registry, and NewTheme fills those settings from a theme before
 * reapplying them.
 */
using ActiproSoftware.Text;
using ActiproSoftware.Text.Lexing;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;
using ClassLibrary1;
using Zenrara.TestLexer;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Media;

namespace Zenrara
{
    public partial class Wpf_Mform : System.Windows.Window
    {
        /// <summary>
        /// Visits every diagram object, numbered from 1 through ADRAW.NObjects. For each exogenous
        /// variable, covariance, path, or endogenous variable (the last only when means and
        /// intercepts are on), it finds the parsed syntax elements that match the object and
        /// overwrites their parameter text with the object's Value1 or Value2. Nothing else in the
        /// text is changed. Text is written only where the parser recorded a parameter offset and
        /// length.
        /// </summary>
        void UpdateSyntaxToMatchPD(CParsedSyntax aParsedSyntax)
        {

            // Captured once, before any edit. Every offset the parser recorded refers to this
            // text, so each offset is translated from this snapshot to the current one just before
            // it is used. Each replacement can shift later text. For example, turning "(a)" into
            // "(alpha)" moves every later offset four characters to the right.
            ITextSnapshot snapshot = editor.Document.CurrentSnapshot;

            // Set when an exogenous variable's output value splits into two non-empty parts. It is
            // never reset inside the loop, so the endogenous branch sees it as true for every
            // object visited after that point.
            bool iChecked = false;

            for (int iObject = 1; iObject <= ADRAW.NObjects; iObject++)
            {
                //Exogenous Variables
                if (ADRAW.Objects[iObject].IsExogenousVariable())
                {
                    // Only variables written explicitly in the syntax are edited. Implicit ones
                    // have no parameter text to replace, which is why SyntaxMatchesPathDiagram
                    // rejects implicit variables that carry constraints.
                    foreach (MiniVariable i in aParsedSyntax.Variables)
                    {
                        if (i.ExplicitInSyntax)
                        {
                            if (VariablesMatch(i, ADRAW.Objects[iObject]))
                            {
                                // Inclusive tracking keeps the offset attached to text inserted
                                // exactly at it. The second parameter's offset is translated
                                // separately, after the first replacement has already changed the
                                // text.
                                TextSnapshotOffset my_original_offset_date1 = new TextSnapshotOffset(snapshot, i.M.Parameter1Offset);
                                TextSnapshotOffset my_current_offset_date1 = my_original_offset_date1.TranslateTo(editor.Document.CurrentSnapshot, TextOffsetTrackingMode.Inclusive);

                                TextSnapshotOffset my_original_offset_date2 = new TextSnapshotOffset(snapshot, i.M.Parameter2Offset);
                                // With means and intercepts on, an exogenous variable carries two
                                // parameters. s2 is the mean, written first, and s1 is the
                                // variance, matching the " (mean), (variance)" form built below
                                // and in CopyPathDiagramToSynTaxStartFresh.
                                if (TestLexer.SyntaxCompletion.MeansAndIntercepts())
                                {
                                    string s2 = ADRAW.Objects[iObject].Value2;
                                    string s1 = ADRAW.Objects[iObject].Value1;

                                    if (GRAPHOUT.ShowingOutputPD())
                                    {
                                        // In the output view, Value1 holds both estimates in one
                                        // string. The first part becomes the mean and the second
                                        // part becomes the variance. iChecked records that both
                                        // parts had content.
                                        string[] s = SplitLocalized(ADRAW.Objects[iObject].Value1);
                                        if (!string.IsNullOrEmpty(s[0].Trim()) && !string.IsNullOrEmpty(s[1].Trim()))
                                        {
                                            iChecked = true;
                                        }
                                        s2 = s[0];
                                        s1 = s[1].Trim();
                                    }

                                    // When the parameter already sits in parentheses, each value
                                    // replaces exactly its recorded span. The second span is
                                    // translated only now, so it reflects the length change made
                                    // by the first replacement.
                                    if (i.M.Parameter1ParenPresent)
                                    {
                                        EditorReplaceText(my_current_offset_date1, i.M.Parameter1Length, s1);
                                        EditorReplaceText(my_original_offset_date2.TranslateTo(editor.Document.CurrentSnapshot, TextOffsetTrackingMode.Inclusive), i.M.Parameter2Length, s2);
                                    }
                                    else
                                    {
                                        // When no parentheses exist yet, the full " (mean),
                                        // (variance)" text goes at the first parameter's position.
                                        // If both values are empty nothing is inserted, so no
                                        // empty parentheses are added.
                                        if (!string.IsNullOrEmpty(s1) || !string.IsNullOrEmpty(s2))
                                        {
                                            EditorReplaceText(my_current_offset_date1, i.M.Parameter1Length, " (" + s2 + "), (" + s1 + ")");
                                        }
                                    }

                                }
                                else
                                {
                                    // Without means and intercepts, only Value1 (the variance) is
                                    // written, either into the existing parentheses or as a new "
                                    // (value)".
                                    if (i.M.Parameter1ParenPresent)
                                    {
                                        EditorReplaceText(my_current_offset_date1, i.M.Parameter1Length, ADRAW.Objects[iObject].Value1);
                                    }
                                    else
                                    {
                                        if (ADRAW.Objects[iObject].Value1 != "")
                                        {
                                            EditorReplaceText(my_current_offset_date1, i.M.Parameter1Length, " (" + ADRAW.Objects[iObject].Value1 + ")");
                                        }
                                    }
                                }
                            }
                        }

                    }
                }



                //Covariances
                else if (ADRAW.Objects[iObject].IsCovariance())
                {
                    // Covariances follow the same pattern as variables but with a single
                    // parameter. The leading space in " (" places the value after the pair of
                    // names, as in "a <> b (v)".
                    foreach (MiniElement i in aParsedSyntax.Covariances)
                    {
                        if (CovariancesMatch(i, ADRAW.Objects[iObject]))
                        {
                            TextSnapshotOffset my_original_offset_date1 = new TextSnapshotOffset(snapshot, i.Parameter1Offset);
                            TextSnapshotOffset my_current_offset_date1 = my_original_offset_date1.TranslateTo(editor.Document.CurrentSnapshot, TextOffsetTrackingMode.Inclusive);

                            if (i.Parameter1ParenPresent)
                            {
                                EditorReplaceText(my_current_offset_date1, i.Parameter1Length, ADRAW.Objects[iObject].Value1);
                            }
                            else
                            {
                                if (ADRAW.Objects[iObject].Value1 != "")
                                {
                                    EditorReplaceText(my_current_offset_date1, i.Parameter1Length, " (" + ADRAW.Objects[iObject].Value1 + ")");
                                }
                            }

                        }
                    }
                }

                //Regression Weights
                else if (ADRAW.Objects[iObject].IsPath())
                {
                    foreach (MiniElement i in aParsedSyntax.RegressionWeights)
                    {
                        if (RegressionWeightsMatch(i, ADRAW.Objects[iObject]))
                        {
                            TextSnapshotOffset my_original_offset_date1 = new TextSnapshotOffset(snapshot, i.Parameter1Offset);
                            TextSnapshotOffset my_current_offset_date1 = my_original_offset_date1.TranslateTo(editor.Document.CurrentSnapshot, TextOffsetTrackingMode.Inclusive);

                            if (i.Parameter1ParenPresent)
                            {
                                EditorReplaceText(my_current_offset_date1, i.Parameter1Length, ADRAW.Objects[iObject].Value1);
                            }
                            else
                            {
                                if (ADRAW.Objects[iObject].Value1 != "")
                                {
                                    // For a regression weight the value comes before the predictor
                                    // name, so the inserted text has a trailing space instead:
                                    // "(v) x".
                                    EditorReplaceText(my_current_offset_date1, i.Parameter1Length, "(" + ADRAW.Objects[iObject].Value1 + ") ");
                                }
                            }
                        }
                    }
                }
                else if (ADRAW.Objects[iObject].IsEndogenousVariable() && TestLexer.SyntaxCompletion.MeansAndIntercepts())
                {
                    //Endogenous Variables
                    foreach (MiniVariable i in aParsedSyntax.Variables)
                    {
                        // For endogenous variables the second parameter is edited, which is the
                        // intercept slot.
                        if (i.ExplicitInSyntax)
                        {
                            if (VariablesMatch(i, ADRAW.Objects[iObject]))
                            {
                                System.Console.WriteLine("here");
                                TextSnapshotOffset my_original_offset_date2 = new TextSnapshotOffset(snapshot, i.M.Parameter2Offset);
                                TextSnapshotOffset my_current_offset_date2 = my_original_offset_date2.TranslateTo(editor.Document.CurrentSnapshot, TextOffsetTrackingMode.Inclusive);
                                // In the output view, Value1 is written. Into existing parentheses
                                // it is written only after an exogenous split produced two
                                // non-empty parts. Outside the output view, Value2 is written.
                                if (GRAPHOUT.ShowingOutputPD())
                                {
                                    if (i.M.Parameter2ParenPresent)
                                    {
                                        if (iChecked)
                                        {
                                            EditorReplaceText(my_current_offset_date2, i.M.Parameter2Length, ADRAW.Objects[iObject].Value1);
                                        }
                                    }
                                    else
                                    {
                                        if (ADRAW.Objects[iObject].Value1 != "")
                                        {
                                            EditorReplaceText(my_current_offset_date2, i.M.Parameter2Length, " (" + ADRAW.Objects[iObject].Value1 + ")");
                                        }
                                    }
                                }
                                else
                                {
                                    if (i.M.Parameter2ParenPresent)
                                    {
                                        EditorReplaceText(my_current_offset_date2, i.M.Parameter2Length, ADRAW.Objects[iObject].Value2);
                                    }
                                    else
                                    {
                                        if (ADRAW.Objects[iObject].Value2 != "")
                                        {
                                            EditorReplaceText(my_current_offset_date2, i.M.Parameter2Length, " (" + ADRAW.Objects[iObject].Value2 + ")");
                                        }
                                    }
                                }

                            }
                        }

                    }
                }
            }
        }

        /// <summary>
        /// Reads the current text at the translated offset and replaces it only when it differs, so
        /// writing an unchanged value makes no document change. With a length of 0 the read gives
        /// an empty string, so any non-empty value is inserted and an empty value does nothing.
        /// </summary>
        void EditorReplaceText(TextSnapshotOffset translatedOffset, int length, string value)
        {
            string previousText = editor.Document.CurrentSnapshot.GetSubstring(translatedOffset.Offset, length);
            if (previousText != value)
            {
                editor.Document.ReplaceText(TextChangeTypes.Replace, translatedOffset.Offset, length, value);
            }
        }

        /// <summary>
        /// Same as the overload above, but the offset must already refer to the current snapshot,
        /// because no translation is done here.
        /// </summary>
        void EditorReplaceText(int offset, int length, string value)
        {
            string previousText = editor.Document.CurrentSnapshot.GetSubstring(offset, length);
            if (previousText != value)
            {
                editor.Document.ReplaceText(TextChangeTypes.Replace, offset, length, value);
            }
        }


        
        /// <summary>
        /// Does nothing. Its callers pass strings that label why a check returns, and those strings
        /// are discarded.
        /// </summary>
        void Comment(string s)
        {
        }


        /// <summary>
        /// Returns true only when the syntax and diagram contain the same regression weights,
        /// covariances and variables, ignoring parameter values. Each category is checked both
        /// ways. Every diagram element must link to a syntax element through MatchingElementInPD,
        /// and then every syntax element must have been linked. The second check treats any element
        /// with a null link as unmatched. If two syntax elements match one diagram element, only
        /// the first is linked, so the duplicate stays null and the result is false.
        /// </summary>
        bool SyntaxMatchesPathDiagram(CParsedSyntax aParsedSyntax, List<PDElement> regressionWeightsInPD, List<PDElement> covariancesInPD, List<PDElement> variablesInPD)
        {
            Comment("Does the syntax match the path diagram except for parameter names/values?");


            // A null parse tree means there is either no syntax text or the text has errors, so no
            // structural match is possible.
            if (aParsedSyntax.Ast == null)
            {
                Comment("No match becuase there is no existing syntax text or there are syntax errors");
                return false;
            }
            bool match;
            // The first syntax element that matches is linked and the search stops. The link is
            // kept even if a later category fails and the method returns false.
            foreach (PDElement i in regressionWeightsInPD)
            {
                match = false;
                foreach (MiniElement j in aParsedSyntax.RegressionWeights)
                {
                    if (RegressionWeightsMatch(j, i))
                    {
                        j.MatchingElementInPD = i;
                        match = true;
                        break;
                    }
                }
                if (!match)
                {
                    Comment("No match because a PD regression weight is not in the existing syntax.");
                    return false;
                }
            }

            // Any syntax regression weight left unlinked has no diagram counterpart.
            foreach (MiniElement j in aParsedSyntax.RegressionWeights)
            {
                if (j.MatchingElementInPD == null)
                {
                    Comment("No match because a regression weight in syntax is not in the path diagram.");
                    return false;
                }
            }

            foreach (PDElement i in covariancesInPD)
            {
                match = false;
                foreach (MiniElement j in aParsedSyntax.Covariances)
                {
                    if (CovariancesMatch(j, i))
                    {
                        j.MatchingElementInPD = i;
                        match = true;
                        break;
                    }
                }
                if (!match)
                {
                    Comment("No match because a PD covariance is not in the existing syntax.");
                    return false;
                }
            }

            foreach (MiniElement j in aParsedSyntax.Covariances)
            {
                if (j.MatchingElementInPD == null)
                {
                    Comment("No match because a covariance in syntax is not in the path diagram.");
                    return false;
                }
            }

            // The variable loop links a diagram element to the first matching parsed variable,
            // whether or not that variable is explicit in the syntax.
            foreach (PDElement i in variablesInPD)
            {
                match = false;
                foreach (MiniVariable j in aParsedSyntax.Variables)
                {
                    if (VariablesMatch(j, i))
                    {
                        j.M.MatchingElementInPD = i;
                        match = true;
                        break;
                    }
                }
                if (!match)
                {
                    Comment("No match because a PD exogenous variable [" + i.NameOrCaption + "] is not in the existing syntax.");
                    return false;
                }
            }

            foreach (MiniVariable j in aParsedSyntax.Variables)
            {
                if (j.M.MatchingElementInPD == null)
                {
                    Comment("No match because an exogenous variable [" + j.M.Variable1 + "] in syntax is not in the path diagram.");
                    return false;
                }
            }

            // Outside the output view, an implicit variable whose diagram variance (Value1) or
            // mean (Value2) constraint is non-empty causes a mismatch. UpdateSyntaxToMatchPD edits
            // only explicit variables, so there would be no text for the constraint to go into.
            if (!GRAPHOUT.ShowingOutputPD())
            {
                foreach (MiniVariable j in aParsedSyntax.Variables)
                {
                    if (!j.ExplicitInSyntax)
                    {
                        if (j.M.MatchingElementInPD != null && j.M.MatchingElementInPD.Value1 != "")
                        {
                            Comment("The exogenous variable [" + j.M.Variable1 + "] is not explicit in syntax, but its variance has the constraint [" + j.M.MatchingElementInPD.Value1 + "]");
                            return false;
                        }
                        if (TestLexer.SyntaxCompletion.MeansAndIntercepts() && j.M.MatchingElementInPD != null && j.M.MatchingElementInPD.Value2 != "")
                        {
                            Comment("The exogenous variable [" + j.M.Variable1 + "] is not explicit in syntax, but its mean has the constraint [" + j.M.MatchingElementInPD.Value2 + "]");
                            return false;
                        }
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// With the asterisk preference the result is "", giving "(v)*x". Without it the result is
        /// " ", giving "(v) x".
        /// </summary>
        string SpaceForMultiplication()
        {
            return ADRAW.global_SyntaxPreferAsterisk ? "" : " ";
        }

        
        /// <summary>
        /// Replaces the editor text with syntax built from the diagram in three blocks: regression
        /// equations grouped by dependent variable, one covariance per line, then variable lines.
        /// Each block is separated from the one before by a blank line, and there is no leading
        /// blank line when the earlier blocks are empty.
        /// </summary>
        void CopyPathDiagramToSynTaxStartFresh(List<PDElement> regressionWeightsInPD, List<PDElement> covariancesInPD, List<PDElement> exogenousVariablesInPD)
        {
            bool forgotten = false;

            StringBuilder sb = new StringBuilder();

            for (int i = 0; i < regressionWeightsInPD.Count; i++)
            {
                // A new equation starts when the dependent variable's name differs from the
                // previous one, ignoring case. The list must keep each dependent's weights
                // adjacent, otherwise that dependent gets more than one equation. For example, y←a
                // with value "p", y←b with no value, and the plus preference give "y = (p) a + b".
                if (i == 0 || regressionWeightsInPD[i].Variable2.NameOrCaption.ToLower() != regressionWeightsInPD[i - 1].Variable2.NameOrCaption.ToLower())
                {
                    if (i > 0)
                    {
                        sb.AppendLine();
                    }
                    sb.Append(regressionWeightsInPD[i].Variable2.NameOrCaption + " = ");
                    if (TestLexer.SyntaxCompletion.MeansAndIntercepts())
                    {
                        // With means and intercepts on, each equation begins with the dependent's
                        // intercept as "(Value2) + ". When Value2 is empty this is written as
                        // "()".
                        sb.Append("(" + regressionWeightsInPD[i].Variable2.Value2 + ") + ");
                    }
                }
                else
                {
                    if (ADRAW.global_SyntaxPreferPlus)
                    {
                        sb.Append(" + ");
                    }
                    else
                    {
                        sb.Append(" ");
                    }
                }

                string value = regressionWeightsInPD[i].Value1.Trim();
                // Parentheses are written when the weight has a value, or, when the parentheses
                // preference is set, as an empty "()".
                if (!string.IsNullOrEmpty(value) || ADRAW.global_SyntaxPreferParentheses)
                {
                    sb.Append("(" + value + ")" + SpaceForMultiplication());
                    if (ADRAW.global_SyntaxPreferAsterisk)
                    {
                        sb.Append("*" + SpaceForMultiplication());
                    }
                }
                sb.Append(regressionWeightsInPD[i].Variable1.NameOrCaption);
            }
            // Ends the last equation, so the covariance block starts on a fresh line.
            if (sb.Length > 0)
            {
                sb.AppendLine();
            }

            // True only when equations were written. In that case the first covariance adds an
            // extra empty line, which separates the two blocks.
            bool first = sb.Length > 0;
            for (int i = 0; i < covariancesInPD.Count; i++)
            {
                if (first)
                {
                    first = false;
                    sb.AppendLine();
                }

                sb.Append(covariancesInPD[i].Variable1.NameOrCaption);
                if (ADRAW.global_SyntaxPreferAngleBrackets)
                {
                    sb.Append(" <> ");
                }
                else
                {
                    sb.Append(" ");
                }
                sb.Append(covariancesInPD[i].Variable2.NameOrCaption);
                if (ADRAW.global_SyntaxPreferParentheses || !string.IsNullOrEmpty(covariancesInPD[i].Value1.Trim()))
                {
                    sb.Append(" (" + covariancesInPD[i].Value1 + ")");
                }
                sb.AppendLine();
            }



            // Indexed by object number from 1 through NObjects, so index 0 is never used. An
            // object is marked when it is the first object (Obj1) of a regression weight or either
            // end of a covariance. An unmarked variable would not otherwise appear in the
            // generated text, so it gets its own line below even when it has no values.
            bool[] aVariableInPath = new bool[ADRAW.NObjects + 1];
            for (int iObject = 1; iObject <= ADRAW.NObjects; iObject++)
            {
                aVariableInPath[iObject] = false;
            }

            for (int i = 0; i < regressionWeightsInPD.Count; i++)
            {
                aVariableInPath[regressionWeightsInPD[i].Obj1] = true;
            }

            for (int i = 0; i < covariancesInPD.Count; i++)
            {
                aVariableInPath[covariancesInPD[i].Obj1] = true;
                aVariableInPath[covariancesInPD[i].Obj2] = true;
            }

            first = sb.Length > 0;
            for (int i = 0; i < exogenousVariablesInPD.Count; i++)
            {
                string s1 = exogenousVariablesInPD[i].Value1;
                string s2 = exogenousVariablesInPD[i].Value2;


                // In the output view with means on, Value1 holds both parts. It is split on the
                // first character of the list separator: the first part becomes the mean (s2) and
                // the second part becomes the variance (s1).
                if (GRAPHOUT.ShowingOutputPD() && TestLexer.SyntaxCompletion.MeansAndIntercepts())
                {
                    string[] sArray = s1.Split(Module1c.ParameterFormatListSeparator().ToCharArray()[0]);
                    s2 = sArray[0];
                    s1 = sArray[1];
                }
                else
                {
                }


                // A line " (mean), (variance)" is written when either value is non-empty or the
                // variable is not otherwise in the text. For example, an unmarked x with both
                // values empty and no parentheses preference gives just "x".
                if (TestLexer.SyntaxCompletion.MeansAndIntercepts())
                {
                    if (!(string.IsNullOrEmpty(s1.Trim()) && string.IsNullOrEmpty(s2.Trim())) || !aVariableInPath[exogenousVariablesInPD[i].MyIndex] || forgotten)
                    {
                        if (first)
                        {
                            first = false;
                            sb.AppendLine();
                        }

                        sb.Append(exogenousVariablesInPD[i].NameOrCaption);
                        if (!(string.IsNullOrEmpty(s1.Trim()) && string.IsNullOrEmpty(s2.Trim())) || ADRAW.global_SyntaxPreferParentheses)
                        {
                            sb.Append(" (" + s2 + ")");
                            sb.Append(", (" + s1 + ")");
                        }
                        else
                        {
                        }
                        sb.AppendLine();
                    }
                }
                else
                {
                    // Without means and intercepts a variable line is "x (v)", written under the
                    // same conditions using only the variance.
                    if (!string.IsNullOrEmpty(s1.Trim()) || !aVariableInPath[exogenousVariablesInPD[i].MyIndex] || forgotten)
                    {
                        if (first)
                        {
                            first = false;
                            sb.AppendLine();
                        }

                        sb.Append(exogenousVariablesInPD[i].NameOrCaption);
                        if (!string.IsNullOrEmpty(s1.Trim()) || ADRAW.global_SyntaxPreferParentheses)
                        {
                            sb.Append(" (" + s1 + ")");
                        }
                        else
                        {
                        }
                        sb.AppendLine();
                    }
                }
            }
            SetEditorTextAndSyntaxText(sb.ToString());

        }



        /// <summary>
        /// Applies all highlighting, gives both margins a light grey background, and hides the
        /// parse tree rows by setting their height to zero when ParseTree() is false. A
        /// configuration whose comments colour still holds the "Uninitialized" marker gets the
        /// first saved theme, which reapplies the highlighting.
        /// </summary>
        void SyntaxOnLoad()
        {


            UpdateHighlight();

            editor.SelectionMarginBackground = Brushes.LightGray;
            editor.OutliningMarginBackground = editor.SelectionMarginBackground;

            if (ClassLibrary1.Technical.ParseTree())
            {
            }
            else
            {
                GridSyntaxRowSplitter.Height = new GridLength(0);
                GridSyntaxRowParseTree.Height = new GridLength(0);
            }



            if (CConfig.ConfigZenrara.Syntax_Comments_forecolor == "Uninitialized")
            {
                NewTheme(CConfig.ConfigZenrara.SyntaxThemes[0]);
            }
        }



        /// <summary>
        /// Appends the theme without checking for an existing one, so saving the same theme twice
        /// leaves two entries.
        /// </summary>
        internal void SaveThemeToFakeRegistry(CSyntaxTheme aTheme)
        {
            CConfig.ConfigZenrara.SyntaxThemes.Add(aTheme);
        }

        /// <summary>
        /// Returns the stored setting. HS returns the editor's live style for the same entry,
        /// looked up in the ambient registry by classification type. The UpdateStyle methods copy
        /// one attribute from the stored setting to the live style.
        /// </summary>
        CSyntaxHighlight SavedHS(int styleNumber)
        {
            return CSyntaxHighlight.HStyles[styleNumber];
        }

        internal IHighlightingStyle HS(int styleNumber)
        {
            IHighlightingStyleRegistry Registry = AmbientHighlightingStyleRegistry.Instance;

            return Registry[CSyntaxHighlight.HStyles[styleNumber].ClassificationType];

        }


        internal void UpdateStyleBold(int styleNumber)
        {
            // -1 marks no style and leaves everything unchanged.
            if (styleNumber == -1)
            {
                return;
            }
            HS(styleNumber).Bold = SavedHS(styleNumber).Bold;
        }
        internal void UpdateStyleItalic(int styleNumber)
        {
            if (styleNumber == -1)
            {
                return;
            }
            HS(styleNumber).Italic = SavedHS(styleNumber).Italic;
        }
        internal void UpdateStyleBackcolor(CSyntaxHighlight.HType styleNumber)
        {
            // The enum is converted to its underlying number so it can be compared with the same
            // -1 marker that the int overloads use.
            if (System.Convert.ToInt32(styleNumber) == -1)
            {
                return;
            }
            // With UseBackColor off, the background is set to null so this style paints no
            // background of its own.
            if (SavedHS((int)styleNumber).UseBackColor)
            {
                HS((int)styleNumber).Background = Module1_wpf.WindowsMediaColorFromString(SavedHS((int)styleNumber).BackColor);
            }
            else
            {
                HS((int)styleNumber).Background = null;
            }
        }

        internal void UpdateStyleForecolor(CSyntaxHighlight.HType styleNumber)
        {
            if (System.Convert.ToInt32(styleNumber) == -1)
            {
                return;
            }

            // The same rule as the background: a colour string when it is enabled, otherwise null.
            if (SavedHS((int)styleNumber).UseForeColor)
            {
                HS((int)styleNumber).Foreground = Module1_wpf.WindowsMediaColorFromString(SavedHS((int)styleNumber).ForeColor);
            }
            else
            {
                HS((int)styleNumber).Foreground = null;
            }
        }
        internal void UpdateStyleBorder(CSyntaxHighlight.HType styleNumber)
        {
            if (System.Convert.ToInt32(styleNumber) == -1)
            {
                return;
            }

            // The stored boolean becomes either a solid border or no border. UnderlineKind below
            // follows the same rule.
            if (SavedHS((int)styleNumber).Border)
            {
                HS((int)styleNumber).BorderKind = ActiproSoftware.Windows.Controls.Rendering.LineKind.Solid;
            }
            else
            {
                HS((int)styleNumber).BorderKind = ActiproSoftware.Windows.Controls.Rendering.LineKind.None;
            }
        }
        internal void UpdateStyleUnderline(CSyntaxHighlight.HType styleNumber)
        {
            if (System.Convert.ToInt32(styleNumber) == -1)
            {
                return;
            }
            if (SavedHS((int)styleNumber).Underline)
            {
                HS((int)styleNumber).UnderlineKind = ActiproSoftware.Windows.Controls.Rendering.LineKind.Solid;
            }
            else
            {
                HS((int)styleNumber).UnderlineKind = ActiproSoftware.Windows.Controls.Rendering.LineKind.None;
            }
        }

        /// <summary>
        /// Paints the editor with the default colours and picks black or white to contrast with the
        /// background. That contrasting colour is applied to error marks, the caret, and the
        /// underline and border colour of every highlight type.
        /// </summary>
        internal void UpdateDefaultColors()
        {
            editor.Background = new SolidColorBrush(Module1_wpf.WindowsMediaColorFromString(CSyntaxHighlight.DefaultBackcolor));
            editor.Foreground = new SolidColorBrush(Module1_wpf.WindowsMediaColorFromString(CSyntaxHighlight.DefaultForecolor));

            Brush aContrastingBrush = GetContrastingBrush(CSyntaxHighlight.DefaultBackcolor);
            Color aContrastingColor = GetContrastingColor(CSyntaxHighlight.DefaultBackcolor);

            //Fix problem with red lines on statusbar (for squigly errors) that are unreadable because of dark background
            //Red lines in syntax are ok, since they are preceeded by black lines.
            try
            {
                // A failure here is shown in a message box, and the rest of the colours are still
                // applied.
                AmbientHighlightingStyleRegistry.Instance[ActiproSoftware.Text.ClassificationTypes.OtherError].Foreground = aContrastingColor;
            }
            catch (Exception e)
            {
                ClassLibrary1.Su.ErrorMessageBox("Temporary" + System.Environment.NewLine + System.Environment.NewLine + e.Message + System.Environment.NewLine + System.Environment.NewLine + e.StackTrace);
            }


            editor.CaretBrush = aContrastingBrush;


            // Covers every HType value, so each style's underline and border stay readable against
            // the current background.
            foreach (CSyntaxHighlight.HType value in Enum.GetValues(typeof(CSyntaxHighlight.HType)))
            {
                HS((int)value).UnderlineColor = aContrastingColor;
                HS((int)value).BorderColor = aContrastingColor;
            }

        }

        /// <summary>
        /// GetBrightness gives HSL lightness from 0 to 1. A white background gives 1.0, so the
        /// result is black. Navy (0,0,128) gives about 0.25, so the result is white.
        /// </summary>
        private Brush GetContrastingBrush(string colorString)
        {
            System.Drawing.Color c = Module1_wpf.DrawingColorFromString(colorString);
            return c.GetBrightness() > 0.5 ? Brushes.Black : Brushes.White;
        }

        private Color GetContrastingColor(string colorString)
        {
            System.Drawing.Color c = Module1_wpf.DrawingColorFromString(colorString);
            return c.GetBrightness() > 0.5 ? Colors.Black : Colors.White;
        }


        /// <summary>
        /// Reads whether latent highlighting is enabled and passes that flag to the document's
        /// CustomClassificationTagger, when one is stored in the document properties. The flag is
        /// assigned only when it changes. The latent style's attributes are then copied in. The
        /// other UpdateHighlight methods for individual categories follow this same pattern.
        /// </summary>
        internal void UpdateHighlightLatent()
        {
            bool iChecked = CSyntaxHighlight.HStyles[(int)CSyntaxHighlight.HType.HIGHLIGHT_LATENT].IsHighlighted();


            CustomClassificationTagger aCustomClassificationTagger;
            if (ADRAW.mf_wpf.editor != null)
            {
                if (((ActiproSoftware.Text.ICodeDocument)(ADRAW.mf_wpf.editor.Document)).Properties.TryGetValue(typeof(CustomClassificationTagger), out aCustomClassificationTagger))
                {
                    if (aCustomClassificationTagger.HighlightLatentVariables != iChecked)
                    {
                        aCustomClassificationTagger.HighlightLatentVariables = iChecked;
                    }
                }
            }

            UpdateHighlight(CSyntaxHighlight.HType.HIGHLIGHT_LATENT);
        }

        /// <summary>
        /// Same steps as the latent version, for unique variables.
        /// </summary>
        internal void UpdateHighlightUnique()
        {
            bool iChecked = CSyntaxHighlight.HStyles[(int)CSyntaxHighlight.HType.HIGHLIGHT_UNIQUE].IsHighlighted();

            CustomClassificationTagger aCustomClassificationTagger;
            if (ADRAW.mf_wpf.editor != null)
            {
                if (((ActiproSoftware.Text.ICodeDocument)(ADRAW.mf_wpf.editor.Document)).Properties.TryGetValue(typeof(CustomClassificationTagger), out aCustomClassificationTagger))
                {
                    if (aCustomClassificationTagger.HighlightUniqueVariables != iChecked)
                    {
                        aCustomClassificationTagger.HighlightUniqueVariables = iChecked;
                    }
                }
            }

            UpdateHighlight(CSyntaxHighlight.HType.HIGHLIGHT_UNIQUE);

        }

        /// <summary>
        /// Same steps as the latent version, for observed variables.
        /// </summary>
        internal void UpdateHighlightObserved()
        {
            bool iChecked = CSyntaxHighlight.HStyles[(int)CSyntaxHighlight.HType.HIGHLIGHT_OBSERVED].IsHighlighted();

            CustomClassificationTagger aCustomClassificationTagger;
            if (ADRAW.mf_wpf.editor != null)
            {
                if (((ActiproSoftware.Text.ICodeDocument)(ADRAW.mf_wpf.editor.Document)).Properties.TryGetValue(typeof(CustomClassificationTagger), out aCustomClassificationTagger))
                {
                    if (aCustomClassificationTagger.HighlightObservedVariables != iChecked)
                    {
                        aCustomClassificationTagger.HighlightObservedVariables = iChecked;
                    }
                }
            }

            UpdateHighlight(CSyntaxHighlight.HType.HIGHLIGHT_OBSERVED);
        }

        /// <summary>
        /// Asks the tagger, if one is registered on the document, to classify all the text again.
        /// Nothing happens when the editor or the tagger is missing.
        /// </summary>
        internal void ReclassifyEntireDocument()
        {
            CustomClassificationTagger aCustomClassificationTagger;
            if (ADRAW.mf_wpf.editor != null)
            {
                if (((ActiproSoftware.Text.ICodeDocument)(ADRAW.mf_wpf.editor.Document)).Properties.TryGetValue(typeof(CustomClassificationTagger), out aCustomClassificationTagger))
                {
                    aCustomClassificationTagger.ReclassifyEntireDocument();
                }
            }
        }


        /// <summary>
        /// Same steps as the latent version, for matching strings.
        /// </summary>
        internal void UpdateHighlightMatching()
        {
            bool iChecked = CSyntaxHighlight.HStyles[(int)CSyntaxHighlight.HType.HIGHLIGHT_MATCHING].IsHighlighted();
            CustomClassificationTagger aCustomClassificationTagger;
            if (ADRAW.mf_wpf.editor != null)
            {
                if (((ActiproSoftware.Text.ICodeDocument)(ADRAW.mf_wpf.editor.Document)).Properties.TryGetValue(typeof(CustomClassificationTagger), out aCustomClassificationTagger))
                {
                    if (aCustomClassificationTagger.HighlightMatching != iChecked)
                    {
                        aCustomClassificationTagger.HighlightMatching = iChecked;
                    }
                }
            }
            UpdateHighlight(CSyntaxHighlight.HType.HIGHLIGHT_MATCHING);
        }

        /// <summary>
        /// Same steps as the latent version, for parameters.
        /// </summary>
        internal void UpdateHighlightParameters()
        {
            bool iChecked = CSyntaxHighlight.HStyles[(int)CSyntaxHighlight.HType.HIGHLIGHT_PARAMETERS].IsHighlighted();
            CustomClassificationTagger aCustomClassificationTagger;
            if (ADRAW.mf_wpf.editor != null)
            {
                if (((ActiproSoftware.Text.ICodeDocument)(ADRAW.mf_wpf.editor.Document)).Properties.TryGetValue(typeof(CustomClassificationTagger), out aCustomClassificationTagger))
                {
                    if (aCustomClassificationTagger.HighlightParameters != iChecked)
                    {
                        aCustomClassificationTagger.HighlightParameters = iChecked;
                    }
                }
            }
            UpdateHighlight(CSyntaxHighlight.HType.HIGHLIGHT_PARAMETERS);
        }


        /// <summary>
        /// Comments have no tagger flag, so only their style attributes are copied.
        /// </summary>
        internal void UpdateHighlightComments()
        {
            UpdateHighlight(CSyntaxHighlight.HType.HIGHLIGHT_COMMENTS);
        }


        /// <summary>
        /// Default colours go first, so the contrasting underline and border colours are in place
        /// before each category copies its own attributes.
        /// </summary>
        internal void UpdateHighlight()
        {
            UpdateDefaultColors();
            UpdateHighlightLatent();
            UpdateHighlightObserved();
            UpdateHighlightMatching();
            UpdateHighlightParameters();
            UpdateHighlightUnique();
            UpdateHighlightComments();
        }

        /// <summary>
        /// Copies all six stored attributes of one style into the live style.
        /// </summary>
        internal void UpdateHighlight(CSyntaxHighlight.HType styleNumber)
        {
            UpdateStyleBackcolor(styleNumber);
            UpdateStyleBold((int)styleNumber);
            UpdateStyleBorder(styleNumber);
            UpdateStyleForecolor(styleNumber);
            UpdateStyleItalic((int)styleNumber);
            UpdateStyleUnderline(styleNumber);
        }




        /// <summary>
        /// Copies default colours into CSyntaxHighlight, then copies the theme's fore and back
        /// colours into HStyles positions 0 through 5, in the order latent, unique, observed,
        /// parameters, matching, comments. Bold, italic and the other attributes keep their current
        /// values. Everything is then reapplied through UpdateHighlight.
        /// </summary>
        internal void NewTheme(CSyntaxTheme aTheme)
        {
            //Terminology: "Theme" is a set of colors applied to a set of Syntax categories.

            CSyntaxHighlight.DefaultBackcolor = aTheme.DefaultBackColor;
            CSyntaxHighlight.DefaultForecolor = aTheme.DefaultForeColor;

            CSyntaxHighlight aCSyntaxHighlight = CSyntaxHighlight.HStyles[0];
            aCSyntaxHighlight.ForeColor = aTheme.LatentForeColor;
            aCSyntaxHighlight.BackColor = aTheme.LatentBackColor;

            aCSyntaxHighlight = CSyntaxHighlight.HStyles[1];
            aCSyntaxHighlight.ForeColor = aTheme.UniqueForeColor;
            aCSyntaxHighlight.BackColor = aTheme.UniqueBackColor;

            aCSyntaxHighlight = CSyntaxHighlight.HStyles[2];
            aCSyntaxHighlight.ForeColor = aTheme.ObservedForeColor;
            aCSyntaxHighlight.BackColor = aTheme.ObservedBackColor;

            aCSyntaxHighlight = CSyntaxHighlight.HStyles[3];
            aCSyntaxHighlight.ForeColor = aTheme.ParametersForeColor;
            aCSyntaxHighlight.BackColor = aTheme.ParametersBackColor;

            aCSyntaxHighlight = CSyntaxHighlight.HStyles[4];
            aCSyntaxHighlight.ForeColor = aTheme.MatchingForeColor;
            aCSyntaxHighlight.BackColor = aTheme.MatchingBackColor;

            aCSyntaxHighlight = CSyntaxHighlight.HStyles[5];
            aCSyntaxHighlight.ForeColor = aTheme.CommentsForeColor;
            aCSyntaxHighlight.BackColor = aTheme.CommentsBackColor;

            ADRAW.mf_wpf.UpdateHighlight();


        }


        void Editor_ViewSelectionChanged(object sender, EditorViewSelectionEventArgs e)
        {
            // The busy flag stops a reclassification inside this handler from running the handler
            // again.
            if (editor_ViewSelectionChanged_Busy)
            {
                return;
            }

            editor_ViewSelectionChanged_Busy = true;
            try
            {


                // Acts only when the caret is, or was, away from character 0. The first time this
                // happens, highlighting of matched strings is switched on and the whole document
                // is reclassified. The static flag stays on afterwards, so later moves do nothing.
                if (e.PreviousCaretPosition.Character != 0 || e.CaretPosition.Character != 0)
                {
                    if (!CSyntaxHighlight.AllowHighlightingMatchedStrings)
                    {
                        CSyntaxHighlight.AllowHighlightingMatchedStrings = true;
                        ReclassifyEntireDocument();
                    }
                }
            }
            finally
            {
                editor_ViewSelectionChanged_Busy = false;
            }
        }




        /// <summary>
        /// Returns true when there are errors, showing a message first. The underlying check
        /// returns true when the syntax is OK, so the result is inverted.
        /// </summary>
        internal bool AreThereSyntaxErrors()
        {
            bool aboolean = Zenrara.Wpf_Mform.CParsedSyntax.RecheckIsSyntaxOK();
            if (!aboolean)
            {
                Su.WinformsErrorMessageBox(Rr.Xr("11620_You can't perform this action right now because there are syntax errors."));
            }
            return !aboolean;
        }

        /// <summary>
        /// The setter detaches Tick from the old timer before attaching it to the new one, so only
        /// the current timer calls Timer2_Tick. Synchronized locks this instance during the swap.
        /// </summary>
        private System.Windows.Forms.Timer Timer2
        {
            get { return _timer2; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                if (_timer2 != null)
                {
                    _timer2.Tick -= new System.EventHandler(this.Timer2_Tick);
                }

                _timer2 = value;
                if (_timer2 != null)
                {
                    _timer2.Tick += new System.EventHandler(this.Timer2_Tick);
                }
            }
        }


        /// <summary>
        /// Handles the Created, Deleted and Renamed events the same way, so replacing or clearing
        /// the watcher stops the old one from calling these handlers.
        /// </summary>
        internal System.IO.FileSystemWatcher TheFileSystemWatcher
        {
            get { return _TheFileSystemWatcher; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                if (_TheFileSystemWatcher != null)
                {
                    _TheFileSystemWatcher.Created -= new System.IO.FileSystemEventHandler(this.TheFileSystemWatcher_Created);
                    _TheFileSystemWatcher.Deleted -= new System.IO.FileSystemEventHandler(this.TheFileSystemWatcher_Deleted);
                    _TheFileSystemWatcher.Renamed -= new System.IO.RenamedEventHandler(this.TheFileSystemWatcher_Renamed);
                }

                _TheFileSystemWatcher = value;
                if (_TheFileSystemWatcher != null)
                {
                    _TheFileSystemWatcher.Created += new System.IO.FileSystemEventHandler(this.TheFileSystemWatcher_Created);
                    _TheFileSystemWatcher.Deleted += new System.IO.FileSystemEventHandler(this.TheFileSystemWatcher_Deleted);
                    _TheFileSystemWatcher.Renamed += new System.IO.RenamedEventHandler(this.TheFileSystemWatcher_Renamed);
                }
            }
        }



        void Window_Loaded(object sender, RoutedEventArgs e)
        {

        }


    }
}
