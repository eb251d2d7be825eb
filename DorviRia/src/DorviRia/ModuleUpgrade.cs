/*
 * Supplies tooltip text for a Windows Forms control; the text is fixed.
 */
using System.Windows.Forms;

namespace DorviRia
{
    static class ModuleUpgrade
    {
        public static string GetTooltipText(Control c)
        {
            return "dummy tooltip";
        }
    }
}
