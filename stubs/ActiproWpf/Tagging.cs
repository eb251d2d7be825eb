// Stand-in for the ActiproSoftware WPF text library (main window's syntax tab and 001 TestLexer): tags.
// A tag aggregator asks every tagger provider that the document's language registered for taggers of
// the tag type; the token tagger tags the snapshot's tokens as the lexer read them.
using System;
using System.Collections.Generic;
using System.Linq;
using ActiproSoftware.Text.Implementation;
using ActiproSoftware.Text.Lexing;

namespace ActiproSoftware.Text.Tagging
{
    public interface ITag
    {
    }

    public interface ITokenTag : ITag
    {
        IToken Token { get; }
    }

    public interface IClassificationTag : ITag
    {
        IClassificationType ClassificationType { get; }
    }

    public interface ISquiggleTag : IClassificationTag
    {
    }

    public enum OrderPlacement
    {
        Before,
        After
    }

    public class Ordering
    {
        public Ordering(string key, OrderPlacement placement)
        {
            Key = key;
            Placement = placement;
        }

        public string Key { get; }
        public OrderPlacement Placement { get; }
    }

    public class TagSnapshotRange<T> where T : ITag
    {
        public TagSnapshotRange(TextSnapshotRange snapshotRange, T tag)
        {
            SnapshotRange = snapshotRange;
            Tag = tag;
        }

        public TextSnapshotRange SnapshotRange { get; }
        public T Tag { get; }
    }

    public class TagsChangedEventArgs : EventArgs
    {
        public TagsChangedEventArgs(TextSnapshotRange snapshotRange)
        {
            SnapshotRange = snapshotRange;
        }

        public TextSnapshotRange SnapshotRange { get; }
    }

    public interface ITagger<T> where T : ITag
    {
        event EventHandler<TagsChangedEventArgs> TagsChanged;
        IEnumerable<TagSnapshotRange<T>> GetTags(NormalizedTextSnapshotRangeCollection snapshotRanges, object parameter);
    }

    public interface ITagAggregator<T> where T : ITag
    {
        IEnumerable<TagSnapshotRange<T>> GetTags(IEnumerable<TextSnapshotRange> snapshotRanges);
    }

    public interface ICodeDocumentTaggerProvider
    {
        ITagger<T> GetTagger<T>(ICodeDocument document) where T : ITag;
    }
}

namespace ActiproSoftware.Text.Tagging.Implementation
{
    public class ClassificationTag : IClassificationTag
    {
        public ClassificationTag(IClassificationType classificationType)
        {
            ClassificationType = classificationType;
        }

        public IClassificationType ClassificationType { get; }
    }

    public class SquiggleTag : ISquiggleTag
    {
        public IClassificationType ClassificationType { get; set; }
    }

    internal class TokenTag : ITokenTag
    {
        public IToken Token { get; set; }
    }

    public abstract class TaggerBase<T> : ITagger<T> where T : ITag
    {
        protected TaggerBase(string key, IEnumerable<Ordering> orderings, ICodeDocument document)
        {
            Key = key;
            Orderings = orderings?.ToList() ?? new List<Ordering>();
            Document = document;
        }

        protected TaggerBase(string key, IEnumerable<Ordering> orderings, ICodeDocument document, bool isForLanguage)
            : this(key, orderings, document)
        {
        }

        public string Key { get; }
        public IList<Ordering> Orderings { get; }
        public ICodeDocument Document { get; }

        public event EventHandler<TagsChangedEventArgs> TagsChanged;

        public abstract IEnumerable<TagSnapshotRange<T>> GetTags(NormalizedTextSnapshotRangeCollection snapshotRanges, object parameter);

        protected virtual void OnTagsChanged(TagsChangedEventArgs e)
        {
            TagsChanged?.Invoke(this, e);
        }
    }

    /// <summary>Tags each token of the snapshot that meets the asked ranges.</summary>
    public class TokenTagger : TaggerBase<ITokenTag>
    {
        public TokenTagger(ICodeDocument document) : base("Token", null, document)
        {
        }

        public override IEnumerable<TagSnapshotRange<ITokenTag>> GetTags(NormalizedTextSnapshotRangeCollection snapshotRanges, object parameter)
        {
            foreach (TextSnapshotRange range in snapshotRanges)
            {
                if (!(range.Snapshot is TextSnapshot snapshot)) continue;
                foreach (IToken token in snapshot.Tokens)
                {
                    if (token.EndOffset > range.StartOffset && token.StartOffset < range.EndOffset)
                    {
                        yield return new TagSnapshotRange<ITokenTag>(new TextSnapshotRange(snapshot, token.StartOffset, token.EndOffset), new TokenTag { Token = token });
                    }
                }
            }
        }
    }

    public abstract class TaggerProviderBase<TTagger>
    {
    }

    /// <summary>Makes one tagger of the given type for each document (its constructor takes the document).</summary>
    public class CodeDocumentTaggerProvider<TTagger> : TaggerProviderBase<TTagger>, ICodeDocumentTaggerProvider
    {
        private readonly Type taggerType;

        public CodeDocumentTaggerProvider(Type taggerType)
        {
            this.taggerType = taggerType;
        }

        public ITagger<T> GetTagger<T>(ICodeDocument document) where T : ITag
        {
            if (!typeof(ITagger<T>).IsAssignableFrom(taggerType)) return null;
            return (ITagger<T>)document.Properties.GetOrCreateSingleton<object>(taggerType, () => Activator.CreateInstance(taggerType, document));
        }
    }

    /// <summary>Taggers that work on a text view; no view exists here, so it gives none to documents.</summary>
    public class TextViewTaggerProvider<TTagger> : TaggerProviderBase<TTagger>
    {
        public TextViewTaggerProvider(Type taggerType)
        {
            TaggerType = taggerType;
        }

        public Type TaggerType { get; }
    }

    internal class TagAggregator<T> : ITagAggregator<T> where T : ITag
    {
        private readonly ICodeDocument document;

        public TagAggregator(ICodeDocument document)
        {
            this.document = document;
        }

        public IEnumerable<TagSnapshotRange<T>> GetTags(IEnumerable<TextSnapshotRange> snapshotRanges)
        {
            var ranges = new NormalizedTextSnapshotRangeCollection(snapshotRanges);
            var language = document.Language as SyntaxLanguage;
            if (language == null) yield break;
            foreach (ICodeDocumentTaggerProvider provider in language.Services.OfType<ICodeDocumentTaggerProvider>())
            {
                ITagger<T> tagger = provider.GetTagger<T>(document);
                if (tagger == null) continue;
                foreach (TagSnapshotRange<T> tag in tagger.GetTags(ranges, null)) yield return tag;
            }
        }
    }
}
