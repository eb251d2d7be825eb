namespace TestLexer
{
    using ActiproSoftware.Text;
    using System.CodeDom.Compiler;

    [GeneratedCode("LanguageDesigner", "18.1.672.0")]
    public interface IZenraraLanguageClassificationTypeProvider
    {
        IClassificationType Comment { get; }
        IClassificationType Delimiter { get; }
        IClassificationType Identifier { get; }
        IClassificationType Number { get; }
        IClassificationType Operator { get; }
    }
}
