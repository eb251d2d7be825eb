using System.Windows.Forms;


namespace Zenrara
{
    internal static class MRadioButton
    {
        /// <summary>
        /// Only picks the button when its form exists and can take focus.
        /// </summary>
        public static void PickRadioButton(RadioButton theRadioButton)
        {
            Form FormContainingThisrb = ClassLibrary1.HelpHelper.GetContainingForm(theRadioButton);
            if (MControls.Unavailable(FormContainingThisrb)) return;
            theRadioButton.Checked = true;
        }//Pick


        public static bool RadioButtonIsPicked(RadioButton theRadioButton)
        {
            Form FormContainingThisrb = ClassLibrary1.HelpHelper.GetContainingForm(theRadioButton);
            // A radio button on a missing, hidden or disabled form reads as not picked.
            if (MControls.Unavailable(FormContainingThisrb))
            {
                // This is in effect a disavowal of the radio button in a closed Form
                // Sometimes.
                return false;
            }
            return theRadioButton.Checked;
        }//RadioButtonIsPicked

    } //module MRadioButton
}
