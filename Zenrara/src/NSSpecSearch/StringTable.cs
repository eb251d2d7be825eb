namespace Zenrara.NSSpecSearch
{
    /// <summary>
    /// Numbered strings of tables that do not ship: each lookup gives what an absent table gives.
    /// </summary>
    internal static class StringTable
    {
        public static string Get(int id)
        {
            return "";
        }
    }

    /// <summary>
    /// Numbered strings of tables that do not ship: each lookup gives what an absent table gives.
    /// </summary>
    internal static class LocPrtText
    {
        public static string GetLocText(int id)
        {
            return "";
        }
    }
}
