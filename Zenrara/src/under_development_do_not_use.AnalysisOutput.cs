/*
 * Drives the Output tab of the analysis properties window. Show picks the Output page unless the
 * container is in single-view mode, and MinimizationHistory reads or sets one check box.
 */
using static Zenrara_4.Interface;

namespace Zenrara
{
    public partial class under_development_do_not_use
    {
        public partial class View
        {
            public partial class AnalysisProperties
            {
                public partial class Output
                {
                    public Output() {
                    }
                    public static void Show()
                    {
                        // Single-view mode blocks the page switch.
                        var status = UserInterface.HasSingleView(Gui.AnalysisPropertiesTabs);

                        if (status) return;
                        Dependency.Pick(Gui.AnalysisPropertiesTabs.Output);
                    }

                    /// <summary>
                    /// There is no backing field: get asks IsChecked and set calls SetPropertyTo on
                    /// the MinimizationHistory box every time.
                    /// </summary>
                    public static bool MinimizationHistory
                    {
                        get
                        {
                            var status = CheckBoxUnder_development_do_not_use.IsChecked(Gui.AnalysisPropertiesTabs.MinimizationHistory);

                            return status;
                        }
                        set
                        {
                            CheckBoxUnder_development_do_not_use.SetPropertyTo(Gui.AnalysisPropertiesTabs.MinimizationHistory, value);
                        }
                    }
                }
            }
        }
    }
}
