/*
 * Drives the Accessibility tab of the interface properties window. Show picks that page on
 * Gui.InterfacePropertiesTabs unless the container reports a single view. Two string properties go
 * through plain text fields and one bool goes through a check box. Unlike the analysis tabs, the
 * text setters pass no icon.
 */
using static Zenrara_4.ChangeIcons;
using static Zenrara_4.Interface;

namespace Zenrara
{
    public partial class under_development_do_not_use
    {
        public partial class View
        {
            public partial class InterfaceProperties
            {
                public class Accessibility
                {
                    public Accessibility() {
                    }
                    public static void Show()
                    {
                        // This is the interface tab set, not the analysis one, so the single-view
                        // check looks at InterfacePropertiesTabs.
                        var status = UserInterface.HasSingleView(Gui.InterfacePropertiesTabs);

                        if (status) return;

                        Dependency.Pick(Gui.InterfacePropertiesTabs.Accessibility);
                    }

                    /// <summary>
                    /// The value is text in both directions. A magnification of 2 is read and
                    /// written as "2", with no conversion in this property.
                    /// </summary>
                    public static string MagnifierMagnification
                    {
                        get
                        {
                            var str = TextFieldUnder_development_do_not_use.GetProperty(Gui.InterfacePropertiesTabs.MagnifierMagnification);

                            return str;
                        }
                        set
                        {
                            TextFieldUnder_development_do_not_use.SetProperty(Gui.InterfacePropertiesTabs.MagnifierMagnification, value);
                        }
                    }

                    /// <summary>
                    /// Same TextField path as MagnifierMagnification, for the
                    /// FocusRectangleThickness field.
                    /// </summary>
                    public static string FocusRectangleThickness
                    {
                        get
                        {
                            var str = TextFieldUnder_development_do_not_use.GetProperty(Gui.InterfacePropertiesTabs.FocusRectangleThickness);

                            return str;
                        }
                        set
                        {
                            TextFieldUnder_development_do_not_use.SetProperty(Gui.InterfacePropertiesTabs.FocusRectangleThickness, value);
                        }
                    }

                    /// <summary>
                    /// Check box state, read with IsChecked and written with SetPropertyTo on each
                    /// access.
                    /// </summary>
                    public static bool AlternativeToColor
                    {
                        get
                        {
                            var status = CheckBoxUnder_development_do_not_use.IsChecked(Gui.InterfacePropertiesTabs.AlternativeToColor);

                            return status;
                        }
                        set
                        {
                            CheckBoxUnder_development_do_not_use.SetPropertyTo(Gui.InterfacePropertiesTabs.AlternativeToColor, value);
                        }
                    }

                }
            }
        }
    }
}
