/*
 * Stores key/value pairs inside one string, each written as Key, Delimiter2, Value and a closing
 * Delimiter1, with a Delimiter1 before the first key. Get, save and remove all find a key through
 * LocateKey. Saving deletes any existing entry and appends the new one at the end, so entry order
 * changes.
 */
using TalviVio;
using System;
using System.Windows.Forms;

namespace Zenrara
{
    internal static class ModuleCustomProperties
    {
        /// <summary>
        /// Positions are 1-based (IndexOf + 1), so 0 means not found. The +1 steps assume
        /// one-character delimiters. For example, a match at index 0 gives KeyStart 1; with key
        /// "ab", ValueStart is 4; a closing delimiter at index 6 gives ValueEnd 7, so the value
        /// length is 7 - 4 - 1 = 2.
        /// </summary>
        private static bool LocateKey(string LCustomProperties, string Key, ref int KeyStart, ref int ValueStart, ref int ValueEnd)
        {
            KeyStart = LCustomProperties.IndexOf(ADRAW.Delimiter1 + Key + ADRAW.Delimiter2) + 1;
            if (KeyStart == 0)
                return false;
            ValueStart = KeyStart + Key.Length + 1;
            ValueEnd = LCustomProperties.IndexOf(ADRAW.Delimiter1, ValueStart) + 1;
            return true;
        }

        public static string G_PropertyGet(string LCustomProperties, string Key, string Default_Renamed)
        {
            int KeyStart = 0, ValueStart = 0, ValueEnd = 0;
            string G_PropertyGetRet = LocateKey(LCustomProperties, Key, ref KeyStart, ref ValueStart, ref ValueEnd) ? LCustomProperties.Substring(ValueStart, ValueEnd - ValueStart - 1) : Default_Renamed;


            return G_PropertyGetRet;
        }

        public static void G_PropertySave(ref string LCustomProperties, string Key, string value)
        {
            int KeyStart = 0, ValueStart = 0, ValueEnd = 0;
            // A leading delimiter is added so the first key can be found by the same Delimiter1 +
            // Key search.
            if (LCustomProperties.Length == 0)
                LCustomProperties = ADRAW.Delimiter1;
            if (LocateKey(LCustomProperties, Key, ref KeyStart, ref ValueStart, ref ValueEnd))
                LCustomProperties = LCustomProperties.Substring(0, KeyStart - 1) + LCustomProperties.Substring(ValueEnd - 1);
            LCustomProperties = LCustomProperties + Key + ADRAW.Delimiter2 + value + ADRAW.Delimiter1;
        }

        public static void G_PropertyRemove(ref string LCustomProperties, string Key)
        {
            int KeyStart = 0, ValueStart = 0, ValueEnd = 0;
            if (LocateKey(LCustomProperties, Key, ref KeyStart, ref ValueStart, ref ValueEnd))
                LCustomProperties = LCustomProperties.Substring(0, KeyStart - 1) + LCustomProperties.Substring(ValueEnd - 1);
        }
    }
}
