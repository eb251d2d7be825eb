using ActiproSoftware.Text;
using ActiproSoftware.Text.Tagging;
using ActiproSoftware.Text.Tagging.Implementation;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.Implementation;
using System;
using System.Collections.Generic;
namespace Zenrara.TestLexer
{
	/// <summary>
	/// Produces <see cref="ISquiggleTag"/> tags that indicate the ranges of text that hold parse errors.
	/// </summary>
	public class CustomSquiggleTagger : TaggerBase<ISquiggleTag>
	{
		#region CustomSquiggleTagger

		// Set up highlighting styles
		static CustomSquiggleTagger()
		{
			ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.AmbientHighlightingStyleRegistry.Instance.Register(
				ActiproSoftware.Text.ClassificationTypes.OtherError,
				new HighlightingStyle(System.Windows.Media.Colors.Green));
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="CustomSquiggleTagger"/> class.
		/// </summary>		
		/// <param name="document">The document that owns the tagger.</param>
		/// <exception cref="ArgumentNullException"><paramref name="document"/> is <see langword="null"/>.</exception>
		public CustomSquiggleTagger(ICodeDocument document)
			: base("ActiproPatternBasedSquiggle", null, document, true)
		{
		}

		/// <summary>
		/// Returns the <see cref="TagSnapshotRange{TTag}"/> instances for the specified collection of snapshot ranges and optional parameter.
		/// </summary>
		/// <param name="snapshotRanges">The <see cref="NormalizedTextSnapshotRangeCollection"/> for which to retrieve tags.</param>
		/// <param name="parameter">An optional user-defined parameter.</param>
		/// <returns>An <see cref="IEnumerable{T}"/> of <see cref="TagSnapshotRange{TTag}"/> instances, each with a <see cref="TextSnapshotRange"/> and tag.</returns>		
		public override IEnumerable<TagSnapshotRange<ISquiggleTag>> GetTags(NormalizedTextSnapshotRangeCollection snapshotRanges, object parameter)
		{
			// Create a list to hold the tags that will be returned when this method exits			
			var tags = new List<TagSnapshotRange<ISquiggleTag>>();
			// Errors are read from a freshly constructed CParsedSyntax and mapped through its own
			// snapshot. Ranges therefore belong to that snapshot and may differ from the requested
			// ranges, which are not consulted.
			Wpf_Mform.CParsedSyntax cParsedSyntax = new Wpf_Mform.CParsedSyntax();
			if (cParsedSyntax is null)
			{
				return tags;
			}

			if (cParsedSyntax.Ast is null)
			{
				return tags;
			}

			if (cParsedSyntax.OtherErrors.Count == 0)
			{
				return tags;
			}

			foreach (ActiproSoftware.Text.Parsing.IParseError error in cParsedSyntax.OtherErrors)
			{

				// Create a SquiggleTag for the current error
				var tag = new SquiggleTag();
				// Use the error classification so that the error list will return the
				// tags to display in its errors list
				tag.ClassificationType = ActiproSoftware.Text.ClassificationTypes.OtherError;

				// Create a TagSnapshotRange to return to the editor
				int startOffset = cParsedSyntax.Snapshot.PositionToOffset(error.PositionRange.StartPosition);
				int endOffset = cParsedSyntax.Snapshot.PositionToOffset(error.PositionRange.EndPosition);
				tags.Add(new TagSnapshotRange<ISquiggleTag>(new TextSnapshotRange(cParsedSyntax.Snapshot, startOffset, endOffset), tag));
			}
			return tags;
		}
		#endregion
	}
}
