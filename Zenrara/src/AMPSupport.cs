using System;

namespace Zenrara
{
    /// <summary>The results file (.amp) that Calculate Estimates writes and GRAPHOUT reads.</summary>
    internal static class AMPSupport
    {
        /// <summary>True for the first line that MODULE2 writes; results of another format are not read.</summary>
        public static bool AmpVersionIsOK(string firstLine)
        {
            return string.Equals(firstLine, MODULE2.AmpVersionLine, StringComparison.Ordinal);
        }

        /// <summary>Passes over a block that this program does not read, up to its "$x".</summary>
        public static void BinSkip(CZenraraStreamReader reader)
        {
            SkipToEnd(reader);
        }

        public static void SListSkip(CZenraraStreamReader reader)
        {
            SkipToEnd(reader);
        }

        private static void SkipToEnd(CZenraraStreamReader reader)
        {
            while (!reader.AtEof() && !string.Equals(reader.DoLineInput(), "$x", StringComparison.OrdinalIgnoreCase))
            {
            }
        }
    }
}
