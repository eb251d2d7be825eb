/*
 * Turns the editor's latest parse of a model text into lists that can be compared with the path
 * diagram, and adds errors the grammar itself does not catch. The CParsedSyntax constructor walks
 * the top-level statements and files them: assignments become regression weights plus a variable
 * for the dependent, covariance statements become covariances, and variable statements become
 * variables. MiniElement records each name and parameter with its text offsets. The constructor
 * then adds variables that are only mentioned in paths or covariances, counts how often each
 * variable appears on each side of a regression, and checks curly braces. Repeats,
 * self-covariances and brace problems go into OtherErrors, which IsSyntaxOK reads together with
 * the parse state.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Parsing;
using ActiproSoftware.Text.Parsing.LLParser;
using ActiproSoftware.Text.Parsing.Implementation;
using ClassLibrary1;

namespace Zenrara
{
    public partial class Wpf_Mform : Window
    {
	    public delegate void DelegateSubOneStringArgument(string s);

        /// <summary>
        /// Pairs a MiniElement, holding a variable name and up to two parameter values, with counts
        /// of how often the name appears as the dependent (left) and as a predictor (right) of
        /// regression weights. The counts are filled only by the CParsedSyntax constructor.
        /// </summary>
        internal class MiniVariable
        {
            internal MiniElement M { get; set; }
            /// <summary>
            /// Stays true for names given by their own statement or as an assignment's dependent.
            /// It is false for names added only because a path or covariance mentions them.
            /// </summary>
            internal bool ExplicitInSyntax { get; set; } = true;
            private int numberOfTimesOnLeft;
            private int numberOfTimesOnRight;
            internal MiniVariable(IAstNode variable1Node, IAstNode variable2Node, IAstNode value1Node, IAstNode value2Node)
            {
                M = new MiniElement(variable1Node, variable2Node, value1Node, value2Node);
                numberOfTimesOnLeft = 0;
                numberOfTimesOnRight = 0;
            }
            internal MiniVariable()
            {
                M = new MiniElement();
                numberOfTimesOnLeft = 0;
                numberOfTimesOnRight = 0;
            }
            internal void IncrementTimesOnLeft()
            {
                numberOfTimesOnLeft++;
            }
            internal void IncrementTimesOnRight()
            {
                numberOfTimesOnRight++;
            }
            /// <summary>
            /// True when the variable is never a dependent, is the predictor of exactly one
            /// regression weight, and is not a dataset variable. For example, a name used once as
            /// the predictor in y←x has left 0 and right 1.
            /// </summary>
            internal bool IsUnique()
            {
                return ((numberOfTimesOnLeft == 0) && (numberOfTimesOnRight == 1) && !ADRAW.mf_wpf.IsDatasetVariable(M.Variable1));
            }
            /// <summary>
            /// True when the variable takes part in more than one regression weight on either side
            /// and is not a dataset variable. For example, F as the predictor in x1←F and x2←F has
            /// right 2.
            /// </summary>
            internal bool IsLatent()
            {
                return ((numberOfTimesOnLeft + numberOfTimesOnRight > 1) && !ADRAW.mf_wpf.IsDatasetVariable(M.Variable1));
            }

        }

        /// <summary>
        /// Holds up to two variable names and two parameter values from one statement, with the
        /// text offset and length of each. Missing parts are empty strings with zero spans.
        /// </summary>
        internal class MiniElement
        {
            internal string Variable1 { get; set; }
            internal int Variable1Offset { get; set; }
            internal int Variable1Length { get; set; }
            internal string Variable2 { get; set; }
            internal int Variable2Offset { get; set; }
            internal int Variable2Length { get; set; }
            internal string Value1 { get; set; }
            internal string Value2 { get; set; }
            internal int Parameter1Offset { get; set; }
            internal int Parameter1Length { get; set; }
            internal bool Parameter1ParenPresent { get; set; }
            internal int Parameter2Offset { get; set; }
            internal int Parameter2Length { get; set; }
            internal bool Parameter2ParenPresent { get; set; }
            internal PDElement MatchingElementInPD { get; set; } = null;
            internal MiniElement(IAstNode variable1Node, IAstNode variable2Node, IAstNode value1Node, IAstNode value2Node)
            {
                // StartOffset is nullable; a null start falls back to offset 0.
                if (variable1Node != null)
                {
                    Variable1 = variable1Node.Value;
                    if (variable1Node.StartOffset != null)
                        Variable1Offset = (int)variable1Node.StartOffset;
                    else
                        Variable1Offset = 0;
                    Variable1Length = variable1Node.Length;
                }
                else
                {
                    Variable1 = "";
                    Variable1Offset = 0;
                    Variable1Length = 0;
                }

                if (variable2Node != null)
                {
                    Variable2 = variable2Node.Value;
                    if (variable2Node.StartOffset != null)
                        Variable2Offset = (int)variable2Node.StartOffset;
                    else
                        Variable2Offset = 0;
                    Variable2Length = variable2Node.Length;
                }
                else
                {
                    Variable2 = "";
                    Variable2Offset = 0;
                    Variable2Length = 0;
                }
                if (value1Node != null)
                {
                    // Properties cannot be passed by ref, so the current parameter span is copied
                    // into locals. ParameterStringFromNode fills them while returning the value
                    // text, and the results are copied back.
                    int offset1 = Parameter1Offset;
                    int length1 = Parameter1Length;
                    bool parenPresent1 = Parameter1ParenPresent;
                    Value1 = ADRAW.mf_wpf.ParameterStringFromNode(value1Node, ref offset1, ref length1, ref parenPresent1);
                    Parameter1ParenPresent = parenPresent1;
                    Parameter1Length = length1;
                    Parameter1Offset = offset1;
                }
                else
                {
                    Value1 = "";
                    Parameter1Offset = 0;
                    Parameter1Length = 0;
                    Parameter1ParenPresent = false;
                }
                if (value2Node != null)
                {
                    int offset2 = Parameter2Offset;
                    int length2 = Parameter2Length;
                    bool parenPresent2 = Parameter2ParenPresent;
                    Value2 = ADRAW.mf_wpf.ParameterStringFromNode(value2Node, ref offset2, ref length2, ref parenPresent2);
                    Parameter2ParenPresent = parenPresent2;
                    Parameter2Length = length2;
                    Parameter2Offset = offset2;
                }
                else
                {
                    Value2 = "";
                    Parameter2Offset = 0;
                    Parameter2Length = 0;
                    Parameter2ParenPresent = false;
                }
                MatchingElementInPD = null;

            }
            /// <summary>
            /// Builds an empty element with blank names and values and zero-length parameter spans;
            /// the variable offsets and lengths keep their default of 0.
            /// </summary>
            internal MiniElement()
            {
                Variable1 = "";
                Value1 = "";
                Parameter1Offset = 0;
                Parameter1Length = 0;
                Parameter1ParenPresent = false;
                Variable2 = "";
                Value2 = "";
                Parameter2Offset = 0;
                Parameter2Length = 0;
                Parameter2ParenPresent = false;
                MatchingElementInPD = null;
            }

        }


        /// <summary>
        /// Reflects the parse data that was current when the instance was constructed;
        /// RecheckIsSyntaxOK builds a fresh one for each check.
        /// </summary>
        internal class CParsedSyntax
        {
            internal ITextSnapshot Snapshot { get; set; }
            internal List<MiniElement> RegressionWeights { get; set; } = new List<MiniElement>();
            /// <summary>
            /// Keys are "dependent/predictor" in lower case, so the same weight written in other
            /// casing counts as a repeat.
            /// </summary>
            internal HashSet<string> HashRegressionWeights { get; set; } = new HashSet<string>();
            internal List<MiniElement> Covariances { get; set; } = new List<MiniElement>();
            /// <summary>
            /// Keys hold the two lower-cased names in ordinal order, so a/b and b/a give one key.
            /// </summary>
            internal HashSet<string> HashCovariances { get; set; } = new HashSet<string>();
            internal List<MiniVariable> Variables { get; set; } = new List<MiniVariable>();
            /// <summary>
            /// Holds lower-cased names from variable statements only.
            /// </summary>
            internal HashSet<string> HashVariables { get; set; } = new HashSet<string>();
            /// <summary>
            /// Maps a lower-cased name to the first MiniVariable with that name, including implicit
            /// ones; the regression weights drive its counts.
            /// </summary>
            internal Dictionary<string, MiniVariable> VariableDictionary { get; set; } = new Dictionary<string, MiniVariable>();

            /// <summary>
            /// Filled by ConstructAdditionalVariables; after it runs, it holds only names that no
            /// variable entry covers.
            /// </summary>
            internal Dictionary<string, string> AdditionalVariablesDict { get; set; } = new Dictionary<string, string>();  // key is lowered string, value is original string
            internal ActiproSoftware.Text.Parsing.LLParser.ILLParseData ParseData { get; set; } = null;
            internal IAstNode Ast { get; set; } = null;
            /// <summary>
            /// Holds errors found here rather than by the parser, each as a ParseError with a range
            /// in the current snapshot.
            /// </summary>
            internal List<IParseError> OtherErrors { get; set; } = new List<IParseError>();
            readonly char[] CheckForBalancedBraces_MatchChars = new char[] { '{','}'};
            internal CParsedSyntax()
            {
                // A missing parse result, any parser error or a missing tree ends construction
                // early. Ast then stays null, so IsSyntaxOK reports failure, and Snapshot is left
                // unset.
                ParseData = ADRAW.mf_wpf.editor.Document.ParseData as ILLParseData;
                if (ParseData == null)
                {
                    return;
                }
                if (ParseData.Errors.Count() > 0)
                {
                    return;
                }
                Ast = ParseData.Ast;
                if (Ast is null)
                {
                    return;
                }
                else
                {
                    for (int i = 0; i < Ast.Children.Count; i++)
                    {
                        IAstNode i_thNode = Ast.Children[i];
                        // Each top-level node's Value names the statement kind; any other kind is
                        // only written to the console and skipped.
                        switch (i_thNode.Value)
                        {
                            case "Assign":
                                GetMoreRegressionWeightsAndIntercepts(RegressionWeights, Variables, i_thNode);
                                break;
                            case "Covariances":
                                GetOneMoreCovariance(Covariances, i_thNode);
                                break;
                            case "VariableStatement":
                                GetOneMoreVarianceAndMean(Variables, i_thNode);
                                break;
                            default:
                                Console.WriteLine("Should never occur");
                                break;
                        }
                    }
                    // Runs after all statements are read, so every mentioned name is known. It
                    // runs before the dictionary is built, so implicit variables also receive
                    // counts.
                    ConstructAdditionalVariables();
                    VariableDictionary = new Dictionary<string, MiniVariable>();
                    for (int i = 0; i < Variables.Count; i++)
                    {
                        MiniVariable mv = Variables[i];
                        // A dependent may be listed both by its assignment and by its own
                        // statement. The check keeps the first entry and avoids the exception Add
                        // throws on a repeated key.
                        if (!VariableDictionary.ContainsKey(mv.M.Variable1.ToLower()))
                            VariableDictionary.Add(mv.M.Variable1.ToLower(), mv);
                    }
                    // Each weight adds one to its dependent's left count and one to its
                    // predictor's right count. For example, the weights y←a and y←b give y left 2,
                    // and give a and b right 1 each.
                    for (int i = 0; i < RegressionWeights.Count; i++)
                    {
                        MiniElement me = RegressionWeights[i];
                        if (VariableDictionary.ContainsKey(me.Variable1.ToLower()))
                            VariableDictionary[me.Variable1.ToLower()].IncrementTimesOnLeft();
                        if (VariableDictionary.ContainsKey(me.Variable2.ToLower()))
                            VariableDictionary[me.Variable2.ToLower()].IncrementTimesOnRight();
                    }
                    // The snapshot is taken only here, and CheckForBalancedBraces reads its text.
                    Snapshot = ADRAW.mf_wpf.editor.Document.CurrentSnapshot;
                    CheckForBalancedBraces();
                }
            }

            /// <summary>
            /// Walks every '{' and '}' in order, keeping a depth count, and records at most one
            /// error. A depth of 2 means a brace opened inside another, a depth below 0 means a '}'
            /// with no opener, and a depth above 0 at the end means an opener was never closed. For
            /// "{a{b}}" the '{' at offset 2 raises the depth to 2 and is reported. For "{a" the
            /// error points at offset 0, the last brace found.
            /// </summary>
            private void CheckForBalancedBraces()
            {
                string document_text = Snapshot.GetText(LineTerminator.Newline);
                if (document_text.Length == 0)
                    return;
                Int32 brace_count = 0;
                // Starts at -1 so that the first search begins at offset 0.
                Int32 previousNdx = -1;
                while (true)
                {

                    Int32 i = document_text.IndexOfAny(CheckForBalancedBraces_MatchChars, previousNdx + 1);
                    if (i == -1)
                    {
                        if (brace_count > 0)
                        {
                            ShowError(Rr.Xr("11613_A '{' character is not followed by a '}' character."), previousNdx);
                        }
                        break;
                    }
                    else
                    {
                        if (document_text[i] == '{')
                            brace_count++;
                        else if (document_text[i] == '}')
                            brace_count--;
                    }

                    if (brace_count > 1)
                    {
                        ShowError(Rr.Xr("11614_Comments are nested. (Comments may not be nested.)"), i);
                        break;
                    }
                    else if (brace_count < 0)
                    {
                        ShowError(Rr.Xr("11615_A '}' character is not preceded by a '{' character."), i);
                        break;
                    }
                    previousNdx = i;
                }
            }

            /// <summary>
            /// Marks the single character at the offset as the error range.
            /// </summary>
            private void ShowError(string description, Int32 offset)
            {
                TextPosition StartPos = ADRAW.mf_wpf.editor.Document.CurrentSnapshot.OffsetToPosition(offset);
                TextPosition EndPos = ADRAW.mf_wpf.editor.Document.CurrentSnapshot.OffsetToPosition(offset + 1);

                ParseError pe = new ParseError(ParseErrorLevel.Error, description, new TextPositionRange(StartPos, EndPos));
                OtherErrors.Add(pe);
            }

            /// <summary>
            /// Gathers every name used in regression weights and covariances and drops those
            /// already in Variables, which covers declared names and assignment dependents. The
            /// rest are appended as variables with ExplicitInSyntax false and empty values.
            /// </summary>
            internal void ConstructAdditionalVariables()
            {
                for (int i = 0; i < RegressionWeights.Count; i++)
                {
                    MiniElement m = RegressionWeights[i];
                    TryToAdd(m.Variable1);
                    TryToAdd(m.Variable2);
                }
                for (int i = 0; i < Covariances.Count; i++)
                {
                    MiniElement m = Covariances[i];
                    TryToAdd(m.Variable1);
                    TryToAdd(m.Variable2);
                }
                for (int i = 0; i < Variables.Count; i++)
                {
                    MiniVariable m = Variables[i];
                    if (AdditionalVariablesDict.ContainsKey(m.M.Variable1.ToLower()))
                        AdditionalVariablesDict.Remove(m.M.Variable1.ToLower());
                }
                foreach (string s in AdditionalVariablesDict.Values)
                {
                    MiniVariable newMV = new MiniVariable();
                    newMV.M.Variable1 = s;
                    newMV.ExplicitInSyntax = false;
                    Variables.Add(newMV);
                }
            }

            /// <summary>
            /// Keys by lower case and keeps the first spelling seen, so "Anxiety" followed by
            /// "ANXIETY" stores one entry with "Anxiety".
            /// </summary>
            private void TryToAdd(string variableNameWithOriginalCase)
            {
                string variableName = variableNameWithOriginalCase.ToLower();
                if (!AdditionalVariablesDict.ContainsKey(variableName))
                    AdditionalVariablesDict.Add(variableName, variableNameWithOriginalCase);
            }

            /// <summary>
            /// Children[0] is the dependent and Children[1] the right-hand side. The dependent is
            /// added as a variable in both shapes. With an intercept, the right side's first child
            /// is the intercept parameter, stored as the variable's Value2, and its second child
            /// holds the predictors. Any other right-hand side adds nothing.
            /// </summary>
            private void GetMoreRegressionWeightsAndIntercepts(List<MiniElement> regressionWeights, List<MiniVariable> variancesAndMeans, IAstNode aNode)
            {
                IAstNode dependentVariableNode = aNode.Children[0];
                IAstNode rightHandSideNode = aNode.Children[1];
                switch (rightHandSideNode.Value)
                {
                    case "AdditiveExpression":
                        variancesAndMeans.Add(new MiniVariable(dependentVariableNode, null, null, null));
                        DoAdditiveExpression(rightHandSideNode, aNode.Children[0], regressionWeights);
                        break;
                    case "AdditiveExpressionWithIntercept":
                        variancesAndMeans.Add(new MiniVariable(dependentVariableNode, null, null, rightHandSideNode.Children[0]));
                        DoAdditiveExpression(rightHandSideNode.Children[1], dependentVariableNode, regressionWeights);
                        break;
                }
            }

            /// <summary>
            /// Turns each child of the expression into one regression weight from that predictor to
            /// the dependent. A "PrefixedVariableName" child carries its parameter as child 0 and
            /// the name as child 1. A bare name gets a zero-length parameter span at its start,
            /// where Convert.ToInt32 turns a null offset into 0.
            /// </summary>
            private void DoAdditiveExpression(IAstNode aNode, IAstNode dependentVariableNode, List<MiniElement> regressionWeights)
            {
                foreach (IAstNode potentialPredictorNode in aNode.Children)
                {
                    MiniElement newMiniElement;
                    if (potentialPredictorNode.Value == "PrefixedVariableName")
                    {
                        newMiniElement = new MiniElement(dependentVariableNode, potentialPredictorNode.Children[1], potentialPredictorNode.Children[0], null);
                    }
                    else
                    {
                        newMiniElement = new MiniElement(dependentVariableNode, potentialPredictorNode, null, null);
                        newMiniElement.Parameter1Offset = Convert.ToInt32(potentialPredictorNode.StartOffset);
                        newMiniElement.Parameter1Length = 0;
                    }
                    regressionWeights.Add(newMiniElement);
                    // The weight is listed before the check, so a repeat stays in
                    // RegressionWeights and also gets an error spanning the predictor's name. The
                    // key is ordered, so y←x and x←y count as different weights.
                    if (!IsRegressionWeightUnique(newMiniElement))
                    {
                        TextPosition StartPos = ADRAW.mf_wpf.editor.Document.CurrentSnapshot.OffsetToPosition(newMiniElement.Variable2Offset);
                        TextPosition EndPos = ADRAW.mf_wpf.editor.Document.CurrentSnapshot.OffsetToPosition(newMiniElement.Variable2Offset + newMiniElement.Variable2Length);
                        string m = Rr.XrMacro2("11616_The regression weight for predicting %1 from %2 appears more than once.", newMiniElement.Variable1, newMiniElement.Variable2);
                        ParseError pe = new ParseError(ParseErrorLevel.Error, m, new TextPositionRange(StartPos, EndPos));
                        OtherErrors.Add(pe);
                    }
                }
            }

            /// <summary>
            /// Reads a covariance node whose children are an optional leading parameter node
            /// followed by two names; each listed parameter kind shifts the names by one. With
            /// children [parameter, a, b], Variable2 is a and Variable1 is b. Without a parameter,
            /// Variable2 is child 0 and Variable1 is child 1. A node with no children adds nothing.
            /// </summary>
            private void GetOneMoreCovariance(List<MiniElement> covariances, IAstNode aNode)
            {
                Int32 nAstElementsThatDontMatter;
                if (aNode.Children.Count > 0)
                {
                    switch (aNode.Children[0].Value)
                    {
                        case "(ParamEmptyParen)":
                            nAstElementsThatDontMatter = 1;
                            break;
                        case "(ParamFixedValue)":
                        case "(ParamName)":
                            nAstElementsThatDontMatter = 1;
                            break;
                        case "(ParamNameAndStartValue)":
                            nAstElementsThatDontMatter = 1; break;
                        case "(ParamStartValue)":
                            nAstElementsThatDontMatter = 1; break;
                        default:
                            nAstElementsThatDontMatter = 0;
                            break;
                    }

                    MiniElement newMiniElement = new MiniElement(aNode.Children[1 + nAstElementsThatDontMatter], aNode.Children[nAstElementsThatDontMatter], aNode.Children[0], null);
                    if (nAstElementsThatDontMatter == 0)
                    {
                        // Without a parameter, the parameter span is empty and placed at the end
                        // of the second name.
                        newMiniElement.Parameter1Offset = Convert.ToInt32(aNode.Children[1].EndOffset);
                        newMiniElement.Parameter1Length = 0;
                    }
                    covariances.Add(newMiniElement);
                    // The comparison ignores case. The error range runs from the start of
                    // Variable2, the earlier child, to the end of Variable1, covering both names.
                    if (newMiniElement.Variable1.ToLower() == newMiniElement.Variable2.ToLower())
                    {
                        TextPosition StartPos = ADRAW.mf_wpf.editor.Document.CurrentSnapshot.OffsetToPosition(newMiniElement.Variable2Offset);
                        TextPosition EndPos = ADRAW.mf_wpf.editor.Document.CurrentSnapshot.OffsetToPosition(newMiniElement.Variable1Offset + newMiniElement.Variable1Length);
                        string m = Rr.XrMacro("11617_You cannot specify the covariance between the variable %1 and itself. Consider typing %1 on a line by itself in order to estimate its variance.", newMiniElement.Variable1);
                        ParseError pe = new ParseError(ParseErrorLevel.Error, m, new TextPositionRange(StartPos, EndPos));
                        OtherErrors.Add(pe);

                    }

                    // A self-covariance also goes through this repeat check, with the same error
                    // range.
                    if (!IsCovarianceUnique(newMiniElement))
                    {
                        TextPosition StartPos = ADRAW.mf_wpf.editor.Document.CurrentSnapshot.OffsetToPosition(newMiniElement.Variable2Offset);
                        TextPosition EndPos = ADRAW.mf_wpf.editor.Document.CurrentSnapshot.OffsetToPosition(newMiniElement.Variable1Offset + newMiniElement.Variable1Length);
                        string m = Rr.XrMacro2("11618_The covariance between %2 and %1 appears more than once.", newMiniElement.Variable1, newMiniElement.Variable2);
                        ParseError pe = new ParseError(ParseErrorLevel.Error, m, new TextPositionRange(StartPos, EndPos));
                        OtherErrors.Add(pe);

                    }

                }
            }

            /// <summary>
            /// Returns true for an empty document. Otherwise it keeps calling
            /// Editor_UserInterfaceUpdate0 until no parse is pending, so the new CParsedSyntax
            /// reads finished parse data, and then asks that instance.
            /// </summary>
            internal static bool RecheckIsSyntaxOK()
            {
                CParsedSyntax ParsedSyntax;
                bool b = false;
                if (!ADRAW.mf_wpf.editor.Document.CurrentSnapshot.HasContent) return true;
                while (ADRAW.mf_wpf.hasPendingParseData)
                {
                    ADRAW.mf_wpf.Editor_UserInterfaceUpdate0(false);
                }
                ParsedSyntax = new CParsedSyntax();
                if (ParsedSyntax != null)
                    b = ParsedSyntax.IsSyntaxOK();
                return b;
            }

            /// <summary>
            /// An empty document passes. A pending parse, a missing tree (including after parser
            /// errors), or any entry in OtherErrors fails.
            /// </summary>
            internal bool IsSyntaxOK()
            {
                if (!ADRAW.mf_wpf.editor.Document.CurrentSnapshot.HasContent) return true;
                if (ADRAW.mf_wpf.hasPendingParseData) return false;
                if (Ast is null) return false;
                if (OtherErrors.Count > 0)
                    return false;
                return true;
            }

            /// <summary>
            /// The key puts the ordinally larger lower-cased name first, so ("a","b") and ("b","a")
            /// both give "b/a". HashSet.Add returns false when the key is already present and
            /// records it otherwise.
            /// </summary>
            private bool IsCovarianceUnique(MiniElement mc)
            {
                String variable1 = mc.Variable1.ToLower();
                String variable2 = mc.Variable2.ToLower();


                String cKeyString = Convert.ToString(String.CompareOrdinal(variable1, variable2) > 0 ? variable1 + "/" + variable2 : variable2 + "/" + variable1);
                bool bIsUnique = HashCovariances.Add(cKeyString);
                return bIsUnique;
            }

            /// <summary>
            /// Adding records the key, so calling this twice for the same element reports it as a
            /// repeat.
            /// </summary>
            private bool IsRegressionWeightUnique(MiniElement mc)
            {
                String variable1 = mc.Variable1.ToLower();
                String variable2 = mc.Variable2.ToLower();

                String cKeyString = variable1 + "/" + variable2;
                bool bIsUnique = HashRegressionWeights.Add(cKeyString);
                return bIsUnique;
            }
            /// <summary>
            /// Only variable statements pass through here, so a name that is also an assignment's
            /// dependent is not reported.
            /// </summary>
            private bool IsVariableUnique(MiniVariable mv)
            {
                String variable1 = mv.M.Variable1.ToLower();
                bool bIsUnique = HashVariables.Add(variable1);
                return bIsUnique;
            }
            /// <summary>
            /// Child 0 is the name. With one child there are no values and an empty parameter span
            /// at the end of the name. With two, child 1 fills Value1; with three, child 1 fills
            /// Value2 and child 2 fills Value1. Any other count records only the name.
            /// </summary>
            private void GetOneMoreVarianceAndMean(List<MiniVariable> variables, IAstNode aNode)
            {
                MiniVariable mv = new MiniVariable();
                mv.M.Variable1 = aNode.Children[0].Value;
                if (aNode.Children[0].StartOffset != null)
                    mv.M.Variable1Offset = (int)aNode.Children[0].StartOffset;
                else
                    mv.M.Variable1Offset = 0;
                mv.M.Variable1Length = aNode.Children[0].Length;

                switch (aNode.Children.Count)
                {
                    case 1:
                        mv.M.Parameter1Offset = Convert.ToInt32(aNode.Children[0].EndOffset);
                        break;
                    case 2:
                        {
                            int offset1 = mv.M.Parameter1Offset;
                            int length1 = mv.M.Parameter1Length;
                            bool parenPresent1 = mv.M.Parameter1ParenPresent;
                            mv.M.Value1 = ADRAW.mf_wpf.ParameterStringFromNode(aNode.Children[1], ref offset1, ref length1, ref parenPresent1);
                            mv.M.Parameter1ParenPresent = parenPresent1;
                            mv.M.Parameter1Length = length1;
                            mv.M.Parameter1Offset = offset1;
                            mv.M.Value2 = "";
                            mv.M.Parameter2Offset = 0;
                            mv.M.Parameter2Length = 0;
                            mv.M.Parameter2ParenPresent = false;
                        }
                        break;
                    case 3:
                        {
                            int offset2 = mv.M.Parameter2Offset;
                            int length2 = mv.M.Parameter2Length;
                            bool parenPresent2 = mv.M.Parameter2ParenPresent;
                            mv.M.Value2 = ADRAW.mf_wpf.ParameterStringFromNode(aNode.Children[1], ref offset2, ref length2, ref parenPresent2);
                            mv.M.Parameter2ParenPresent = parenPresent2;
                            mv.M.Parameter2Length = length2;
                            mv.M.Parameter2Offset = offset2;
                            int offset1 = mv.M.Parameter1Offset;
                            int length1 = mv.M.Parameter1Length;
                            bool parenPresent1 = mv.M.Parameter1ParenPresent;
                            mv.M.Value1 = ADRAW.mf_wpf.ParameterStringFromNode(aNode.Children[2], ref offset1, ref length1, ref parenPresent1);
                            mv.M.Parameter1ParenPresent = parenPresent1;
                            mv.M.Parameter1Length = length1;
                            mv.M.Parameter1Offset = offset1;
                        }
                        break;

                }
                // The variable is listed before the check, so a repeated name stays in Variables
                // and gets an error over the name; VariableDictionary later keeps the first entry.
                variables.Add(mv);
                if (!IsVariableUnique(mv))
                {
                    TextPosition StartPos = ADRAW.mf_wpf.editor.Document.CurrentSnapshot.OffsetToPosition(mv.M.Variable1Offset);
                    TextPosition EndPos = ADRAW.mf_wpf.editor.Document.CurrentSnapshot.OffsetToPosition(mv.M.Variable1Offset + mv.M.Variable1Length);
                    string m = Rr.XrMacro("11619_The variable name %1 appears more than once.", mv.M.Variable1);
                    ParseError pe = new ParseError(ParseErrorLevel.Error, m, new TextPositionRange(StartPos, EndPos));
                    OtherErrors.Add(pe);

                }

            }

            /// <summary>
            /// Captions always count as present. Paths, covariances and variables are compared with
            /// their lists through the form's match methods, and implicit variables count too. Any
            /// other element kind returns false.
            /// </summary>
            internal bool IsInSyntaxOrIsCaption(PDElement e)
            {
                if (e.IsCaption())
                    return true;
                if (e.IsPath())
                {
                    for (int i = 0; i < RegressionWeights.Count; i++)
                    {
                        if (ADRAW.mf_wpf.RegressionWeightsMatch(RegressionWeights[i], e))
                            return true;
                    }
                    return false;
                }
                if (e.IsCovariance())
                {
                    for (int i = 0; i < Covariances.Count; i++)
                    {
                        if (ADRAW.mf_wpf.CovariancesMatch(Covariances[i], e))
                            return true;
                    }
                    return false;
                }
                if (e.IsVariable())
                {
                    for (int i = 0; i < Variables.Count; i++)
                    {
                        if (ADRAW.mf_wpf.VariablesMatch(Variables[i], e))
                            return true;
                    }
                    return false;
                }
                return false;
            }



        }

        /// <summary>
        /// Copies six PDElement fields, storing o_type as Int32.
        /// </summary>
        private class PDESummary
        {
            protected internal Int32 o_type;
            protected internal String nameOrCaption;
            protected internal String value1;
            protected internal String value2;
            protected internal int obj1;
            protected internal int obj2;
            public PDESummary(PDElement e)
            {
                o_type = (Int32)e.o_type;
                nameOrCaption = e.NameOrCaption;
                value1 = e.Value1;
                value2 = e.Value2;
                obj1 = e.Obj1;
                obj2 = e.Obj2;
            }

        }


    }
}
