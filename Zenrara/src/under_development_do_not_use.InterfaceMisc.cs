/*
 * Exposes one interface properties setting, whether the status bar is always shown, as a static
 * bool that reads and writes a check box on Gui.InterfacePropertiesTabs on every access.
 */
using static Zenrara_4.Interface;

namespace Zenrara
{
    public partial class under_development_do_not_use
    {
        public partial class View
        {
            public partial class InterfaceProperties
            {
                public partial class Misc
                {
                    /// <summary>
                    /// Maps to the AlwaysShowStatusBar control; the property name drops the word
                    /// Always.
                    /// </summary>
                    public static bool ShowTheStatusBar
                    {
                        get
                        {
                            var status = CheckBoxUnder_development_do_not_use.IsChecked(Gui.InterfacePropertiesTabs.AlwaysShowStatusBar);

                            return status;
                        }
                        set
                        {
                            CheckBoxUnder_development_do_not_use.SetPropertyTo(Gui.InterfacePropertiesTabs.AlwaysShowStatusBar, value);
                        }
                    }
                }
            }
        }
    }
}
