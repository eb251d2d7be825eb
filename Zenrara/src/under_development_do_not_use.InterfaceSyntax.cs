/*
 * Drives the Syntax tab of the interface properties window. Show picks the Syntax page unless the
 * tab container reports a single view. The nested SyntaxPreferences class holds four static bools,
 * each reading and writing one check box. Two property names differ from their control fields:
 * AngleBrackets maps to Angle and Parentheses maps to Bracket.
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
                public class Syntax
                {
                    public Syntax() {
                    }
                    public static void Show()
                    {
                        // Checks single-view mode on InterfacePropertiesTabs before any page
                        // switch.
                        var status = UserInterface.HasSingleView(Gui.InterfacePropertiesTabs);

                        if (status) return;

                        Dependency.Pick(Gui.InterfacePropertiesTabs.Syntax);
                    }

                    /// <summary>
                    /// Groups the four symbol check boxes. It has only static members, so it needs
                    /// no instance.
                    /// </summary>
                    public class SyntaxPreferences
                    {
                        public SyntaxPreferences() {
                        }
                        /// <summary>
                        /// Get returns IsChecked for the Asterisk box, and set forwards the value
                        /// to SetPropertyTo.
                        /// </summary>
                        public static bool Asterisk
                        {
                            get
                            {
                                var status = CheckBoxUnder_development_do_not_use.IsChecked(Gui.InterfacePropertiesTabs.Asterisk);

                                return status;
                            }
                            set
                            {
                                CheckBoxUnder_development_do_not_use.SetPropertyTo(Gui.InterfacePropertiesTabs.Asterisk, value);
                            }
                        }

                        /// <summary>
                        /// Same path for the Plus box.
                        /// </summary>
                        public static bool Plus
                        {
                            get
                            {
                                var status = CheckBoxUnder_development_do_not_use.IsChecked(Gui.InterfacePropertiesTabs.Plus);

                                return status;
                            }
                            set
                            {
                                CheckBoxUnder_development_do_not_use.SetPropertyTo(Gui.InterfacePropertiesTabs.Plus, value);
                            }
                        }

                        /// <summary>
                        /// Bound to the control named Angle, not AngleBrackets, which is the name
                        /// to look for among the Gui fields.
                        /// </summary>
                        public static bool AngleBrackets
                        {
                            get
                            {
                                var status = CheckBoxUnder_development_do_not_use.IsChecked(Gui.InterfacePropertiesTabs.Angle);

                                return status;
                            }
                            set
                            {
                                CheckBoxUnder_development_do_not_use.SetPropertyTo(Gui.InterfacePropertiesTabs.Angle, value);
                            }
                        }

                        /// <summary>
                        /// Bound to the control named Bracket, even though the property is called
                        /// Parentheses.
                        /// </summary>
                        public static bool Parentheses
                        {
                            get
                            {
                                var status = CheckBoxUnder_development_do_not_use.IsChecked(Gui.InterfacePropertiesTabs.Bracket);

                                return status;
                            }
                            set
                            {
                                CheckBoxUnder_development_do_not_use.SetPropertyTo(Gui.InterfacePropertiesTabs.Bracket, value);
                            }
                        }
                    }
                }
            }
        }
    }
}
