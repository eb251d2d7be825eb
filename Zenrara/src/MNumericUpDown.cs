/*
 * Sets and reads a NumericUpDown's value as an int, after MControls.Unavailable2 confirms the
 * containing form is usable.
 */
using System;
using System.Windows.Forms; 

namespace Zenrara
{
    internal static class MNumericUpDown
    {
        public static void SetValue(NumericUpDown theNumericUpDown, int integerValue)
        {
            Form FormContainingThisnud = ClassLibrary1.HelpHelper.GetContainingForm(theNumericUpDown);
            if (MControls.Unavailable2(FormContainingThisnud)) return;
            // The int widens to decimal; a value outside Minimum to Maximum makes the setter throw
            // ArgumentOutOfRangeException.
            theNumericUpDown.Value = integerValue;
        }//SetValue

        public static int GetValue(NumericUpDown theNumericUpDown)
        {
            Form FormContainingThisnud = ClassLibrary1.HelpHelper.GetContainingForm(theNumericUpDown);
            if (MControls.Unavailable2(FormContainingThisnud)) return 0;
            // Convert.ToInt32 rounds the decimal to the nearest even integer on ties, e.g. 2.5
            // gives 2 and 3.5 gives 4.
            return Convert.ToInt32(theNumericUpDown.Value);
        }//GetValue
        }//module MNumericUpDown
}
