/*
 * Drives the More tab of the interface properties window. Show picks the More page unless the tab
 * container reports a single view. Two static bools read and write the AutoPicGraphicsOutput and
 * AutoPicTextOutput check boxes, and no value is stored in the class.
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
                public class More
                {
                    public More() {
                    }
                    public static void Show()
                    {
                        // On a single-view container the method stops here and no page is picked.
                        var status = UserInterface.HasSingleView(Gui.InterfacePropertiesTabs);

                        if (status) return;

                        Dependency.Pick(Gui.InterfacePropertiesTabs.More);
                    }

                    /// <summary>
                    /// Bound to AutoPicGraphicsOutput. Each get and set goes to the control, with
                    /// nothing stored in this class.
                    /// </summary>
                    public static bool ShowGraphicsOutputAutomatically
                    {
                        get
                        {
                            var status = CheckBoxUnder_development_do_not_use.IsChecked(Gui.InterfacePropertiesTabs.AutoPicGraphicsOutput);

                            return status;
                        }
                        set
                        {
                            CheckBoxUnder_development_do_not_use.SetPropertyTo(Gui.InterfacePropertiesTabs.AutoPicGraphicsOutput, value);
                        }
                    }

                    /// <summary>
                    /// Same pattern for the AutoPicTextOutput box, read with IsChecked and written
                    /// with SetPropertyTo.
                    /// </summary>
                    public static bool ShowTextOutputAutomatically
                    {
                        get
                        {
                            var status = CheckBoxUnder_development_do_not_use.IsChecked(Gui.InterfacePropertiesTabs.AutoPicTextOutput);

                            return status;
                        }
                        set
                        {
                            CheckBoxUnder_development_do_not_use.SetPropertyTo(Gui.InterfacePropertiesTabs.AutoPicTextOutput, value);
                        }
                    }
                }
            }
        }
    }
}
