namespace A
{
    /// <summary>
    /// Strings the program looks up by number (dialog captions, fonts, messages). Their table does
    /// not ship with the program, so every lookup gives what an absent table gives: an empty
    /// string.
    /// </summary>
    internal static class c80f14bd64520be7fb411aebed9f37025
    {
        public static string c5344a8267b66b1390bebb4c5b6d4ca07(int id)
        {
            return "";
        }
    }
}
