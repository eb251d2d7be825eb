using System;

namespace Zenrara
{
    class CPDBox
    {
        public static String SafeFace
        {
            get
            {
                return CPrinter.SafeFace;
            }
        }

        public static String FontTest(String TrialFont)
        {
            return TrialFont;   // No Typefaces in WPF without Text System.
        }
    }
}
