/*
 * Copies parameter values from the global element table `MGlobal.glbPDElements` into the text of
 * `syntaxEditor`, at positions recorded in the `ChartCanvas_kt` passed to `doUpdateDocument`. Each
 * recorded position is an offset into the document as it stood when the update began. Before each
 * edit it is translated forward to the current snapshot, because every earlier replacement can
 * shift later text. Elements are sorted by kind: exogenous variables, covariances, regression
 * paths, and endogenous variables (the last only when standardized output is requested).
 * `ReplaceSubstringIfNeeded` does the actual edits and only touches text that differs from the
 * target, so repeated updates with unchanged values leave the document alone.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Effects;
using System.Windows.Media.Animation;
using System;
using System.Windows.Forms;
using System.Windows.Media.TextFormatting;
using System.Windows.Shapes;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Documents;
using ActiproSoftware.Text.Implementation;
using Zenrara;
using Zenrara.XmlPersist;
using Infragistics.Win;
using Application = System.Windows.Forms.Application;
using Point = System.Windows.Point;
using Rectangle = System.Windows.Shapes.Rectangle;
using SyntaxEditor = ActiproSoftware.Windows.Controls.SyntaxEditor.SyntaxEditor;

namespace Zenrara



{
    /// <summary>
    /// Interaction logic for MForm.xaml
    /// </summary>
    public partial class wpf_Mform : Window


    {
        /// <summary>
        /// Walks every global element and rewrites the matching parameter slots in the editor. The
        /// `isStandardized` flag is only set while handling an exogenous element and only read in
        /// the endogenous branch. So its effect depends on an exogenous element with two non-empty
        /// parts coming earlier in the loop order. Once set, it stays true for the rest of the
        /// call.
        /// </summary>
        private void doUpdateDocument(ChartCanvas_kt elements)
        {
            IEditorDocument aa = syntaxEditor.Document;
            // The snapshot is taken once, before any edit, because all stored offsets refer to
            // this original text; later lines translate them into whatever snapshot is current at
            // the moment of each replacement.
            ITextSnapshot snapshot = aa.CurrentSnapshot;
            bool isStandardized = false;
            
            // The element table is read from index 1 through `glbNtotalElements` inclusive, so
            // index 0 is never visited.
            for (int p = 1; p <= MGlobal.glbNtotalElements; p++)
            {
                var pde = MGlobal.glbPDElements[p];
                bool isExo = pde.IsExogenousVariable();
                if (isExo)
                {
                    foreach (var v in elements.variables)
                    {
                        if (v.ExplicitInSyntax)
                        {
                            bool bb = MatchesPDDElement2(v, MGlobal.glbPDElements[p]);
                            if (bb)
                            {
                                // Positive tracking maps the original offset to the current text,
                                // so earlier replacements before this point shift it by their
                                // length difference.
                                TextSnapshotOffset p1Offset = new TextSnapshotOffset(snapshot, v.m.parameter1Offset);
                                TextSnapshotOffset p1OffsetCurrent = p1Offset.TranslateTo(syntaxEditor.Document.CurrentSnapshot, TextOffsetTrackingMode.Positive);
                                TextSnapshotOffset p2Offset = new TextSnapshotOffset(snapshot, v.m.parameter2Offset);
                                TextSnapshotOffset p2OffsetCurrent = p2Offset.TranslateTo(syntaxEditor.Document.CurrentSnapshot, TextOffsetTrackingMode.Positive);
                                // Standardized output puts two values on an exogenous variable,
                                // one in each parameter slot; otherwise only the first slot is
                                // written.
                                bool dd = AnalysisProperties.CheckForStandardized();
                                if (dd)
                                {
                                    var pde2 = MGlobal.glbPDElements[p];
                                    string string1 = pde2.Value2;
                                    string string2 = MGlobal.glbPDElements[p].Value1;
                                    // With means and intercepts, both values come from splitting
                                    // `Value1` rather than from `Value1` and `Value2` separately.
                                    bool ee = EstimationProperties.CheckForMeansAndIntercepts();

                                    if (ee)
                                    {
                                        PDElement ff =MGlobal.glbPDElements[p];
                                        string s = ff.Value1;
                                        string[] aaa = Rsplit(s);
                                        // Both `aaa[0]` and `aaa[1]` are indexed, so the split
                                        // result must have at least two entries; the flag is set
                                        // only when both parts are non-blank after trimming.
                                        bool hh = !string.IsNullOrEmpty(aaa[0].Trim())
                                               && !string.IsNullOrEmpty(aaa[1].Trim());

                                        if (hh)
                                        {
                                            isStandardized = true;
                                        }
                                        // `string1` keeps the first part untrimmed while `string2`
                                        // is trimmed.
                                        string1 = aaa[0];
                                        string2 = aaa[1].Trim();

                                    }
                                    // When the syntax already has a parenthesised value, each slot
                                    // is overwritten in place: the first slot gets `string2` and
                                    // the second gets `string1`. Otherwise both values are
                                    // inserted together as one "(string1)(string2)" group at the
                                    // first slot.
                                    if (v.m.parameter1ParenPresent)
                                    {
                                        ReplaceSubstringIfNeeded(p1OffsetCurrent, v.m.parameter1Length, string2);
                                        ReplaceSubstringIfNeeded(p2Offset.TranslateTo(syntaxEditor.Document.CurrentSnapshot, TextOffsetTrackingMode.Positive), v.m.parameter2Length, string1);
                                    }
                                    else
                                    {
                                        // Nothing is inserted when both parts are empty, so an
                                        // unset value never produces an empty "()()" group.
                                        if (!string.IsNullOrEmpty(string2) || !string.IsNullOrEmpty(string1))
                                        {
                                            ReplaceSubstringIfNeeded(p1OffsetCurrent, v.m.parameter1Length, "(" + string1 + ")(" + string2 + ")");
                                        }

                                    }
                                }
                                else
                                {
                                    if (v.m.parameter1ParenPresent)
                                    {
                                        ReplaceSubstringIfNeeded(p1OffsetCurrent, v.m.parameter1Length,  MGlobal.glbPDElements[p].Value1);
                                    }
                                    else
                                    {
                                        // Without existing parentheses a new "(value)" is inserted
                                        // only for a non-empty value; an existing parenthesised
                                        // slot is overwritten even with an empty string.
                                        if (MGlobal.glbPDElements[p].Value1 != "")
                                        {
                                            ReplaceSubstringIfNeeded(p1OffsetCurrent, v.m.parameter1Length, "(" + MGlobal.glbPDElements[p].Value1 + ")");
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                else if (MGlobal.glbPDElements[p].IsCovariance())
                {
                    foreach (CanvasParameterOffsets v in elements.covariances)
                    {
                        var dd = v;
                        // `compareForCovariance` decides which recorded covariance offsets belong
                        // to this element; every matching entry is rewritten, not just the first.
                        bool ee = compareForCovariance(dd, MGlobal.glbPDElements[p]);
                        if (ee)
                        {
                            TextSnapshotOffset p1Offset = new TextSnapshotOffset(snapshot, v.parameter1Offset);
                            TextSnapshotOffset p1OffsetCurrent = p1Offset.TranslateTo(syntaxEditor.Document.CurrentSnapshot, TextOffsetTrackingMode.Positive);
                            if (v.parameter1ParenPresent)
                            {
                                ReplaceSubstringIfNeeded(p1OffsetCurrent, v.parameter1Length, MGlobal.glbPDElements[p].Value1);
                            }
                            else
                            {
                                if (MGlobal.glbPDElements[p].Value1 != "")
                                {
                                    ReplaceSubstringIfNeeded(p1OffsetCurrent, v.parameter1Length,  "(" + MGlobal.glbPDElements[p].Value1 + ")");
                                }
                            }
                        }
                    }
                }
                else if (MGlobal.glbPDElements[p].IsPath())
                {
                    foreach (CanvasParameterOffsets v in elements.regressionWeights)
                    {
                        var ff = v;
                        // Regression weights follow the same single-slot rule as covariances,
                        // using `Value1` only.
                        bool gg = compareForRegression(ff, MGlobal.glbPDElements[p]);
                        if (gg)
                        {
                            TextSnapshotOffset p1Offset = new TextSnapshotOffset(snapshot, v.parameter1Offset);
                            TextSnapshotOffset p1OffsetCurrent = p1Offset.TranslateTo(syntaxEditor.Document.CurrentSnapshot, TextOffsetTrackingMode.Positive);
                            if (v.parameter1ParenPresent)
                            {
                                ReplaceSubstringIfNeeded(p1OffsetCurrent, v.parameter1Length, MGlobal.glbPDElements[p].Value1);
                            }
                            else
                            {
                                if (MGlobal.glbPDElements[p].Value1 != "")
                                {
                                    ReplaceSubstringIfNeeded(p1OffsetCurrent, v.parameter1Length, "(" + MGlobal.glbPDElements[p].Value1 + ")");
                                }
                            }
                        }
                    }
                }
                else if (MGlobal.glbPDElements[p].IsEndogenousVariable() && AnalysisProperties.CheckForStandardized())
                {
                    foreach (var v in elements.variables)
                    {
                        if (v.ExplicitInSyntax)
                        {
                            bool gg = MatchesPDDElement2(v, MGlobal.glbPDElements[p]);
                            if (gg)
                            {
                                Console.WriteLine("100000333");

                                // For endogenous variables only the second parameter slot is
                                // written.
                                TextSnapshotOffset p2Offset = new TextSnapshotOffset(snapshot, v.m.parameter2Offset);
                                TextSnapshotOffset p2OffsetCurrent = p2Offset.TranslateTo(syntaxEditor.Document.CurrentSnapshot, TextOffsetTrackingMode.Positive);
                                // With means and intercepts the value comes from `Value1`, and an
                                // existing parenthesised slot is overwritten only if an exogenous
                                // element earlier in this call set `isStandardized`. Without them,
                                // `Value2` is used.
                                if (EstimationProperties.CheckForMeansAndIntercepts())
                                {
                                    if (v.m.parameter2ParenPresent)
                                    {
                                        if (isStandardized)
                                        {
                                            ReplaceSubstringIfNeeded(p2OffsetCurrent, v.m.parameter2Length, MGlobal.glbPDElements[p].Value1);
                                        }
                                    }
                                    else
                                    {
                                        if (MGlobal.glbPDElements[p].Value1 != "")
                                        {
                                            ReplaceSubstringIfNeeded(p2OffsetCurrent, v.m.parameter2Length, "(" + MGlobal.glbPDElements[p].Value1 + ")");
                                        }
                                    }
                                }
                                else
                                {
                                    if (v.m.parameter2ParenPresent)
                                    {
                                        ReplaceSubstringIfNeeded(p2OffsetCurrent, v.m.parameter2Length, MGlobal.glbPDElements[p].Value2);
                                    }
                                    else
                                    {
                                        if (MGlobal.glbPDElements[p].Value2 != "")
                                        {
                                            ReplaceSubstringIfNeeded(p2OffsetCurrent, v.m.parameter2Length, "(" + MGlobal.glbPDElements[p].Value2 + ")");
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
        /// Reads `length` characters at the already-translated offset and replaces them only when
        /// they differ from `target`. Identical text therefore causes no document change and no
        /// offset shift for later edits. `length` is the slot length recorded with the stored
        /// offsets, not the length of any earlier replacement.
        /// </summary>
        private void ReplaceSubstringIfNeeded(TextSnapshotOffset offset, int length, string target)

        {


            string a1 = syntaxEditor.Document.CurrentSnapshot.GetSubstring(offset.Offset, length);
            if (a1 != target)
            {
                bool b99 = syntaxEditor.Document.ReplaceText(TextChangeTypes.Replace, offset.Offset, length, target);

            }

        }

        /// <summary>
        /// Same compare-then-replace as the overload above, but the offset is a plain integer taken
        /// as already valid for the current snapshot; no translation happens here.
        /// </summary>
        private void ReplaceSubstringIfNeeded(int p11, int length, string target2)

        {

            string b1 = syntaxEditor.Document.CurrentSnapshot.GetSubstring(p11, length);
            if (b1 != target2)
            {
                bool c99 = syntaxEditor.Document.ReplaceText(TextChangeTypes.Replace, p11, length, target2);

            }

        }

        private void AddText(string value)
        {
        }
    }
}
