/*
 * Exposes the analysis-properties dialog's output, bootstrap, permutation and random-number
 * options as static properties that read and write controls on the shared analysisPropertiesForm
 * directly. No value is cached here: each getter returns the live Checked or Text state of its
 * control, and each setter changes that control, so callers see and cause exactly what the dialog
 * shows. Yes/no options map to check boxes and radio buttons. Numeric-looking options stay strings
 * and are written through SetText with the form's shared textBoxOptions. Each Show method first
 * runs Check_AnalysisData_or_SampleData and asks Section.ShowSection for its tab page only when
 * that check returns false.
 */
using System.Linq;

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
                    /// <summary>
                    /// Each Output property holds no state of its own. A read after the user clicks
                    /// the box reflects the click. A write sets Checked, which under Windows Forms
                    /// raises the box's CheckedChanged event only when the value actually changes,
                    /// so assigning the current value does nothing visible.
                    /// </summary>
                    public static bool StandardizedEstimates
                    {
                        get { return analysisPropertiesForm.standardizedEstimates_checkBox.Checked; }
                        set { analysisPropertiesForm.standardizedEstimates_checkBox.Checked = value; }
                    }

                    public static bool SquaredMultipleCorrelations
                    {
                        get { return analysisPropertiesForm.squaredMultipleCorrelations_checkBox.Checked; }
                        set { analysisPropertiesForm.squaredMultipleCorrelations_checkBox.Checked = value; }
                    }

                    public static bool SampleMoments
                    {
                        get { return analysisPropertiesForm.sampleMoments_checkBox.Checked; }
                        set { analysisPropertiesForm.sampleMoments_checkBox.Checked = value; }
                    }

                    public static bool DSeparation
                    {
                        get { return analysisPropertiesForm.d_Separation_checkBox.Checked; }
                        set { analysisPropertiesForm.d_Separation_checkBox.Checked = value; }
                    }

                    public static bool ImpliedMoments
                    {
                        get { return analysisPropertiesForm.impliedMoments_checkBox.Checked; }
                        set { analysisPropertiesForm.impliedMoments_checkBox.Checked = value; }
                    }

                    /// <summary>
                    /// ImpliedMoments and AllImpliedMoments are backed by two separate check boxes;
                    /// nothing in this class changes one when the other is set, so a caller wanting
                    /// both must set both.
                    /// </summary>
                    public static bool AllImpliedMoments
                    {
                        get { return analysisPropertiesForm.allImpliedMoments_checkBox.Checked; }
                        set { analysisPropertiesForm.allImpliedMoments_checkBox.Checked = value; }
                    }

                    public static bool ResidualMoments
                    {
                        get { return analysisPropertiesForm.residualMoments_checkBox.Checked; }
                        set { analysisPropertiesForm.residualMoments_checkBox.Checked = value; }
                    }

                    /// <summary>
                    /// The threshold for this option is not a property of this box; it lives in
                    /// ThresholdForModificationIndices below as text.
                    /// </summary>
                    public static bool ModificationIndices
                    {
                        get { return analysisPropertiesForm.modificationIndices_checkBox.Checked; }
                        set { analysisPropertiesForm.modificationIndices_checkBox.Checked = value; }
                    }

                    public static bool IndirectDirectAndTotalEffects
                    {
                        get { return analysisPropertiesForm.indirect_DirectAndTotalEffects_checkBox.Checked; }
                        set { analysisPropertiesForm.indirect_DirectAndTotalEffects_checkBox.Checked = value; }
                    }

                    public static bool FactorScoreWeights
                    {
                        get { return analysisPropertiesForm.factorScoreWeights_checkBox.Checked; }
                        set { analysisPropertiesForm.factorScoreWeights_checkBox.Checked = value; }
                    }

                    public static bool CovariancesOfEstimates
                    {
                        get { return analysisPropertiesForm.covariancesOfEstimates_checkBox.Checked; }
                        set { analysisPropertiesForm.covariancesOfEstimates_checkBox.Checked = value; }
                    }

                    public static bool CorrelationsOfEstimates
                    {
                        get { return analysisPropertiesForm.correlationsOfEstimates_checkBox.Checked; }
                        set { analysisPropertiesForm.correlationsOfEstimates_checkBox.Checked = value; }
                    }

                    public static bool CriticalRatiosForDifferences
                    {
                        get { return analysisPropertiesForm.criticalRatiosForDifferences_checkBox.Checked; }
                        set { analysisPropertiesForm.criticalRatiosForDifferences_checkBox.Checked = value; }
                    }

                    public static bool TestsForNormalityAndOutliers
                    {
                        get { return analysisPropertiesForm.testsForNormalityAndOutliers_checkBox.Checked; }
                        set { analysisPropertiesForm.testsForNormalityAndOutliers_checkBox.Checked = value; }
                    }

                    /// <summary>
                    /// Like the other Output flags, this only reports or changes the box; any
                    /// dependency between it and other estimate options is not enforced by these
                    /// accessors.
                    /// </summary>
                    public static bool ObservedInformationMatrix
                    {
                        get { return analysisPropertiesForm.observedInformationMatrix_checkBox.Checked; }
                        set { analysisPropertiesForm.observedInformationMatrix_checkBox.Checked = value; }
                    }

                    /// <summary>
                    /// The threshold is returned as the raw text of the box, so a caller needing a
                    /// number must parse it and decide what to do with empty or non-numeric text.
                    /// The setter goes through SetText with textBoxOptions rather than assigning
                    /// Text, while the getter reads Text directly.
                    /// </summary>
                    public static string ThresholdForModificationIndices
                    {
                        get { return analysisPropertiesForm.thresholdForModificationIndices_textBox.Text; }
                        set { analysisPropertiesForm.thresholdForModificationIndices_textBox.SetText(value, analysisPropertiesForm.textBoxOptions); }
                    }
                }

                /// <summary>
                /// Show is the only member here that changes which tab is displayed; the properties
                /// neither call it nor depend on it, so they can be read or written whichever
                /// section is visible.
                /// </summary>
                public class Bootstrap
                {
                    public static void Show()
                    {
                        // When the data check on the form returns true, the method returns at once
                        // and no section change is requested.
                        if (Check_AnalysisData_or_SampleData(analysisPropertiesForm))
                            return;

                        // ShowSection is handed the tab page control itself rather than an index
                        // or name.
                        Section.ShowSection(analysisPropertiesForm.bootstrap_tabPage);
                    }

                    /// <summary>
                    /// This is the master bootstrap flag; the accessors do not disable or clear the
                    /// option boxes below when it is false.
                    /// </summary>
                    public static bool PerformBootstrap
                    {
                        get { return analysisPropertiesForm.bootstrap_checkBox.Checked; }
                        set { analysisPropertiesForm.bootstrap_checkBox.Checked = value; }
                    }

                    /// <summary>
                    /// The percentile interval flag and its confidence level are separate controls:
                    /// checking this box does not fill PCConfidenceLevel, and setting the level
                    /// does not check this box.
                    /// </summary>
                    public static bool PercentileConfidenceIntervals
                    {
                        get { return analysisPropertiesForm.percentileConfidenceIntervals_checkBox.Checked; }
                        set { analysisPropertiesForm.percentileConfidenceIntervals_checkBox.Checked = value; }
                    }

                    public static bool BiasCorrectedConfidenceIntervals
                    {
                        get { return analysisPropertiesForm.biasCorrectedConfidenceIntervals_checkBox.Checked; }
                        set { analysisPropertiesForm.biasCorrectedConfidenceIntervals_checkBox.Checked = value; }
                    }

                    /// <summary>
                    /// Each estimator (ADF, ML, GLS, SLS, ULS) has its own check box with its own
                    /// accessor, so as far as this code goes any combination of them, including
                    /// none or all five, can be set at once.
                    /// </summary>
                    public static bool BootstrapADF
                    {
                        get { return analysisPropertiesForm.bootstrapADF_checkBox.Checked; }
                        set { analysisPropertiesForm.bootstrapADF_checkBox.Checked = value; }
                    }

                    public static bool BootstrapML
                    {
                        get { return analysisPropertiesForm.bootstrapML_checkBox.Checked; }
                        set { analysisPropertiesForm.bootstrapML_checkBox.Checked = value; }
                    }

                    public static bool BootstrapGLS
                    {
                        get { return analysisPropertiesForm.bootstrapGLS_checkBox.Checked; }
                        set { analysisPropertiesForm.bootstrapGLS_checkBox.Checked = value; }
                    }

                    public static bool BootstrapSLS
                    {
                        get { return analysisPropertiesForm.bootstrapSLS_checkBox.Checked; }
                        set { analysisPropertiesForm.bootstrapSLS_checkBox.Checked = value; }
                    }

                    public static bool BootstrapULS
                    {
                        get { return analysisPropertiesForm.bootstrapULS_checkBox.Checked; }
                        set { analysisPropertiesForm.bootstrapULS_checkBox.Checked = value; }
                    }

                    /// <summary>
                    /// Kept as text like the other numeric fields; for example writing "500" stores
                    /// the string through SetText, and reading it back returns whatever text the
                    /// box then holds, which may be something else after user edits.
                    /// </summary>
                    public static string NumberOfBootstrapSamples
                    {
                        get { return analysisPropertiesForm.numberOfBootstrapSamples_textBox.Text; }
                        set { analysisPropertiesForm.numberOfBootstrapSamples_textBox.SetText(value, analysisPropertiesForm.textBoxOptions); }
                    }

                    public static string PCConfidenceLevel
                    {
                        get { return analysisPropertiesForm.pcConfidenceLevel_textBox.Text; }
                        set { analysisPropertiesForm.pcConfidenceLevel_textBox.SetText(value, analysisPropertiesForm.textBoxOptions); }
                    }

                    /// <summary>
                    /// Mirrors PCConfidenceLevel but targets the bias-corrected level box, paired
                    /// with BiasCorrectedConfidenceIntervals in the same loose way.
                    /// </summary>
                    public static string BCConfidenceLevel
                    {
                        get { return analysisPropertiesForm.bcConfidenceLevel_textBox.Text; }
                        set { analysisPropertiesForm.bcConfidenceLevel_textBox.SetText(value, analysisPropertiesForm.textBoxOptions); }
                    }

                    /// <summary>
                    /// Another independent check box; setting it does not alter PerformBootstrap or
                    /// any estimator box here.
                    /// </summary>
                    public static bool MonteCarlo
                    {
                        get { return analysisPropertiesForm.monteCarlo_checkBox.Checked; }
                        set { analysisPropertiesForm.monteCarlo_checkBox.Checked = value; }
                    }

                    public static bool ReportDetailsOfEachBootstrapSample
                    {
                        get { return analysisPropertiesForm.reportDetailsOfEachBootstrapSample_checkBox.Checked; }
                        set { analysisPropertiesForm.reportDetailsOfEachBootstrapSample_checkBox.Checked = value; }
                    }

                    public static bool BollenStineBootstrap
                    {
                        get { return analysisPropertiesForm.bollenStineBootstrap_checkBox.Checked; }
                        set { analysisPropertiesForm.bollenStineBootstrap_checkBox.Checked = value; }
                    }

                    /// <summary>
                    /// Follows the same text pattern as the other numeric fields, but the form
                    /// member it uses is BootfactorTextBox.
                    /// </summary>
                    public static string Bootfactor
                    {
                        get { return analysisPropertiesForm.BootfactorTextBox.Text; }
                        set { analysisPropertiesForm.BootfactorTextBox.SetText(value, analysisPropertiesForm.textBoxOptions); }
                    }
                }

                /// <summary>
                /// Same layout as Bootstrap: a guarded Show, plain flag and text accessors, and two
                /// nested classes that wrap the radio buttons choosing between all and random
                /// permutations.
                /// </summary>
                public class Permutations
                {
                    public static void Show()
                    {
                        // Uses the same data check as Bootstrap.Show, so both tabs stop under the
                        // same condition.
                        if (Check_AnalysisData_or_SampleData(analysisPropertiesForm))
                            return;

                        Section.ShowSection(analysisPropertiesForm.permutations_tabPage);
                    }

                    public static bool PerformPermutationsTest
                    {
                        get { return analysisPropertiesForm.permutations_checkBox.Checked; }
                        set { analysisPropertiesForm.permutations_checkBox.Checked = value; }
                    }

                    public static bool ReportDetails
                    {
                        get { return analysisPropertiesForm.permutationReportDetails_checkBox.Checked; }
                        set { analysisPropertiesForm.permutationReportDetails_checkBox.Checked = value; }
                    }

                    /// <summary>
                    /// This count is stored independently of which radio button is picked; choosing
                    /// AllPermutations does not clear or validate it.
                    /// </summary>
                    public static string NumberOfRandomPermutations
                    {
                        get { return analysisPropertiesForm.numberOfRandomPermutations_textBox.Text; }
                        set { analysisPropertiesForm.numberOfRandomPermutations_textBox.SetText(value, analysisPropertiesForm.textBoxOptions); }
                    }

                    /// <summary>
                    /// Pick calls Control.Select on the radio button instead of assigning Checked,
                    /// while IsPicked reads Checked, so a caller that must know the resulting
                    /// choice should ask IsPicked rather than infer it from having called Pick.
                    /// </summary>
                    public class AllPermutations
                    {
                        public static void Pick()
                        {
                            analysisPropertiesForm.allPermutations_radioButton.Select();
                        }

                        public static bool IsPicked()
                        {
                            return analysisPropertiesForm.allPermutations_radioButton.Checked;
                        }
                    }

                    /// <summary>
                    /// Counterpart of AllPermutations for the random-permutations button, with the
                    /// same Select-versus-Checked split between Pick and IsPicked.
                    /// </summary>
                    public class RandomPermutations
                    {
                        public static void Pick()
                        {
                            analysisPropertiesForm.randomPermutations_radioButton.Select();
                        }

                        public static bool IsPicked()
                        {
                            return analysisPropertiesForm.randomPermutations_radioButton.Checked;
                        }
                    }
                }

                public class RandomNumbers
                {
                    /// <summary>
                    /// Guarded the same way as the Bootstrap and Permutations sections before
                    /// asking for the random-numbers tab.
                    /// </summary>
                    public static void Show()
                    {
                        if (Check_AnalysisData_or_SampleData(analysisPropertiesForm))
                            return;

                        Section.ShowSection(analysisPropertiesForm.Random_numbers_tabPage);
                    }

                    /// <summary>
                    /// The seed is exposed as text, so parsing it and handling empty or
                    /// out-of-range input are left to the caller.
                    /// </summary>
                    public static string SeedForRandomNumbers
                    {
                        get { return analysisPropertiesForm.seedRandomNumber_textBox.Text; }
                        set { analysisPropertiesForm.seedRandomNumber_textBox.SetText(value, analysisPropertiesForm.textBoxOptions); }
                    }

                    /// <summary>
                    /// A plain check box flag; nothing here ties it to the seed text, so either can
                    /// be changed without the other.
                    /// </summary>
                    public static bool UseOriginalRandomNumberGenerator
                    {
                        get { return analysisPropertiesForm.originalRandomNumber_checkBox.Checked; }
                        set { analysisPropertiesForm.originalRandomNumber_checkBox.Checked = value; }
                    }
                }
            }
        }
    }
}
