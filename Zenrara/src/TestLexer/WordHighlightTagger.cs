using ActiproSoftware.Text;
using ActiproSoftware.Text.Tagging;
using ActiproSoftware.Text.Tagging.Implementation;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using System.Collections.Generic;

namespace Zenrara.TestLexer
{
	/// <summary>
	/// Follows the word under the caret of an editor view. The word (lower case) is shared with
	/// CustomClassificationTagger, which highlights its other occurrences; this tagger adds no tags.
	/// </summary>
	public class WordHighlightTagger : TaggerBase<IClassificationTag>
	{
		internal static string SharedCurrentWord = "";
		private readonly IEditorView view;

		public WordHighlightTagger(IEditorView view)
			: base("WordHighlight", null, view.CurrentSnapshot.Document, true)
		{
			this.view = view;
		}

		public override IEnumerable<TagSnapshotRange<IClassificationTag>> GetTags(NormalizedTextSnapshotRangeCollection snapshotRanges, object parameter)
		{
			SharedCurrentWord = WordAt(view.CurrentSnapshot.Text, view.Selection.CaretOffset).ToLower();
			yield break;
		}

		/// <summary>The run of letters, digits and underscores that touches the offset.</summary>
		private static string WordAt(string text, int offset)
		{
			int start = offset, end = offset;
			while (start > 0 && IsWordChar(text[start - 1])) start--;
			while (end < text.Length && IsWordChar(text[end])) end++;
			return text.Substring(start, end - start);
		}

		private static bool IsWordChar(char c)
		{
			return char.IsLetterOrDigit(c) || c == '_';
		}
	}
}
