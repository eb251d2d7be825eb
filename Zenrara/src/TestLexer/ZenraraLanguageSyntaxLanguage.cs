using ActiproSoftware.Text;
using ActiproSoftware.Text.Lexing;
using ActiproSoftware.Text.Implementation;
using ActiproSoftware.Text.Analysis;
using ActiproSoftware.Text.Analysis.Implementation;
using ActiproSoftware.Text.Parsing;
using ActiproSoftware.Text.Tagging.Implementation;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation;
using System.CodeDom.Compiler;
using TestLexer;

using Zenrara;

namespace Zenrara.TestLexer
{
    /// <summary>
    /// Represents an implementation of the Zenrara Language language.
    /// </summary>
    [GeneratedCode("LanguageDesigner", "18.1.672.0")]
    public class ZenraraLanguageSyntaxLanguage : SyntaxLanguage
    {
        /// <summary>
        /// Initializes a new instance of the ZenraraLanguageSyntaxLanguage class.
        /// </summary>
        public ZenraraLanguageSyntaxLanguage() : base("Zenrara Language")
        {
            ZenraraLanguageClassificationTypeProvider classificationTypeProvider = new ZenraraLanguageClassificationTypeProvider();
            classificationTypeProvider.RegisterAll();
            
            this.RegisterService<ILexer>(new ZenraraLanguageLexer(classificationTypeProvider));
            this.RegisterService<ZenraraLanguageTokenTaggerProvider>(new ZenraraLanguageTokenTaggerProvider(classificationTypeProvider));
            this.RegisterService<IExampleTextProvider>(new ZenraraLanguageExampleTextProvider());
            this.RegisterParser(new ZenraraParser());
            
            this.RegisterDelimiterAutoCompleter(new DelimiterAutoCompleter { CanCompleteSquareBraces = false, OpenCurlyBraceTokenId = 0, OpenParenthesisTokenId = 6 });
            
            this.RegisterService(new CodeDocumentTaggerProvider<ParseErrorTagger>(typeof(ParseErrorTagger)));
            this.RegisterService(new SquiggleTagQuickInfoProvider());
            
            this.RegisterService(new CodeDocumentTaggerProvider<CustomSquiggleTagger>(typeof(CustomSquiggleTagger)));
            this.RegisterService(new ZenraraCompletionProvider());
                        
            this.RegisterService(new CodeDocumentTaggerProvider<CustomClassificationTagger>(typeof(CustomClassificationTagger)));
            this.RegisterService(new TextViewTaggerProvider<WordHighlightTagger>(typeof(WordHighlightTagger)));
        }
    }
}
