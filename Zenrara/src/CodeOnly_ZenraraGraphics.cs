namespace Zenrara
{
    /// <summary>Helpers of the main program that have no window.</summary>
    internal static class CodeOnly_ZenraraGraphics
    {
        /// <summary>A model's name without the "OK: " or "XX: " that the model list puts in front of it.</summary>
        public static string StripOKPrefix(string modelName)
        {
            modelName = modelName ?? "";
            if (modelName.StartsWith("OK: ") || modelName.StartsWith("XX: "))
            {
                return modelName.Substring(4);
            }
            return modelName;
        }
    }
}
