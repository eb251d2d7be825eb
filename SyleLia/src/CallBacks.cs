using System;

namespace SyleLia
{
    internal static class CallBacks
    {
        /// <summary>
        /// Relays each engine-reported value to ZenraraEngine.EPassValue and always returns 0.
        /// </summary>
        public static int PassValueCallback(int iCode, int igroup, int row, int column, Double value)
        { 
            ZenraraEngine.EPassValue(iCode, igroup, row, column, value);
            return 0;
        }
    }
}
