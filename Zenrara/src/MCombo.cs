/*
 * Sets and reads a combo box's text, guarded by MControls.Unavailable, which rejects a null
 * containing form or one that cannot take focus.
 */
using System.Windows.Forms;

namespace Zenrara
{
    internal static class MCombo
    {
        public static void SetValue(ComboBox theCombo, string s)
        {
            Form FormContainingThiscmb = ClassLibrary1.HelpHelper.GetContainingForm(theCombo);
            if (MControls.Unavailable(FormContainingThiscmb)) return;
            theCombo.Text = s;
        }//SetValue

        public static string GetValue(ComboBox theCombo)
        {
            Form FormContainingThiscmb = ClassLibrary1.HelpHelper.GetContainingForm(theCombo);
            // An unavailable form reads as an empty string, the same as an empty combo box.
            if (MControls.Unavailable(FormContainingThiscmb)) return "";
            return theCombo.Text;
        }//GetValue
    } //module MCombo
}
