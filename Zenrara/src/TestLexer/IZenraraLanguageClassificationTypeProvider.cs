#pragma warning disable
namespace TestLexer
{
	using ActiproSoftware.Text;

	/// <summary>
	/// Provides strongly-typed access to underlying <see cref="IClassificationType"/> instances.
	/// </summary>
	[System.CodeDom.Compiler.GeneratedCode("LanguageDesigner", "18.1.672.0")]
	public interface IZenraraLanguageClassificationTypeProvider
	{
		/// <summary>
		/// Gets the <see cref="IClassificationType"/> for comments.
		/// </summary>
		/// <value>The <see cref="IClassificationType"/> for comments.</value>
		IClassificationType Comment { get; }

		/// <summary>
		/// Gets the <see cref="IClassificationType"/> for delimiters.
		/// </summary>
		/// <value>The <see cref="IClassificationType"/> for delimiters.</value>
		IClassificationType Delimiter { get; }

		/// <summary>
		/// Gets the <see cref="IClassificationType"/> for identifiers.
		/// </summary>
		/// <value>The <see cref="IClassificationType"/> for identifiers.</value>
		IClassificationType Identifier { get; }

		/// <summary>
		/// Gets the <see cref="IClassificationType"/> for numbers.
		/// </summary>
		/// <value>The <see cref="IClassificationType"/> for numbers.</value>
		IClassificationType Number { get; }

		/// <summary>
		/// Gets the <see cref="IClassificationType"/> for operators.
		/// </summary>
		/// <value>The <see cref="IClassificationType"/> for operators.</value>
		IClassificationType Operator { get; }

	}
}
