using ActiproSoftware.Text;
using ActiproSoftware.Text.Implementation;
using ActiproSoftware.Text.Tagging;
using ActiproSoftware.Text.Tagging.Implementation;
using ActiproSoftware.Text.Utility;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.Implementation;
using System;
using System.Collections.Generic;
using static Zenrara.Wpf_Mform;
using static Zenrara.ADRAW;
namespace Zenrara.TestLexer
{
	/// <summary>
	/// Produces <see cref="IClassificationTag"/> tags for tokens, using <see cref="ClassificationType"/> values.
	/// </summary>
	public class CustomClassificationTagger : TaggerBase<IClassificationTag>
	{
		internal static IClassificationType latentClassificationType;
		internal static IClassificationType uniqueClassificationType;
		internal static IClassificationType observedClassificationType;
		internal static IClassificationType parameterClassificationType;
		internal static IClassificationType wordHighlightClassificationType;

		// Set up highlighting styles
		static CustomClassificationTagger()
		{
			// Latent
			latentClassificationType = new ClassificationType("Latent", "Latent");
			var style = new HighlightingStyle() { BorderColor = System.Windows.Media.Colors.DarkGray };
			ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.AmbientHighlightingStyleRegistry.Instance.Register(latentClassificationType,
				style);

			// Unique latent variables
			uniqueClassificationType = new ClassificationType("Unique", "Unique");
			style = new HighlightingStyle() { BorderColor = System.Windows.Media.Colors.DarkGray };
			ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.AmbientHighlightingStyleRegistry.Instance.Register(uniqueClassificationType,
				style);

			// Observed
			observedClassificationType = new ClassificationType("Observed", "Observed");
			style = new HighlightingStyle() { BorderColor = System.Windows.Media.Colors.DarkGray };
			ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.AmbientHighlightingStyleRegistry.Instance.Register(observedClassificationType,
				style);

			// Parameter
			parameterClassificationType = new ClassificationType("Parameter", "Parameter");
			style = new HighlightingStyle() { BorderColor = System.Windows.Media.Colors.DarkGray };
			ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.AmbientHighlightingStyleRegistry.Instance.Register(parameterClassificationType,
				style);

			// Word Highlight
			wordHighlightClassificationType = new ClassificationType("WordHighlight", "Word Highlight");
			style = new HighlightingStyle() { BorderColor = System.Windows.Media.Colors.DarkGray };
			style.BorderCornerKind = ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.HighlightingStyleBorderCornerKind.Rounded;
			style.IsBorderEditable = true;
			ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.AmbientHighlightingStyleRegistry.Instance.Register(wordHighlightClassificationType,
				style);

			// Comment (highlights documentation comments)
			style = new HighlightingStyle() { BorderColor = System.Windows.Media.Colors.DarkGray };
			ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.AmbientHighlightingStyleRegistry.Instance.Register(ClassificationTypes.Comment,
				style);
		}

		private readonly ITagAggregator<ITokenTag> tokenTagAggregator;

		/// <summary>
		/// Toggles default to on except comments. Each setter below reclassifies the whole document
		/// only when its value actually changes.
		/// </summary>
		private bool _highlightComments = false;
		private bool _highlightObservedVariables = true;
		private bool _highlightLatentVariables = true;
		private bool _highlightUniqueVariables = true;
		private bool _highlightMatching = true;
		private bool _highlightParameters = true;
		#region CustomTagger
		/// <summary>
		/// Initializes a new instance of the <see cref="CustomClassificationTagger"/> class.
		/// </summary>
		/// <param name="document">The document that owns the tagger.</param>
		/// <exception cref="ArgumentNullException"><paramref name="document"/> is <see langword="null"/>.</exception>
		public CustomClassificationTagger(ICodeDocument document)
			: base("Custom", new Ordering[] { new Ordering("Token", OrderPlacement.After) }, document)
		{
			// Get the token tag aggregator
			this.tokenTagAggregator = document.CreateTagAggregator<ITokenTag>();
		}

		/// <summary>
		/// State carried across token tags, so whether a token counts as a parameter depends on
		/// which parenthesis was seen last; it is recomputed from the document text before each range.
		/// </summary>
		bool GetTags_ParenthesisPending = false;

		private bool IsParenthesisPendingBefore(TextSnapshotRange snapshotRange)
		{
			bool pending = false;
			if (snapshotRange.StartOffset > 0)
			{
				var before = new TextSnapshotRange(snapshotRange.Snapshot, TextRange.FromSpan(0, snapshotRange.StartOffset));
				var priorTags = this.tokenTagAggregator.GetTags(new TextSnapshotRange[] { before });
				if (priorTags != null)
				{
					foreach (var priorTag in priorTags)
					{
						if (priorTag.Tag.Token == null)
							continue;
						if (priorTag.Tag.Token.Key == "OpenParenthesis")
							pending = true;
						else if (priorTag.Tag.Token.Key == "CloseParenthesis")
							pending = false;
					}
				}
			}
			return pending;
		}

		/// <summary>
		/// Returns the <see cref="TagSnapshotRange{TTag}"/> instances for the specified collection of snapshot ranges and optional parameter.
		/// </summary>
		/// <param name="snapshotRanges">The <see cref="NormalizedTextSnapshotRangeCollection"/> for which to retrieve tags.</param>
		/// <param name="parameter">An optional user-defined parameter.</param>
		/// <returns>An <see cref="IEnumerable{T}"/> of <see cref="TagSnapshotRange{TTag}"/> instances, each with a <see cref="TextSnapshotRange"/> and tag.</returns>
		public override IEnumerable<TagSnapshotRange<IClassificationTag>> GetTags(NormalizedTextSnapshotRangeCollection snapshotRanges, object parameter)
		{
			// Create a list to hold the tags that will be returned when this method exits			
			var tags = new List<TagSnapshotRange<IClassificationTag>>();

			// A new CParsedSyntax is created on every call. The null check on a freshly
			// constructed object never succeeds, and only the Ast check can return early.
			CParsedSyntax parsedSyntax = new CParsedSyntax();
			if (parsedSyntax is null)
			{
				return tags;
			}

			if (parsedSyntax.Ast is null)
			{
				return tags;
			}

			// For each text snapshot range passed in, reclassify the tagged tokens
			foreach (var snapshotRange in snapshotRanges)
			{
				if (!snapshotRange.IsZeroLength)
				{
					GetTags_ParenthesisPending = IsParenthesisPendingBefore(snapshotRange);

					// Get all the tagged tokens
					var tokenTags = this.tokenTagAggregator.GetTags(new TextSnapshotRange[] { snapshotRange });
					if (tokenTags != null)
					{
						// Loop through each token
						foreach (var tokenTag in tokenTags)
						{
							if (tokenTag.Tag.Token != null)
							{
								bool highlightMatchedStringOccurrences;
								string wordLower;
								switch (tokenTag.Tag.Token.Key)
								{
									case "SingleLineCommentText":
									case "MultiLineCommentText":
										if (!this._highlightComments)
										{
											continue;
										}

										// Highlight instances of the word "Actipro" in comments
										string text = tokenTag.SnapshotRange.Text;
										// The step of 7 is the length of the searched word, so
										// each match is tagged exactly and the next search starts
										// past it.
										int index = text.IndexOf("Actipro");
										while (index != -1)
										{
											// Create a sub range for the word match
											var toHighlightRange = new TextSnapshotRange(snapshotRange.Snapshot,
												TextRange.FromSpan(tokenTag.SnapshotRange.StartOffset + index, 7));

											// Manually create a tag for the word highlighting classification
											tags.Add(new TagSnapshotRange<IClassificationTag>(toHighlightRange,
												new ClassificationTag(latentClassificationType)));

											// Found another instance
											index = text.IndexOf("Actipro", index + 7);
										}
										break;

									case "Identifier":
										highlightMatchedStringOccurrences = true;
										wordLower = tokenTag.SnapshotRange.Text.ToLower();
										// A word-highlight match takes priority over parameter and
										// variable classification for the same identifier.
										if (wordLower == WordHighlightTagger.SharedCurrentWord && this._highlightMatching)
										{
											highlightMatchedStringOccurrences = CSyntaxHighlight.AllowHighlightingMatchedStrings;
										}
										else
										{
											highlightMatchedStringOccurrences = false;
										}
										if (highlightMatchedStringOccurrences)
										{
											// Manually create a tag for the word highlighting classification
											tags.Add(new TagSnapshotRange<IClassificationTag>(
												new TextSnapshotRange(snapshotRange.Snapshot, tokenTag.SnapshotRange.TextRange),
												new ClassificationTag(wordHighlightClassificationType)));
										}
										else if (GetTags_ParenthesisPending && this._highlightParameters)
										{
											tags.Add(new TagSnapshotRange<IClassificationTag>(
												new TextSnapshotRange(snapshotRange.Snapshot, tokenTag.SnapshotRange.TextRange),
												new ClassificationTag(parameterClassificationType)));
										}
										else
										{
											// Name matching ignores case. Latent is checked before
											// unique and observed, so a variable gets at most one
											// of these tags per matching entry.
											foreach (var v in parsedSyntax.Variables)
											{
												if (v.M.Variable1.ToLower() == wordLower)
												{
													if (this._highlightLatentVariables && v.IsLatent())
													{
														tags.Add(new TagSnapshotRange<IClassificationTag>(
															new TextSnapshotRange(snapshotRange.Snapshot, tokenTag.SnapshotRange.TextRange),
															new ClassificationTag(latentClassificationType)));
													}
													else if (this._highlightUniqueVariables && v.IsUnique())
													{
														tags.Add(new TagSnapshotRange<IClassificationTag>(
															new TextSnapshotRange(snapshotRange.Snapshot, tokenTag.SnapshotRange.TextRange),
															new ClassificationTag(uniqueClassificationType)));
													}
													else if (this._highlightObservedVariables && mf_wpf.IsDatasetVariable(wordLower))
													{
														tags.Add(new TagSnapshotRange<IClassificationTag>(
															new TextSnapshotRange(snapshotRange.Snapshot, tokenTag.SnapshotRange.TextRange),
															new ClassificationTag(observedClassificationType)));
													}
												}
											}
										}
										break;

									case "OpenParenthesis":
										GetTags_ParenthesisPending = true;
										break;

									case "CloseParenthesis":
										GetTags_ParenthesisPending = false;
										break;

									default:
										// Any token other than an identifier or a parenthesis
										// inside parentheses, such as a number, is also tagged as
										// a parameter.
										if (GetTags_ParenthesisPending && this._highlightParameters)
										{
											tags.Add(new TagSnapshotRange<IClassificationTag>(
																				new TextSnapshotRange(snapshotRange.Snapshot, tokenTag.SnapshotRange.TextRange),
																				new ClassificationTag(parameterClassificationType)));
										}
										break;
								}
							}
						}
					}
				}
			}

			// Return the tags
			return tags;
		}
		/// <summary>
		/// Reclassifies the entire document, recreating all the tags.
		/// </summary>
		public void ReclassifyEntireDocument()
		{
			// Raises a change over the whole current snapshot so the editor asks for tags again.
			ITextSnapshot snapshot = this.Document.CurrentSnapshot;
			this.OnTagsChanged(new TagsChangedEventArgs(new TextSnapshotRange(snapshot, snapshot.TextRange)));
		}

		/// <summary>
		/// Gets or sets whether documentation comments should be highlighted.
		/// </summary>
		public bool HighlightDocumentationComments
		{
			get => this._highlightComments;

			set
			{
				if (this._highlightComments == value)
				{
					return;
				}

				this._highlightComments = value;

				// Force reclassification of the entire document
				ITextSnapshot snapshot = this.Document.CurrentSnapshot;
				this.OnTagsChanged(new TagsChangedEventArgs(new TextSnapshotRange(snapshot, snapshot.TextRange)));
			}
		}

		/// <summary>
		/// Gets or sets whether observed variables should be highlighted.
		/// </summary>
		public bool HighlightObservedVariables
		{
			get => this._highlightObservedVariables;

			set
			{
				if (this._highlightObservedVariables == value)
				{
					return;
				}

				this._highlightObservedVariables = value;

				// Force reclassification of the entire document
				ITextSnapshot snapshot = this.Document.CurrentSnapshot;
				this.OnTagsChanged(new TagsChangedEventArgs(new TextSnapshotRange(snapshot, snapshot.TextRange)));
			}
		}

		/// <summary>
		/// Gets or sets whether latent variables should be highlighted.
		/// </summary>
		public bool HighlightLatentVariables
		{
			get => this._highlightLatentVariables;

			set
			{
				if (this._highlightLatentVariables == value)
				{
					return;
				}

				this._highlightLatentVariables = value;

				// Force reclassification of the entire document
				ITextSnapshot snapshot = this.Document.CurrentSnapshot;
				this.OnTagsChanged(new TagsChangedEventArgs(new TextSnapshotRange(snapshot, snapshot.TextRange)));
			}
		}

		/// <summary>
		/// Gets or sets whether unique variables should be highlighted.
		/// </summary>
		public bool HighlightUniqueVariables
		{
			get => this._highlightUniqueVariables;

			set
			{
				if (this._highlightUniqueVariables == value)
				{
					return;
				}

				this._highlightUniqueVariables = value;

				// Force reclassification of the entire document
				ITextSnapshot snapshot = this.Document.CurrentSnapshot;
				this.OnTagsChanged(new TagsChangedEventArgs(new TextSnapshotRange(snapshot, snapshot.TextRange)));
			}
		}

		/// <summary>
		/// Gets or sets whether occurrences of the current word should be highlighted.
		/// </summary>
		public bool HighlightMatching
		{
			get => this._highlightMatching;

			set
			{
				if (this._highlightMatching == value)
				{
					return;
				}

				this._highlightMatching = value;

				// Force reclassification of the entire document
				ITextSnapshot snapshot = this.Document.CurrentSnapshot;
				this.OnTagsChanged(new TagsChangedEventArgs(new TextSnapshotRange(snapshot, snapshot.TextRange)));
			}
		}

		/// <summary>
		/// Gets or sets whether parameters should be highlighted.
		/// </summary>
		public bool HighlightParameters
		{
			get => this._highlightParameters;

			set
			{
				if (this._highlightParameters == value)
				{
					return;
				}

				this._highlightParameters = value;

				// Force reclassification of the entire document
				ITextSnapshot snapshot = this.Document.CurrentSnapshot;
				this.OnTagsChanged(new TagsChangedEventArgs(new TextSnapshotRange(snapshot, snapshot.TextRange)));
			}
		}
		#endregion
	}
}
