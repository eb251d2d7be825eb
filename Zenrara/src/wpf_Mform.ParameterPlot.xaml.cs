/*
 * Looks up diagram elements in MainModule.p_dp, which is indexed 1 to ndp, and decides when the
 * syntax view's parameter plot must be rebuilt. maybeParaPlot passes a cached per-element
 * snapshot, the saved state label and the saved form index to ParaPlotMatch. When that reports a
 * difference, it refreshes the cache and sorts the elements into path, covariance, variable and
 * exogenous lists. It then brings the editor text in line with the stored syntax and runs either
 * the full covariance plotting or XFresh. SetSyntaxEditor and ParameterPlotCovarianceFIX write
 * text into the same editor document.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Controls;
using Infragistics.Win.UltraWinToolbars;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using System.Windows.Forms;
using Zenrara.LD;
using System.Data.OleDb;
using ActiproSoftware.Text;
using System.Runtime.CompilerServices;
using Zenrara.XmlPersist;
using Infragistics.Win.Printing;
using Zenrara.ImputerMC;
using Zenrara.EngineU;
using System.Linq;
using System.Runtime;
using System.Diagnostics.Tracing;
using Zenrara.RandomU;
using Zenrara.BayesU;

namespace Zenrara
{
    public partial class wpf_Mform : Window
    {
        /// <summary>
        /// Scans elements 1 to ndp in order and returns the first variable element that
        /// Boo2Variable accepts, or null when none does.
        /// </summary>
        private PDElement FindMyParameter(VarPlotStruct PPS)
        {
            for (int i = 1; i <= MainModule.ndp; i++)
            {
                if (MainModule.p_dp[i].IsVariable() && Boo2Variable(PPS, MainModule.p_dp[i]))
                    return MainModule.p_dp[i];
            }
            return null;
        }
        /// <summary>
        /// Only variable elements are compared, and both names are lowercased, so "X1" matches
        /// "x1"; the first match in index order wins and null means no match.
        /// </summary>
        private PDElement FindMyParameter(string ss)
        {
            for (int i = 1; i <= MainModule.ndp; i++)
            {
                if (MainModule.p_dp[i].IsVariable())
                {
                    string ss1 = ss.ToLower();
                    string ss2 = MainModule.p_dp[i].NameOrCaption;
                    ss2 = ss2.ToLower();
                    if (ss1 == ss2)
                        return MainModule.p_dp[i];
                }
            }
            return null;
        }
        /// <summary>
        /// Same scan as the variable lookup, but only covariance elements are tested, using
        /// Boo2CEQ.
        /// </summary>
        private PDElement FindMyCEQ(CEQStruct PPS)
        {
            for (int i = 1; i <= MainModule.ndp; i++)
            {
                if (MainModule.p_dp[i].IsCovariance() && Boo2CEQ(PPS, MainModule.p_dp[i]))
                    return MainModule.p_dp[i];
            }
            return null;
        }
        /// <summary>
        /// Returns the first path element that CEQCoPath pairs with the given covariance structure,
        /// or null.
        /// </summary>
        private PDElement CEQcorrespondingpath(CEQStruct PPS)
        {
            for (int i = 1; i <= MainModule.ndp; i++)
            {
                if (MainModule.p_dp[i].IsPath() && CEQCoPath(PPS, MainModule.p_dp[i]))
                    return MainModule.p_dp[i];
            }
            return null;
        }
        /// <summary>
        /// Returns true when the cache is stale and a rebuild is needed, false only when everything
        /// matches. Checks run in this order: the array, the state label, the form index, the
        /// element count, then each element's type, name, Value1, Value2, Obj1 and Obj2.
        /// </summary>
        bool ParaPlotMatch(ParaPlotStruct[] ss,StateLB saveState, int iplot)
        {
            DebugWrite("");
            if (ss == null)
            {
                DebugWrite("ParaPlotMatch ss == null");
                return true;
            }
            // An array whose first used slot (1) is null is treated as an unfilled cache and forces a
            // rebuild.
            if (ss.Length > 1 && ss[1] == null)
            {
                DebugWrite("ParaPlotMatch ss[1] == null");
                return true;
            }
            if (saveState != CurrentState.statelabel)
            {
                DebugWrite("isSyntaxView ss.Length=" + (int)saveState + " typetell = " + (int)CurrentState.statelabel);
                return true;
            }
            if (iplot != MainModule.M_Mform)
            {
                DebugWrite("isSyntaxView typetell=" + iplot + " typetell = " + MainModule.M_Mform);
                return true;
            }
            // Slot 0 is unused, so a cache for ndp elements has length ndp + 1; with ndp = 5 a
            // length of 6 passes, and adding a sixth element makes it fail.
            if (ss.Length != MainModule.ndp + 1)
            {
                DebugWrite("isSyntaxView ss.Length=" + (ss.Length - 1) + " ndp=" + MainModule.ndp);
                return true;
            }
            for (int i = 1; i <= MainModule.ndp; i++)
            {
                var pdelp = MainModule.p_dp[i];
                var str = ss[i];
                string ss1 = pdelp.NameOrCaption;
                if ((int)pdelp.o_type != str.iPlotType
                    || ss1 != str.Name
                    || pdelp.Value1 != str.Value1
                    || pdelp.Value2 != str.Value2
                    || pdelp.Obj1 != str.Obj1
                    || pdelp.Obj2 != str.Obj2)
                {
                    DebugWrite("ParaPlotMatch error");
                    return true;
                }
            }
            DebugWrite("It is in ModelerrataView");
            return false;
        }
        private void maybeParaPlot()
        {
            // Does nothing outside the syntax view.
            if (!IsSyntaxView()) return;
            if (ParaPlotMatch(c0c7bb264d561a44e022d3b5081f8acdf, c845684fb9ba590e976cc8846f1d79849, cf7f1aa9c9f472a2502667ea913677e06))
            {
                // The snapshot and saved state are replaced before any plotting, so a later call
                // with an unchanged model returns early.
                c0c7bb264d561a44e022d3b5081f8acdf = new ParaPlotStruct[MainModule.ndp + 1];
                for (int i = 1; i <= MainModule.ndp; i++)
                    c0c7bb264d561a44e022d3b5081f8acdf[i] = new ParaPlotStruct(MainModule.p_dp[i]);
                c845684fb9ba590e976cc8846f1d79849 = CurrentState.statelabel;
                cf7f1aa9c9f472a2502667ea913677e06 = MainModule.M_Mform;
                var lPs = new List<PDElement>();
                var lCeq = new List<PDElement>();
                var lq = new List<PDElement>();
                var lEx = new List<PDElement>();
                // One element can land in several lists; an exogenous variable goes into both lq
                // and lEx.
                for (int i = 1; i <= MainModule.p_dp.Count; i++)
                {
                    if (MainModule.p_dp[i].IsPath())
                        lPs.Add(MainModule.p_dp[i]);
                    if (MainModule.p_dp[i].IsCovariance())
                        lCeq.Add(MainModule.p_dp[i]);
                    if (MainModule.p_dp[i].IsVariable())
                    {
                        lq.Add(MainModule.p_dp[i]);
                        if (MainModule.p_dp[i].IsExogenousVariable())
                            lEx.Add(MainModule.p_dp[i]);
                    }
                }
                lPs.Sort(Comparaison);
                string ss1 = CPublicVariables.dbGraphics.ag[MainModule.M_Mform].SyntaxText;
                string ss2 = editor.Document.CurrentSnapshot.Text;
                // The document is reset only when its text differs from the stored syntax, so
                // matching text is left alone.
                if (ss1 != ss2)
                    editor.Document.SetText(CPublicVariables.dbGraphics.ag[MainModule.M_Mform].SyntaxText);
                EditorSettings.AllowHighlightingMatchedStrings = false;
                var p = new ParaCollect();
                // A true result leads to the full covariance plotting, plus the FIX pass when
                // Program.DoFixParameter allows it; false sends paths, covariances and exogenous
                // variables to XFresh.
                bool tell = MyMParameterisation(p, lPs, lCeq, lq);
                if (tell)
                {
                    Console.WriteLine("Lightweight matching failed");
                    ParameterPlotCovariance(p);
                    if (Program.DoFixParameter())
                        ParameterPlotCovarianceFIX();
                }
                else
                    XFresh(lPs, lCeq, lEx);        
            }
        }

        /// <summary>
        /// Rewrites the editor text through successive FindOneDD substitutions for group name,
        /// title and model equation, then lag data. The text and its lowercase copy are passed by
        /// ref so both stay in step.
        /// </summary>
        private void ParameterPlotCovarianceFIX()
        {
            string ss = editor.Document.CurrentSnapshot.Text;
            string aa = ss;
            string bb = aa.ToLower();
            MyListUse.NotationUse(ref aa, ref bb);
            // The group list is indexed with M_Mform minus one and the model list with npopulation
            // minus one, while MDatafileLag takes npopulation directly.
            string cc = MainModule.pathdp.MFGroupList.ItemString(MainModule.M_Mform - 1);
            MyListUse.FindOneDD(ref aa, ref bb, MyRobj.sgroup, cc, "");
            string dd = MyRobj.stitle;
            MyListUse.FindOneDD(ref aa, ref bb, dd, MainModule.MCEl[MainModule.igroup].title, "");
            cc = MainModule.pathdp.MFmodelList.ItemString(MainModule.npopulation - 1);
            cc = CStringFun.EquationReading(cc);
            dd = MyRobj.smodel;
            MyListUse.FindOneDD(ref aa, ref bb, dd, cc, "");
            try
            {
                // Any exception here is discarded, so the substituted text is still written to the
                // editor.
                MyListUse.DataLaginReading(ref aa, MainModule.MDatafileLag[MainModule.npopulation].s_lagdata);
            }
            catch (Exception)
            {
            }
            bool bb4 = editor.Document.SetText(aa);
        }
        private void SetSyntaxEditor(string ss)
        {
            // Storing the text first keeps the stored syntax equal to the editor text, so
            // maybeParaPlot's comparison will not reset the document.
            CPublicVariables.dbGraphics.ag[MainModule.M_Mform].SyntaxText = ss;
            editor.Document.SetText(ss);
            EditorSettings.AllowHighlightingMatchedStrings = false;
        }
        /// <summary>
        /// Splits on ';' when one is present, otherwise on ','; pieces are not trimmed, so "a;b,c"
        /// gives "a" and "b,c". Without either separator it returns the trimmed input and an empty
        /// string, so "x " gives "x" and "".
        /// </summary>
        private string[] ParaplataString(string ss)
        {
            string[] splittedString;
            if (ss.Contains(";"))
            {
                splittedString = ss.Split(';');
            }
            else if (ss.Contains(","))
            {
                splittedString = ss.Split(',');
            }
            else
            {
                splittedString = new string[2] { "", "" };
                splittedString[0] = ss.Trim();
            }
            return splittedString;
        }
    }
}
