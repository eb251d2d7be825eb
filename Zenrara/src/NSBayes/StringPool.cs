namespace StringPool
{
    /// <summary>
    /// The options window's strings, looked up by number. Their table does not ship with the
    /// program, so every lookup gives what an absent table gives: an empty string.
    /// </summary>
    internal static class Strings
    {
        public static string Get(int id)
        {
            return "";
        }
    }
}
