namespace TestLexer
{
	using ActiproSoftware.Text;
	using ActiproSoftware.Text.Implementation;
	using ActiproSoftware.Text.Utility;

	/// <summary>
	/// Provides the <see cref="ZenraraLanguageExampleTextProvider"/> for ZenraraLanguage.
	/// </summary>
    [System.CodeDom.Compiler.GeneratedCode("LanguageDesigner", "18.1.672.0")]
    public class ZenraraLanguageExampleTextProvider : IExampleTextProvider
	{
		#region IExampleTextProvider Members

		public string ExampleText
		{
			get { return "/*\r\n now is the time\r\n*/\r\nvisperc = () spatial + (1) err_v\r\n"; }
		}

		#endregion

		/// <summary>
		/// Initializes a new instance of the <see cref="ZenraraLanguageExampleTextProvider"/> class.
		/// </summary>
		public ZenraraLanguageExampleTextProvider() : base()
		{
		}
	}
}
