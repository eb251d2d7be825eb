/*
 * Checks that parameter-data (PD) lists line up one-to-one with a parsed syntax model, and writes
 * model text back out from those lists. MatchPdToSyntaxModel pairs each PD regression weight,
 * covariance and variable with a model entry through a predicate, and stores the pair in that
 * entry's matchingElementInPD. It fails on the first PD element or model entry left without a
 * partner. WriteSyntaxFromPd builds its text in three sections (regression weights, covariances,
 * then variables) and hands the result to cd70aa19d9e1d2e5bd1e8e6815a3ede1c. Several choices along
 * the way depend on flags read from A.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows;
using System.Windows.Markup;
using Zenrara.XmlPersist;
using Zenrara.MiscTypes;

namespace Zenrara
{
	public partial class wpf_Mform : Window, IComponentConnector
	{
		/// <summary>
		/// Returns false at the first mismatch, after passing a message to
		/// c3ddf48676ca3819196054414f584e987, and true only when every check passes. Matches
		/// already written to model entries stay in place on failure.
		/// </summary>
		private bool MatchPdToSyntaxModel(c4d6acc577aaf226c41ff954a61f4265a model, List<PDElement> pdRegressionWeights, List<PDElement> pdCovariances, List<PDElement> pdVariables)
		{
			c3ddf48676ca3819196054414f584e987("heading null");
			if (model.ast == null)
			{
				c3ddf48676ca3819196054414f584e987("heading ast not set");
				return false;
			}

			bool found;
			// The first model weight that the predicate accepts gets this element as its match.
			// Later candidates are not tried, so the order of model.regressionWeights decides
			// ties.
			foreach (PDElement element in pdRegressionWeights)
			{
				found = false;
				foreach (cc5442c077191331ae1daec05de16de66 parameter in model.regressionWeights)
				{
					if (c04509140550ae2607f7294722424eeac(parameter, element))
					{
						parameter.matchingElementInPD = element;
						found = true;
						break;
					}
				}
				if (!found)
				{
					c3ddf48676ca3819196054414f584e987("not found in model regressionWeights:");
					return false;
				}
			}

			// This reverse pass catches model weights that no PD element chose. The two passes
			// together require coverage in both directions.
			foreach (cc5442c077191331ae1daec05de16de66 parameter in model.regressionWeights)
			{
				if (parameter.matchingElementInPD == null)
				{
					c3ddf48676ca3819196054414f584e987("model parameter not found in PD regressionWeights");
					return false;
				}
			}

			foreach (PDElement element in pdCovariances)
			{
				found = false;
				foreach (cc5442c077191331ae1daec05de16de66 parameter in model.covariances)
				{
					if (cae94630b9e833daf90776e0d95ba2155(parameter, element))
					{
						parameter.matchingElementInPD = element;
						found = true;
						break;
					}
				}
				if (!found)
				{
					c3ddf48676ca3819196054414f584e987("not found in model covariances:");
					return false;
				}
			}

			foreach (cc5442c077191331ae1daec05de16de66 parameter in model.covariances)
			{
				if (parameter.matchingElementInPD == null)
				{
					c3ddf48676ca3819196054414f584e987("model parameter not found in PD covariances");
					return false;
				}
			}

			foreach (PDElement element in pdVariables)
			{
				found = false;
				foreach (c24cf20e8ef453fa9b410578a54ed3b21 variable in model.variables)
				{
					if (c00672a33f81ceafc0b674363aaa6e877(variable, element))
					{
						variable.m.matchingElementInPD = element;
						found = true;
						break;
					}
				}
				if (!found)
				{
					c3ddf48676ca3819196054414f584e987("PD weight not found in syntax model " + element.NameOrCaption + " weights. The syntax model may have changed since the PD was saved, and PD data are not compatible with the newer model.");
					return false;
				}
			}

			foreach (c24cf20e8ef453fa9b410578a54ed3b21 variable in model.variables)
			{
				if (variable.m.matchingElementInPD == null)
				{
					c3ddf48676ca3819196054414f584e987("model parameter not found in PD variable " + variable.m.variable1 + " weights");
					return false;
				}
			}

			// When A.c0998a65f07977f5d4ab2a3a2e4a35006.c4ae9e7a5f5a0df11bb37d98eb777747c() is
			// false, variables not explicit in the syntax must carry empty PD values. Value2 is
			// checked as well only when
			// A.c63a01b8891054c4820272313a3dffc8c.c4708e523ed4cb9367a459a034f616bf7() is true.
			if (!A.c0998a65f07977f5d4ab2a3a2e4a35006.c4ae9e7a5f5a0df11bb37d98eb777747c())
			{
				foreach (c24cf20e8ef453fa9b410578a54ed3b21 variable in model.variables)
				{
					if (!variable.ExplicitInSyntax)
					{
						if (variable.m.matchingElementInPD != null && variable.m.matchingElementInPD.Value1 != "")
						{
							c3ddf48676ca3819196054414f584e987("PD variable " + variable.m.variable1 + " has weight " + variable.m.matchingElementInPD.Value1 + " but should be empty because the syntax model does not give this variable a weight. The model from the syntax editor may not match the PD Estimates.");
							return false;
						}
						if (A.c63a01b8891054c4820272313a3dffc8c.c4708e523ed4cb9367a459a034f616bf7() && variable.m.matchingElementInPD != null && variable.m.matchingElementInPD.Value2 != "")
						{
							c3ddf48676ca3819196054414f584e987("PD variable " + variable.m.variable1 + " has std err " + variable.m.matchingElementInPD.Value2 + " but should be empty because the syntax model does not give this variable a weight. The model from the syntax editor may not match the PD Estimates.");
							return false;
						}
					}
				}
			}
			return true;
		}

		/// <summary>
		/// Returns two spaces when the A flag is false and an empty string when it is true.
		/// </summary>
		private string GetLabelPadding()
		{
			string padding;
			if (!A.c21243ab785bd5b60a5d94f8aeeca6b03.c83041080839f83c6131f9be00a6af45a)
			{
				padding = "  ";
			}
			else
			{
				padding = "";
			}
			return padding;
		}

		private void WriteSyntaxFromPd(List<PDElement> pdRegressionWeights, List<PDElement> pdCovariances, List<PDElement> pdVariables)
		{
			bool includeAll = false;
			StringBuilder sb = new StringBuilder();
			bool needBlankLine;
			bool[] used;

			// Weights go on one line per run of consecutive entries that share a Variable2 name,
			// compared case-insensitively. The same name appearing again after a different one
			// starts a new line.
			for (int i = 0; i < pdRegressionWeights.Count; i++)
			{
				bool newDependent;
				if (i != 0)
				{
					newDependent = pdRegressionWeights[i].Variable2.NameOrCaption.ToLower() != pdRegressionWeights[i - 1].Variable2.NameOrCaption.ToLower();
				}
				else
				{
					newDependent = true;
				}

				if (newDependent)
				{
					if (i > 0)
					{
						sb.AppendLine();
					}
					sb.Append(pdRegressionWeights[i].Variable2.NameOrCaption + "!");
					if (A.c63a01b8891054c4820272313a3dffc8c.c4708e523ed4cb9367a459a034f616bf7())
					{
						sb.Append("(" + pdRegressionWeights[i].Variable2.Value2 + "=");
					}
				}
				else if (A.c21243ab785bd5b60a5d94f8aeeca6b03.cce907d7c44680e9bda9e79dab622018e)
				{
					sb.Append("  ");
				}
				else
				{
					sb.Append("  ");
				}

				string label = pdRegressionWeights[i].Value1.Trim();
				bool showLabel = string.IsNullOrEmpty(label) ? A.c21243ab785bd5b60a5d94f8aeeca6b03.ca3c7c95237ac35cec0e177b60d6a1ce8 : true;
				if (showLabel)
				{
					// For label "a", the flag false gives "(a) " plus two spaces, so three spaces
					// come before the variable name. The flag true gives "(a) " plus " ", so two
					// spaces.
					sb.Append("(" + label + ") " + GetLabelPadding());
					if (A.c21243ab785bd5b60a5d94f8aeeca6b03.c83041080839f83c6131f9be00a6af45a)
					{
						sb.Append(" " + GetLabelPadding());
					}
				}
				sb.Append(pdRegressionWeights[i].Variable1.NameOrCaption);
			}

			// Ends the last weight line, because new lines are only started when the next
			// dependent begins.
			if (sb.Length > 0)
			{
				sb.AppendLine();
			}

			// A blank line is written only before the first covariance, and only if weight text
			// came before it.
			needBlankLine = sb.Length > 0;
			for (int i = 0; i < pdCovariances.Count; i++)
			{
				if (needBlankLine)
				{
					needBlankLine = false;
					sb.AppendLine();
				}
				sb.Append(pdCovariances[i].Variable1.NameOrCaption);
				if (A.c21243ab785bd5b60a5d94f8aeeca6b03.cc0b44186406b14561513b404f0261e5d)
				{
					sb.Append(",");
				}
				else
				{
					sb.Append("  ");
				}
				sb.Append(pdCovariances[i].Variable2.NameOrCaption);
				// The label is written when it is non-blank or when the A flag forces labels.
				if (A.c21243ab785bd5b60a5d94f8aeeca6b03.ca3c7c95237ac35cec0e177b60d6a1ce8 || !string.IsNullOrEmpty(pdCovariances[i].Value1.Trim()))
				{
					sb.Append(" (" + pdCovariances[i].Value1 + ") ");
				}
				sb.AppendLine();
			}

			// Indexed by the Obj1, Obj2 and MyIndex values, which must lie within 0 to the A
			// count. A larger value throws IndexOutOfRangeException. checked makes a count of
			// int.MaxValue throw OverflowException instead of wrapping.
			used = new bool[checked(A.c21243ab785bd5b60a5d94f8aeeca6b03.c2409aa2aaaf96e2fcaaedeb40e9e9665 + 1)];
			for (int i = 1; i <= A.c21243ab785bd5b60a5d94f8aeeca6b03.c2409aa2aaaf96e2fcaaedeb40e9e9665; i++)
			{
				used[i] = false;
			}
			// Marks each variable that appears in a weight (by Obj1) or in either end of a
			// covariance. The variable loop uses these marks to decide whether an empty variable
			// is still listed.
			for (int i = 0; i < pdRegressionWeights.Count; i++)
			{
				used[pdRegressionWeights[i].Obj1] = true;
			}
			for (int i = 0; i < pdCovariances.Count; i++)
			{
				used[pdCovariances[i].Obj1] = true;
				used[pdCovariances[i].Obj2] = true;
			}

			needBlankLine = sb.Length > 0;
			for (int i = 0; i < pdVariables.Count; i++)
			{
				string value1 = pdVariables[i].Value1;
				string value2 = pdVariables[i].Value2;
				if (A.c0998a65f07977f5d4ab2a3a2e4a35006.c4ae9e7a5f5a0df11bb37d98eb777747c() && A.c63a01b8891054c4820272313a3dffc8c.c4708e523ed4cb9367a459a034f616bf7())
				{
					// Value1 must contain the first character of the separator string; otherwise
					// parts[1] throws. The part before that character becomes value2 and the part
					// after becomes value1.
					char[] separator = new char[1];
					separator[0] = A.c0fec38ea0d6c84dda7595139435db7e5.c0398c35e82d2465b3b24731144533a3a().ToCharArray()[0];
					string[] parts = value1.Split(separator);
					value2 = parts[0];
					value1 = parts[1];
				}

				if (A.c63a01b8891054c4820272313a3dffc8c.c4708e523ed4cb9367a459a034f616bf7())
				{
					// A variable is listed if it has any value, or if no weight or covariance used
					// it. includeAll is false here, so used variables with blank values are left
					// out.
					bool show = !string.IsNullOrEmpty(value1.Trim()) || !string.IsNullOrEmpty(value2.Trim()) || (!used[pdVariables[i].MyIndex] | includeAll);
					if (show)
					{
						if (needBlankLine)
						{
							needBlankLine = false;
							sb.AppendLine();
						}
						sb.Append(pdVariables[i].NameOrCaption);
						bool showValues = !string.IsNullOrEmpty(value1.Trim()) || !string.IsNullOrEmpty(value2.Trim()) || A.c21243ab785bd5b60a5d94f8aeeca6b03.ca3c7c95237ac35cec0e177b60d6a1ce8;
						if (showValues)
						{
							// Prints value2 in parentheses, then value1 after "#".
							sb.Append(" (" + value2 + ") ");
							sb.Append("#" + value1 + ") ");
						}
						sb.AppendLine();
					}
				}
				else
				{
					bool show = !string.IsNullOrEmpty(value1.Trim()) || (!used[pdVariables[i].MyIndex] | includeAll);
					if (show)
					{
						if (needBlankLine)
						{
							needBlankLine = false;
							sb.AppendLine();
						}
						sb.Append(pdVariables[i].NameOrCaption);
						bool showValue = string.IsNullOrEmpty(value1.Trim()) ? A.c21243ab785bd5b60a5d94f8aeeca6b03.ca3c7c95237ac35cec0e177b60d6a1ce8 : true;
						if (showValue)
						{
							sb.Append(" (" + value1 + ") ");
						}
						sb.AppendLine();
					}
				}
			}

			// Passes the whole built text in one call, including when it is empty.
			cd70aa19d9e1d2e5bd1e8e6815a3ede1c(sb.ToString());
		}
	}
}
