/*
 * Drives the Numerical tab of the analysis properties window from code. Show selects the page
 * named Advanced in the tab container. Static properties map four icon text fields and two check
 * boxes onto the controls. The text-backed values stay strings in both directions, and each of
 * their setters also passes NumericalIcon.
 */
using static Zenrara_4.ChangeIcons;
using static Zenrara_4.Interface;

namespace Zenrara
{
    public partial class under_development_do_not_use
    {
        public partial class View
        {
            public partial class AnalysisProperties
            {
                public class Numerical
                {
                    public Numerical() {
                    }
                    public static void Show()
                    {
                        // Returns early when HasSingleView is true. The page picked below is
                        // Gui.AnalysisPropertiesTabs.Advanced, not one named Numerical.
                        var status = UserInterface.HasSingleView(Gui.AnalysisPropertiesTabs);

                        if (status) return;
                        Dependency.Pick(Gui.AnalysisPropertiesTabs.Advanced);
                    }

                    /// <summary>
                    /// This property adds no parsing or range check of its own, so a caller that
                    /// needs a number converts the returned string itself.
                    /// </summary>
                    public static string Crit1
                    {
                        get
                        {
                            var str = IconTextFieldUnder_development_do_not_use.GetProperty(Gui.AnalysisPropertiesTabs.Crit1);
                            return str;
                        }

                        // The setter hands NumericalIcon along with the text, and Crit2,
                        // IterationLimit and NumberOfGaussNewtonIterations do the same.
                        set
                        {
                            IconTextFieldUnder_development_do_not_use.SetProperty(Gui.AnalysisPropertiesTabs.Crit1, value, Gui.AnalysisPropertiesTabs.NumericalIcon);
                        }
                    }

                    /// <summary>
                    /// Same pattern as Crit1, bound to the Crit2 field.
                    /// </summary>
                    public static string Crit2
                    {
                        get
                        {
                            var str = IconTextFieldUnder_development_do_not_use.GetProperty(Gui.AnalysisPropertiesTabs.Crit2);
                            return str;
                        }

                        set
                        {
                            IconTextFieldUnder_development_do_not_use.SetProperty(Gui.AnalysisPropertiesTabs.Crit2, value, Gui.AnalysisPropertiesTabs.NumericalIcon);
                        }
                    }

                    /// <summary>
                    /// This value is a string like the others, so a count such as 50 is written as
                    /// "50".
                    /// </summary>
                    public static string IterationLimit
                    {
                        get
                        {
                            var str = IconTextFieldUnder_development_do_not_use.GetProperty(Gui.AnalysisPropertiesTabs.IterationLimit);
                            return str;
                        }

                        set
                        {
                            IconTextFieldUnder_development_do_not_use.SetProperty(Gui.AnalysisPropertiesTabs.IterationLimit, value, Gui.AnalysisPropertiesTabs.NumericalIcon);
                        }
                    }

                    /// <summary>
                    /// Bound to NumberOfGaussNewtonIterations, with the same string-in, string-out
                    /// path through IconTextFieldUnder_development_do_not_use.
                    /// </summary>
                    public static string NumberOfGaussNewtonIterations
                    {
                        get
                        {
                            var str = IconTextFieldUnder_development_do_not_use.GetProperty(Gui.AnalysisPropertiesTabs.NumberOfGaussNewtonIterations);
                            return str;
                        }

                        set
                        {
                            IconTextFieldUnder_development_do_not_use.SetProperty(Gui.AnalysisPropertiesTabs.NumberOfGaussNewtonIterations, value, Gui.AnalysisPropertiesTabs.NumericalIcon);
                        }
                    }

                    /// <summary>
                    /// Wraps the AllowNonPosDefVars box, which has a shorter name than the property
                    /// that maps to it.
                    /// </summary>
                    public static bool AllowNonPositiveDefiniteSampleCovarianceMatrices
                    {
                        get
                        {
                            var status = CheckBoxUnder_development_do_not_use.IsChecked(Gui.AnalysisPropertiesTabs.AllowNonPosDefVars);

                            return status;
                        }
                        set
                        {
                            CheckBoxUnder_development_do_not_use.SetPropertyTo(Gui.AnalysisPropertiesTabs.AllowNonPosDefVars, value);
                        }
                    }

                    /// <summary>
                    /// Wraps FitUnidentMod. Set passes the bool straight to SetPropertyTo, and get
                    /// reads IsChecked each time.
                    /// </summary>
                    public static bool TryTofitUnidentifiedModels
                    {
                        get
                        {
                            var status = CheckBoxUnder_development_do_not_use.IsChecked(Gui.AnalysisPropertiesTabs.FitUnidentMod);

                            return status;
                        }
                        set
                        {
                            CheckBoxUnder_development_do_not_use.SetPropertyTo(Gui.AnalysisPropertiesTabs.FitUnidentMod, value);
                        }
                    }
                }
            }
        }
    }
}
