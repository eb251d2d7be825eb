namespace Zenrara.TestLexer
{
    /// <summary>
    /// Status of numeric values in the parser.
    /// </summary>
    internal enum ParserTypeEnum
    {
        /// <summary>
        /// Status for a numeric value that has not yet been classified.
        /// </summary>
        undefined,
        means,
        nomeans
    }
}
