/*
 * Logs a form opening or closing to the script editor, choosing Open() or Close() from the form's
 * current visibility.
 */
using System;
using System.Windows.Forms; 

namespace Zenrara
{
    internal static class MWindowsForm
    {

        public static void Log(Type theMenuType, Form theForm)
        {
            // Splitting at both '+' and '.' yields namespace, outer and nested type names.
            string[] strsType = theMenuType.FullName.Split('+', '.');
            string str2 = "";

            CyveTia.ScriptTest.TheScriptEditor.TheForm.LogAnAction(strsType, (theForm.Visible ? "Open" : "Close") + "()", "", str2);
        }


    } //module MWindowsForm
}
