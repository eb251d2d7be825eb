using ActiproSoftware.Text;
using Zenrara.TestLexer;

namespace Zenrara
{
    /// <summary>
    /// How one kind of word of the syntax view is shown. HStyles holds one entry per HType, in the
    /// order of the syntax list of the interface properties; each entry is tied to the
    /// classification type that the syntax tagger gives such words.
    /// </summary>
    internal class CSyntaxHighlight
    {
        public enum HType
        {
            HIGHLIGHT_LATENT = 0,
            HIGHLIGHT_UNIQUE = 1,
            HIGHLIGHT_OBSERVED = 2,
            HIGHLIGHT_PARAMETERS = 3,
            HIGHLIGHT_MATCHING = 4,
            HIGHLIGHT_COMMENTS = 5,
        }

        public static CSyntaxHighlight[] HStyles =
        {
            new CSyntaxHighlight(HType.HIGHLIGHT_LATENT),
            new CSyntaxHighlight(HType.HIGHLIGHT_UNIQUE),
            new CSyntaxHighlight(HType.HIGHLIGHT_OBSERVED),
            new CSyntaxHighlight(HType.HIGHLIGHT_PARAMETERS),
            new CSyntaxHighlight(HType.HIGHLIGHT_MATCHING),
            new CSyntaxHighlight(HType.HIGHLIGHT_COMMENTS),
        };

        public static string DefaultBackcolor = "#FFFFFFFF";
        public static string DefaultForecolor = "#FF000000";

        /// <summary>Off while the diagram rewrites the syntax text, so no word shows as matched.</summary>
        public static bool AllowHighlightingMatchedStrings = true;

        public readonly HType Kind;
        public bool Bold;
        public bool Italic;
        public bool Underline;
        public bool Border;
        public bool UseBackColor;
        public bool UseForeColor;
        public string BackColor = "#FFDCDCDC";
        public string ForeColor = "#FF000000";

        public CSyntaxHighlight(HType kind)
        {
            Kind = kind;
        }

        public IClassificationType ClassificationType
        {
            get
            {
                switch (Kind)
                {
                    case HType.HIGHLIGHT_LATENT:
                        return CustomClassificationTagger.latentClassificationType;
                    case HType.HIGHLIGHT_UNIQUE:
                        return CustomClassificationTagger.uniqueClassificationType;
                    case HType.HIGHLIGHT_OBSERVED:
                        return CustomClassificationTagger.observedClassificationType;
                    case HType.HIGHLIGHT_PARAMETERS:
                        return CustomClassificationTagger.parameterClassificationType;
                    case HType.HIGHLIGHT_MATCHING:
                        return CustomClassificationTagger.wordHighlightClassificationType;
                    default:
                        return ClassificationTypes.Comment;
                }
            }
        }

        /// <summary>True when the style changes anything about how the word looks.</summary>
        public bool IsHighlighted()
        {
            return Bold || Italic || Underline || Border || UseBackColor || UseForeColor;
        }
    }
}
