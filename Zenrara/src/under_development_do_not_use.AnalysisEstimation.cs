/*
 * Drives the Estimation tab of the analysis properties window from code. Show moves the tab
 * container to the Estimation page. Three static properties map two check boxes and one icon text
 * field onto live control state. Nested classes wrap single radio buttons: five for the estimation
 * method and three for fitting the saturated and independence models. Every getter and setter goes
 * to a control on Gui.AnalysisPropertiesTabs on each call, so nothing is stored here and reads
 * follow the window.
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
                public class Estimation
                {
                    public Estimation() {
                    }
                    public static void Show()
                    {
                        // Skipped when the container reports a single view; otherwise the
                        // Estimation page is picked.
                        var status = UserInterface.HasSingleView(Gui.AnalysisPropertiesTabs);

                        if (status) return;
                        Dependency.Pick(Gui.AnalysisPropertiesTabs.Estimation);
                    }
                    /// <summary>
                    /// Get returns whether the EstimateMeansIntercepts box is checked, and set
                    /// passes the given bool unchanged to SetPropertyTo for the same box.
                    /// </summary>
                    public static bool EstimateMeansAndIntercepts
                    {
                        get
                        {
                            var status = CheckBoxUnder_development_do_not_use.IsChecked(Gui.AnalysisPropertiesTabs.EstimateMeansIntercepts);

                            return status;
                        }
                        set
                        {
                            CheckBoxUnder_development_do_not_use.SetPropertyTo(Gui.AnalysisPropertiesTabs.EstimateMeansIntercepts, value);
                        }
                    }

                    /// <summary>
                    /// Same read and write path as EstimateMeansAndIntercepts, aimed at the
                    /// Emulisrel6 box, and the property keeps the control's name exactly.
                    /// </summary>
                    public static bool Emulisrel6
                    {
                        get
                        {
                            var status = CheckBoxUnder_development_do_not_use.IsChecked(Gui.AnalysisPropertiesTabs.Emulisrel6);

                            return status;
                        }
                        set
                        {
                            CheckBoxUnder_development_do_not_use.SetPropertyTo(Gui.AnalysisPropertiesTabs.Emulisrel6, value);
                        }
                    }

                    /// <summary>
                    /// This value is text rather than a number. The getter returns whatever
                    /// GetProperty yields, and callers parse it themselves.
                    /// </summary>
                    public static string Chicorrect
                    {
                        get
                        {
                            var str = IconTextFieldUnder_development_do_not_use.GetProperty(Gui.AnalysisPropertiesTabs.Chicorrect);
                            return str;
                        }

                        // Setting also passes EstimationIcon along with the text, while the getter
                        // reads the field alone, so the icon argument appears only on the write
                        // path.
                        set
                        {
                            IconTextFieldUnder_development_do_not_use.SetProperty(Gui.AnalysisPropertiesTabs.Chicorrect, value, Gui.AnalysisPropertiesTabs.EstimationIcon);
                        }
                    }

                    /// <summary>
                    /// This class and the next four each wrap one estimation-method radio button
                    /// and share the same Pick and IsPicked shape.
                    /// </summary>
                    public class MaximumLikelihood
                    {
                        public MaximumLikelihood() {
                        }
                        /// <summary>
                        /// Pick acts only on EstimationMethodMaximumLikelihood; nothing in this
                        /// class touches the other method buttons.
                        /// </summary>
                        public static void Pick()
                        {
                            RadioButtonUnder_development_do_not_use.Pick(Gui.AnalysisPropertiesTabs.EstimationMethodMaximumLikelihood);
                        }
                        /// <summary>
                        /// Answers from the control on each call, so it can confirm whether an
                        /// earlier Pick took effect.
                        /// </summary>
                        public static bool IsPicked()
                        {
                            var status = RadioButtonUnder_development_do_not_use.IsPicked(Gui.AnalysisPropertiesTabs.EstimationMethodMaximumLikelihood);

                            return status;
                        }
                    }

                    /// <summary>
                    /// Wraps the GeneralizedLeastSquares control, whose field name lacks the
                    /// Estimation prefix that some of its neighbours carry.
                    /// </summary>
                    public class GeneralizedLeastSquares
                    {
                        public GeneralizedLeastSquares() {
                        }
                        public static void Pick()
                        {

                            RadioButtonUnder_development_do_not_use.Pick(Gui.AnalysisPropertiesTabs.GeneralizedLeastSquares);
                        }
                        public static bool IsPicked()
                        {
                            var status = RadioButtonUnder_development_do_not_use.IsPicked(Gui.AnalysisPropertiesTabs.GeneralizedLeastSquares);

                            return status;
                        }
                    }

                    /// <summary>
                    /// Wraps the UnweightedLeastSquares control with the same two static members.
                    /// </summary>
                    public class UnweightedLeastSquares
                    {
                        public UnweightedLeastSquares() {
                        }
                        public static void Pick()
                        {

                            RadioButtonUnder_development_do_not_use.Pick(Gui.AnalysisPropertiesTabs.UnweightedLeastSquares);
                        }
                        public static bool IsPicked()
                        {
                            var status = RadioButtonUnder_development_do_not_use.IsPicked(Gui.AnalysisPropertiesTabs.UnweightedLeastSquares);

                            return status;
                        }
                    }

                    /// <summary>
                    /// Points at the EstimationScaleFreeLeastSquares control.
                    /// </summary>
                    public class ScaleFreeLeastSquares
                    {
                        public ScaleFreeLeastSquares() {
                        }
                        public static void Pick()
                        {
                            RadioButtonUnder_development_do_not_use.Pick(Gui.AnalysisPropertiesTabs.EstimationScaleFreeLeastSquares);
                        }
                        public static bool IsPicked()
                        {
                            var status = RadioButtonUnder_development_do_not_use.IsPicked(Gui.AnalysisPropertiesTabs.EstimationScaleFreeLeastSquares);

                            return status;
                        }
                    }

                    /// <summary>
                    /// The class name says Asymptotically while the control field is
                    /// AsymptoticDistributionFree. Callers use the class name, and the control
                    /// field is referenced only here.
                    /// </summary>
                    public class AsymptoticallyDistributionFree
                    {
                        public AsymptoticallyDistributionFree() {
                        }
                        public static void Pick()
                        {
                            RadioButtonUnder_development_do_not_use.Pick(Gui.AnalysisPropertiesTabs.AsymptoticDistributionFree);
                        }
                        public static bool IsPicked()
                        {
                            var status = RadioButtonUnder_development_do_not_use.IsPicked(Gui.AnalysisPropertiesTabs.AsymptoticDistributionFree);

                            return status;
                        }
                    }

                    /// <summary>
                    /// This class and the next two wrap the three buttons that choose which of the
                    /// saturated and independence models are fitted.
                    /// </summary>
                    public class FitTheSaturatedAndIndependenceModels
                    {
                        public FitTheSaturatedAndIndependenceModels() {
                        }
                        public static void Pick()
                        {
                            RadioButtonUnder_development_do_not_use.Pick(Gui.AnalysisPropertiesTabs.EstimationFitTheSaturatedAndIndependenceModels);
                        }
                        /// <summary>
                        /// Each call queries the control afresh.
                        /// </summary>
                        public static bool IsPicked()
                        {
                            var status = RadioButtonUnder_development_do_not_use.IsPicked(Gui.AnalysisPropertiesTabs.EstimationFitTheSaturatedAndIndependenceModels);

                            return status;
                        }
                    }

                    /// <summary>
                    /// Targets the EstimationFitTheSaturatedModelOnly button.
                    /// </summary>
                    public class FitTheSaturatedModelOnly
                    {
                        public FitTheSaturatedModelOnly() {
                        }
                        public static void Pick()
                        {
                            RadioButtonUnder_development_do_not_use.Pick(Gui.AnalysisPropertiesTabs.EstimationFitTheSaturatedModelOnly);
                        }
                        public static bool IsPicked()
                        {
                            var status = RadioButtonUnder_development_do_not_use.IsPicked(Gui.AnalysisPropertiesTabs.EstimationFitTheSaturatedModelOnly);

                            return status;
                        }
                    }

                    /// <summary>
                    /// Targets EstimationFitNeitherModel, and IsPicked reports that button's state
                    /// alone, not the choice made across the three.
                    /// </summary>
                    public class FitNeitherModel
                    {
                        public FitNeitherModel() {
                        }
                        public static void Pick()
                        {
                            RadioButtonUnder_development_do_not_use.Pick(Gui.AnalysisPropertiesTabs.EstimationFitNeitherModel);
                        }
                        public static bool IsPicked()
                        {
                            var status = RadioButtonUnder_development_do_not_use.IsPicked(Gui.AnalysisPropertiesTabs.EstimationFitNeitherModel);

                            return status;
                        }
                    }

                }
            }
        }
    }
}
