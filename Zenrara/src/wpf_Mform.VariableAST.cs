/*
 * Checks a model specification for brace and path errors and gathers the variables it names. The
 * brace scan and the checks on each extracted path term all append to the shared otherErrors list.
 * Their offsets are turned into positions using the editor's current snapshot. After the
 * regression weights and covariances are filled, addLatentAndObservedVariablesInEquations appends
 * every name they mention that is not already declared. The static entry point waits for code
 * expansion to end, then reports success when the document is empty, or when an AST exists and no
 * error was collected.
 */
using System;
using System.Collections.Generic;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Parsing;
using ActiproSoftware.Text.Parsing.Implementation;
using ActiproSoftware.Text.Parsing.LLParser;
using ClassLibrary1;

namespace Zenrara
{
    public partial class wpf_Mform
    {
        #region Syntax checking
        internal partial class VariableAST
        {
            /// <summary>
            /// Both variable names of every term here are entered as model variables by
            /// addLatentAndObservedVariablesInEquations.
            /// </summary>
            public List<PathTerm> regressionWeights { get; set; }
            public HashSet<string> hashRegressionWeights { get; set; }
            public List<PathTerm> covariances { get; set; }
            public HashSet<string> hashCovariances { get; set; }
            /// <summary>
            /// all variables in the model:
            ///   variables from regression weights
            ///   variables from covariances
            /// </summary>
            public List<VariableDecl> variables { get; set; }
            /// <summary>
            /// Names entered from equations are matched against declared variables
            /// case-insensitively, by lowercasing both sides.
            /// </summary>
            public HashSet<string> hashVariables { get; set; }
            public Dictionary<string, VariableDecl> variableDictionary { get; set; }
            /// <summary>
            /// names of all variables
            /// </summary>
            public Dictionary<string, string> additionalVariablesDict { get; set; }
            /// <summary>
            /// ast node: concrete parse tree
            /// </summary>
            public ILLParseData parseData { get; set; }
            /// <summary>
            /// Must be non-null for getPpp_ParseErrors to report success.
            /// </summary>
            public IAstNode ast { get; set; }

            /// <summary>
            /// Supplies the text scanned by parseParentheses, although error positions are mapped
            /// through the editor's current snapshot.
            /// </summary>
            public ITextSnapshot snapshot { get; set; }
            /// <summary>
            /// syntax-based parse errors that are not from the LLParser/and not from ParamsError
            /// </summary>
            public List<IParseError> otherErrors { get; set; }
            #region setup lists
            /// <summary>
            /// Counts curly braces in one left-to-right pass and reports at most one error,
            /// stopping at the first problem; an empty text returns at once.
            /// </summary>
            private void parseParentheses()
            {
                ITextSnapshot ss = snapshot;
                var text = ss.GetText(LineTerminator.Newline);
                if (text.Length == 0) return;
                // Depth of open braces: 1 inside a block, 0 outside; other characters found by the
                // search leave it unchanged.
                var levelCounter = 0;
                int lastLocation = -1;
                while (true)
                {
                    var oldLastLocation = lastLocation;
                    // Searching from lastLocation + 1 moves past the last hit, so each special
                    // character is visited once.
                    lastLocation = text.IndexOfAny(specialCharacters, lastLocation + 1);
                    if (lastLocation == -1) {                        
                        // For "{a" the brace at offset 0 is the last hit, so the unclosed error is
                        // placed there; with no special characters at all the depth stays 0 and
                        // nothing is reported.
                        if (levelCounter > 0) addParseError(rr.xr("Model Specification syntax error. Opening curly brace{ unclosed."), oldLastLocation);
                        break;
                    }
                    if (text[lastLocation] == '{') levelCounter++;
                    else if (text[lastLocation] == '}') levelCounter--;
                    // For "{a{b}}" the second '{' raises the depth to 2 and is marked as nested.
                    if (levelCounter > 1)
                    {
                        addParseError(rr.xr("Model Specification syntax error. Nested {{ }} are not allowed."), lastLocation);
                        break;
                    }
                    // For "a}" the depth drops to -1 at the '}', which has no matching opener.
                    if (levelCounter < 0)
                    {
                        addParseError(rr.xr("Model Specification syntax error. No opening curly brace { preceeding."), lastLocation);
                        break;
                    }
                }
            }
        
            /// <summary>
            /// Marks a one-character range starting at offset; offset must lie inside the editor's
            /// current snapshot.
            /// </summary>
            private void addParseError(string message, int offset)
            {
                var start = A.Mf.TheTextEditor.Document.CurrentSnapshot.OffsetToPosition(offset);
                var end = A.Mf.TheTextEditor.Document.CurrentSnapshot.OffsetToPosition(offset + 1);
                var error = new ParseError(ParseErrorLevel.Error, message, new TextPositionRange(start, end));
                otherErrors.Add(error);
            }
            /* add variables named in regression weights and covariances that are not yet in the variable list */
            internal void addLatentAndObservedVariablesInEquations()
            {
                // Both ends of each regression weight are recorded under their lowercase name, and
                // the first spelling seen is kept.
                foreach (var i in regressionWeights)
                {
                    recursive_enterLatentVariable(i.variable1);
                    recursive_enterLatentVariable(i.variable2);
                }
                var covariancesLocal = covariances;
                foreach (var s in covariancesLocal)
                {
                    recursive_enterLatentVariable(s.variable1);
                    recursive_enterLatentVariable(s.variable2);
                }
                // Drops names that already have a declaration, ignoring case, so only undeclared
                // names remain.
                foreach (VariableDecl v in variables)
                {
                    if (additionalVariablesDict.ContainsKey(v.m.variable1.ToLower())) additionalVariablesDict.Remove(v.m.variable1.ToLower());
                }
                // Each remaining name becomes an implicit declaration; additionalVariablesDict is
                // not cleared here, so entries from earlier calls would also be added.
                foreach (var value in additionalVariablesDict.Values)
                {
                    var c = new VariableDecl();
                    c.m.variable1 = value;
                    c.ExplicitInSyntax = false;
                    variables.Add(c);
                }
            }
            /* lowercase all names, save dictionary lower to upper */
            private void recursive_enterLatentVariable(string s)
            {
                // Adds a name only if it is new. For example, "X1" and then "x1" store key "x1"
                // with value "X1".
                string ls = s.ToLower();
                if (!additionalVariablesDict.ContainsKey(ls)) additionalVariablesDict.Add(ls, s);
            }
            /// <summary>
            /// Only two shapes are handled: a "*" node or a "V_ABOVE_ARG" node in the second child.
            /// Any other value adds neither a declaration nor terms.
            /// </summary>
            private void extractFromStatement(List<PathTerm> implied, List<VariableDecl> variables, IAstNode x)
            {
                var variable0 = x.Children[0];
                var variable1 = x.Children[1];
                switch (variable1.Value)
                {
                    case "*":
                        {
                            // The "*" node itself is passed on, so each of its children becomes a
                            // path term from variable0.
                            variables.Add(new VariableDecl(variable0, null, null, null));
                            recursive_add(x.Children[1], variable0, implied);
                            break;
                        }
                    case "V_ABOVE_ARG":
                        {
                            // Here the argument's first child goes into the declaration, and its
                            // second child holds the terms.
                            variables.Add(new VariableDecl(variable0, null, null, variable1.Children[0]));
                            recursive_add(x.Children[1].Children[1], variable0, implied);
                            break;
                        }
                }
            }
            /// <summary>
            /// Makes one path term per child of n_right, each starting at n_latent, and reports an
            /// error for every term that fails hasObservedDeclaration.
            /// </summary>
            private void recursive_add(IAstNode n_right, IAstNode n_latent, List<PathTerm> implied)
            {
                foreach (var v in n_right.Children)
                {
                    PathTerm newGroup1;
                    if (v.Value == "+")
                    {
                        // A "+" child supplies its right operand as the second variable and its
                        // left operand as the third argument.
                        newGroup1 = new PathTerm(n_latent, v.Children[1], v.Children[0], null);
                    }
                    else
                    {
                        newGroup1 = new PathTerm(n_latent, v, null, null);
                        // Without a "+" operand, the parameter position is a zero-length mark at
                        // the start of the term.
                        newGroup1.parameter1Offset = Convert.ToInt32(v.StartOffset);
                        newGroup1.parameter1Length = 0;
                    }
                    implied.Add(newGroup1);
                    // The error covers only the second variable's text range.
                    if (!hasObservedDeclaration(newGroup1))
                    {
                        var errorStart = A.Mf.TheTextEditor.Document.CurrentSnapshot.OffsetToPosition(newGroup1.variable2Offset);
                        var errorEnd = A.Mf.TheTextEditor.Document.CurrentSnapshot.OffsetToPosition(newGroup1.variable2Offset + newGroup1.variable2Length);
                        var error = new ParseError(ParseErrorLevel.Error, rr.xrMacro2("No {1} description: ", newGroup1.variable1, newGroup1.variable2), new TextPositionRange(errorStart, errorEnd));
                        otherErrors.Add(error);
                    }
                }
            }

            /// <summary>
            /// Builds one path term from the children of parent; nothing happens when parent has no
            /// children.
            /// </summary>
            private void recursive_add(List<PathTerm> implied, 
                                      IAstNode parent)
            {
                var b = parent.Children.Count > 0;
                if (b)
                {
                    int skip0 = 0;
                    int skip1 = 0;
                    // A leading prefix marker shifts the variables one child to the right. For
                    // [marker, a, b] the term is (b, a, marker); for [a, b] it is (b, a, a).
                    switch (parent.Children[0].Value)
                    {
                        case "+*": 
                        case "+x":
                        case "++":
                            skip0 = 1;
                            skip1 = 1;
                            break;
                        case "*+":
                            skip0 = 1;
                            skip1 = 1;
                            break;
                        case "*-":
                            skip0 = 1;
                            skip1 = 1;
                            break;
                        default:
                            break;
                    }
                    var x = parent.Children.Count - skip0;

                    PathTerm newGroup1 = new PathTerm(
                        parent.Children[1 + skip0],
                        parent.Children[skip0],
                        parent.Children[0],
                        null);

                    // Without a marker there is no parameter text, so a zero-length position is
                    // set just after the second child.
                    if (skip0 == 0) {
                        newGroup1.parameter1Offset = Convert.ToInt32(parent.Children[1].EndOffset);
                        newGroup1.parameter1Length = 0;
                    }

                    implied.Add(newGroup1);
                    // Same names ignoring case, such as "F1" and "f1", are reported as a
                    // self-regression.
                    if (newGroup1.variable1.ToLower() == newGroup1.variable2.ToLower())
                    {
                        var errorStart = A.Mf.TheTextEditor.Document.CurrentSnapshot.OffsetToPosition(newGroup1.variable2Offset);
                        var errorEnd = A.Mf.TheTextEditor.Document.CurrentSnapshot.OffsetToPosition(newGroup1.variable1Offset + newGroup1.variable1Length);
                        var error = new ParseError(ParseErrorLevel.Error, rr.xrMacro("Predicted and predictor variable must be different: ", newGroup1.variable1), new TextPositionRange(errorStart, errorEnd));
                        otherErrors.Add(error);
                    }
                    // Both this error and the one above can be added for the same term.
                    if (!hasRegressionWeight(newGroup1))
                    {
                        var errorStart = A.Mf.TheTextEditor.Document.CurrentSnapshot.OffsetToPosition(newGroup1.variable2Offset);
                        var errorEnd = A.Mf.TheTextEditor.Document.CurrentSnapshot.OffsetToPosition(newGroup1.variable1Offset + newGroup1.variable1Length);
                        var error = new ParseError(ParseErrorLevel.Error, rr.xrMacro2("No regression weight for predicted regresssion weight", newGroup1.variable1, newGroup1.variable2), new TextPositionRange(errorStart, errorEnd));
                        otherErrors.Add(error);
                    }
                }
            }
            #endregion
            #region  getSyntaxParseErrors
            internal static bool check_getSyntaxParseErrors()
            {
                if (A.Mf.TheTextEditor.Document.CurrentSnapshot.HasContent == false) return true;
                while (A.Mf.expandingCode == true) A.Mf.UniChanged(false);
                // The check runs on a new instance, so its result depends on that instance's ast
                // and otherErrors.
                var t = new VariableAST();
                return t.getPpp_ParseErrors();
            }

            internal bool getPpp_ParseErrors()
            {
                if (A.Mf.TheTextEditor.Document.CurrentSnapshot.HasContent == false) return true;
                // Each of the three conditions must hold. If expansion is running, the AST is
                // missing, or any error was collected, the result is false.
                return !A.Mf.expandingCode && ast != null && otherErrors.Count == 0;
            }
            #endregion
        }
        #endregion
    }
}
