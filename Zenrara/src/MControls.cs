using System;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using ClassLibrary1;

namespace Zenrara
{
    /// <summary>
    /// Helpers shared by the control wrappers. They write script lines for actions on controls and
    /// check whether the form holding a control can be driven.
    /// </summary>
    internal static class MControls
    {

        /// <summary>
        /// Used by NewLogEx() to determine if the composed statement
        /// should contain an assignment or not.
        /// </summary>
        /// <returns>String containing " = " or an empty string "".</returns>
        static private string Assignment()
        {
            // The script form decides whether value lines are written as assignments. This only
            // passes on its " = " or "".
            return CyveTia.ScriptTest.TheScriptEditor.TheForm.Assignment();
        } //Assignment()

        /// <summary>
        /// Passes a message to the log of the script editor, if there is one.
        /// </summary>
        /// <param name="message">The message to log.</param>
        public static void LogAMessage(string message)
        {
            if (CyveTia.ScriptTest.TheScriptEditor == null) return;

            CyveTia.FrmScript TheForm = CyveTia.ScriptTest.TheScriptEditor.TheForm;
            TheForm.LogAMessage(message);
        } //LogAMessage()

        /// <summary>
        /// On-the-fly conversion of default arguments not supported in C# 3.0
        /// </summary>
        /// <param name="apiType">The type of the api that is calling this member.</param>
        /// <param name="memberName">The Name of the member that is calling this.</param>
        /// <param name="theControl">The control whose action is logged, or null.</param>
        public static void NewLog(Type apiType, string memberName, Control theControl = null)
        {
            NewLogEx(apiType, memberName, "", theControl);
        } //NewLog

        /// <summary>
        /// Writes one script line for an action on theControl. Check boxes, text boxes, combo boxes
        /// and numeric up-downs log their value, through Assignment(). The other known types log a
        /// call suffix. Nothing is logged until the main form has loaded, while responses or
        /// logging are suppressed, or while code editing is not allowed.
        /// </summary>
        public static void NewLogEx(Type apiType, string memberName, string argument
            , Control theControl)
        {
            if (CyveTia.ScriptTest.TheScriptEditor == null) return;

                if (!ADRAW.IsMformFullyLoaded) return;

                if (ResponseSuppressor.SuppressResponse) return;

                if (LoggingSuppressor.SuppressLogging) return;

                if (!CyveTia.CustomCode.IsCodeEditingAllowed(false))
                    return;

            // Holding a suppressor here keeps any control events raised during logging from adding
            // lines of their own.
            using (new LoggingSuppressor())
            {
                // Both nesting and namespace separators split, e.g. "Zenrara.Outer+Inner" gives
                // {"Zenrara", "Outer", "Inner"}.
                string[] ClassNameAndMemberName = apiType.FullName.Split('+', '.');

                CyveTia.FrmScript TheForm = CyveTia.ScriptTest.TheScriptEditor.TheForm;
                // With no control, the member is logged as a call with the argument in
                // parentheses, e.g. argument "2" gives "(2)".
                if (theControl == null)
                {
                    TheForm.LogAnAction(ClassNameAndMemberName, memberName, "", "(" + argument + ")");
                }
                else if (theControl is TabControl)
                {
                    TheForm.LogAnAction(ClassNameAndMemberName, memberName, "", ".Show()");
                }
                else if (theControl is CheckBox cb)
                {
                    string csState = cb.Checked ? "true" : "false";
                    TheForm.LogAnAction(ClassNameAndMemberName, memberName, Assignment(), csState);

                }

                else if (theControl is TextBox tb)
                {
                    string cs = "\"" + tb.Text + "\"";
                    TheForm.LogAnAction(ClassNameAndMemberName, memberName, Assignment(), cs);
                }
                else if (theControl is RadioButton)
                {
                    TheForm.LogAnAction(ClassNameAndMemberName, memberName, "", ".Pick()");
                }
                else if (theControl is ComboBox cmb)
                {
                    string cs = "\"" + cmb.Text + "\"";
                    TheForm.LogAnAction(ClassNameAndMemberName, memberName, Assignment(), cs);
                }
                else if (theControl is Button)
                {
                    TheForm.LogAnAction(ClassNameAndMemberName, memberName, "", ".Push()");
                }
                else if (theControl is NumericUpDown nud)
                {
                    string cs = nud.Value.ToString();
                    TheForm.LogAnAction(ClassNameAndMemberName, memberName, Assignment(), cs);
                }
                else if (theControl is Form)
                {
                    TheForm.LogAnAction(ClassNameAndMemberName, memberName, "", "()");
                }
                else if (theControl is ListBox)
                {
                    TheForm.LogAnAction(ClassNameAndMemberName, memberName, "", ".Pick()");
                }
                else
                {
                    MessageBox.Show("The component named " + theControl.Name + " was activated.");
                }
            }
            return;
        }//NewLogEx()

        /// <summary>
        /// Returns false only when the form exists and can take focus. Otherwise it shows a
        /// system-modal message and returns true.
        /// </summary>
        public static bool Unavailable(Form theForm)
        {
            if (M.IsNotImplemented()) return true;

            if (theForm != null)
            {
                // CanFocus is false for a hidden or disabled form, so script actions on such a
                // form are refused.
                if (theForm.CanFocus)
                {
                    return false;
                }
                else
                {
                    Interaction.MsgBox(theForm.Name + " cannot be accessed.", MsgBoxStyle.SystemModal);
                }
            }
            else
            {
                Interaction.MsgBox("An attempt was made to access a window that has not been opened.", MsgBoxStyle.SystemModal);
            }
            return true;
        } //Unavailable

        /// <summary>
        /// Less strict than Unavailable: a hidden or disabled form still counts as available. Only
        /// a null form, an exception while reading Text, or that exact title makes it unavailable.
        /// </summary>
        public static bool Unavailable2(Form theForm)
        {

            // Will return true if is is determined that the form is not available and will also display a message.
            // Will return false otherwise.
            // Accesses the Text property to make sure that the Form has been defined. That is, "Form1"

            if (M.IsNotImplemented()) return true;

            if (theForm != null)
            {
                try
                {
                    // Reading Text is the probe; any exception it raises is reported as the form
                    // not being available.
                    if (theForm.Text != "NeverAWindowTitle")
                    {
                        return false;
                    }
                    else
                    {
                        Interaction.MsgBox(theForm.Name + " cannot be accessed.", MsgBoxStyle.SystemModal);
                    }
                }
                catch (Exception)
                {
                    Interaction.MsgBox(theForm.Name + " is not available.", MsgBoxStyle.SystemModal);
                }
            }
            else
            {
                Interaction.MsgBox("An attempt was made to access a window that has not been opened.", MsgBoxStyle.SystemModal);
            }
            return true;
        } //Unavailable2

        /// <summary>
        /// Does nothing, apart from the message, when the form is null or cannot take focus.
        /// </summary>
        internal static void CloseAndDoevents(Form aForm)
        {
            if (Unavailable(aForm))
            {
                return;
            }
            aForm.Close();
            // DoEvents lets the close and the events it raises run before the script goes on to
            // its next step.
            Application.DoEvents();
        } //CloseAndDoevents
    } //module MControls
}
