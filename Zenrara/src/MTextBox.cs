using System.Windows.Forms;


namespace Zenrara
{
    internal static class MTextBox
    {

        public static void SetValue(TextBox theTextBox, string s, Control anotherControl)
        {
            Form FormContainingThistb = ClassLibrary1.HelpHelper.GetContainingForm(theTextBox);
            // Nothing is typed when the form holding the text box cannot take focus.
            if (MControls.Unavailable(FormContainingThistb)) return;

            // Set focus to the textbox.
            theTextBox.Focus();
            // Type some text in it.
            theTextBox.Text = s;

            // Optionally, move to the next control, if anotherControl is not null.
            if (anotherControl != null)
            {
                if (anotherControl.CanFocus)
                {
                    // Moving focus away and back makes the text box raise its leave and validation
                    // events, as when a user tabs off after typing.
                    anotherControl.Focus();
                    theTextBox.Focus();
                }
            }
        }//SetValue

        public static string GetValue(TextBox theTextBox)
        {
            Form FormContainingThistb = ClassLibrary1.HelpHelper.GetContainingForm(theTextBox);
            if (MControls.Unavailable(FormContainingThistb)) return "";
            return theTextBox.Text;
        }//GetValue


    } //module MTextBox
}
