/*
 * Turns the syntax editor's text into the graphical model of the current group. Parse-data change
 * events only raise hasPendingParseData, and the next UI update consumes that flag in
 * GetTreeform_From_AST. That method shows the parse tree and errors, then reloads the model. When
 * the text differs from the group's stored syntax and the input toggle is on, it saves the text
 * and calls CreateModelFrom_LLParser_AST. That method brings PublicLibrary.dapp in line with the
 * parse: it erases elements the parse lacks, updates matched ones and creates missing variables,
 * covariances and paths. SuppressSyntaxUIUpdateOnce lets a language switch skip one rebuild.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Parsing;
using ActiproSoftware.Text.Parsing.LLParser;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using Zenrara.TestLexer;
using LD;

namespace Zenrara
{
    public partial class wpf_Mform : Window
    {
        #region Command Handlers //
        /// <summary>
        /// Handlers Cmd119 to Cmd123 do no work of their own; each forwards its matching
        /// PublicLibrary.Cmd value to CommandNotifier.
        /// </summary>
        void Cmd119_ExportLavaan(object sender, ExecutedRoutedEventArgs e)
        {
            CommandNotifier(PublicLibrary.Cmd.ExportLavaan);
        }
        void Cmd120_ExportOpenMx(object sender, ExecutedRoutedEventArgs e)
        {
            CommandNotifier(PublicLibrary.Cmd.ExportOpenMx);
        }
        void Cmd121_FileExplorer(object sender, ExecutedRoutedEventArgs e)
        {
            CommandNotifier(PublicLibrary.Cmd.FileExplorer);
        }
        void Cmd122_ExportStan(object sender, ExecutedRoutedEventArgs e)
        {
            CommandNotifier(PublicLibrary.Cmd.ExportStan);
        }
        void Cmd123_SpareCommand(object sender, ExecutedRoutedEventArgs e)
        {
            CommandNotifier(PublicLibrary.Cmd.SpareCommand);
        }

        /// <summary>
        /// Only a flag is set, so the rebuild waits for the next UI update, and several parse
        /// changes between updates cause a single rebuild.
        /// </summary>
        void OnEditorDocumentParseDataChanged(object sender, RoutedEventArgs e)
        {
            hasPendingParseData = true;
        }

        /// <summary>
        /// Passing false makes the rebuild run only when a parse has finished since the last one.
        /// </summary>
        void editor_UserInterfaceUpdate(object sender, RoutedEventArgs e)
        {
            GetTreeform_From_AST(false);
        }

        /// <summary>
        /// A true checkchanges forces a run even without pending parse data, but
        /// SuppressSyntaxUIUpdateOnce still wins over it.
        /// </summary>
        void GetTreeform_From_AST(bool checkchanges)
        {
            // Set just before a language switch, this skips exactly one call and then clears
            // itself.
            if (SuppressSyntaxUIUpdateOnce)
            {
                SuppressSyntaxUIUpdateOnce = false;
                return;
            }
            if (checkchanges == false)
            {
                if (hasPendingParseData == false) return;
            }
            // The flag is cleared before any work, so a parse finishing during the rebuild
            // triggers another run on the next update.
            hasPendingParseData = false;

            string graphicsstring = CPublicVariables.dbGraphics.ag[PublicLibrary.currentgroup].SyntaxText;
            IEditorView activeview = editor.ActiveView;
            ITextSnapshot snapshot = activeview.CurrentSnapshot;
            string editorstring = snapshot.Text;
            // A difference between the stored group syntax and the editor text marks the document
            // dirty, unless GRAPHOUT.ShowingOutputPD returns true.
            bool changedtest = ((graphicsstring != editorstring));
            if (changedtest)
            {
               bool ok = GRAPHOUT.ShowingOutputPD();
                if (ok == false)
                {
                    Module1d.Make_dirty(3);
                }
            }
            // A new LLParser_From_AST supplies the parse data; when that is null the display and
            // regeneration steps are skipped, but the reload below still runs.
            LLParser_From_AST p = new LLParser_From_AST();
            ILLParseData parseData = p.parseData;

            if (parseData != null)
            {
                // The tree text appears only when Technical.ParseTree is true; Replace turns each
                // pair of tabs into one, halving the indentation.
                bool shownodes = ClassLibrary1.Technical.ParseTree();
                if (shownodes)
                {
                    if (parseData.Ast != null) // make sure there are no errors
                    {
                        astOutputEditor.Document.SetText(parseData.Ast.ToTreeString(0).Replace("\t\t", "\t"));
                    }
                    else
                    {
                        astOutputEditor.Document.SetText(null);
                    }
                }
                // Parser errors are shown first; only when there are none does the list switch to
                // otherErrors, and regeneration needs both to be empty.
                errorListView.ItemsSource = parseData.Errors;
                if (parseData.Errors.Count() == 0)
                {
                    errorListView.ItemsSource = p.otherErrors;
                    if (p.otherErrors.Count == 0)
                    {
                        ToggleButton tb = PublicLibrary.syntaxForm.ButtonInput;
                        bool? isChecked = tb.IsChecked;
                        bool? o = true;
                        // isTrue is true only for a checked toggle; an unchecked or indeterminate
                        // (null) state gives false.
                        bool isTrue = isChecked.GetValueOrDefault() == o & isChecked.HasValue;

                        if (isTrue)
                        {
                            string mystring = "regenerating formula in graphics";
                            Console.WriteLine(mystring);

                            // The editor text is copied into the group before the model is
                            // rebuilt, so the next comparison with the stored syntax finds no
                            // change.
                            if (changedtest)
                            {
                                bool ok = GRAPHOUT.ShowingOutputPD();
                                if (ok == false)
                                {
                                    CAg gnow = CPublicVariables.dbGraphics.ag[PublicLibrary.currentgroup];
                                    IEditorView activeview1 = editor.ActiveView;
                                    ITextSnapshot snapshot1 = activeview1.CurrentSnapshot;
                                    string editorstring1 = snapshot1.Text;
                                    gnow.SyntaxText = editorstring1;
                                    CreateModelFrom_LLParser_AST();
                                }
                            }
                        }
                    }
                }
            }
            // Every call that passes the early returns reloads the model, whatever the errors: it
            // erases and reruns commands, sets the quit flag, then loads the model.
            PublicInterface.EraseCommandsRunCommands(true);
            ModelState.SetQuitFlag();
            PublicInterface.LoadModel();

            // When allSpecialMethodsOrError returns false, command numbers 1 to 123 are cast to
            // Cmd, and each one not hidden on the toolbar is notified with false.
            bool succ = p.allSpecialMethodsOrError();
            if (!succ)
            {
                for (int cmd = 1; cmd <= 123; ++cmd)
                {
                    bool isActive;
                    isActive = !MenuCommands.toolbar.IsHidden(cmd);

                    if (isActive)
                    {
                        PublicInterface.CommandNotifier((PublicLibrary.Cmd)cmd, false);
                    }
                }
            }
            editor.Focus();
        }
        #endregion

        #region AST Creation //
        /// <summary>
        /// With the checkbox on, Standard or ZenraraMxExpectation becomes Zenrara, and the same
        /// text is set again under the new language. With it off, Zenrara or ZenraraMxExpectation
        /// returns to Standard without resetting the text. Both branches assign a new
        /// ZenraraLanguageSyntaxLanguage.
        /// </summary>
        internal void change_default_to_to_Zenrara_Syntax()
        {
            if (
                PublicLibrary.menubar.CheckboxZenraraSyntax.Checked
                )
            {
                // Switching to Zenrara happens only from Standard or ZenraraMxExpectation. If
                // the mode is already Zenrara, nothing changes.
                if (ParseSettings.parseNow == ParseType.Standard || ParseSettings.parseNow == ParseType.ZenraraMxExpectation)
                {
                    ParseSettings.parseNow = ParseType.Zenrara;
                    string editorString;
                    editorString = editor.Document.CurrentSnapshot.Text;
                    // Raised before the language and text change, so the next GetTreeform_From_AST
                    // returns at once instead of rebuilding the model from the reloaded text.
                    SuppressSyntaxUIUpdateOnce = true;
                    editor.Document.Language = new ZenraraLanguageSyntaxLanguage();
                    editor.Document.SetText(editorString);
                    Console.WriteLine("now syntax is Zenrara");
                }
            }
            else
                if (ParseSettings.parseNow != ParseType.Standard)
            {
                if (ParseSettings.parseNow == ParseType.Zenrara || ParseSettings.parseNow == ParseType.ZenraraMxExpectation)
                {
                    ParseSettings.parseNow = ParseType.Standard;
                    SuppressSyntaxUIUpdateOnce = true;
                    editor.Document.Language = new ZenraraLanguageSyntaxLanguage();
                    Console.WriteLine("now syntax is default");
                }
            }
        }

        /// <summary>
        /// Comparison for sorting: Variable2 name first, then Variable1 uniqueness, then Variable1
        /// name, with names lowercased and compared ordinally. Example: (a→x) against (b→x) ties on
        /// "x"; with both non-unique, "a" before "b" gives -1.
        /// </summary>
        private int SortDApp(PDElement x1, PDElement y1)
        {
            string s1 = x1.Variable1.NameOrCaption.ToLower();
            string s2 = y1.Variable1.NameOrCaption.ToLower();
            string r1 = x1.Variable2.NameOrCaption.ToLower();
            string r2 = y1.Variable2.NameOrCaption.ToLower();

            if (string.CompareOrdinal(r1, r2) < 0)
            {
                return -1;
            }

            if (string.CompareOrdinal(r1, r2) > 0)
            {
                return 1;
            }

            // On a Variable2 tie, an element whose Variable1 is unique goes after one whose
            // Variable1 is not.
            bool u1 = x1.Variable1.IsUniqueVariable();
            bool u2 = y1.Variable1.IsUniqueVariable();
            if (u1 != u2)
            {
                return u1 ? 1 : -1;
            }

            if (string.CompareOrdinal(s1, s2) < 0)
            {
                return -1;
            }
            if (string.CompareOrdinal(s1, s2) > 0)
            {
                return 1;
            }
            return 0;
        }

        /// <summary>
        /// True only when the document's parse data is an ILLParseData with zero errors; null or
        /// any other parse data type gives false.
        /// </summary>
        internal bool ConsistencyOK()
        {
            object p = editor.Document.ParseData;
            ILLParseData p0 = p as ILLParseData;
            if (p0 != null)
            {
                int num = p0.Errors.Count();
                if (num == 0)
                {
                    return true;
                }
            }
            return false;
        }

        internal bool isLegalDataSetVariable(string variableNameOrCaption)
        {
            // Only the argument is lowercased, so a match relies on the list entries already being
            // lowercase.
            List<string> vars = CPublicVariables.dbGraphics.ag[PublicLibrary.currentgroup].DataSetVariableNamesLower;
            bool dvar = vars.Contains(variableNameOrCaption.ToLower());
            bool r = dvar;
            return r;
        }

        internal bool isLegalVariable(string variableNameOrCaption)
        {
            bool dvar = false;
            return dvar;
        }

        /// <summary>
        /// Writes the node's cut range through the ref parameters and returns text only for some
        /// node kinds. SEP or COMMA return the first child's value, lavaan_Statement the first two
        /// children joined by CRLF, and paths the first child plus CRLF. Text returns empty and
        /// trims one character from each end: offset 10 with length 7 gives position 11 with length
        /// 5. Any other node returns empty with cutNodeIsBrace false.
        /// </summary>
        string GetNodeString(IAstNode astThis, ref int cutOnThisCharPosition, ref int cutOnThisCharLength, ref bool cutNodeIsBrace)
        {
            string ttt = astThis.Value;

            string m;
            string s = astThis.Value;
            m = s;
            if (m == "SEP" ||
                m == "COMMA")
            {
                cutOnThisCharPosition = Convert.ToInt32(astThis.StartOffset);
                cutOnThisCharLength = astThis.Length;
                cutNodeIsBrace = true;
                ttt = astThis.Children[0].Value;
            }
            else
                if (m == "lavaan_Statement")
            {
                cutOnThisCharPosition = Convert.ToInt32(astThis.StartOffset);
                cutOnThisCharLength = astThis.Length;
                cutNodeIsBrace = true;
                ttt = astThis.Children[0].Value + "\r\n" + astThis.Children[1].Value;
            }
            else
                if (m == "paths")
            {
                cutOnThisCharPosition = Convert.ToInt32(astThis.StartOffset);
                cutOnThisCharLength = astThis.Length;
                cutNodeIsBrace = true;
                ttt = astThis.Children[0].Value + "\r\n";

            }
            else
                if (m == "Text")
            {
                cutOnThisCharPosition = Convert.ToInt32(astThis.StartOffset + 1);
                cutOnThisCharLength = astThis.Length - 2;
                cutNodeIsBrace = true;
                ttt = "";
            }
            else
            {
                cutOnThisCharPosition = Convert.ToInt32(astThis.StartOffset);
                cutOnThisCharLength = astThis.Length;
                cutNodeIsBrace = false;
                ttt = "";
            }
            return ttt;
        }

        bool isVariable1Name(VariableEntry rule, PDElement dappv)
        {
            VariablesWithVariables rule1 = rule.m;

            string variable1 = rule1.variable1;
            // Case-insensitive match of the entry's variable1 against the element's own name.
            bool r = variable1.ToLower() == dappv.NameOrCaption.ToLower();
            return r;
        }

        bool areTheseVariables(VariablesWithVariables rule, PDElement dappv)
        {
            VariablesWithVariables rule1 = rule;

            string v1 = rule1.variable1;
            string v2 = rule1.variable2;

            string s1 = v1.ToLower();
            string s2 = v2.ToLower();
            // The rule pair matches the element's endpoints, Obj1 and Obj2, in either order,
            // ignoring case. Example: rule (A, B) matches an element with Obj1 named "b" and Obj2
            // named "a".
            PDElement p = PublicLibrary.dapp[(dappv.Obj1)];

            string s3 = p.NameOrCaption.ToLower();
            if (s1 == s3)
            {
                PDElement p1 = PublicLibrary.dapp[(dappv.Obj2)];
                string s4 = p1.NameOrCaption.ToLower();
                if (s2 == s4)
                {
                    return true;
                }
            }
            if (s1 == PublicLibrary.dapp[(dappv.Obj2)].NameOrCaption.ToLower())
            {
                if (s2 == PublicLibrary.dapp[(dappv.Obj1)].NameOrCaption.ToLower())
                {
                    return true;
                }
            }
            return false;
        }

        bool theseAreVariablesReverse(VariablesWithVariables rule, PDElement dappv)
        {
            VariablesWithVariables rule1 = rule;

            string v1 = rule1.variable1;
            string v2 = rule1.variable2;

            string s1 = v1.ToLower();
            string s2 = v2.ToLower();

            // Unlike areTheseVariables, only the swapped order counts: variable1 must name Obj2
            // and variable2 must name Obj1.
            string s3 = PublicLibrary.dapp[(dappv.Obj2)].NameOrCaption.ToLower();

            if (s1 == s3)
            {
                string s4 = PublicLibrary.dapp[dappv.Obj1].NameOrCaption.ToLower();
                if (s2 == s4)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Walks dapp from index 1 and reads NumApp again on each pass. The index advances only
        /// when the element is kept. After an erase the same slot is read again, which relies on
        /// Erase_ moving the next element into it and lowering NumApp. The checked add throws on
        /// overflow.
        /// </summary>
        private void RemoveElementsNotInRule(LLParser_From_AST rule)
        {
            int num = 1;
            while (true)
            {
                if (num > PublicLibrary.NumApp)
                {
                    break;
                }
                PDElement element = PublicLibrary.dapp[num];
                if (rule.ContainsElement(element))
                {
                    num = checked(num + 1);
                }
                else
                {
                    under_development_do_not_use.Edit.Erase_(PublicLibrary.dapp[num]);
                }
            }
        }

        internal void CreateModelFrom_LLParser_AST()
        {
            // A new parser instance is built here; a null AST leaves the model untouched.
            LLParser_From_AST rule = new LLParser_From_AST();
            IAstNode ast = rule.ast;
            if (ast != null)
            {
                RemoveElementsNotInRule(rule);
                // NumApp is set again from the collection count after the erasures, before any
                // lookups or creations.
                PublicLibrary.NumApp = PublicLibrary.dapp.Count;
                foreach (VariableEntry vvr in rule.variables)
                {
                    PDElement element = TryToFindInDapp(vvr);

                    if (element == null)
                    {
                        // A missing variable is created as observed when its name is a data-set
                        // variable, and otherwise as unobserved; value2 is passed before value1.
                        if (isLegalDataSetVariable(vvr.m.variable1))
                        {
                            PDElement b = pd.Observed(vvr.m.variable1, vvr.m.value2, vvr.m.value1);
                        }
                        else
                        {
                            pd.Unobserved(vvr.m.variable1, vvr.m.value2, vvr.m.value1);
                        }
                    }
                    else
                    {
                        element.Value1 = vvr.m.value1;
                        // A matched variable always takes value1, but takes value2 only while
                        // fuzzy variables exist.
                        bool b = FuzzyVariables.ThereAreFuzzyVariables();
                        if (b)
                        {
                            element.Value2 = vvr.m.value2;
                        }
                    }
                }
                // Extra variables named only by the parse carry no values. New ones are created
                // without values, and matched ones have both values cleared.
                foreach (string l in rule.additionalVariablesDict.Values)
                {
                    PDElement elem = TryToFindInDapp(l);
                    if (elem == null)
                    {
                        if (isLegalDataSetVariable(l))
                        {
                            PDElement b = pd.Observed(l);
                        }
                        else
                        {
                            PDElement b = pd.Unobserved(l);
                        }
                    }
                    else
                    {
                        elem.Value1 = "";
                        elem.Value2 = "";
                    }
                }
                foreach (VariablesWithVariables vvr in rule.covariances)
                {
                    // A matched covariance updates only Value1; otherwise pd.Cov creates it
                    // between the two named variables.
                    PDElement element = TryToFindCovarianceInDapp(vvr);
                    if (element == null)
                    {
                        PDElement b = pd.Cov(vvr.variable1, vvr.variable2, vvr.value1);
                    }
                    else
                    {
                        element.Value1 = vvr.value1;
                    }
                }
                foreach (VariablesWithVariables vvr in rule.regressionWeights)
                {
                    // Regression weights follow the same pattern: update Value1 on a match, or
                    // else create the path with pd.Path.
                    PDElement element = TryToFindPathInDapp(vvr);
                    if (element == null)
                    {
                        PDElement b = pd.Path(vvr.variable1, vvr.variable2, vvr.value1);
                    }
                    else
                    {
                        element.Value1 = vvr.value1;
                    }
                }
            }
        }
        #endregion // AST creation
    }
}
