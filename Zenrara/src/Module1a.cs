namespace Zenrara
{
    /// <summary>
    /// A slice of the old Module1 whose members now stand in the other Module1 files; the files
    /// that import it with "using static" find nothing missing here.
    /// </summary>
    internal static class Module1a
    {
    }
}
