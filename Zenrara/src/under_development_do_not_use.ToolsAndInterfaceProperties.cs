/*
 * Exposes static entry points that drive the application's interface from code, working only
 * through shared objects on MyDrawingController and a set of controller classes. The Plugins,
 * Tools and View methods make the pd.CheckApiAccess call first. They then pass a
 * MyDrawingController.Cmd value to MyAppController or MyViewController, which either begins a
 * transaction, issues or cancels a command, or opens or shows a view. The nested
 * InterfaceProperties classes wrap controls held in MyDrawingController.inter: each tab class has
 * a Show method, plus static properties that read and write single controls through the string,
 * property-grid, combo-box and check-box controllers. None of these classes has fields, so every
 * getter reads the live control and every setter writes straight to it.
 */
using A;
using Path = System.IO.Path;
using File = System.IO.File;
using Directory = System.IO.Directory;
using Environment = System.Environment;
using System;
using System.Windows.Controls;
using System.Windows.Media;
using System.IO;
using System.Windows;
using System.Data;
using System.ComponentModel;

namespace Zenrara
{
    public partial class under_development_do_not_use
    {

        /// <summary>
        /// Holds one static entry point that opens the plugins view and then redraws the shared
        /// view object.
        /// </summary>
        public class Plugins
        {

            public static void  Plugins_Conflict()
            {
                // The command calls below come after this one, so if it throws, the plugins view
                // is never opened.
                pd.CheckApiAccess();
                MyViewController.OpenView(MyDrawingController.Cmd.Plugins);
                // Refresh runs after OpenView, so it acts on whatever state OpenView has left in
                // MyDrawingController.view; swapping the two lines would refresh before the view
                // is opened.
                MyDrawingController.view.Refresh();
            }
        } // end class

        /// <summary>
        /// Most members here begin a transaction through MyAppController.BeginVizardTransaction
        /// with one Cmd value each. Customize instead issues a plain command, and ListFont and
        /// SeedManager show views. Every method makes the pd.CheckApiAccess call before touching a
        /// controller.
        /// </summary>
        public class Tools
        {
            public static void  Smart()
            {
                pd.CheckApiAccess();
                // The command begun is Cmd.PreserveSymmetries, not one named after this method, so
                // search for that command value when tracing what Smart runs.
                MyAppController.BeginVizardTransaction(MyDrawingController.Cmd.PreserveSymmetries);
            }

            public static void  Outline()
            {
                pd.CheckApiAccess();
                // Same check-then-begin shape as Smart, with Cmd.Outline as the command handed to
                // BeginVizardTransaction.
                MyAppController.BeginVizardTransaction(MyDrawingController.Cmd.Outline);
            }

            public static void  Square()
            {
                pd.CheckApiAccess();
                // Begins a transaction for Cmd.Square; only the Cmd value differs from the other
                // transaction-starting tools.
                MyAppController.BeginVizardTransaction(MyDrawingController.Cmd.Square);
            }

            public static void  Golden()
            {
                pd.CheckApiAccess();
                // Begins a transaction for Cmd.Golden in the same way as Square and Outline.
                MyAppController.BeginVizardTransaction(MyDrawingController.Cmd.Golden);
            }

            public static void  WriteAProgram()
            {
                pd.CheckApiAccess();
                // Begins a transaction for Cmd.WriteProgram; the method name and the command name
                // differ, so keep both in mind when searching.
                MyAppController.BeginVizardTransaction(MyDrawingController.Cmd.WriteProgram);
            }

            /// <summary>
            /// EditorBrowsable with Never keeps this method out of IntelliSense completion lists in
            /// other projects. It is still public and can be called by name.
            /// </summary>
            [EditorBrowsable(EditorBrowsableState.Never)]
            public static void  Customize()
            {
                pd.CheckApiAccess();
                // Uses MyAppController.Cmd rather than BeginVizardTransaction, and the command
                // issued is Cmd.Arrange, not one named after this method.
                MyAppController.Cmd(MyDrawingController.Cmd.Arrange);
            }

            public static void  ListFont()
            {
                pd.CheckApiAccess();
                // Uses MyViewController.ShowView, whereas Plugins_Conflict uses OpenView followed
                // by a Refresh; no refresh follows here.
                MyViewController.ShowView(MyDrawingController.Cmd.ListFont);
            }

            public static void  SeedManager()
            {
                pd.CheckApiAccess();
                // Shows the view for Cmd.SeedManager through ShowView, the same route as ListFont.
                MyViewController.ShowView(MyDrawingController.Cmd.SeedManager);
            }

            /// <summary>
            /// Nested under Tools, so callers write Tools.ExportTo.DAGitty(); it follows the same
            /// check-then-begin pattern as the other tools.
            /// </summary>
            public class ExportTo
            {
                public static void  DAGitty()
                {
                    pd.CheckApiAccess();
                    // The export runs as a transaction begun with Cmd.ExportDAGitty, like the
                    // drawing tools, rather than as a plain command.
                    MyAppController.BeginVizardTransaction(MyDrawingController.Cmd.ExportDAGitty);
                }
            } // end class
        } // end class

        public partial class View
        {
            /// <summary>
            /// Issues Cmd.Matrix through MyAppController.Cmd; the method name says nothing about
            /// which view results, so the command value is what decides it.
            /// </summary>
            public static void  SwitchToOtherView()
            {
                pd.CheckApiAccess();
                MyAppController.Cmd(MyDrawingController.Cmd.Matrix);
            }
            public static void  TextOutput()
            {
                pd.CheckApiAccess();
                // Issues Cmd.ViewOutput, a different Cmd value from the Cmd.ViewApiLog issued by
                // ScriptingLog.
                MyAppController.Cmd(MyDrawingController.Cmd.ViewOutput);
            }


            /// <summary>
            /// TF selects the direction. True passes Cmd.FullScreen to MyAppController.Cmd; false
            /// passes the same command to MyAppController.CancelCmd. So FullScreen(true) followed
            /// by FullScreen(false) issues and then cancels the one command.
            /// </summary>
            public static void  FullScreen(bool TF)
            {
                pd.CheckApiAccess();
                // Both branches use the same Cmd value; only the controller method differs, so any
                // change to the command must be made in both places.
                if (TF)
                {
                    MyAppController.Cmd(MyDrawingController.Cmd.FullScreen);
                }
                else
                {
                    MyAppController.CancelCmd(MyDrawingController.Cmd.FullScreen);
                }
            }
            public static void  ScriptingLog()
            {
                pd.CheckApiAccess();
                // Issues Cmd.ViewApiLog through MyAppController.Cmd after the same access call as
                // the other View methods.
                MyAppController.Cmd(MyDrawingController.Cmd.ViewApiLog);
            }

            public partial class InterfaceProperties
            {
                /// <summary>
                /// Issues Cmd.PropInterface and then refreshes MyDrawingController.inter. The
                /// Refresh call comes second so that it acts on the state left by the command.
                /// </summary>
                public static void  Show()
                {
                    pd.CheckApiAccess();
                    MyAppController.Cmd(MyDrawingController.Cmd.PropInterface);
                    MyDrawingController.inter.Refresh();
                }
                public static void  Hide()
                {
                    // Hides the interface object through MyUtilityController.View_Hide and issues
                    // no command, unlike Show.
                    MyUtilityController.View_Hide(MyDrawingController.inter);
                }

                /// <summary>
                /// Wraps the page layout tab: the four margin texts, height and width go through
                /// MyStringController, paper size goes through the property grid, and the unit
                /// choice is a pair of buttons.
                /// </summary>
                public class PageLayout
                {
                    public static void  Show()
                    {
                        // The empty branch means nothing happens while the interface view is
                        // visible. PageLayoutTab is shown as a dialog only when View_Visible
                        // returns false. The other tab classes' Show methods use this same test.
                        if (MyUtilityController.View_Visible(MyDrawingController.inter)) { }
                        else
                        {
                            MyGuiController.Form_ShowDialog(MyDrawingController.inter.PageLayoutTab);
                        }
                    }

                    /// <summary>
                    /// Top, Bottom, Left, Right, Height and Width share one shape. The getter
                    /// returns MyStringController.GetValue on one text control, and the setter
                    /// passes the new string together with inter.Modified to
                    /// MyStringController.SetValue.
                    /// </summary>
                    public static string Top
                    {
                        get
                        {
                            string c;
                            c = MyStringController.GetValue(MyDrawingController.inter.TextTop);
                            return c;
                        }
                        set
                        {
                            // Values stay strings and are not parsed here, so Top = "1.5" hands
                            // "1.5" on unchanged. inter.Modified is passed on every text setter in
                            // this class.
                            MyStringController.SetValue( MyDrawingController.inter.TextTop, value, MyDrawingController.inter.Modified);
                        }
                    }
                    public static string Bottom
                    {
                        get
                        {
                            string b;
                            // Reads TextBottom the same way as Top reads TextTop; the local only
                            // holds the controller's result before it is returned.
                            b = MyStringController.GetValue(MyDrawingController.inter.TextBottom);
                            return b;
                        }
                        set
                        {
                            // Writes TextBottom with the same inter.Modified argument as the other
                            // text setters, so all four margins go through one SetValue path.
                            MyStringController.SetValue( MyDrawingController.inter.TextBottom, value, MyDrawingController.inter.Modified);
                        }
                    }
                    public static string Left
                    {
                        get
                        {
                            string b;
                            b = MyStringController.GetValue(MyDrawingController.inter.TextLeft);
                            return b;
                        }
                        set
                        {
                            // Same shape as Top and Bottom, acting on TextLeft.
                            MyStringController.SetValue( MyDrawingController.inter.TextLeft, value, MyDrawingController.inter.Modified);
                        }
                    }
                    public static string Right
                    {
                        get
                        {
                            string b;
                            b = MyStringController.GetValue(MyDrawingController.inter.TextRight);
                            return b;
                        }
                        set
                        {
                            // Same shape as the other margin setters, acting on TextRight.
                            MyStringController.SetValue( MyDrawingController.inter.TextRight, value, MyDrawingController.inter.Modified);
                        }
                    }

                    /// <summary>
                    /// Unlike the margin and size fields, PaperSize reads and writes
                    /// inter.paperSize through MyWpfPropertyGridController. Its setter passes no
                    /// inter.Modified argument.
                    /// </summary>
                    public static string PaperSize
                    {
                        get
                        {
                            string c;
                            c = MyWpfPropertyGridController.GetValue(MyDrawingController.inter.paperSize);
                            return c;
                        }
                        set
                        {
                            MyWpfPropertyGridController.SetValue(MyDrawingController.inter.paperSize, value);
                        }
                    }

                    /// <summary>
                    /// Height and Width use text controls and MyStringController, not the property
                    /// grid used by PaperSize, even though all three describe page size.
                    /// </summary>
                    public static string Height
                    {
                        get
                        {
                            string c;
                            c = MyStringController.GetValue(MyDrawingController.inter.TextHeight);
                            return c;
                        }
                        set
                        {
                            // Passes inter.Modified like the margin setters; a value such as "11"
                            // is handed on as text, with no unit attached by this property.
                            MyStringController.SetValue( MyDrawingController.inter.TextHeight, value, MyDrawingController.inter.Modified);
                        }
                    }
                    public static string Width
                    {
                        get {
                            string b;
                            b = MyStringController.GetValue(MyDrawingController.inter.TextWidth);
                            return b;
                        }
                        set
                        {
                            // Writes TextWidth with the same three-argument SetValue call as
                            // Height.
                            MyStringController.SetValue( MyDrawingController.inter.TextWidth, value, MyDrawingController.inter.Modified);
                        }
                    }

                    /// <summary>
                    /// Pick and IsPicked both act on PicUnitSizesInch, so after Pick, IsPicked
                    /// reports that same button's checked state through Button_Checked.
                    /// </summary>
                    public class Inches
                    {
                        public static void  Pick()
                        {
                            MyButtonController.Button_PerformClick(MyDrawingController.inter.PicUnitSizesInch);
                        }
                        public static bool IsPicked()
                        {
                            bool r;
                            r = MyButtonController.Button_Checked(MyDrawingController.inter.PicUnitSizesInch);
                            return r;
                        }
                    }


                    /// <summary>
                    /// Mirrors Inches, with both members acting on PicUnitSizesCm instead.
                    /// </summary>
                    public class Centimeters
                    {
                        public static void  Pick()
                        {
                            MyButtonController.Button_PerformClick(MyDrawingController.inter.PicUnitSizesCm);
                        }
                        public static bool IsPicked()
                        {
                            bool r;
                            r = MyButtonController.Button_Checked(MyDrawingController.inter.PicUnitSizesCm);
                            return r;
                        }
                    }


                } // end class

                /// <summary>
                /// Has only a Show method; unlike the other tab classes, it exposes no properties
                /// for the FormatsTab controls.
                /// </summary>
                public class Formats
                {
                    public static void  Show()
                    {
                        if (MyUtilityController.View_Visible(MyDrawingController.inter)) { }
                        else
                        {
                            // Shown as a dialog only when the interface view is not visible, by
                            // the same test used in PageLayout.Show.
                            MyGuiController.Form_ShowDialog(MyDrawingController.inter.FormatsTab);
                        }
                    }
                } // end class



                /// <summary>
                /// Wraps the colors tab: one property-grid value, three single-button choices with
                /// Pick and IsPicked, and a MoreColors button.
                /// </summary>
                public class Colors
                {
                    public static void  Show()
                    {
                        if (MyUtilityController.View_Visible(MyDrawingController.inter)) { }
                        else
                        {
                            MyGuiController.Form_ShowDialog(MyDrawingController.inter.ColorsTab);
                        }
                    }


                    /// <summary>
                    /// Reads and writes inter.printSystemColors through MyWpfPropertyGridController
                    /// as a string, with no inter.Modified argument, like PaperSize.
                    /// </summary>
                    public static string SystemColors
                    {
                        get
                        {
                            string c;
                            c = MyWpfPropertyGridController.GetValue(MyDrawingController.inter.printSystemColors);
                            return c;
                        }
                        set
                        {
                            MyWpfPropertyGridController.SetValue(MyDrawingController.inter.printSystemColors, value);
                        }
                    }



                    /// <summary>
                    /// Highlighted, Selected and Background each pair Button_PerformClick with
                    /// Button_Checked on their own print_Color_ control. Each class touches only
                    /// its own control.
                    /// </summary>
                    public class Highlighted
                    {
                        public static void  Pick()
                        {
                            MyButtonController.Button_PerformClick(MyDrawingController.inter.print_Color_Highlighted);
                        }
                        public static bool IsPicked()
                        {
                            bool r;
                            r = MyButtonController.Button_Checked(MyDrawingController.inter.print_Color_Highlighted);
                            return r;
                        }
                    }
                    public class Selected
                    {
                        public static void  Pick()
                        {
                            // Clicks print_Color_Selected, the same control that IsPicked below
                            // reads.
                            MyButtonController.Button_PerformClick(MyDrawingController.inter.print_Color_Selected);
                        }
                        public static bool IsPicked()
                        {
                            bool b;
                            b = MyButtonController.Button_Checked(MyDrawingController.inter.print_Color_Selected);
                            return b;
                        }
                    }
                    public class Background
                    {
                        public static void  Pick()
                        {
                            // Clicks print_Color_Background, the same control that IsPicked below
                            // reads.
                            MyButtonController.Button_PerformClick(MyDrawingController.inter.print_Color_Background);
                        }
                        public static bool IsPicked()
                        {
                            bool r;
                            r = MyButtonController.Button_Checked(MyDrawingController.inter.print_Color_Background);
                            return r;
                        }
                    }
                    /// <summary>
                    /// Uses MyWpfWindowController.PushButton on inter._Color_Customizable rather
                    /// than Button_PerformClick, and it has no IsPicked counterpart.
                    /// </summary>
                    public class MoreColors
                    {
                        public static void  Push()
                        {
                            MyWpfWindowController.PushButton(MyDrawingController.inter._Color_Customizable);
                        }
                    }
                } // end class

                /// <summary>
                /// Wraps the typefaces tab; all three properties go through
                /// MyWpfPropertyGridController as strings, with no inter.Modified argument.
                /// </summary>
                public class Typefaces
                {
                    public static void  Show()
                    {
                        if (MyUtilityController.View_Visible(MyDrawingController.inter)) { }
                        else
                        {
                            MyGuiController.Form_ShowDialog(MyDrawingController.inter.TypefacesTab);
                        }
                    }

                    public static string VariableNames
                    {
                        get
                        {
                            string c;
                            // Reads inter.printVariableNames; the setter below writes the same
                            // control, so a set followed by a get reads back whatever the
                            // controller stored.
                            c = MyWpfPropertyGridController.GetValue(MyDrawingController.inter.printVariableNames);
                            return c;
                        }
                        set
                        {
                            MyWpfPropertyGridController.SetValue(MyDrawingController.inter.printVariableNames, value);
                        }
                    }

                    public static string ParameterValues
                    {
                        get
                        {
                            string c;
                            // Same property-grid shape as VariableNames, acting on
                            // inter.printParameterValues.
                            c = MyWpfPropertyGridController.GetValue(MyDrawingController.inter.printParameterValues);
                            return c;
                        }
                        set
                        {
                            MyWpfPropertyGridController.SetValue(MyDrawingController.inter.printParameterValues, value);
                        }
                    }
                    public static string FigureCaptions
                    {
                        get
                        {
                            string b;
                            // Same property-grid shape as VariableNames, acting on
                            // inter.printFigureCaptions.
                            b = MyWpfPropertyGridController.GetValue(MyDrawingController.inter.printFigureCaptions);
                            return b;
                        }
                        set
                        {
                            MyWpfPropertyGridController.SetValue(MyDrawingController.inter.printFigureCaptions, value);
                        }
                    }
                } // end class

                /// <summary>
                /// Wraps the pen width tab. Unlike the other tabs, its values are ints read and
                /// written through MyComboBoxController.
                /// </summary>
                public class PenWidth
                {
                    public static void  Show()
                    {
                        if (MyUtilityController.View_Visible(MyDrawingController.inter)) { }
                        else
                        {
                            MyGuiController.Form_ShowDialog(MyDrawingController.inter.PenWidthTab);
                        }
                    }
                    public static int PrinterPenWidth
                    {
                        get
                        {
                            int r;
                            r = MyComboBoxController.GetValue(MyDrawingController.inter.PicPrinterPenWidth);
                            return r;
                        }
                        set
                        {
                            // The int goes straight to MyComboBoxController.SetValue with no range
                            // check here, so PrinterPenWidth = 3 passes 3 on unchanged.
                            MyComboBoxController.SetValue(MyDrawingController.inter.PicPrinterPenWidth, value);
                        }
                    }

                    public static int ArrowheadSize
                    {
                        get
                        {
                            int b;
                            b = MyComboBoxController.GetValue(MyDrawingController.inter.PicArrowheadSize);
                            return b;
                        }
                        set
                        {
                            // Same combo-box shape as PrinterPenWidth, acting on
                            // inter.PicArrowheadSize.
                            MyComboBoxController.SetValue(MyDrawingController.inter.PicArrowheadSize, value);
                        }
                    }
                } // end class


                public partial class Misc
                {
                    /// <summary>
                    /// Shows MiscellaneousTab as a dialog only when the interface view is not
                    /// visible, like the other tab Show methods.
                    /// </summary>
                    public static void  Show()
                    {
                        if (MyUtilityController.View_Visible(MyDrawingController.inter)) { }
                        else
                        {
                            MyGuiController.Form_ShowDialog(MyDrawingController.inter.MiscellaneousTab);
                        }
                    }

                    /// <summary>
                    /// Kept as a string even though it holds a count, because it goes through
                    /// MyWpfPropertyGridController; a count such as 5 must be passed as "5".
                    /// </summary>
                    public static string NumberOfBackups
                    {
                        get
                        {
                            string r;
                            r = MyWpfPropertyGridController.GetValue(MyDrawingController.inter.maxNumberOfBackupsToSave);
                            return r;
                        }
                        set
                        {
                            MyWpfPropertyGridController.SetValue(MyDrawingController.inter.maxNumberOfBackupsToSave, value);
                        }
                    }
                    /// <summary>
                    /// Reads and writes inter.initialDecimalPlaces as a string through the property
                    /// grid, in the same way as NumberOfBackups.
                    /// </summary>
                    public static string DecimalPlaces
                    {
                        get
                        {
                            string b;
                            b = MyWpfPropertyGridController.GetValue(MyDrawingController.inter.initialDecimalPlaces);
                            return b;
                        }
                        set
                        {
                            MyWpfPropertyGridController.SetValue(MyDrawingController.inter.initialDecimalPlaces, value);
                        }
                    }
                    /// <summary>
                    /// Acts on inter.initialDecimalPlacesForTextMacros, a separate control from
                    /// DecimalPlaces, so setting one leaves the other as it was in this code.
                    /// </summary>
                    public static string DecimalPlacesForTextMacros
                    {
                        get
                        {
                            string b;
                            b = MyWpfPropertyGridController.GetValue(MyDrawingController.inter.initialDecimalPlacesForTextMacros);
                            return b;
                        }
                        set
                        {
                            MyWpfPropertyGridController.SetValue(MyDrawingController.inter.initialDecimalPlacesForTextMacros, value);
                        }
                    }
                    /// <summary>
                    /// Reads and writes inter.snapSpacing as a string through the property grid.
                    /// </summary>
                    public static string SnapSpacing
                    {
                        get
                        {
                            string b;
                            b = MyWpfPropertyGridController.GetValue(MyDrawingController.inter.snapSpacing);
                            return b;
                        }
                        set
                        {
                            MyWpfPropertyGridController.SetValue(MyDrawingController.inter.snapSpacing, value);
                        }
                    }

                    /// <summary>
                    /// The boolean properties from here to the end use
                    /// MyCheckBoxController.IsChecked and SetChecked. This one is backed by
                    /// inter.letParametersBeToggled, whose name differs from the property's, so go
                    /// by the control when tracing it.
                    /// </summary>
                    public static bool DisplayVariableLabels
                    {
                        get
                        {
                            bool r;
                            r = MyCheckBoxController.IsChecked(MyDrawingController.inter.letParametersBeToggled);
                            return r;
                        }
                        set
                        {
                            MyCheckBoxController.SetChecked(MyDrawingController.inter.letParametersBeToggled, value);
                        }
                    }



                    /// <summary>
                    /// Backed by inter.allowReversalsDuringFix; get returns IsChecked and set
                    /// passes the bool to SetChecked.
                    /// </summary>
                    public static bool AllowArrowsToChangeSidesDuringTouchup
                    {
                        get
                        {
                            bool r;
                            r = MyCheckBoxController.IsChecked(MyDrawingController.inter.allowReversalsDuringFix);
                            return r;
                        }
                        set
                        {
                            MyCheckBoxController.SetChecked(MyDrawingController.inter.allowReversalsDuringFix, value);
                        }
                    }
                    /// <summary>
                    /// Backed by inter.yesWarningMessages, using the same check-box pair as the
                    /// other boolean properties.
                    /// </summary>
                    public static bool GiveWarningMessages
                    {
                        get
                        {
                            bool r;
                            r = MyCheckBoxController.IsChecked(MyDrawingController.inter.yesWarningMessages);
                            return r;
                        }
                        set
                        {
                            MyCheckBoxController.SetChecked(MyDrawingController.inter.yesWarningMessages, value);
                        }
                    }
                    /// <summary>
                    /// Backed by inter.displayDoubleArrowheads, the one boolean here whose control
                    /// name matches the property name.
                    /// </summary>
                    public static bool DisplayDoubleArrowheads
                    {
                        get
                        {
                            bool r;
                            r = MyCheckBoxController.IsChecked(MyDrawingController.inter.displayDoubleArrowheads);
                            return r;
                        }
                        set
                        {
                            MyCheckBoxController.SetChecked(MyDrawingController.inter.displayDoubleArrowheads, value);
                        }
                    }
                    /// <summary>
                    /// Backed by inter.letOtherGroupHaveOwnPATH; true or false is passed to
                    /// SetChecked unchanged.
                    /// </summary>
                    public static bool AllowDifferentPathDiagramsForDifferentGroups
                    {
                        get
                        {
                            bool r;
                            r = MyCheckBoxController.IsChecked(MyDrawingController.inter.letOtherGroupHaveOwnPATH);
                            return r;
                        }
                        set
                        {
                            MyCheckBoxController.SetChecked(MyDrawingController.inter.letOtherGroupHaveOwnPATH, value);
                        }
                    }

                    /// <summary>
                    /// Backed by inter.TabsButton, which is also read and written through
                    /// MyCheckBoxController, so it is treated as a checkable control here.
                    /// </summary>
                    public static bool ShowTabs
                    {
                        get
                        {
                            bool r;
                            r = MyCheckBoxController.IsChecked(MyDrawingController.inter.TabsButton);
                            return r;
                        }
                        set
                        {
                            MyCheckBoxController.SetChecked(MyDrawingController.inter.TabsButton, value);
                        }
                    }



                } // end class

            } // end class
        } // end class

    } // end class

}
