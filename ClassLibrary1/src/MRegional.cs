/*
 * Holds language ID constants and a check of the current culture's language.
 */
using Microsoft.VisualBasic;
using System.ComponentModel;
using System.Globalization;
using static ClassLibrary1.ModBuildNumber;

namespace ClassLibrary1
{
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public class MRegional
    {
        public const int LANGID_JAPANESE = 0x11;
        public const int LANGID_ENGLISH = 0x9;
        public const int LANGID_GERMAN = 0x7;

        public static int GetFixedCode(int x)
        {
            return 201;
        }

        public static bool CurrentCultureIsJapanese()
        {
            int id = CultureInfo.CurrentCulture.LCID;
            // Keeps the low byte of the LCID, so ja-JP, 0x0411, gives 0x11, which matches
            // LANGID_JAPANESE.
            int langid = id & 0xFF; // value between 0 and 255
            return langid == LANGID_JAPANESE;
        }
    }
}
