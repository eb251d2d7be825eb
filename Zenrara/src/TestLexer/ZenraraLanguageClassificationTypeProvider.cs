namespace TestLexer
{
	using System.Collections.Generic;
	using System.Windows.Media;
	using ActiproSoftware.Text;
	using ActiproSoftware.Text.Implementation;
	using ActiproSoftware.Text.Utility;
	using ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting;
	using ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.Implementation;

	/// <summary>
	/// Provides the <see cref="IClassificationType"/>s for ZenraraLanguage.
	/// </summary>
    [System.CodeDom.Compiler.GeneratedCode("LanguageDesigner", "18.1.672.0")]
    public class ZenraraLanguageClassificationTypeProvider : IZenraraLanguageClassificationTypeProvider
	{
		#region Private Fields
		
		private IHighlightingStyleRegistry registryValue;
		private IClassificationType commentValue;
		private IClassificationType delimiterValue;
		private IClassificationType identifierValue;
		private IClassificationType numberValue;
		private IClassificationType operatorValue;
		#endregion //Private Fields
		
		#region Constructors
		
		/// <summary>
		/// Initializes a new instance of the <see cref="ZenraraLanguageClassificationTypeProvider"/> class targeting the registry of 
		/// the <see cref="AmbientHighlightingStyleRegistry"/> instance.
		/// </summary>
		public ZenraraLanguageClassificationTypeProvider()
			: this(null)
		{
		}
		
		/// <summary>
		/// Initializes a new instance of the <see cref="ZenraraLanguageClassificationTypeProvider"/> class targeting the specified registry.
		/// </summary>
		/// <param name="targetRegistry">The target registry.</param>
		public ZenraraLanguageClassificationTypeProvider(IHighlightingStyleRegistry targetRegistry)
		{
			if (targetRegistry != null)
				this.registryValue = targetRegistry;
			else
				this.registryValue = AmbientHighlightingStyleRegistry.Instance;
		}
		#endregion //Constructors
		
		#region Public Properties
		
		public IClassificationType Comment
		{
			get
			{
				if (this.commentValue == null)
				{
					var classificationTypeKey = "Comment";
					this.commentValue = this.registryValue.GetClassificationType(classificationTypeKey);
					if (this.commentValue == null)
					{
						this.commentValue = new ClassificationType(classificationTypeKey, "Comment");
						this.registryValue.Register(this.commentValue, new HighlightingStyle(Color.FromArgb(255, 0, 128, 0)));
					}
				}
				
				return this.commentValue;
			}
		}
		
		public IClassificationType Delimiter
		{
			get
			{
				if (this.delimiterValue == null)
				{
					var classificationTypeKey = "Delimiter";
					this.delimiterValue = this.registryValue.GetClassificationType(classificationTypeKey);
					if (this.delimiterValue == null)
					{
						this.delimiterValue = new ClassificationType(classificationTypeKey, "Delimiter");
						this.registryValue.Register(this.delimiterValue, new HighlightingStyle());
					}
				}
				
				return this.delimiterValue;
			}
		}
		
		public IClassificationType Identifier
		{
			get
			{
				if (this.identifierValue == null)
				{
					var classificationTypeKey = "Identifier";
					this.identifierValue = this.registryValue.GetClassificationType(classificationTypeKey);
					if (this.identifierValue == null)
					{
						this.identifierValue = new ClassificationType(classificationTypeKey, "Identifier");
						this.registryValue.Register(this.identifierValue, new HighlightingStyle());
					}
				}
				
				return this.identifierValue;
			}
		}
		
		public IClassificationType Number
		{
			get
			{
				if (this.numberValue == null)
				{
					var classificationTypeKey = "Number";
					this.numberValue = this.registryValue.GetClassificationType(classificationTypeKey);
					if (this.numberValue == null)
					{
						this.numberValue = new ClassificationType(classificationTypeKey, "Number");
						this.registryValue.Register(this.numberValue, new HighlightingStyle());
					}
				}
				
				return this.numberValue;
			}
		}
		
		public IClassificationType Operator
		{
			get
			{
				if (this.operatorValue == null)
				{
					var classificationTypeKey = "Operator";
					this.operatorValue = this.registryValue.GetClassificationType(classificationTypeKey);
					if (this.operatorValue == null)
					{
						this.operatorValue = new ClassificationType(classificationTypeKey, "Operator");
						this.registryValue.Register(this.operatorValue, new HighlightingStyle());
					}
				}
				
				return this.operatorValue;
			}
		}
		
		/// <summary>
		/// Gets the target <see cref="IHighlightingStyleRegistry"/> in which highlighting style information is registered.
		/// </summary>
		/// <value>The target <see cref="IHighlightingStyleRegistry"/> in which highlighting style information is registered.</value>
		public IHighlightingStyleRegistry Registry
		{ 
			get { return this.registryValue; }
		}
		#endregion //Public Properties
		
		#region Public Methods
		
		/// <summary>
		/// Returns all registered <see cref="IClassificationType"/> instances.
		/// </summary>
		/// <returns>
		/// An <see cref="System.Collections.Generic.IEnumerable{T}"/> containing all registered <see cref="IClassificationType"/> instances.
		/// </returns>
		public System.Collections.Generic.IEnumerable<IClassificationType> RegisterAll()
		{
			return new IClassificationType[]
			{
				this.Comment,
				this.Delimiter,
				this.Identifier,
				this.Number,
				this.Operator
			};
		}
		#endregion //Public Methods
	}
}
