namespace Zenrara
{
    internal static class TemporaryModule
    {
        /// <summary>
        /// Return height in inches of page to be printed
        /// </summary>
        /// <returns></returns>
        public static double PrinterPageHeight()
        {
            // Fixed US Letter height in inches.
            return 11;
        }

        /// <summary>
        /// Return width in inches of page to be printed
        /// </summary>
        /// <returns></returns>
        public static double PrinterPageWidth()
        {
            // Fixed US Letter width in inches.
            return 8.5;
        }
    }
}
