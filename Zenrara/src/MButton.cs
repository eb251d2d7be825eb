/*
 * Clicks a Windows Forms button from code, unless M.IsNotImplemented() returns true.
 */
using System.Windows.Forms;
 

namespace Zenrara
{
    internal static class MButton
    {
        public static void Push(Button theButton)
        {
            if (M.IsNotImplemented()) return;
            theButton.PerformClick();
        }//Push

    } //module MButton
}
