/*
 * Builds lookup keys and variable entries from parsed script nodes, and checks whether a diagram
 * element has a matching entry in the parsed script. Variable names, covariance pairs and
 * regression-weight pairs are lowercased before they are added to their key sets. AddVariable
 * turns a syntax node into an entry, appends it to the caller's list and records a parse error
 * when the name key is rejected. ElementState captures a diagram element's identifying fields at
 * construction time.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Parsing;
using ActiproSoftware.Text.Parsing.Implementation;
using Zenrara;
using TalviVio;
using Zenrara.LD;
using Zenrara.MiscTypes;

namespace Zenrara {
    public partial class wpf_Mform : Window, System.Windows.Markup.IComponentConnector {
        internal partial class ParsedModel {
            /// <summary>
            /// Builds an order-independent key: the two lowercased names are joined by the
            /// separator with the ordinally larger name first. So (X, y) and (y, x) both become "y"
            /// + separator + "x", and a covariance written either way maps to the same key.
            /// </summary>
            private bool AddCovarianceKey(cc5442c077191331ae1daec05de16de66 covariance) {
                string key = Convert.ToString((string.CompareOrdinal(covariance.variable1.ToLower(), covariance.variable2.ToLower()) <= 0) ? (covariance.variable2.ToLower() + A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(25120) + covariance.variable1.ToLower()) : (covariance.variable1.ToLower() + A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(25120) + covariance.variable2.ToLower()));
                return hashCovariances.Add(key);
            }

            /// <summary>
            /// Unlike the covariance key, this keeps the written order, so a weight from a to b and
            /// one from b to a give different keys.
            /// </summary>
            private bool AddRegressionWeightKey(cc5442c077191331ae1daec05de16de66 weight) {
                string item = Convert.ToString(weight.variable1.ToLower() + A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(25120) + weight.variable2.ToLower());
                return hashRegressionWeights.Add(item);
            }

            /// <summary>
            /// Only the lowercased name goes in, so "X" and "x" produce the same key. AddVariable
            /// treats a false result as a duplicate name.
            /// </summary>
            private bool AddVariableKey(c24cf20e8ef453fa9b410578a54ed3b21 variable) {
                return hashVariables.Add(variable.m.variable1.ToLower());
            }

            /// <summary>
            /// Child 0 of the node is the variable name and any further children are value
            /// expressions. The entry goes into variableList even when its name repeats an earlier
            /// one; the duplicate is reported through otherErrors instead.
            /// </summary>
            private void AddVariable(List<c24cf20e8ef453fa9b410578a54ed3b21> variableList, IAstNode node) {
                c24cf20e8ef453fa9b410578a54ed3b21 entry = new c24cf20e8ef453fa9b410578a54ed3b21();
                entry.m.variable1 = node.Children[0].Value;
                // A node without a start offset gets offset 0, so any error range for it starts at
                // the beginning of the document.
                if (node.Children[0].StartOffset.HasValue) {
                    entry.m.variable1Offset = node.Children[0].StartOffset.Value;
                }
                else {
                    entry.m.variable1Offset = 0;
                }
                entry.m.variable1Length = node.Children[0].Length;
                // The case is the number of children after the name. A node with more than two
                // value children matches no case, and its value fields are left as the new entry
                // set them.
                switch (node.Children.Count - 1) {
                    case 0:
                        // With no value, parameter 1's offset is placed at the name's end offset,
                        // the point just after the name.
                        entry.m.parameter1Offset = Convert.ToInt32(node.Children[0].EndOffset);
                        break;
                    case 1: {
                        // The helper reads and updates offset, length and the parenthesis flag
                        // through these locals, and the results are copied back into the entry
                        // afterwards.
                        int offset = entry.m.parameter1Offset;
                        int length = entry.m.parameter1Length;
                        bool parenPresent = entry.m.parameter1ParenPresent;
                        entry.m.value1 = A.c21243ab785bd5b60a5d94f8aeeca6b03.c8bda23cd8307d199bffb8d5f34970358.c4cb5a2d4bede61f88cb9d5dfca0d6da8(node.Children[1], ref offset, ref length, ref parenPresent);
                        entry.m.parameter1ParenPresent = parenPresent;
                        entry.m.parameter1Length = length;
                        entry.m.parameter1Offset = offset;
                        // With a single value, the second parameter slot is cleared explicitly.
                        entry.m.value2 = "";
                        entry.m.parameter2Offset = 0;
                        entry.m.parameter2Length = 0;
                        entry.m.parameter2ParenPresent = false;
                        break;
                    }
                    // With two values, child 1 fills value2 and child 2 fills value1, so their
                    // order in the node is the reverse of the slot numbering.
                    case 2: {
                        int offset = entry.m.parameter2Offset;
                        int length = entry.m.parameter2Length;
                        bool parenPresent = entry.m.parameter2ParenPresent;
                        entry.m.value2 = A.c21243ab785bd5b60a5d94f8aeeca6b03.c8bda23cd8307d199bffb8d5f34970358.c4cb5a2d4bede61f88cb9d5dfca0d6da8(node.Children[1], ref offset, ref length, ref parenPresent);
                        entry.m.parameter2ParenPresent = parenPresent;
                        entry.m.parameter2Length = length;
                        entry.m.parameter2Offset = offset;
                        offset = entry.m.parameter1Offset;
                        length = entry.m.parameter1Length;
                        parenPresent = entry.m.parameter1ParenPresent;
                        entry.m.value1 = A.c21243ab785bd5b60a5d94f8aeeca6b03.c8bda23cd8307d199bffb8d5f34970358.c4cb5a2d4bede61f88cb9d5dfca0d6da8(node.Children[2], ref offset, ref length, ref parenPresent);
                        entry.m.parameter1ParenPresent = parenPresent;
                        entry.m.parameter1Length = length;
                        entry.m.parameter1Offset = offset;
                        break;
                    }
                }
                variableList.Add(entry);
                if (!AddVariableKey(entry)) {
                    // The error range covers just the name: it runs from variable1Offset to that
                    // offset plus variable1Length, both mapped to positions in the editor's
                    // current snapshot. The checked sum throws OverflowException if the addition
                    // overflows.
                    this.otherErrors.Add(new ActiproSoftware.Text.Parsing.Implementation.ParseError(ParseErrorLevel.Error, ClassLibrary1.rr.xrMacro(A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(175208), entry.m.variable1), new TextPositionRange(A.c21243ab785bd5b60a5d94f8aeeca6b03.c8bda23cd8307d199bffb8d5f34970358.editor.Document.CurrentSnapshot.OffsetToPosition(entry.m.variable1Offset), A.c21243ab785bd5b60a5d94f8aeeca6b03.c8bda23cd8307d199bffb8d5f34970358.editor.Document.CurrentSnapshot.OffsetToPosition(checked(entry.m.variable1Offset + entry.m.variable1Length)))));
                }
            }
            /// <summary>
            /// Captions always count as present. Paths, covariances and variables are each matched
            /// by a linear scan over their own parsed list, using a separate comparer for each
            /// kind. Any other element kind returns false.
            /// </summary>
            internal bool IsElementInScript(PDElement element) {
                if (element.IsCaption()) {
                    return true;
                }
                if (element.IsPath()) {
                    foreach (cc5442c077191331ae1daec05de16de66 item in regressionWeights) {
                        if (A.c21243ab785bd5b60a5d94f8aeeca6b03.c8bda23cd8307d199bffb8d5f34970358.c04509140550ae2607f7294722424eeac(item, element)) {
                            return true;
                        }
                    }
                    return false;
                }
                if (element.IsCovariance()) {
                    foreach (cc5442c077191331ae1daec05de16de66 item2 in covariances) {
                        if (A.c21243ab785bd5b60a5d94f8aeeca6b03.c8bda23cd8307d199bffb8d5f34970358.cae94630b9e833daf90776e0d95ba2155(item2, element)) {
                            return true;
                        }
                    }
                    return false;
                }
                // If no variable matches, control falls through to the final false.
                if (element.IsVariable()) {
                    foreach (c24cf20e8ef453fa9b410578a54ed3b21 item3 in variables) {
                        if (A.c21243ab785bd5b60a5d94f8aeeca6b03.c8bda23cd8307d199bffb8d5f34970358.c00672a33f81ceafc0b674363aaa6e877(item3, element)) {
                            return true;
                        }
                    }
                }
                return false;
            }
        }

        /// <summary>
        /// Copies a PDElement's type, name or caption, values and Obj1/Obj2 at construction. Later
        /// changes to that element are not reflected here.
        /// </summary>
        private class ElementState {
            protected internal int ObjectType;

            protected internal string NameOrCaption;

            protected internal string Value1;

            protected internal string Value2;

            protected internal int Obj1;

            protected internal int Obj2;

            public ElementState(PDElement element) {
                // The element type is stored as its integer value, not as the enum type of o_type.
                ObjectType = (int)element.o_type;
                NameOrCaption = element.NameOrCaption;
                Value1 = element.Value1;
                Value2 = element.Value2;
                Obj1 = element.Obj1;
                Obj2 = element.Obj2;
            }
        }

        public delegate void DelegateSubOneStringArgument(string s);
    }
}
