using System;

namespace Zenrara
{
    /// <summary>
    /// Text helpers of the main window and the hook by which scripts and plug-ins learn that the
    /// set of open tool windows changed (MformCode.UpdateOpenWindows).
    /// </summary>
    internal static class MTextMonitor
    {
        public static event Action OpenWindowsUpdated;

        public static void RaiseOpenWindowsUpdated()
        {
            OpenWindowsUpdated?.Invoke();
        }

        /// <summary>The text without white space, in lower case (constraints compare this way).</summary>
        public static string SqueezeLow(ref string s)
        {
            var squeezed = new System.Text.StringBuilder();
            foreach (char c in s ?? "")
            {
                if (!char.IsWhiteSpace(c))
                {
                    squeezed.Append(char.ToLowerInvariant(c));
                }
            }
            return squeezed.ToString();
        }
    }
}
