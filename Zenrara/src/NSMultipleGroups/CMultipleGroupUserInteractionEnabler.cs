/*
 * Keeps one process-wide flag for user interaction and calls Pd.EnableUserInteraction2 only when
 * Enable or Disable actually flips it, so repeated calls in the same direction do nothing.
 */
using System.ComponentModel;

namespace Zenrara.NSMultipleGroups
{
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class CMultipleGroupUserInteractionEnabler
    {
        public static void Enable()
        {
            if (!CurrentlyEnabled)
            {
                CurrentlyEnabled = true;
                Pd.EnableUserInteraction2(CurrentlyEnabled, true);
            }
        }

        public static void Disable()
        {
            if (CurrentlyEnabled)
            {
                CurrentlyEnabled = false;
                Pd.EnableUserInteraction2(CurrentlyEnabled, true);
            }
        }

        /// <summary>
        /// Starts true, so a first Enable call makes no Pd call.
        /// </summary>
        private static bool CurrentlyEnabled = true;
    }
}
