/*
 * Builds a path-diagram model from the syntax editor's current LL parse result. The PathDiagram
 * constructor stops early when the parse data is not LL data, has errors or has no AST. Otherwise
 * it walks the AST's top-level children, filling regression-weight, covariance and variable lists
 * through the populate helpers. PDEntry records the text, offsets and lengths of up to two
 * variable nodes and two parameter nodes, and PDVariable wraps one PDEntry with counters. After
 * kludge runs, a case-insensitive name dictionary is built and the counters are updated from the
 * regression weights. Adornments are then painted against the snapshot taken just before.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Threading;
using System.ComponentModel.Composition;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Utility;
using ActiproSoftware.Text.Implementation;
using ActiproSoftware.Text.Parsing;
using ActiproSoftware.Text.Parsing.LLParser;
using System.Windows.Controls.Primitives;
using Zenrara;
using System.Windows.Interop;
using System.Windows.Forms;

namespace Zenrara
{
    public partial class wpf_Mform : Window {

        /// <summary>
        /// Compares with string.StartsWith(string), which is culture-sensitive, against
        /// c4cae6a62dccf5929196a3ac822428774; a null text throws.
        /// </summary>
        private bool startsWithPrefix(string text)
        {
            return text.StartsWith(c4cae6a62dccf5929196a3ac822428774);
        }

        /// <summary>
        /// Wraps one PDEntry and counts how often its name occurs as the first and the second
        /// variable of a regression weight; only the PathDiagram constructor's counting pass shown
        /// here feeds those counters.
        /// </summary>
        internal class PDVariable
        {
            /// <summary>
            /// Bumped by NLVincrease, once for each regression weight whose variable1 matches this
            /// variable's name.
            /// </summary>
            private int nlvIncreaseCount;
            /// <summary>
            /// Bumped by NLVdecrease, once for each regression weight whose variable2 matches this
            /// variable's name.
            /// </summary>
            private int nlvDecreaseCount;

            /// <summary>
            /// Both constructors start the counters at zero, so the later counting pass alone
            /// decides the appears* results.
            /// </summary>
            public PDVariable(IAstNode variable1Node, IAstNode variable2Node, IAstNode parameter1Node, IAstNode parameter2Node)
            {
                m = new PDEntry(variable1Node, variable2Node, parameter1Node, parameter2Node);
                nlvIncreaseCount = 0;
                nlvDecreaseCount = 0;
            }

            public PDVariable()
            {
                m = new PDEntry();
                nlvIncreaseCount = 0;
                nlvDecreaseCount = 0;
            }

            /// <summary>
            /// Holds the parsed names, values and positions; its variable1 is the name used for
            /// dictionary lookups and known-variable checks.
            /// </summary>
            public PDEntry m { get; set; }

            /// <summary>
            /// Defaults to true for every instance; nothing in the shown code changes it.
            /// </summary>
            public bool ExplicitInSyntax { get; set; } = true;

            protected internal void NLVincrease()
            {
                nlvIncreaseCount++;
            }

            protected internal void NLVdecrease()
            {
                nlvDecreaseCount++;
            }

            /// <summary>
            /// True only for counts (0, 1): for example, a name seen once as variable2 and never as
            /// variable1 qualifies, unless isKnownVariable reports its variable1.
            /// </summary>
            protected internal bool appearsOnceAsTarget()
            {
                if (nlvIncreaseCount == 0 && nlvDecreaseCount == 1)
                    return !Globals.MainForm.isKnownVariable(m.variable1);
                return false;
            }

            /// <summary>
            /// Any total above one qualifies, e.g. counts (1, 1) or (0, 2), again excluding names
            /// isKnownVariable accepts.
            /// </summary>
            protected internal bool appearsMoreThanOnce()
            {
                if (nlvIncreaseCount + nlvDecreaseCount > 1)
                    return !Globals.MainForm.isKnownVariable(m.variable1);
                return false;
            }
        }

        /// <summary>
        /// Holds up to two variable names and two parameter values with the source offset, length
        /// and parenthesis flag of each; an absent node leaves an empty string and zeros.
        /// </summary>
        internal class PDEntry
        {
            public PDEntry(IAstNode variable1Node, IAstNode variable2Node, IAstNode parameter1Node, IAstNode parameter2Node)
            {
                matchingElementInPD = null;

                if (variable1Node != null)
                {
                    variable1 = variable1Node.Value;
                    // A node without a start offset is recorded at offset 0, the same as a missing
                    // node.
                    if (variable1Node.StartOffset.HasValue)
                        variable1Offset = variable1Node.StartOffset.Value;
                    else
                        variable1Offset = 0;
                    variable1Length = variable1Node.Length;
                }
                else
                {
                    // A null node yields an empty name, not null, so later ToLower calls on
                    // variable1 and variable2 do not throw.
                    variable1 = "";
                    variable1Offset = 0;
                    variable1Length = 0;
                }

                if (variable2Node != null)
                {
                    variable2 = variable2Node.Value;
                    if (variable2Node.StartOffset.HasValue)
                        variable2Offset = variable2Node.StartOffset.Value;
                    else
                        variable2Offset = 0;
                    variable2Length = variable2Node.Length;
                }
                else
                {
                    variable2 = "";
                    variable2Offset = 0;
                    variable2Length = 0;
                }

                if (parameter1Node != null)
                {
                    // Properties cannot be passed by ref, so the current values (still 0, 0 and
                    // false here) go through locals that getParameterValue may update and that are
                    // then copied back.
                    int offset = parameter1Offset;
                    int length = parameter1Length;
                    bool parenPresent = parameter1ParenPresent;
                    // The returned value becomes value1, while offset, length and the parenthesis
                    // flag come back through the ref arguments.
                    value1 = Globals.MainForm.getParameterValue(parameter1Node, ref offset, ref length, ref parenPresent);
                    parameter1ParenPresent = parenPresent;
                    parameter1Length = length;
                    parameter1Offset = offset;
                }
                else
                {
                    value1 = "";
                    parameter1Offset = 0;
                    parameter1Length = 0;
                    parameter1ParenPresent = false;
                }

                if (parameter2Node != null)
                {
                    // Same ref round trip as for the first parameter, storing into the second
                    // parameter's fields.
                    int offset = parameter2Offset;
                    int length = parameter2Length;
                    bool parenPresent = parameter2ParenPresent;
                    value2 = Globals.MainForm.getParameterValue(parameter2Node, ref offset, ref length, ref parenPresent);
                    parameter2ParenPresent = parenPresent;
                    parameter2Length = length;
                    parameter2Offset = offset;
                }
                else
                {
                    value2 = "";
                    parameter2Offset = 0;
                    parameter2Length = 0;
                    parameter2ParenPresent = false;
                }

                matchingElementInPD = null;
            }

            /// <summary>
            /// Offsets and lengths of variable1 and variable2 are not assigned here and keep the
            /// int default of 0.
            /// </summary>
            public PDEntry()
            {
                variable1 = "";
                value1 = "";
                parameter1Offset = 0;
                parameter1Length = 0;
                parameter1ParenPresent = false;
                variable2 = "";
                value2 = "";
                parameter2Offset = 0;
                parameter2Length = 0;
                parameter2ParenPresent = false;
                matchingElementInPD = null;
            }

            public string variable1 { get; set; }
            public int variable1Offset { get; set; }
            public int variable1Length { get; set; }
            public string variable2 { get; set; }
            public int variable2Offset { get; set; }
            public int variable2Length { get; set; }
            public string value1 { get; set; }
            public string value2 { get; set; }
            public PDElement matchingElementInPD { get; set; } = null;
            public int parameter1Offset { get; set; }
            public int parameter1Length { get; set; }
            public bool parameter1ParenPresent { get; set; }
            public int parameter2Offset { get; set; }
            public int parameter2Length { get; set; }
            public bool parameter2ParenPresent { get; set; }
        }

        internal partial class PathDiagram
        {
            /// <summary>
            /// These sets are created empty here; the shown constructor does not add to them.
            /// </summary>
            public HashSet<string> regWeightVars { get; set; }
            public HashSet<string> covarOMVs { get; set; }
            public HashSet<string> variableNames { get; set; }
            public Dictionary<string, string> KnownDictionary { get; set; }
            /// <summary>
            /// Created empty; the constructor reads errors straight from the parse data without
            /// copying them into this list.
            /// </summary>
            public List<IParseError> parseErrors { get; set; }

            private char[] braceChars;

            /// <summary>
            /// Reads whatever parse data the editor document holds at construction time, so a
            /// diagram built before parsing finishes stays empty.
            /// </summary>
            public PathDiagram() //constructor
            {
                this.regressionWeights = new List<PDEntry>();
                this.regWeightVars = new HashSet<string>();
                this.covariances = new List<PDEntry>();
                this.covarOMVs = new HashSet<string>();
                this.variables = new List<PDVariable>();
                this.variableNames = new HashSet<string>();
                this.variableDictionary = new Dictionary<string, PDVariable>();

                KnownDictionary = new Dictionary<string, string>();
                parseData = null;
                ast = null;
                parseErrors = new List<IParseError>();
                braceChars = new char[] { '{', '}' };

                /* get errors first, stop parse here if any */
                IParseData parsedDocument = ((ICodeDocument)Globals.MainForm.syntaxEditor.Document).ParseData;
                // The as-cast gives null for parse data that is not LL data, which skips all
                // population and painting.
                parseData = parsedDocument as ILLParseData;
                ILLParseData lldata = parseData;

                if (lldata == null) {
                }
                else {
                    IEnumerable<IParseError> errors = lldata.Errors;

                    // Any parse error leaves ast null and every list empty, and no adornments are
                    // painted.
                    if (errors.Count() == 0) {
                        ast = parseData.Ast;
                        if (ast == null) {
                        }
                        else {

                            // Only direct children of the root are visited; deeper nodes are left
                            // to the populate helpers.
                            for (int i = 0; i < ast.Children.Count; ++i)
                            {
                                IAstNode node = ast.Children[i];
                                string nodeValue = node.Value;

                                // Dispatch is on the node's Value string; an unrecognized value is
                                // only written to the console and then skipped.
                                switch (nodeValue)
                                {
                                    case "html_1ArrowVar":
                                        // The single-arrow handler also receives the variables
                                        // list, not just the regression weights.
                                        populateRegressionOrCovarianceWeightJunit(this.regressionWeights, this.variables, node);
                                        break;
                                    case "html_2ArrowVar":
                                        populateCovarianceWeightsJunit(this.covariances, node);
                                        break;
                                    case "html_Variable":
                                        populateVariablesJunit(this.variables, node);
                                        break;
                                    default:
                                        System.Console.WriteLine("AST node problem");
                                        break;
                                }
                            }


                            // Runs after every top-level node is processed and before the
                            // dictionary is built, so its effect on the lists is seen by the
                            // counting below.
                            kludge();

                            //populate variableDictionary
                            variableDictionary = new Dictionary<string, PDVariable>();
                            foreach (PDVariable myIn in variables)
                            {
                                // Keys are lower-cased, so names differing only in case share one
                                // entry; the first PDVariable wins and later duplicates are
                                // dropped.
                                if (!variableDictionary.ContainsKey(myIn.m.variable1.ToLower())) //add to dictionary if it doesn't contain it
                                    variableDictionary.Add(myIn.m.variable1.ToLower(), myIn);
                            }


                            // For a weight with variable1 "a" and variable2 "B", variable a gets
                            // one increase and variable b one decrease; names without a variable
                            // entry are ignored.
                            foreach (PDEntry myIn in regressionWeights)
                            {
                                if (variableDictionary.ContainsKey(myIn.variable1.ToLower()))
                                    variableDictionary[myIn.variable1.ToLower()].NLVincrease();
                                if (variableDictionary.ContainsKey(myIn.variable2.ToLower()))
                                    variableDictionary[myIn.variable2.ToLower()].NLVdecrease();

                            }

                            // Captured just before painting so adornment offsets refer to the same
                            // text version that was parsed.
                            snapshot = Globals.MainForm.syntaxEditor.Document.CurrentSnapshot;
                            paintAdornments();
                       }

                    }
                }
            }
        }

    }
}
