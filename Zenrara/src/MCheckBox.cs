/*
 * Reads and sets check-box state for both Windows Forms and WPF check boxes. The Windows Forms
 * overloads first find the containing form and ask MControls.Unavailable2, which shows a message
 * and blocks the action when that form is null or its Text cannot be read. The WPF overloads act
 * on the control directly, with no form check.
 */
using System.Windows.Forms;

namespace Zenrara
{
    internal static class MCheckBox
    {
        #region WindowsForms

        public static void SetCheckBox(CheckBox theCheckBox, bool value)
        {
            Form FormContainingThistb = ClassLibrary1.HelpHelper.GetContainingForm(theCheckBox);
            if (MControls.Unavailable2(FormContainingThistb)) return;
            theCheckBox.Checked = value;
        }//SetCheckBox

        public static bool Value(CheckBox theCheckBox)
        {
            Form FormContainingThistb = ClassLibrary1.HelpHelper.GetContainingForm(theCheckBox);
            // An unavailable form reads as false, the same as an unchecked box.
            if (MControls.Unavailable2(FormContainingThistb)) return false;
            return theCheckBox.Checked;
        }//Value

        #endregion

        #region Wpf

        public static void SetCheckBox(System.Windows.Controls.CheckBox theCheckBox, bool value)
        {
            theCheckBox.IsChecked = value;
        }//SetCheckBox

        public static bool Value(System.Windows.Controls.CheckBox theCheckBox)
        {
            // An indeterminate (null) IsChecked reads as false.
            return theCheckBox.IsChecked.GetValueOrDefault();
        }//Value

        #endregion
    }//module MCheckbox
 }
