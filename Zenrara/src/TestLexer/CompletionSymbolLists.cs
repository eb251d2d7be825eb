/*
 * Builds completion name lists by scanning the editor's current snapshot once, inside the
 * constructor, one statement at a time, where a statement ends at a line terminator or semicolon.
 * Each statement's tokens are filtered, then rewritten into variable, parameter, comma, addition
 * and assignment tokens, and the resulting shape decides which sorted dictionaries receive the
 * names. Every dictionary is keyed by lowercased text and keeps the first spelling seen.
 * CanBeExogenousVariables derives its result from two of the filled lists, so it is read after
 * construction.
 */
using static Zenrara.TestLexer.SyntaxCompletion;
using System;
using System.Collections.Generic;

namespace Zenrara.TestLexer
{
	class CompletionSymbolLists
	{
		internal SortedDictionary<string, string> RegressionWeights { get; } = new SortedDictionary<string, string>();
		internal SortedDictionary<string, string> Covariances { get; } = new SortedDictionary<string, string>();
		internal SortedDictionary<string, string> Variances { get; } = new SortedDictionary<string, string>();
		internal SortedDictionary<string, string> Means { get; } = new SortedDictionary<string, string>();
		internal SortedDictionary<string, string> Intercepts { get; } = new SortedDictionary<string, string>();
		internal SortedDictionary<string, string> CannotBeExogenousVariables { get; } = new SortedDictionary<string, string>();
		internal SortedDictionary<string, string> AlreadyEndogenousVariables { get; } = new SortedDictionary<string, string>();
		internal SortedDictionary<string, string> CannotBeEndogenousVariables { get; } = new SortedDictionary<string, string>();
		internal SortedDictionary<string, string> Parameters { get; }
		internal SortedDictionary<string, string> Variables { get; } = new SortedDictionary<string, string>();

		/// <summary>
		/// Ids for rewritten tokens, kept above every ATID value.
		/// </summary>
		private const int SuperTokenVariableName = 101;
		private const int SuperTokenParameterName = 102;

		public CompletionSymbolLists(ActiproSoftware.Windows.Controls.SyntaxEditor.IEditorView view)
		{
			ActiproSoftware.Text.ITextSnapshotReader rdr = view.CurrentSnapshot.GetReader(0);
			rdr.GoToSnapshotStart();
			Console.WriteLine("In MakeSymbolLists ==================");

			// Neither helper consumes the terminator that ends a statement, so the ReadToken calls
			// below and in the empty branch are what move past it; without them the loop would
			// stall on the same token.
			while (!rdr.IsAtSnapshotEnd)
			{
				List<MyToken> untrimmedLineTokens = (List<MyToken>)GetUntrimmedLineTokens(rdr);
				if (untrimmedLineTokens.Count == 0)
				{
					rdr.ReadToken();
					continue;
				}
				// A malformed parenthesis group yields an empty list here, which matches no branch
				// below, so the statement adds nothing.
				List<MyToken> lineTokens = GetTrimmedLineTokens(untrimmedLineTokens);

				// Dependency tokens were rewritten to Assignment, so both forms reach
				// DoAssignmentStatement.
				if (lineTokens.Count > 1 && lineTokens[1].Id == ATID.Assignment)
				{
					DoAssignmentStatement(lineTokens);
				}
				else if (lineTokens.Count == 1 && lineTokens[0].Id == SuperTokenVariableName)
				{
					AddToDictionary(Variables, lineTokens[0].Text);
					AddToDictionary(CannotBeEndogenousVariables, lineTokens[0].Text);
				}
				else if (lineTokens.Count == 2 && lineTokens[0].Id == SuperTokenVariableName && lineTokens[1].Id == SuperTokenParameterName)
				{
					AddToDictionary(Variables, lineTokens[0].Text);
					AddToDictionary(CannotBeEndogenousVariables, lineTokens[0].Text);
					AddToDictionary(Variances, lineTokens[1].Text);
				}
				else if (lineTokens.Count == 4 && lineTokens[0].Id == SuperTokenVariableName && lineTokens[1].Id == SuperTokenParameterName && lineTokens[2].Id == ATID.Comma && lineTokens[3].Id == SuperTokenParameterName)
				{
					AddToDictionary(Variables, lineTokens[0].Text);
					AddToDictionary(CannotBeEndogenousVariables, lineTokens[0].Text);
					AddToDictionary(Means, lineTokens[1].Text);
					AddToDictionary(Variances, lineTokens[3].Text);
				}
				else if (lineTokens.Count == 2 && lineTokens[0].Id == SuperTokenVariableName && lineTokens[1].Id == ATID.Comma)
				{
					AddToDictionary(Variables, lineTokens[0].Text);
					AddToDictionary(CannotBeEndogenousVariables, lineTokens[0].Text);
				}
				else if (lineTokens.Count == 3 && lineTokens[0].Id == SuperTokenVariableName && lineTokens[1].Id == ATID.Comma && lineTokens[2].Id == SuperTokenParameterName)
				{
					AddToDictionary(Variables, lineTokens[0].Text);
					AddToDictionary(CannotBeEndogenousVariables, lineTokens[0].Text);
					AddToDictionary(Variances, lineTokens[2].Text);
				}
				else if (lineTokens.Count == 3 && lineTokens[0].Id == SuperTokenVariableName && lineTokens[1].Id == SuperTokenParameterName && lineTokens[2].Id == ATID.Comma)
				{
					AddToDictionary(Variables, lineTokens[0].Text);
					AddToDictionary(CannotBeEndogenousVariables, lineTokens[0].Text);
					AddToDictionary(Means, lineTokens[1].Text);
				}
				else if (lineTokens.Count == 2 && lineTokens[0].Id == SuperTokenVariableName && lineTokens[1].Id == SuperTokenVariableName)
				{
					AddToDictionary(Variables, lineTokens[0].Text);
					AddToDictionary(Variables, lineTokens[1].Text);
					AddToDictionary(CannotBeEndogenousVariables, lineTokens[0].Text);
					AddToDictionary(CannotBeEndogenousVariables, lineTokens[1].Text);
				}
				else if (lineTokens.Count == 3 && lineTokens[0].Id == SuperTokenVariableName && lineTokens[1].Id == SuperTokenVariableName && lineTokens[2].Id == SuperTokenParameterName)
				{
					AddToDictionary(Variables, lineTokens[0].Text);
					AddToDictionary(Variables, lineTokens[1].Text);
					AddToDictionary(CannotBeEndogenousVariables, lineTokens[0].Text);
					AddToDictionary(CannotBeEndogenousVariables, lineTokens[1].Text);
					AddToDictionary(Covariances, lineTokens[2].Text);
				}

				Console.WriteLine("------------------------- end of statement --------------");

				rdr.ReadToken();
			}
			Console.WriteLine();
			ShowList("CannotBeEndogenous Variables", CannotBeEndogenousVariables);
			ShowList("CannotBeExogenous Variables", CannotBeExogenousVariables);
			ShowList("AlreadyEndogenous Variables", AlreadyEndogenousVariables);
			ShowList("Regression Weights", RegressionWeights);
			ShowList("Covariances", Covariances);
			ShowList("Variances", Variances);
			ShowList("Means", Means);
			ShowList("Intercepts", Intercepts);
		}

		/// <summary>
		/// Collects one statement's tokens, skipping multi-line comment parts, Asterisk, Covariance
		/// and Whitespace, and stops on a line terminator, semicolon or snapshot end while leaving
		/// the reader on that token; it is empty on a blank line.
		/// </summary>
		private object GetUntrimmedLineTokens(ActiproSoftware.Text.ITextSnapshotReader rdr)
		{
			List<MyToken> untrimmedLineTokens = new List<MyToken>();
			while (!rdr.IsAtSnapshotEnd && rdr.Token.Id != ATID.LineTerminator && rdr.Token.Id != ATID.SemiColon)
			{
				if (rdr.Token.Id == ATID.MultiLineCommentEndDelimiter || rdr.Token.Id == ATID.MultiLineCommentLineTerminator || rdr.Token.Id == ATID.MultiLineCommentStartDelimiter || rdr.Token.Id == ATID.MultiLineCommentText)
				{
				}
				else
				{
					if (rdr.Token.Id == ATID.Asterisk || rdr.Token.Id == ATID.Covariance)
					{
					}
					else if (rdr.Token.Id == ATID.Whitespace)
					{
					}
					else
					{
						untrimmedLineTokens.Add(new MyToken(rdr.Token.Id, rdr.TokenText));
					}
				}
				rdr.ReadToken();
			}
			return untrimmedLineTokens;
		}

		/// <summary>
		/// Identifiers become variable tokens, Dependency and Assignment become one Assignment
		/// token, commas and additions pass through, each parenthesized group yields at most one
		/// parameter token, and other tokens are dropped by the final increment.
		/// </summary>
		private List<MyToken> GetTrimmedLineTokens(List<MyToken> untrimmedLineTokens)
		{
			List<MyToken> lineTokens = new List<MyToken>();

			int index = 0;
			while (index < untrimmedLineTokens.Count)
			{
				if (untrimmedLineTokens[index].Id == ATID.Identifier)
				{
					lineTokens.Add(new MyToken(SuperTokenVariableName, untrimmedLineTokens[index].Text));
					++index;
					continue;
				}
				else if (untrimmedLineTokens[index].Id == ATID.Addition)
				{
					lineTokens.Add(untrimmedLineTokens[index]);
					++index;
					continue;
				}
				else if (untrimmedLineTokens[index].Id == ATID.Comma)
				{
					lineTokens.Add(untrimmedLineTokens[index]);
					++index;
					continue;
				}
				else if (untrimmedLineTokens[index].Id == ATID.Dependency || untrimmedLineTokens[index].Id == ATID.Assignment)
				{
					lineTokens.Add(new MyToken(ATID.Assignment, "="));
					++index;
					continue;
				}
				else if (untrimmedLineTokens[index].Id == ATID.OpenParenthesis)
				{
					if (index + 1 >= untrimmedLineTokens.Count)
					{
						// Clearing the input makes Count zero, so the continue ends the loop and
						// the whole statement comes back empty.
						untrimmedLineTokens.Clear();
						lineTokens.Clear();
						continue;
					}
					if (untrimmedLineTokens[index + 1].Id == ATID.CloseParenthesis)
					{
						index += 2;
						continue;
					}
					else if (untrimmedLineTokens[index + 1].Id == ATID.Identifier || untrimmedLineTokens[index + 1].Id == ATID.IntegerNumber || untrimmedLineTokens[index + 1].Id == ATID.RealNumber)
					{
						// && binds tighter than ||, so the statement is discarded when the group
						// has no third token or that token is neither a close parenthesis nor
						// AColon; (b x) is rejected, (b) passes.
						if (index + 2 >= untrimmedLineTokens.Count || untrimmedLineTokens[index + 2].Id != ATID.CloseParenthesis && untrimmedLineTokens[index + 2].Id != ATID.AColon)
						{
							untrimmedLineTokens.Clear();
							lineTokens.Clear();
							continue;
						}
						// Numbers count too, so (1) becomes a parameter named 1; index now points
						// at the close parenthesis or AColon.
						lineTokens.Add(new MyToken(SuperTokenParameterName, untrimmedLineTokens[index + 1].Text));//parameterName
						index += 2;
					}
					else
					{
						// Any other first token inside the group is skipped along with the rest up
						// to the close parenthesis.
						index += 2;
					}

					// Skips whatever follows the name, such as an AColon and its value; the
					// increment at the bottom then steps over the close parenthesis.
					while (index < untrimmedLineTokens.Count && untrimmedLineTokens[index].Id != ATID.CloseParenthesis)
					{
						++index;
					}
					if (index >= untrimmedLineTokens.Count)
					{
						untrimmedLineTokens.Clear();
						lineTokens.Clear();
						continue;
					}
				}
				++index;
			}

			for (int k = 0; k < lineTokens.Count; k++)
			{
				Console.WriteLine(k.ToString() + " " + lineTokens[k].Id.ToString() + " " + lineTokens[k].Text);
			}
			return lineTokens;
		}


		/// <summary>
		/// Token 0's text is recorded as the target whatever its kind. A parameter followed by
		/// Addition is an intercept: y = (a) + (b) x gives Intercepts a, start 4, RegressionWeights
		/// b and Variables x, while y = (b) x starts at 2. Commas and additions after the start are
		/// ignored.
		/// </summary>
		private void DoAssignmentStatement(List<MyToken> lineTokens)
		{
			AddToDictionary(Variables, lineTokens[0].Text);
			AddToDictionary(CannotBeExogenousVariables, lineTokens[0].Text);
			AddToDictionary(AlreadyEndogenousVariables, lineTokens[0].Text);

			int startIndex;
			if (lineTokens.Count > 3 && lineTokens[2].Id == SuperTokenParameterName && lineTokens[3].Id == ATID.Addition)
			{
				AddToDictionary(Intercepts, lineTokens[2].Text);
				startIndex = 4;
			}
			else if (lineTokens.Count > 2 && lineTokens[2].Id == ATID.Addition)
			{
				startIndex = 3;
			}
			else
			{
				startIndex = 2;
			}

			for (int k = startIndex; k < lineTokens.Count; k++)
			{
				if (lineTokens[k].Id == SuperTokenParameterName)
				{
					AddToDictionary(RegressionWeights, lineTokens[k].Text);
				}
				else if (lineTokens[k].Id == SuperTokenVariableName)
				{
					AddToDictionary(Variables, lineTokens[k].Text);
				}
			}
		}


		/// <summary>
		/// Keys are lowercased with the current culture and later case variants are ignored, so Foo
		/// then FOO stores foo with Foo.
		/// </summary>
		private void AddToDictionary(SortedDictionary<string, string> theDictionary, string sOriginalCase)
		{
			string key = sOriginalCase.ToLower();
			if (!theDictionary.ContainsKey(key))
			{
				theDictionary.Add(key, sOriginalCase);
			}
		}

		/// <summary>
		/// Returns a fresh copy of Variables without any key in AlreadyEndogenousVariables;
		/// removing an absent key does nothing.
		/// </summary>
		internal SortedDictionary<string, string> CanBeExogenousVariables()
		{
			SortedDictionary<string, string> hh = new SortedDictionary<string, string>();
			foreach (var item in Variables)
			{
				hh.Add(item.Key, item.Value);
			}
			foreach (string key in AlreadyEndogenousVariables.Keys)
			{
				hh.Remove(key);
			}
			return hh;
		}

		/// <summary>
		/// Prints the stored spellings in the sorted order of their lowercase keys.
		/// </summary>
		private void ShowList(string title, SortedDictionary<string, string> theDictionary)
		{
			Console.WriteLine();
			Console.WriteLine(title);
			for (int k = 0; k < theDictionary.Count; k++)
			{
				Console.WriteLine(System.Linq.Enumerable.ElementAt(theDictionary.Values, k));
			}
		}

	}
}
