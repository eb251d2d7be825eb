/*
 * Brings a tab page to the front by selecting it in its parent TabControl.
 */
using System.Windows.Forms;


namespace Zenrara
{
    internal static class MTabControl
    {
        public static void Show(TabPage theTabPage)
        {
            ((TabControl)theTabPage.Parent).SelectTab(theTabPage);
        } //Show
    } //module MTabControl
}
