namespace Zenrara.TestLexer
{
    /// <summary>
    /// Defines values expected in the ParserType parameter of the MainLexer.GetLexer() method.
    /// However MathEngLexer can not parse for "means" so this doesn't apply in the context of MathEngLexer. 
    /// </summary>
    internal enum ParserTypeEnum
    {
        /// <summary>
        /// undefined is zero, so an unassigned ParserTypeEnum reads as undefined.
        /// </summary>
        undefined,
        means,
        nomeans
    }
}
