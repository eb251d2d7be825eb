/*
 * Builds IntelliPrompt completion lists for one line of the model editor from the tokens around
 * the caret. GetCompletionList opens a snapshot reader at the caret. GetPreTokens then walks
 * backward and GetPostTokens forward, each filling a static list that the PreviousTokens overloads
 * and RemoveVariablesAlreadyOnThisLine read later, so both scans must run before those helpers are
 * used. The tokens before the caret are counted and matched against fixed patterns to pick a
 * symbol dictionary from CompletionSymbolLists. That list may be merged with the data file's
 * variables and then filtered. The means parser mode switches the after-equals patterns and the
 * lists they offer.
 */
using ActiproSoftware.Text;
using ActiproSoftware.Text.Parsing;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Zenrara.TestLexer
{
    static class SyntaxCompletion
    {

        /// <summary>
        /// Copy of a token's id and text, kept so the lists stay valid after the reader has moved
        /// on.
        /// </summary>
        public class MyToken
        {
            public int Id;
            public string Text;

            public MyToken(int Id, string Text)
            {
                this.Id = Id;
                this.Text = Text;
            }
        }
        /// <summary>
        /// Tokens before the caret in the order they are read backward, so index 0 is the closest
        /// one; whitespace is left out. Rewritten on every request and shared by the matching and
        /// filtering helpers.
        /// </summary>
        static List<MyToken> PreTokens;
        /// <summary>
        /// Tokens from the caret's own token toward the line end, in reading order, without
        /// whitespace.
        /// </summary>
        static List<MyToken> PostTokens;


        public enum State
        {
            StartOfStatement,
            AfterEquals

        }
        /// <summary>
        /// Reads backward until the line start or a START token, which is itself kept as the last
        /// entry. MEANS tokens are stored as EQUAL with text "=", so the after-equals logic treats
        /// both alike.
        /// </summary>
        static void GetPreTokens(ActiproSoftware.Text.ITextSnapshotReader rdr)
        {
            PreTokens = new List<MyToken>();

            while (true)
            {
                // Checked before each read so the scan never crosses into the previous line.
                if (rdr.IsAtSnapshotLineStart)
                    break;

                rdr.ReadTokenReverse();
                int id = rdr.Token.Id;
                string theToken = rdr.TokenText;
                if (id == (int)Tokens.MEANS)
                {
                    id = (int)Tokens.EQUAL;
                    theToken = "=";
                }
                if (id != (int)Tokens.WHITESPACE)
                    PreTokens.Add(new MyToken(id, theToken));
                if (id == (int)Tokens.START)
                    break;
            }
        }

        /// <summary>
        /// Stores the token under the reader first, then reads forward until the line end or a
        /// START token; the token reached at the line end is not stored. MEANS becomes EQUAL here
        /// as in GetPreTokens, except for that first token, which is stored as read.
        /// </summary>
        static void GetPostTokens(ActiproSoftware.Text.ITextSnapshotReader rdr)
        {
            PostTokens = new List<MyToken>();
            if (!rdr.IsAtSnapshotLineEnd)
            {
                if (rdr.Token.Id != (int)Tokens.WHITESPACE)
                    PostTokens.Add(new MyToken(rdr.Token.Id, rdr.TokenText));

                while (true)
                {
                    rdr.ReadToken();
                    if (rdr.IsAtSnapshotLineEnd)
                        break;
                    int id = rdr.Token.Id;
                    string theToken = rdr.TokenText;
                    if (id == (int)Tokens.MEANS)
                    {
                        id = (int)Tokens.EQUAL;
                        theToken = "=";
                    }
                    if (id != (int)Tokens.WHITESPACE)
                        PostTokens.Add(new MyToken(id, theToken));
                    if (id == (int)Tokens.START)
                        break;
                }
            }
        }



        /// <summary>
        /// Writes the heading and then each dictionary value, in key order, indented six spaces, to
        /// the console.
        /// </summary>
        static void TestOut(string message, SortedDictionary<string, string> names)
        {
            Console.WriteLine(message);
            for (int k = 0; k < names.Count; k++)
            {
                Console.WriteLine( "      " +  names.Values.ElementAt(k));
            }

        }

        /// <summary>
        /// Shows the message only when the current group's data file yields no variables;
        /// completion carries on either way.
        /// </summary>
        private static void WarnIfThereIsNoDataFile()
        {
            List<CompletionItem> theData = DataVariableCompletionItems(CPublicVariables.dbGraphics.ag[ADRAW.gCurrentGroup]);
            bool TheresNoDataFile = theData.Count > 0;
            if (!TheresNoDataFile)
                ClassLibrary1.Su.StdMsgBox
                    (ClassLibrary1.Rr.Xr("11623_Please specify a data file before pressing CTRL-SPACE."));
        }


        /// <summary>
        /// Fills session.Items and returns; leaving the collection empty means the provider opens
        /// no popup.
        /// </summary>
        internal static void GetCompletionList(CompletionSession session, IEditorView view)
        {
            WarnIfThereIsNoDataFile();
            int hereCaretOffset;

            hereCaretOffset = view.Selection.CaretOffset;

            CompletionSymbolLists theSymbolLists = new CompletionSymbolLists(view);


            // Console dump of every symbol list, done on each request.
            Console.WriteLine("---------------------");
           TestOut("covariances", theSymbolLists.Covariances);
            TestOut("CannotBeExogenous Variables", theSymbolLists.CannotBeExogenousVariables);
            TestOut("AlreadyEndogenous Variables", theSymbolLists.AlreadyEndogenousVariables);
            TestOut("CannotBeEndogenous Variables", theSymbolLists.CannotBeEndogenousVariables);    
             TestOut("intercepts", theSymbolLists.Intercepts);
            TestOut("means", theSymbolLists.Means);
            TestOut("regressionWeights", theSymbolLists.RegressionWeights);
           TestOut("variables", theSymbolLists.Variables);
            TestOut("variances", theSymbolLists.Variances);

            // begnning here, just get tokens, find the match

            int TheStartingOffset;
            ITextSnapshotReader TheSnapShot;

            // The reader's Token is the one at the caret; its offset is saved so the forward scan
            // can restart there.
            TheSnapShot = (view as ITextView).CurrentSnapshot.GetReader(hereCaretOffset);
            TheStartingOffset = TheSnapShot.Offset;

            // At a line start there are no previous tokens, so exogenous candidates are offered
            // along with data variables not yet in the model.
            if (TheSnapShot.IsAtSnapshotLineStart)
            {
                AddListToCompletionList(theSymbolLists.CanBeExogenousVariables(), session.Items);
                AddNonModelDataVariablesToCompletionList(session.Items, theSymbolLists.Variables);
               
            }
            else
            {
                int id = TheSnapShot.Token.Id;
                string theKey = TheSnapShot.Token.Key;
                string theTokenText = TheSnapShot.TokenText;

                GetPreTokens(TheSnapShot);
                Console.WriteLine("");
                Console.WriteLine("-----------------------------------------------------------------");
                Console.WriteLine("This token key =" + theKey + " " + theTokenText + " " + id.ToString());
                Console.WriteLine("-----------------------------------------------------------------");

                // GetPreTokens moved the reader back; resetting it makes GetPostTokens begin at
                // the caret token.
                TheSnapShot.Offset = TheStartingOffset;

                GetPostTokens(TheSnapShot);

                // One token before the caret and an equals sign right after it: nothing is added,
                // so no popup opens.
                if (PreTokens.Count == 1 && PostTokens.Count > 0 && PostTokens[0].Id == (int)Tokens.EQUAL)
                {
                    //We are up against an equal sign
                    return;
                }


                // Tally of token kinds before the caret; only the equals, paren and plus counts
                // steer the cases below.
                int TheCountOfEquals = 0;
                int CountOfVariablesOnThisLine = 0;
                int CountOfOpenParen = 0;
                int CountOfCloseParen = 0;
                int CountOfQuotedVariables = 0;
                int CountOfPlus = 0;

                for (int k = 0; k < PreTokens.Count; k++)
                {
                    switch (PreTokens[k].Id)
                    {
                        case (int)Tokens.ATVARIABLE:
                            CountOfVariablesOnThisLine++;
                            break;

                        case (int)Tokens.EQUAL:
                            TheCountOfEquals++;
                            break;

                        case (int)Tokens.OPENPAREN:
                            CountOfOpenParen++;
                            break;

                        case (int)Tokens.CLOSEPAREN:
                            CountOfCloseParen++;
                            break;

                        case (int)Tokens.QUOTEDVARIABLE:
                            CountOfQuotedVariables++;
                            break;

                        case (int)Tokens.PLUS:
                            CountOfPlus++;
                            break;

                        case (int)Tokens.COMMENT:
                            break;

                    }
                }
                // When only whitespace precedes the caret, the list is empty and no items are
                // added.
                if (PreTokens.Count > 0)
                {
                    // No EQUAL (or MEANS) before the caret, so the caret is on the left-hand side.
                    if (TheCountOfEquals == 0)
                    {
                        // left of the equals

                        if (PreTokens.Count == 3 && PreviousTokens((int)Tokens.ATVARIABLE, (int)Tokens.ATVARIABLE, (int)Tokens.OPENPAREN))
                        {
                            // The whole line before the caret is ATVARIABLE ATVARIABLE OPENPAREN
                            // in reading order; the Count test makes the pattern cover the full
                            // line, not just its end.
                            AddListToCompletionList(theSymbolLists.Covariances, session.Items);
                        }
                        else if (PreTokens.Count == 4 && PreviousTokens((int)Tokens.ATVARIABLE, (int)Tokens.SEMICOLON, (int)Tokens.ATVARIABLE, (int)Tokens.OPENPAREN))
                        {
                            // Same case, with a SEMICOLON between the two ATVARIABLE tokens.
                            AddListToCompletionList(theSymbolLists.Covariances, session.Items);
                        }
                        else if (PreviousTokens((int)Tokens.ATVARIABLE, (int)Tokens.OPENPAREN))
                        {
                            // ATVARIABLE then OPENPAREN just before the caret, anywhere on the
                            // line: means in means mode, variances otherwise.
                            if (MeansAndIntercepts())
                            {
                                AddListToCompletionList(theSymbolLists.Means, session.Items);
                            }
                            else
                            {
                                AddListToCompletionList(theSymbolLists.Variances, session.Items);
                            }
                        }
                        else if (PreviousTokens((int)Tokens.QUOTEDVARIABLE, (int)Tokens.OPENPAREN))
                        {
                            // QUOTEDVARIABLE then OPENPAREN offers variances in either mode.
                            AddListToCompletionList(theSymbolLists.Variances, session.Items);
                        }
                        else if ((PreTokens.Count == 1 && PreviousTokens((int)Tokens.ATVARIABLE))
                              || (PreTokens.Count == 2 && PreviousTokens((int)Tokens.ATVARIABLE, (int)Tokens.SEMICOLON)))
                        {
                            // Only ATVARIABLE, or ATVARIABLE then SEMICOLON, precedes the caret.
                            // Both sources are added first, so the two removals that follow filter
                            // items from both: variables already on the line and any in
                            // CannotBeExogenousVariables.
                            AddListToCompletionList(theSymbolLists.CanBeExogenousVariables(), session.Items);
                            AddNonModelDataVariablesToCompletionList(session.Items, theSymbolLists.Variables);
                            RemoveVariablesAlreadyOnThisLine(session.Items);
                            RemoveVariablesInThisDictionary(theSymbolLists.CannotBeExogenousVariables, session.Items);
                        }
                    }
                    else
                    {
                        // after the equals
                        if (MeansAndIntercepts())
                        {

                            // In means mode, a line that is exactly ATVARIABLE EQUAL OPENPAREN
                            // before the caret gets intercepts.
                            if (PreTokens.Count == 3 && PreviousTokens((int)Tokens.ATVARIABLE, (int)Tokens.EQUAL, (int)Tokens.OPENPAREN))
                            {
                                AddListToCompletionList(theSymbolLists.Intercepts, session.Items);
                                return;
                            }

                            // PreTokens[I - 1] back to [I - 3] are the farthest tokens read, which
                            // are the line's first tokens when the scan reached the line start.
                            // The line must open with ATVARIABLE EQUAL OPENPAREN and already hold
                            // a CLOSEPAREN and a PLUS, or no items are added. Example: ATVARIABLE
                            // EQUAL OPENPAREN NUMBER CLOSEPAREN PLUS OPENPAREN gives I = 7, one
                            // close paren and one plus, so the check passes.
                            int I = PreTokens.Count;
                            if (I < 3 || PreTokens[I - 1].Id != (int)Tokens.ATVARIABLE 
                                 || PreTokens[I - 2].Id != (int)Tokens.EQUAL  
                                  || PreTokens[I-3].Id != (int)Tokens.OPENPAREN
                                || CountOfCloseParen == 0 
                                    || CountOfPlus == 0)
                                return;

                            // Continuing the example, OPENPAREN is nearest the caret and open
                            // parens (2) are exactly one more than close parens (1), so regression
                            // weights are offered.
                            if (PreviousTokens((int)Tokens.OPENPAREN))
                            {
                                if (CountOfOpenParen == CountOfCloseParen + 1 && CountOfCloseParen > 0)
                                {
                                    AddListToCompletionList(theSymbolLists.RegressionWeights, session.Items);
                                    return;
                                }
                            }

                            // With all parens closed and no NUMBER or FLOAT right before the
                            // caret, offer model variables plus data variables not in the model,
                            // minus those already on the line.
                            if (CountOfCloseParen > 0)
                                if (!PreviousTokens((int)Tokens.NUMBER) && !PreviousTokens((int)Tokens.FLOAT)
                                        && CountOfOpenParen == CountOfCloseParen)
                            {
                                AddListToCompletionList(theSymbolLists.Variables, session.Items);
                                AddNonModelDataVariablesToCompletionList(session.Items, theSymbolLists.Variables);
                                RemoveVariablesAlreadyOnThisLine(session.Items);
                                return;
                            }
                         }
                        else
                        {
                            // Outside means mode, any OPENPAREN right before the caret offers
                            // regression weights, whatever the paren counts.
                            if (PreviousTokens((int)Tokens.OPENPAREN))
                            {
                                AddListToCompletionList(theSymbolLists.RegressionWeights, session.Items);
                                return;
                            }
                            // Otherwise balanced parens and no number just before the caret give
                            // the variable list, filtered the same way as in means mode.
                            if (!PreviousTokens((int)Tokens.NUMBER) && !PreviousTokens((int)Tokens.FLOAT)
                                    && CountOfOpenParen == CountOfCloseParen)
                            {
                                AddListToCompletionList(theSymbolLists.Variables, session.Items);
                                AddNonModelDataVariablesToCompletionList(session.Items, theSymbolLists.Variables);
                                RemoveVariablesAlreadyOnThisLine(session.Items);
                                return;
                            }
                        }
                    }
                }
            }

        }

        /// <summary>
        /// Collects ATVARIABLE texts from both sides of the caret, lower-cased, so the match
        /// against item text ignores case.
        /// </summary>
        private static void RemoveVariablesAlreadyOnThisLine(ICompletionItemCollection sessionItems)
        {
            List<string> Holder = new List<string>();
            foreach (MyToken tk in PreTokens)
            {
                if (tk.Id == (int)Tokens.ATVARIABLE)
                {
                    Holder.Add(tk.Text.ToLower());
                }
            }
            foreach (MyToken tk in PostTokens)
            {
                if (tk.Id == (int)Tokens.ATVARIABLE)
                {
                    Holder.Add(tk.Text.ToLower());
                }
            }

            // Walks from the end so RemoveAt does not shift items still to be visited.
            for (int k = sessionItems.Count() - 1; k >= 0; k--)
            {
                if (Holder.Contains(sessionItems.ElementAtOrDefault(k).Text.ToLower()))
                    sessionItems.RemoveAt(k);
            }

        }



        /// <summary>
        /// Removes items whose lower-cased text is a key of aDictionary, walking backward so
        /// removals do not skip items.
        /// </summary>
        private static void RemoveVariablesInThisDictionary(SortedDictionary<string, string> aDictionary, ICompletionItemCollection sessionItems)
        {
            for (int k = sessionItems.Count() - 1; k >= 0; k--)
            {
                if (aDictionary.ContainsKey(sessionItems.ElementAtOrDefault(k).Text.ToLower()))
                    sessionItems.RemoveAt(k);
            }
        }

        /// <summary>
        /// Pattern test on PreTokens: arguments are in reading order, so the last argument must
        /// match PreTokens[0], the token nearest the caret. Each overload returns false when there
        /// are fewer tokens than arguments.
        /// </summary>
        static bool PreviousTokens(int token0)
        {
            if (PreTokens.Count == 0)
                return false;
            else
                return PreTokens[0].Id == token0;
        }
        /// <summary>
        /// For example, PreviousTokens(ATVARIABLE, OPENPAREN) is true when PreTokens[0] is
        /// OPENPAREN and PreTokens[1] is ATVARIABLE.
        /// </summary>
        static bool PreviousTokens(int token1, int token0)
        {
            if (PreTokens.Count < 2)
                return false;
            else
                return PreTokens[0].Id == token0 && PreTokens[1].Id == token1;
        }
        static bool PreviousTokens(int token2, int token1, int token0)
        {
            if (PreTokens.Count < 3)
                return false;
            else
                return PreTokens[0].Id == token0 && PreTokens[1].Id == token1 && PreTokens[2].Id == token2;
        }
        static bool PreviousTokens(int token3, int token2, int token1, int token0)
        {
            if (PreTokens.Count < 4)
                return false;
            else
                return PreTokens[0].Id == token0 && PreTokens[1].Id == token1 && PreTokens[2].Id == token2 && PreTokens[3].Id == token3;
        }
        /// <summary>
        /// Adds the data file's variables whose lower-cased names are not keys of modelVariables,
        /// so a variable already in the model is not listed twice.
        /// </summary>
        static void AddNonModelDataVariablesToCompletionList(ICompletionItemCollection sessionItems, SortedDictionary<string, string> modelVariables)
        {
            List<CompletionItem> theData = DataVariableCompletionItems(CPublicVariables.dbGraphics.ag[ADRAW.gCurrentGroup]);
            foreach (CompletionItem item in theData)
            {
                if (!modelVariables.ContainsKey(item.Text.ToLower()))
                    sessionItems.Add(item);
            }
        }
        /// <summary>
        /// One completion item for each variable of the group's data file, with the name as the file spells it.
        /// </summary>
        static List<CompletionItem> DataVariableCompletionItems(LD.CAg ag)
        {
            List<CompletionItem> items = new List<CompletionItem>();
            // Runs from 1 through Count inclusive, reading ObservedVariablesB1 as 1-based; these
            // items get no image or description, unlike those from AddToCompletionList.
            for (int i = 1; i <= ag.ObservedVariablesB1.Count; i++)
            {
                items.Add(new CompletionItem(ag.ObservedVariablesB1[i].Name, null));
            }
            return items;
        }
        /// <summary>
        /// Adds the dictionary's values, not its keys, in key order.
        /// </summary>
        static void AddListToCompletionList(SortedDictionary<string, string> aDictionary, ICompletionItemCollection sessionItems)
        {
            for (int k = 0; k < aDictionary.Count; k++)
            {
                AddToCompletionList(aDictionary.Values.ElementAt(k), sessionItems);
            }
        }
        /// <summary>
        /// Every symbol-list item gets the same red circle image and the same localized
        /// description.
        /// </summary>
        static void AddToCompletionList(string s, ICompletionItemCollection sessionItems)
        {
            CompletionItem item = new CompletionItem(s, new CommonImageSourceProvider(CommonImageKind.CircleRedDark),
                       new PlainTextContentProvider(ClassLibrary1.Rr.Xr("11612_This is a symbol that has already been used elsewhere in the model.")));
            sessionItems.Add(item);
        }

        /// <summary>
        /// Prints an AST node and then, recursively, its children, each level indented three more
        /// spaces.
        /// </summary>
        private static void DoOneNode(IAstNode aNode, int indent)
        {
            Console.WriteLine(new String(' ', indent) + "id = " + aNode.Id.ToString() + ", value = " + aNode.Value);
            for (int k = (0); k < aNode.Children.Count; k++)
            {
                DoOneNode(aNode.Children[k], indent + 3);
            }
        }

        /// <summary>
        /// Read on each request, so a change of parser type changes which after-equals patterns
        /// apply at once.
        /// </summary>
        internal static bool MeansAndIntercepts()
        {
            return ZenraraGrammar.ParserType == ParserTypeEnum.means;
        }

    }
}
