/*
 * Keeps the syntax editor and the path diagram in step, and routes numbered commands to
 * DoNumberedButton. When the editor's parse data changes, only a pending flag is set. The
 * UI-update handler later consumes that flag, refreshes the AST pane, the error list and the
 * button states, and may rebuild diagram objects from the parsed syntax. That last step needs
 * input mode, no errors and syntax text that differs from the current group's stored text. In the
 * other direction, CopyPathDiagramToSyntax compares the diagram with a snapshot taken at the
 * previous copy, then either edits the existing syntax in place or regenerates it. Diagram objects
 * are read from ADRAW.Objects by index, from 1 through ADRAW.NObjects.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Media;
using Zenrara.TestLexer;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Parsing;
using ActiproSoftware.Text.Parsing.LLParser;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;
using Infragistics.Win;
using Infragistics.Win.UltraWinToolbars;
using DrawingColor = System.Drawing.Color;
using DrawingBitmap = System.Drawing.Bitmap;
using DrawingFont = System.Drawing.Font;
using DrawingSizeF = System.Drawing.SizeF;
using DrawingColorMap = System.Drawing.Imaging.ColorMap;
using DrawingGraphics = System.Drawing.Graphics;
using DrawingFontStyle = System.Drawing.FontStyle;
using DrawingDashCap = System.Drawing.Drawing2D.DashCap;
using DrawingPen = System.Drawing.Pen;
using DrawingBrush = System.Drawing.Brush;
using DrawingRectangleF = System.Drawing.RectangleF;
using DrawingBrushes = System.Drawing.Brushes;
using DrawingSystemColors = System.Drawing.SystemColors;
using DrawingSolidBrush = System.Drawing.SolidBrush;
using DrawingStringFormat = System.Drawing.StringFormat;
using DrawingPoint = System.Drawing.Point;
using Brushes = System.Windows.Media.Brushes;
using C1.Win.C1FlexGrid;

// File 0005

namespace Zenrara
{
    /// <summary>
    /// Interaction logic for Wpf_Mform.xaml
    /// </summary>
    public partial class Wpf_Mform : Window
    {

        /// <summary>
        /// Each numbered handler passes its matching ADRAW.Cmd value to DoNumberedButton, so the
        /// command's behaviour lives there rather than in the handler.
        /// </summary>
        private void Cmd090_ListDataVariables(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.ListDataVariables); 
        }

        private void Cmd091_ListParameters(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.ListParameters);
        }

        private void Cmd092_Matrix(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.Matrix);
        }

        private void Cmd093_ManageModels(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.ManageModels);
        }

        private void Cmd094_ManageGroups(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.ManageGroups);
        }

        private void Cmd095_NewWithTemplate(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.NewWithTemplate);
        }

        private void Cmd096_SaveTemplate(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.SaveTemplate);
        }

        private void Cmd098_Stop(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.Stop_c);
        }

        private void Cmd101_Observed(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.Observed);
        }

        private void Cmd102_ListFont(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.ListFont);
        }

        private void Cmd103_OnTheWeb(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.OnTheWeb);
        }

        private void Cmd104_FileManager(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.FileManager);
        }

        private void Cmd105_Plugins(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.Plugins);
        }

        private void Cmd106_BasicEditor(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            // Unlike its neighbours, this handler does not go through DoNumberedButton; it calls
            // the main form's editor routine directly.
            ADRAW.cmf.BasicEditorEditPreviousPluginFile();
        }

        private void Cmd107_SpecificationSearch(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.SpecificationSearch);
        }

        private void Cmd108_MultipleGroupAnalysis(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.MultipleGroupAnalysis);
        }

        private void Cmd109_SeedManager(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.SeedManager);
        }

        private void Cmd110_Bayesian(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.Bayesian);
        }

        private void Cmd111_Imputation(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.Imputation);
        }

        private void Cmd112_DataRecode(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.DataRecode);
        }

        private void Cmd113_Paste(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.Paste);
        }

        private void Cmd114_WriteProgram(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.WriteProgram);
        }

        private void Cmd115_BrowsePathDiagrams(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.BrowsePathDiagrams);
        }

        private void Cmd116_ViewApiLog(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.ViewApiLog);
        }

        private void Cmd117_DSeparation(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.DSeparation);
        }

        private void Cmd118_ExportDAGitty(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.ExportDAGitty);
        }

        private void Cmd119_ExportLavaan(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.ExportLavaan);
        }

        private void Cmd120_ExportOpenMx(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.ExportOpenMx);
        }

        private void Cmd121_FileExplorer(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.FileExplorer);
        }

        private void Cmd122_ExportStan(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.ExportStan);
        }

        private void Cmd123_VersionCommit(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.VersionCommit);
        }

        private void Cmd124_VersionsView(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.VersionsView);
        }

        /// <summary>
        /// The spare commands are wired the same way as the others, so giving one a behaviour only
        /// needs work on the DoNumberedButton side.
        /// </summary>
        private void Cmd125_SpareCommand(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.SpareCommand);
        }

        private void Cmd126_SpareCommand2(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.SpareCommand2);
        }

        private void Cmd127_SpareCommand3(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.SpareCommand3);
        }

        private void Cmd128_SpareCommand4(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            DoNumberedButton(ADRAW.Cmd.SpareCommand4);
        }



        /// <summary>
        /// File 0005, Section 1:  event handler that occurs after text editor text changes .
        /// Uses Document.ParseData to populate the error list with errors found in the Syntax text. 
        /// </summary>
        private void OnEditorDocumentParseDataChanged(object sender, RoutedEventArgs e)
        {
            // The parse result is not used here; the flag is consumed and cleared by
            // Editor_UserInterfaceUpdate0, so several parse changes between UI updates lead to one
            // refresh.
            hasPendingParseData = true;
        }

        /// <summary>
        /// File 0005
        /// </summary>
        private void Editor_UserInterfaceUpdate(object sender, RoutedEventArgs e)
        {
            // Passing false means the refresh runs only if new parse data arrived since the last
            // refresh.
            Editor_UserInterfaceUpdate0(false);
        }

        /// <summary>
        /// File 0005
        /// </summary>
        private void Editor_UserInterfaceUpdate0(bool force)
        {
            // ChooseParserForMeansOrNomeans sets this flag just before swapping the editor
            // language, so exactly one update is skipped. The pending flag is left untouched here,
            // so a later update still processes the parse data.
            if (SuppressSyntaxUIUpdateOnce)
            {
                System.Diagnostics.Debug.WriteLine("SuppressSyntaxUIUpdateOnce");
                SuppressSyntaxUIUpdateOnce = false;
                return;
            }
            // A forced call skips the pending check, but the pending flag is cleared either way.
            if ((!force) && (!hasPendingParseData)) return;
            hasPendingParseData = false;
            System.Diagnostics.Debug.WriteLine("Editor_UserInterfaceUpdate0");
            // Event handler that occurs after the text editor text is changed. Used to
            // populate the error list given the Syntax text editor completion of parsing process.
            bool textHasChanged = CPublicVariables.dbGraphics.ag[ADRAW.gCurrentGroup].SyntaxText != this.editor.ActiveView.CurrentSnapshot.Text;
            if (textHasChanged)
            {
                // While an output diagram is shown, edits do not mark the model dirty; the same
                // check below also blocks copying to the diagram.
                if (!GRAPHOUT.ShowingOutputPD())
                {
                    Module1d.Make_dirty(3);
                }
            }
            // The error list and the copy to the diagram both read this freshly built
            // CParsedSyntax, not editor.Document.ParseData, which IsParseOK reads.
            CParsedSyntax parsedSyntax = new CParsedSyntax();
            ActiproSoftware.Text.Parsing.LLParser.ILLParseData parseData = parsedSyntax.ParseData;
            // Update the ast editor text. This is an optional pane in the  UI.

            if (parseData != null)
            {
                
                // The AST pane is filled only when the ParseTree setting is on. Tabs in the tree
                // string become two spaces each.
                if (ClassLibrary1.Technical.ParseTree())
                {
                    if (parseData.Ast != null)
                    {
                        this.astOutputEditor.Document.SetText(parseData.Ast.ToTreeString(0).Replace("\t", "  "));
                    }
                    else
                    {
                        this.astOutputEditor.Document.SetText(null);
                    }
                }


                // Update error list 
                this.errorListView.ItemsSource = parseData.Errors;
                // Parser errors take priority; OtherErrors are shown only when the parser reported
                // none, so the list never mixes the two kinds.
                if (parseData.Errors.Count() == 0)
                {
                    this.errorListView.ItemsSource = parsedSyntax.OtherErrors;
                    if (parsedSyntax.OtherErrors.Count == 0)
                    {
                        // Syntax reaches the diagram only if all of these hold: the Input button
                        // is checked, there are no errors of either kind, the text changed, and no
                        // output diagram is shown.
                        if (ADRAW.mf_wpf.ButtonInput.IsChecked ?? false)
                        {
                            System.Console.WriteLine("PARSE DATA CHANGED");
                            if (textHasChanged)
                            {
                                if (!GRAPHOUT.ShowingOutputPD())
                                {
                                    // The text is stored before the copy. A later update then
                                    // compares equal and does not copy the same text a second
                                    // time.
                                    CPublicVariables.dbGraphics.ag[ADRAW.gCurrentGroup].SyntaxText = this.editor.ActiveView.CurrentSnapshot.Text;
                                    this.CopyFromSyntaxToPathDiagram();
                                }
                            }
                        }
                    }
                }
            }
            // Every button is re-enabled first. The syntax check below then switches off only the
            // commands that cannot run with syntax errors.
            MODULE2.Enable_all_buttons(true);

            Dirty.EnableOrDisableOutputButtons();
            MODULE2.CheckAnyObjects();
            if (!parsedSyntax.IsSyntaxOK())
            {

                // Command numbers 1 to 128 are cast straight to ADRAW.Cmd, matching the Cmd001 to
                // Cmd128 handler numbering. BmAllowSyntaxErrors decides, per number, whether a
                // command stays enabled.
                for (int i = 1; i <= 128; i++)
                {
                    if (!TBox1Form.CButtons.BmAllowSyntaxErrors(i))
                    {
                        MODULE2.Enable_button((ADRAW.Cmd)i, false);
                    }
                }
            }
            // Focus goes back to the editor only on updates that actually ran; suppressed or
            // skipped updates return before this point.
            editor.Focus();

        }

        internal void ChooseParserForMeansOrNomeans()
        {
            // The parser type changes only when it disagrees with the means-and-intercepts
            // checkbox or is still undefined. Repeated calls with the same checkbox state
            // therefore do not replace the language.
            if (ADRAW.AnalysisPropertiesForm.MeansInterceptsCheck.Checked)
            {
                if ((ZenraraGrammar.ParserType == ParserTypeEnum.nomeans) ||
                    (ZenraraGrammar.ParserType == ParserTypeEnum.undefined))
                {
                    ZenraraGrammar.ParserType = ParserTypeEnum.means;
                    // In the means branch the editor text is captured before the new language is
                    // assigned and written back afterwards. The nomeans branch only swaps the
                    // language.
                    string s = editor.Document.CurrentSnapshot.Text;

                    // The flag is set before the language swap, so the next UI update is skipped
                    // once.
                    SuppressSyntaxUIUpdateOnce = true;
                    editor.Document.Language = new ZenraraLanguageSyntaxLanguage();
                    editor.Document.SetText(s);
                    System.Console.WriteLine("Switched To means");

                }
            }
            else
            {
                if ((ZenraraGrammar.ParserType == ParserTypeEnum.means) ||
                    (ZenraraGrammar.ParserType == ParserTypeEnum.undefined))
                {
                    ZenraraGrammar.ParserType = ParserTypeEnum.nomeans;
                    SuppressSyntaxUIUpdateOnce = true;
                    editor.Document.Language = new ZenraraLanguageSyntaxLanguage();
                    System.Console.WriteLine("Switched To nomeans");

                }
            }
        }




        /// <summary>
        /// Sort order for paths, used by CopyPathDiagramToSyntax: first by Variable2's name, then
        /// paths whose Variable1 is not unique before those whose Variable1 is, then by Variable1's
        /// name. Names are lowercased and compared ordinally, so "B" and "b" tie and digits sort
        /// before letters. For example, a path with Variable2 "x" comes before one with Variable2
        /// "y", whatever their Variable1.
        /// </summary>
        private int ComparePaths(PDElement x, PDElement y)
        {
            string variable1X = x.Variable1.NameOrCaption.ToLower();
            string variable1Y = y.Variable1.NameOrCaption.ToLower();
            string variable2X = x.Variable2.NameOrCaption.ToLower();
            string variable2Y = y.Variable2.NameOrCaption.ToLower();
            if (string.CompareOrdinal(variable2X, variable2Y) < 0)
            {
                return -1;
            }
            else if (string.CompareOrdinal(variable2X, variable2Y) > 0)
            {
                return +1;
            }
            // same variable2X, same variable2Y
            else
            {
                bool uniqueX = x.Variable1.IsUniqueVariable();
                bool uniqueY = y.Variable1.IsUniqueVariable();
                // Unique-variable status decides the order before Variable1's name does; a
                // false/true pair returns -1, putting the non-unique one first.
                if (uniqueX != uniqueY) return uniqueX ? +1 : -1;

                if (string.CompareOrdinal(variable1X, variable1Y) < 0) return -1;
                else if (string.CompareOrdinal(variable1X, variable1Y) > 0) return +1;
                else return 0;
            }


        }


        /// <summary>
        /// Reads the editor document's own parse data. It returns false when there is no parse
        /// data, when that data is not LL parse data, or when it holds any error.
        /// </summary>
        internal bool IsParseOK()
        {
            object obj = this.editor.Document.ParseData as ILLParseData;
            if (obj != null)
            {
                if (((IParseErrorProvider)obj).Errors.Count() == 0)
                {
                    return (true);
                }
            }
            return (false);
        }








        internal bool IsDatasetVariable(string variableName)
        {
            
            // The lookup lowercases the argument, so "Age" and "age" give the same answer; a null
            // name throws.
            return (CPublicVariables.dbGraphics.ag[ADRAW.gCurrentGroup].DataSetVariableNamesLower.Contains(variableName.ToLower()));
        }

        internal bool IsUniqueVariable(string variableName)
        {
            return false; 
        }

        /// <summary>
        /// Maps an AST parameter node to parameter text and, through the ref arguments, to its span
        /// and whether parentheses were present. For a name-and-start-value node with children "b"
        /// and "0.5", the result is "b:0.5". A start-value node with child "0.5" gives "0.5?".
        /// </summary>
        private string ParameterStringFromNode(IAstNode aNode, ref int parameterOffset, ref int parameterLength, ref bool parameterParenPresent)
        {
            string returnValue;
            switch (aNode.Value)
            {
                case "(ParamFixedValue)":
                case "(ParamName)":
                    parameterOffset = Convert.ToInt32(aNode.StartOffset);
                    parameterLength = aNode.Length;
                    parameterParenPresent = true;
                    returnValue = aNode.Children[0].Value;
                    break;
                case "(ParamNameAndStartValue)":
                    parameterOffset = Convert.ToInt32(aNode.StartOffset);
                    parameterLength = aNode.Length;
                    parameterParenPresent = true;
                    returnValue = aNode.Children[0].Value + ":" + aNode.Children[1].Value;
                    break;
                case "(ParamStartValue)":
                    parameterOffset = Convert.ToInt32(aNode.StartOffset);
                    parameterLength = aNode.Length;
                    parameterParenPresent = true;
                    returnValue = aNode.Children[0].Value + "?";
                    break;
                case "(ParamEmptyParen)":
                    // For an empty pair of parentheses, the span is narrowed to the inside. A node
                    // "()" at offset 10 with length 2 gives offset 11 and length 0.
                    parameterOffset = Convert.ToInt32(aNode.StartOffset + 1);
                    parameterLength = aNode.Length - 2;
                    parameterParenPresent = true;
                    returnValue = "";
                    break;
                // Any other node counts as having no parenthesised parameter: the text is empty,
                // and the span covers the whole node.
                default:
                    parameterOffset = Convert.ToInt32(aNode.StartOffset);
                    parameterLength = aNode.Length;
                    parameterParenPresent = false;
                    returnValue = "";
                    break;
            }
            return returnValue;
        }


        private bool VariablesMatch(MiniVariable mv, PDElement e)
        {
            // Compares names case-insensitively by lowercasing both sides.
            return mv.M.Variable1.ToLower() == e.NameOrCaption.ToLower();

        }


        private bool CovariancesMatch(MiniElement m, PDElement e)
        {
            // Covariances have no direction, so either pairing of the two names matches. An
            // element (a, b) matches a covariance between objects named B and A.
            return ((m.Variable1.ToLower() == ADRAW.Objects[e.Obj1].NameOrCaption.ToLower()) &&
                (m.Variable2.ToLower() == ADRAW.Objects[e.Obj2].NameOrCaption.ToLower())) ||
                ((m.Variable1.ToLower() == ADRAW.Objects[e.Obj2].NameOrCaption.ToLower()) &&
                 (m.Variable2.ToLower() == ADRAW.Objects[e.Obj1].NameOrCaption.ToLower()));

        }


        private bool RegressionWeightsMatch(MiniElement m, PDElement e)
        {
            // Direction matters here, and the pairing is crossed: the element's Variable1 must
            // name Obj2 and its Variable2 must name Obj1. An element (y, x) matches a path whose
            // Obj1 is named x and whose Obj2 is named y.
            return ((m.Variable1.ToLower() == ADRAW.Objects[e.Obj2].NameOrCaption.ToLower()) &&
             (m.Variable2.ToLower() == ADRAW.Objects[e.Obj1].NameOrCaption.ToLower()));

        }


        private void RemovePdObjectsNotInSyntax(CParsedSyntax aParsedSyntax)
        {
            // The index advances only when an object is kept. After an erase the same index is
            // checked again, and the bound is re-read from ADRAW.NObjects on every pass.
            for (int I = 1; I <= ADRAW.NObjects; )
            {
                if (!aParsedSyntax.IsInSyntaxOrIsCaption(ADRAW.Objects[I]))
                {
                    M.Edit.Erase_(ADRAW.Objects[I]);
                }
                else
                    I = I + 1;
            }
        }


        /// <summary>
        /// Changes are applied in a fixed order: objects missing from the syntax are erased first,
        /// then variables, then extra variables, covariances and regression weights. Objects that
        /// already exist keep their identity and only have their values overwritten. Nothing
        /// happens when the parsed syntax has no AST.
        /// </summary>
        internal void CopyFromSyntaxToPathDiagram()
        {
            // Determine all objects from the syntax. The object could exist in the path diagram already. 
            CParsedSyntax parsedSyntax = new CParsedSyntax();
            if (parsedSyntax.Ast != null)
            {
                RemovePdObjectsNotInSyntax(parsedSyntax);
                // The count is reset from the collection after the removals, so every lookup loop
                // below, each bounded by NObjects, sees the current number of objects.
                ADRAW.NObjects = ADRAW.Objects.Count;

                //// Must do MiniVariables first which might create unique variables
                foreach (MiniVariable mv in parsedSyntax.Variables)
                {
                    PDElement inPD = this.IsVariableInPD(mv);
                    if (inPD == null)
                    {
                        if (IsDatasetVariable(mv.M.Variable1))
                        {
                            // The value arguments are passed as Value2 and then Value1, for both
                            // the observed and the unobserved case.
                            Pd.Observed(mv.M.Variable1, mv.M.Value2, mv.M.Value1);
                        }
                        else
                        {
                            Pd.Unobserved(mv.M.Variable1, mv.M.Value2, mv.M.Value1);
                        }
                    }
                    else
                    {
                        inPD.Value1 = mv.M.Value1;
                       // An existing variable always takes the syntax's Value1. Value2 is copied
                       // only when means and intercepts are in use, so otherwise it keeps its
                       // diagram value.
                       if (SyntaxCompletion.MeansAndIntercepts()) inPD.Value2 = mv.M.Value2;
                    }
                }
                // Variables recorded as extras get their values cleared to empty strings if they
                // already exist. New ones are created with only a name, observed when the name
                // belongs to the dataset.
                foreach (string s in parsedSyntax.AdditionalVariablesDict.Values)
                {
                    PDElement iPD = this.IsVariableInPD(s);
                    if (iPD == null)
                    {
                        if (IsDatasetVariable(s)) Pd.Observed(s);
                        else
                        {
                            Pd.Unobserved(s);
                        }
                    }
                    else
                    {
                        iPD.Value1 = "";
                        iPD.Value2 = "";
                    }
                }
                // Covariances and paths are matched only after both variable passes, so the
                // variable objects present then are the ones they are checked against.
                foreach (MiniElement m in parsedSyntax.Covariances)
                {
                    PDElement inPD = this.IsCovarianceInPD(m);
                    if (inPD == null)
                    {
                        Pd.Cov(m.Variable1, m.Variable2,m.Value1);
                    }
                    else
                    {
                        inPD.Value1 = m.Value1;
                    }
                }
                foreach (MiniElement m in parsedSyntax.RegressionWeights)
                {
                    PDElement inPD = this.IsRegressionWeightInPD(m);
                    if (inPD == null)
                    {   
                        Pd.Path(m.Variable1, m.Variable2, m.Value1);
                    }
                    else
                    {
                        inPD.Value1 = m.Value1;
                    }
                }
            }
        }


        private PDElement IsVariableInPD(MiniVariable mv)
        {
            // This is a linear scan from index 1 over variable objects only. If two variables
            // share a name, the first one wins.
            for (int I = 1; I <= ADRAW.NObjects; ++I)
            {
                if (ADRAW.Objects[I].IsVariable())
                {
                    if (this.VariablesMatch(mv, ADRAW.Objects[I]))
                    {
                        return ADRAW.Objects[I];
                    }
                }
            }
            return null;
        }


        private PDElement IsVariableInPD(string variableName)
        {
            for (int I = 1; I <= ADRAW.NObjects; ++I)
            {
                if (ADRAW.Objects[I].IsVariable())
                {
                    // Same case-insensitive match as VariablesMatch, but taking a plain name, as
                    // used for the extra variables.
                    if (variableName.ToLower() == ADRAW.Objects[I].NameOrCaption.ToLower())
                    {
                        return ADRAW.Objects[I];
                    }
                }
            }
            return null;
        }


        /// <summary>
        /// Returns the first covariance object that matches in either name order, or null.
        /// </summary>
        private PDElement IsCovarianceInPD(MiniElement m)
        {
            for (int I = 1; I <= ADRAW.NObjects; ++I)
            {
                if (ADRAW.Objects[I].IsCovariance())
                {
                    if (this.CovariancesMatch(m, ADRAW.Objects[I]))
                    {
                        return ADRAW.Objects[I];
                    }
                }
            }
            return null;
        }


        /// <summary>
        /// Returns the first path object whose endpoints match the crossed pairing in
        /// RegressionWeightsMatch, or null.
        /// </summary>
        private PDElement IsRegressionWeightInPD(MiniElement m)
        {
            for (int I = 1; I <= ADRAW.NObjects; ++I)
            {
                if (ADRAW.Objects[I].IsPath())
                {
                    if (this.RegressionWeightsMatch(m, ADRAW.Objects[I]))
                    {
                        return ADRAW.Objects[I];
                    }
                }
            }
            return null;
        }


        /// <summary>
        /// Decides whether the syntax must be regenerated. It returns true on the first difference
        /// found: no previous snapshot, an empty one, a changed parser type, a changed group, a
        /// changed object count, or any object that differs at the same index. Each answer is also
        /// passed to Comment.
        /// </summary>
        private bool PDChangedSincePreviousCopyToSyntax(PDESummary[] pds, ParserTypeEnum previousParserType, int previousCurrentGroup)
        {
            Comment("Has the PD changed since it was previously copied to syntax?");
            if (pds == null)
            {
                Comment("Answer 'yes' because the PD has not previously been copied to syntax.");
                return true;
            }
            else
            {
                // Slot 0 is never filled by CopyPathDiagramToSyntax, so a snapshot holding only
                // slot 0 means the previous PD had no objects.
                if (pds.Length < 2)
                {
                    Comment("Answer 'yes' because the previous PD had no objects.");
                    return true;
                }
            }
            if (previousParserType != ZenraraGrammar.ParserType)
            {
                Comment("Yes, because the parser type has changed from " +
                    ((int)previousParserType).ToString() + " to "
                    + ((int)ZenraraGrammar.ParserType).ToString() + ".");
                return true;
            }
            if (previousCurrentGroup != ADRAW.gCurrentGroup)
            {
                Comment("Yes, because the current group number has changed from " +
                    previousCurrentGroup.ToString() + " to " + ADRAW.gCurrentGroup.ToString() + ".");
                return true;
            }
            // A snapshot has NObjects + 1 slots. For example, one taken with 3 objects has length
            // 4; if NObjects is now 4, the message reads "from 3 to 4".
            if (pds.Length != ADRAW.NObjects + 1)
            {
                Comment("Yes, because the number of objects has changed from " +
                    Convert.ToString(pds.Length - 1) + " to " + ADRAW.NObjects.ToString() + ".");
                return true;
            }
            for (int i = 1; i <= ADRAW.NObjects; ++i)
            {
                PDElement pd1 = ADRAW.Objects[i];
                PDESummary pd2 = pds[i];

                // The comparison is index by index, so merely reordering objects counts as a
                // change. String equality here is case-sensitive.
                if (((int)pd1.o_type == pd2.o_type) &&
                    (pd1.NameOrCaption == pd2.nameOrCaption) &&
                    (pd1.Value1 == pd2.value1) &&
                    (pd1.Value2 == pd2.value2) &&
                    (pd1.Obj1 == pd2.obj1) &&
                    (pd1.Obj2 == pd2.obj2))
                {

                    // Everything is the same
                }
                else
                {
                    Comment("Yes, because a parameter name/value has changed.");
                    return true;
                }
            }
            Comment("No, the path diagram has not changed.");
            return false;


        }


        /// <summary>
        /// File 0005
        /// </summary>
        private void CopyPathDiagramToSyntax()
        {
            // Nothing is written unless the syntax view is showing.
            if (!this.IsSyntaxView()) return;

            // When the diagram matches the last snapshot, the editor text is left alone, so user
            // edits are not overwritten by an identical copy.
            if (!PDChangedSincePreviousCopyToSyntax(CopyPathDiagramToSyntax_PreviousPDESummary, CopyPathDiagramToSyntax_PreviousParserType, CopyPathDiagramToSyntax_previousCurrentGroup)) return;

            // The snapshot is taken before any syntax is written. Slot 0 stays null, which is what
            // the length check in PDChangedSincePreviousCopyToSyntax relies on.
            CopyPathDiagramToSyntax_PreviousPDESummary = new PDESummary[ADRAW.NObjects + 1];
            for (int i = 1; i <= ADRAW.NObjects; ++i)
            {
                CopyPathDiagramToSyntax_PreviousPDESummary[i] = new PDESummary(ADRAW.Objects[i]);
            }
            CopyPathDiagramToSyntax_PreviousParserType = ZenraraGrammar.ParserType;
            CopyPathDiagramToSyntax_previousCurrentGroup = ADRAW.gCurrentGroup;

            List<PDElement> pathList = new List<PDElement>();
            List<PDElement> covList = new List<PDElement>();
            List<PDElement> varList = new List<PDElement>();
            List<PDElement> exogList = new List<PDElement>();
            // Each object is tested against every category on its own. Exogenous variables
            // therefore also appear in varList.
            for (int I = 1; I <= ADRAW.Objects.Count; ++I)
            {
                if (ADRAW.Objects[I].IsPath())
                {
                    pathList.Add(ADRAW.Objects[I]);
                }
                if (ADRAW.Objects[I].IsCovariance())
                {
                    covList.Add(ADRAW.Objects[I]);
                }
                if (ADRAW.Objects[I].IsVariable())
                {
                    varList.Add(ADRAW.Objects[I]);
                    if (ADRAW.Objects[I].IsExogenousVariable())
                    {

                        exogList.Add(ADRAW.Objects[I]);
                    }
                }
            }
            // Paths are sorted with ComparePaths so their order does not depend on the order in
            // which the diagram's objects were created.
            pathList.Sort(ComparePaths);
            // The editor is reset to the group's stored syntax before the parsed syntax is built.
            // Unaccepted edits in the editor are replaced at this point.
            if (CPublicVariables.dbGraphics.ag[ADRAW.gCurrentGroup].SyntaxText != editor.Document.CurrentSnapshot.Text)
            {
                editor.Document.SetText(CPublicVariables.dbGraphics.ag[ADRAW.gCurrentGroup].SyntaxText);
            }
            CSyntaxHighlight.AllowHighlightingMatchedStrings = false;

            CParsedSyntax aParsedSyntax = new CParsedSyntax();


            // If the existing syntax describes the same paths, covariances and variables, it is
            // edited in place, and macros are filled in when an output diagram is shown. Otherwise
            // the syntax is rebuilt from scratch using the exogenous list rather than all
            // variables.
            if (this.SyntaxMatchesPathDiagram(aParsedSyntax, pathList, covList, varList))
            {// Update the syntax
                System.Console.WriteLine("syntax matches path diagram");
                this.UpdateSyntaxToMatchPD(aParsedSyntax);
                if (GRAPHOUT.ShowingOutputPD()) FillInTextMacrosInSyntax();
            }
            else
            { // Start from scratch
                CopyPathDiagramToSynTaxStartFresh(pathList, covList, exogList);
            }

        }


        /// <summary>
        /// Replaces text macros in the editor's syntax. The result goes to the editor only; the
        /// group's stored SyntaxText is not changed.
        /// </summary>
        private void FillInTextMacrosInSyntax()
        {
            string syntaxText = this.editor.Document.CurrentSnapshot.Text;
            string syntaxLower = syntaxText.ToLower();
            // Group, style and model numbers are 1-based, while these lists and ParameterStyles
            // are indexed from 0, hence the minus one.
            string groupName = ADRAW.cmf.MFGroupList.ItemString(ADRAW.gCurrentGroup - 1);
            // using macro names for SampleGroupSize and SampleNcmb risks uninitialized fields, with text unreplaced, until
            // various analyses  are run and macro fill happens.

            Draw3.ReplaceSpecificTextMacro(ref syntaxText, ref syntaxLower, @"\group", groupName, "");
            Draw3.ReplaceSpecificTextMacro(ref syntaxText, ref syntaxLower, @"\format", CConfig.ConfigZenrara.ParameterStyles[ADRAW.gCurrentStyle - 1].Name, "");
            groupName = ADRAW.cmf.MFmodelList.ItemString(ADRAW.gCurrentModel - 1);
            groupName = Module1e.Remove_ok(groupName);
            Draw3.ReplaceSpecificTextMacro(ref syntaxText, ref syntaxLower, @"\model", groupName, "");
            // Macros that need a fitted model may fail before any model has been fitted. The
            // exception is swallowed, and any macros not replaced stay as written.
            try
            {
                Draw3.ReplaceTextMacrosThatRequireFittingModel(ref syntaxText, ADRAW.amp[ADRAW.gCurrentModel].found_macros);
            }
            catch (Exception)
            {

            }
            // The lowercase copy is rebuilt because the previous call changes only syntaxText. A
            // stale copy would give wrong match positions in the next replacement.
            syntaxLower = syntaxText.ToLower();
            Draw3.ReplaceTextMacrosThatDoNotRequireFittingModel(ref syntaxText, ref syntaxLower);
            this.editor.Document.SetText(syntaxText);
        }

        private void SetEditorTextAndSyntaxText(string s)
        {

            // The stored text is set before the editor text. The next UI update then sees no
            // difference and does not copy this text back into the diagram.
            CPublicVariables.dbGraphics.ag[ADRAW.gCurrentGroup].SyntaxText = s;
            this.editor.Document.SetText(s);
            CSyntaxHighlight.AllowHighlightingMatchedStrings = false;

        }

        private string[] SplitLocalized(string s)
        {
            // A semicolon wins over a comma, so "1;2,5" gives "1" and "2,5". Parts are not
            // trimmed.
            if (s.Contains(";"))
            {
                return s.Split(';');
            }
            else if (s.Contains(","))
            {
                return s.Split(',');
            }
            else
            {
                // With no separator, the result is the trimmed input plus an empty string. Every
                // branch therefore returns at least two elements, and callers can read index 1
                // without a length check.
                string[] b = new string[2] { "", "" };
                b[0] = s.Trim();
                return b;
            }
        }

    }
}
