/*
 * Drives the Bias tab of the analysis properties window from code. Show switches the tab container
 * to the Bias page. Each nested class stands for one radio button, with Pick to select it and
 * IsPicked to read its state. The Input and Analyze classes point at four separate controls. No
 * state is kept here, and every call goes straight to a control on Gui.AnalysisPropertiesTabs.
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
                public class Bias
                {
                    public Bias() {
                    }
                    public static void Show()
                    {
                        // HasSingleView is asked first. When it reports true, the method returns
                        // without picking a page, so the call changes nothing.
                        var status = UserInterface.HasSingleView(Gui.AnalysisPropertiesTabs);

                        if (status) return;
                        // Reached only when the container is not in single-view mode, and
                        // Dependency.Pick is handed the Bias page itself.
                        Dependency.Pick(Gui.AnalysisPropertiesTabs.Bias);
                    }
                    /// <summary>
                    /// Wraps the BiasInputMaximumLikelihood radio button. Both members are static,
                    /// so the class is used without creating an instance.
                    /// </summary>
                    public class InputMaximumLikelihood
                    {
                        public InputMaximumLikelihood() { }
                        public static void Pick()
                        {
                            RadioButtonUnder_development_do_not_use.Pick(Gui.AnalysisPropertiesTabs.BiasInputMaximumLikelihood);
                        }
                        /// <summary>
                        /// Reads the button's state on each call rather than caching it, so the
                        /// result follows any change made in the window.
                        /// </summary>
                        public static bool IsPicked()
                        {
                            var status = RadioButtonUnder_development_do_not_use.IsPicked(Gui.AnalysisPropertiesTabs.BiasInputMaximumLikelihood);

                            return status;
                        }
                    }


                    /// <summary>
                    /// Wraps the radio button Gui.AnalysisPropertiesTabs.AddUnbiasedBiasOption with
                    /// the same Pick and IsPicked pair as the other three classes.
                    /// </summary>
                    public class InputUnbiased
                    {
                        public InputUnbiased() {

                        }
                        public static void Pick()
                        {
                            RadioButtonUnder_development_do_not_use.Pick(Gui.AnalysisPropertiesTabs.AddUnbiasedBiasOption);
                        }
                        public static bool IsPicked()
                        {
                            var status = RadioButtonUnder_development_do_not_use.IsPicked(Gui.AnalysisPropertiesTabs.AddUnbiasedBiasOption);

                            return status;
                        }
                    }

                    /// <summary>
                    /// Wraps AnalyzeMaximumLikelihoodBias, a separate control from the Input
                    /// button, so picking one here does not go through the other.
                    /// </summary>
                    public class AnalyzeMaximumLikelihood
                    {
                        public AnalyzeMaximumLikelihood() {

                        }
                        public static void Pick()
                        {
                            RadioButtonUnder_development_do_not_use.Pick(Gui.AnalysisPropertiesTabs.AnalyzeMaximumLikelihoodBias);
                        }
                        public static bool IsPicked()
                        {
                            var status = RadioButtonUnder_development_do_not_use.IsPicked(Gui.AnalysisPropertiesTabs.AnalyzeMaximumLikelihoodBias);

                            return status;
                        }
                    }

                    public class AnalyzeUnbiased
                    {
                        public AnalyzeUnbiased() {
                        }
                        public static void Pick()
                        {
                            RadioButtonUnder_development_do_not_use.Pick(Gui.AnalysisPropertiesTabs.AnalyzeUnbiasedBiasOption);
                        }
                        public static bool IsPicked()
                        {
                            var status = RadioButtonUnder_development_do_not_use.IsPicked(Gui.AnalysisPropertiesTabs.AnalyzeUnbiasedBiasOption);

                            return status;
                        }
                    }

                }
            }
        }
    }
}
