/*
 * Provides a token tagger bound to one code document that also keeps the classification provider
 * it was built with and exposes it read-only.
 */
namespace TestLexer
{
	using System;
	
	// ZenraraLanguageTokenTagger
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("LanguageDesigner", "18.1.672.0")]
	public class ZenraraLanguageTokenTagger : global::ActiproSoftware.Text.Tagging.Implementation.TokenTagger
	{
		private IZenraraLanguageClassificationTypeProvider classificationTypeProviderValue;
		
		public ZenraraLanguageTokenTagger(global::ActiproSoftware.Text.ICodeDocument document, IZenraraLanguageClassificationTypeProvider classificationTypeProvider) : 
				base(document)
		{
			// Refusing null here means the ClassificationTypeProvider property never returns null.
			if (object.ReferenceEquals(classificationTypeProvider, null))
				throw new global::System.ArgumentNullException("classificationTypeProvider");
			
			this.classificationTypeProviderValue = classificationTypeProvider;
		}
		
		public IZenraraLanguageClassificationTypeProvider ClassificationTypeProvider
		{
			get { return this.classificationTypeProviderValue; }
		}
	}
}
