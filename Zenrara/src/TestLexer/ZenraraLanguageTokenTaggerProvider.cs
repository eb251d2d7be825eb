/*
 * Hands out the Zenrara token tagger for a code document, creating it on first request through a
 * small factory that captures this provider and the document. GetTagger builds a new factory on
 * each call and passes its CreateTagger method to the document's singleton store, which decides
 * whether a tagger is actually created.
 */
namespace TestLexer
{
	using System;
	
	// ZenraraLanguageTokenTaggerProvider
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("LanguageDesigner", "18.1.672.0")]
	public class ZenraraLanguageTokenTaggerProvider : global::ActiproSoftware.Text.Tagging.Implementation.TaggerProviderBase<ZenraraLanguageTokenTagger>, global::ActiproSoftware.Text.Tagging.ICodeDocumentTaggerProvider
	{
		/// <summary>
		/// Shared by every tagger this provider creates; the nested TaggerFactory reads this
		/// private field directly.
		/// </summary>
		private IZenraraLanguageClassificationTypeProvider classificationTypeProviderValue;
		
		public ZenraraLanguageTokenTaggerProvider(IZenraraLanguageClassificationTypeProvider classificationTypeProvider)
		{
			if (object.ReferenceEquals(classificationTypeProvider, null))
				throw new global::System.ArgumentNullException("classificationTypeProvider");
			
			this.classificationTypeProviderValue = classificationTypeProvider;
		}
		
		/// <summary>
		/// Returns the tagger only when T is compatible with ZenraraLanguageTokenTagger, otherwise
		/// null. The tagger is stored as one singleton per document under the
		/// ITagger&lt;ITokenTag&gt; key, so every compatible T gets the same instance.
		/// </summary>
		public global::ActiproSoftware.Text.Tagging.ITagger<T> GetTagger<T>(global::ActiproSoftware.Text.ICodeDocument document) where T : global::ActiproSoftware.Text.Tagging.ITag
		{
			if (typeof(global::ActiproSoftware.Text.Tagging.ITagger<T>).IsAssignableFrom(typeof(ZenraraLanguageTokenTagger)))
			{
				return (global::ActiproSoftware.Text.Tagging.ITagger<T>)document.Properties.GetOrCreateSingleton<ZenraraLanguageTokenTagger>(typeof(global::ActiproSoftware.Text.Tagging.ITagger<global::ActiproSoftware.Text.Tagging.ITokenTag>), new TaggerFactory(this, document).CreateTagger);
			}
			return default(global::ActiproSoftware.Text.Tagging.ITagger<T>);
		}
		
		/// <summary>
		/// Holds the provider and the document so that the parameterless CreateTagger can serve as
		/// the creation delegate.
		/// </summary>
		public class TaggerFactory
		{
			private global::ActiproSoftware.Text.ICodeDocument documentValue;
			
			private ZenraraLanguageTokenTaggerProvider providerValue;
			
			internal TaggerFactory(ZenraraLanguageTokenTaggerProvider provider, global::ActiproSoftware.Text.ICodeDocument document)
			{
				this.providerValue = provider;
				this.documentValue = document;
			}
			
			public ZenraraLanguageTokenTagger CreateTagger()
			{
				// Each call builds a new tagger over the captured document and hands it this
				// provider's classification type provider.
				return new ZenraraLanguageTokenTagger(documentValue, providerValue.classificationTypeProviderValue);
			}
		}
	}
}
