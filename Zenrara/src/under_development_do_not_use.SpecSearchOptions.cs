/*
 * Exposes static properties and methods that drive the specification-search options and plot
 * forms, the multiple-group form, several analysis commands and diagram drawing. None of them
 * keeps state of its own: they reach into form controls or issue commands. Every options or plot
 * member fetches frmOptions.DefInstance or frmPlot.DefInstance on each call, so reads and writes
 * go straight to the controls of that instance, and a later get sees what an earlier set wrote.
 * The multiple-group properties work the same way with the form returned by
 * GetMultipleGroupMainForm. Diagram members issue a draw command first, then call pd.DragMouse
 * with computed coordinates and return the element of Elements at index ElementCollection.Count.
 * The overloads that take element numbers, names or elements turn them into positions or PDElement
 * values and pass them on to one core overload.
 */
using Zenrara;
using System.Windows.Forms;

namespace Zenrara
{
    public partial class under_development_do_not_use
    {

        public partial class Analyze
        {

            public partial class SpecificationSearch
            {
                public partial class Options
                {
                    public partial class NextSearch
                    {
                        /// <summary>
                        /// Reads and writes NumericUpDownMaxOptional as an int through GetIntValue
                        /// and SetIntValue and caches nothing here. How a value outside the
                        /// control's range is handled is left to SetIntValue.
                        /// </summary>
                        public static int UseNoMoreThanOptionalParameters {
                            get
                            {
                                // DefInstance is read again on every get and set rather than held
                                // in a field, so the property always works against whatever
                                // instance DefInstance returns at that moment.
                                Zenrara.NSSpecSearch.frmOptions f = Zenrara.NSSpecSearch.frmOptions.DefInstance;

                                int val1 = f.NumericUpDownMaxOptional.GetIntValue();
                                // The copy into val2 does not change the value, so the getter
                                // returns exactly what GetIntValue produced. The same pattern
                                // recurs in many getters below.
                                int val2 = val1;
                                return val2;

                            }
                            set
                            {
                                // The setter does not compare the new value with the current one;
                                // every assignment reaches SetIntValue.
                                Zenrara.NSSpecSearch.frmOptions f = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                f.NumericUpDownMaxOptional.SetIntValue(value);
                            }
                        }

                        /// <summary>
                        /// Maps to NumericUpDownNBest in the same way that
                        /// UseNoMoreThanOptionalParameters maps to NumericUpDownMaxOptional.
                        /// </summary>
                        public static int ReitainOnlyTheBestModels {
                            get
                            {
                                Zenrara.NSSpecSearch.frmOptions f = Zenrara.NSSpecSearch.frmOptions.DefInstance;

                                int val1 = f.NumericUpDownNBest.GetIntValue();
                                int val2 = val1;
                                return val2;

                            }
                            set
                            {
                                // Reaches DefInstance in a single expression instead of through a
                                // local, with the same effect as the two-step setters.
                                Zenrara.NSSpecSearch.frmOptions.DefInstance.NumericUpDownNBest.SetIntValue(value);
                            }
                        }
                        /// <summary>
                        /// Mirrors the chkSaturated check box on the options form: the getter
                        /// reports its checked state and the setter passes value to SetChecked.
                        /// </summary>
                        public static bool Saturated {
                            get
                            {
                                Zenrara.NSSpecSearch.frmOptions f = Zenrara.NSSpecSearch.frmOptions.DefInstance;

                                bool val1 = f.chkSaturated.GetChecked();
                                bool val2 = val1;
                                return val2;

                            }
                            set
                            {
                                Zenrara.NSSpecSearch.frmOptions f = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                f.chkSaturated.SetChecked(value);
                            }
                        }
                        /// <summary>
                        /// Null1 through Null4 each bind to their own check box, chkNull1 to
                        /// chkNull4. Nothing in this code links them, so setting one of these
                        /// properties touches only its own box.
                        /// </summary>
                        public static bool Null1 {
                            get
                            {
                                Zenrara.NSSpecSearch.frmOptions f = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                bool val1 = f.chkNull1.GetChecked();
                                return val1;
                            }
                            set
                            {
                                Zenrara.NSSpecSearch.frmOptions f = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                f.chkNull1.SetChecked(value);
                            }
                        }
                        public static bool Null2 {
                            get
                            {
                                Zenrara.NSSpecSearch.frmOptions f = Zenrara.NSSpecSearch.frmOptions.DefInstance;

                                bool val1 = f.chkNull2.GetChecked();
                                bool val2 = val1;
                                return val2;

                            }
                            set
                            {
                                Zenrara.NSSpecSearch.frmOptions f = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                f.chkNull2.SetChecked(value);
                            }
                        }
                        public static bool Null3 {
                            get
                            {
                                // Reads DefInstance in one expression. The result is the same as
                                // with the two-step getters of the other Null properties.
                                bool val1 = Zenrara.NSSpecSearch.frmOptions.DefInstance.chkNull3.GetChecked();
                                return val1;
                            }
                            set
                            {
                                Zenrara.NSSpecSearch.frmOptions f = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                f.chkNull3.SetChecked(value);
                            }
                        }
                        public static bool Null4 {
                            get
                            {
                                Zenrara.NSSpecSearch.frmOptions f = Zenrara.NSSpecSearch.frmOptions.DefInstance;

                                bool val1 = f.chkNull4.GetChecked();
                                bool val2 = val1;
                                return val2;

                            }
                            set
                            {
                                Zenrara.NSSpecSearch.frmOptions f = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                f.chkNull4.SetChecked(value);
                            }
                        }
                        /// <summary>
                        /// Each algorithm class pairs a setter method with IsPicked. The setter
                        /// calls the parameterless SetChecked on its _OptionAlgorithm_ control, and
                        /// IsPicked reads that control back. AllSubsets and Backward call the
                        /// setter Pick, while Stepwise and Forward call it Picked, so callers must
                        /// use the name as it stands in each class.
                        /// </summary>
                        public class AllSubsets
                        {
                            public static void Pick()
                            {
                                // SetChecked takes no argument here, so this can only mark the
                                // control as checked; no method in these classes clears it.
                                Zenrara.NSSpecSearch.frmOptions.DefInstance._OptionAlgorithm_allsubsets.SetChecked();
                            }
                            /// <summary>
                            /// Returns GetChecked on the same control that Pick sets, so a call to
                            /// IsPicked right after Pick reports whatever state SetChecked left on
                            /// it.
                            /// </summary>
                            public static bool IsPicked()
                            {
                                Zenrara.NSSpecSearch.frmOptions f = Zenrara.NSSpecSearch.frmOptions.DefInstance;

                                bool val1 = f._OptionAlgorithm_allsubsets.GetChecked();
                                bool val2 = val1;
                                return val2;

                            }
                        }
                        public class Stepwise
                        {
                            /// <summary>
                            /// Same steps as AllSubsets.Pick, but on _OptionAlgorithm_stepwise and
                            /// reached through a local.
                            /// </summary>
                            public static void Picked()
                            {
                                Zenrara.NSSpecSearch.frmOptions f = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                f._OptionAlgorithm_stepwise.SetChecked();
                            }
                            public static bool IsPicked()
                            {
                                bool val1 = Zenrara.NSSpecSearch.frmOptions.DefInstance._OptionAlgorithm_stepwise.GetChecked();
                                bool val2 = val1;
                                return val2;
                            }
                        }
                        public class Forward
                        {
                            public static void Picked()
                            {
                                Zenrara.NSSpecSearch.frmOptions.DefInstance._OptionAlgorithm_forward.SetChecked();
                            }
                            public static bool IsPicked()
                            {
                                Zenrara.NSSpecSearch.frmOptions f = Zenrara.NSSpecSearch.frmOptions.DefInstance;

                                bool val1 = f._OptionAlgorithm_forward.GetChecked();
                                bool val2 = val1;
                                return val2;

                            }
                        }
                        /// <summary>
                        /// Follows AllSubsets exactly: Pick sets _OptionAlgorithm_backward and
                        /// IsPicked returns its checked state.
                        /// </summary>
                        public class Backward
                        {
                            public static void Pick()
                            {
                                Zenrara.NSSpecSearch.frmOptions.DefInstance._OptionAlgorithm_backward.SetChecked();
                            }
                            public static bool IsPicked()
                            {
                                Zenrara.NSSpecSearch.frmOptions f = Zenrara.NSSpecSearch.frmOptions.DefInstance;

                                bool val1 = f._OptionAlgorithm_backward.GetChecked();
                                bool val2 = val1;
                                return val2;
                            }
                        }

                    }
                    /// <summary>
                    /// Appearance members act on the options form: Show selects its appearance tab,
                    /// and the nested classes press its font and colour buttons.
                    /// </summary>
                    public class Appearance
                    {
                        public static void Show()
                        {
                            // The appearance tab is selected only in the else branch, when Visible
                            // reports true for the options form.
                            bool f = modFormMethods.Visible(Zenrara.NSSpecSearch.frmOptions.DefInstance);

                            bool val1 = f;
                            if (!val1)
                            {
                            }
                            else
                            {
                                // Reads DefInstance again rather than reusing the value passed to
                                // Visible; both come from the same static property.
                                Zenrara.NSSpecSearch.frmOptions f2 = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                f2.TabPage_Appearance.SelectTabPage();
                            }
                        }


                        /// <summary>
                        /// Each Push calls PerformClick on one button of the options form, so that
                        /// button's Click handler runs as if the user had clicked it. Font,
                        /// TextColor, BackgroundColor and LineColor use cmdFont, cmdForecolor,
                        /// cmdBackcolor and cmdLineColor respectively.
                        /// </summary>
                        public class Font
                        {
                            public static void Push()
                            {
                                Zenrara.NSSpecSearch.frmOptions f = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                f.cmdFont.PerformClick();
                            }
                        }

                        public class TextColor
                        {
                            public static void Push()
                            {
                                // Nothing here checks whether the options form is visible before
                                // the click, unlike Appearance.Show.
                                Zenrara.NSSpecSearch.frmOptions.DefInstance.cmdForecolor.PerformClick();
                            }
                        }
                        public class BackgroundColor
                        {
                            public static void Push()
                            {
                                Zenrara.NSSpecSearch.frmOptions f = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                f.cmdBackcolor.PerformClick();
                            }
                        }

                        public class LineColor
                        {
                            public static void Push()
                            {
                                Zenrara.NSSpecSearch.frmOptions.DefInstance.cmdLineColor.PerformClick();
                            }
                        }
                    }

                }

                /// <summary>
                /// Plot works with frmPlot. Show and the toolbar methods look up a tool key by
                /// resource ID, Hide closes the form, and the nested classes pick or read its
                /// plot-type and fit-measure options.
                /// </summary>
                public class Plot
                {
                    public static void Show()
                    {
                        // The key is text taken from a resource, so it must equal the key the
                        // toolbar tool carries; the numeric ID only selects which text is used.
                        string mToolName = Zenrara.ZenraraEngine.DefInst.GetTextFromResourceID(122070);
                        // Unlike the toolbar methods below, this calls Ultra_PushButton_Click on
                        // SpecificationSearch itself rather than Plot's private method of the same
                        // name, so Plot's visibility check does not run for it.
                        under_development_do_not_use.Analyze.SpecificationSearch.Ultra_PushButton_Click(mToolName);
                    }

                    /// <summary>
                    /// Unlike Show, Hide reaches frmPlot directly and does not go through a toolbar
                    /// tool.
                    /// </summary>
                    public static void Hide()
                    {

                        // Close is called only in the else branch, when Visible reports true.
                        // When the form is reported not visible, nothing is done.
                        bool f = modFormMethods.Visible(Zenrara.NSSpecSearch.frmPlot.DefInstance);

                        bool val1 = f;
                        if (!val1)
                        {
                        }
                        else
                        {
                            Zenrara.NSSpecSearch.frmPlot f2 = Zenrara.NSSpecSearch.frmPlot.DefInstance;
                            f2.Close();
                        }

                    }
                    /// <summary>
                    /// CopyToClipboard, Print, PrintPreview, AboutThisProgram and Help differ only
                    /// in the resource ID of the key they pass to Plot's Ultra_PushButton_Click.
                    /// </summary>
                    public static void CopyToClipboard()
                    {
                        string mToolName = Zenrara.ZenraraEngine.DefInst.GetTextFromResourceID(122145);
                        Ultra_PushButton_Click(mToolName);
                    }
                    public static void Print()
                    {
                        Ultra_PushButton_Click(Zenrara.ZenraraEngine.DefInst.GetTextFromResourceID(122162));
                    }
                    public static void PrintPreview()
                    {
                        Ultra_PushButton_Click(Zenrara.ZenraraEngine.DefInst.GetTextFromResourceID(122181));
                    }
                    public static void AboutThisProgram()
                    {
                        string mToolName = Zenrara.ZenraraEngine.DefInst.GetTextFromResourceID(122204);
                        Ultra_PushButton_Click(mToolName);
                    }
                    public static void Help()
                    {
                        string mToolName = Zenrara.ZenraraEngine.DefInst.GetTextFromResourceID(122231);
                        Ultra_PushButton_Click(mToolName);
                    }

                    /// <summary>
                    /// Flips the Checked state of the StateButtonTool registered under Key in the
                    /// plot form's UltraToolbarsManager1, so two calls in a row leave the tool as
                    /// it started.
                    /// </summary>
                    private static void Ultra_PushButton_Click(string Key)
                    {
                        Zenrara.NSSpecSearch.frmPlot f = Zenrara.NSSpecSearch.frmPlot.DefInstance;
                        bool f1 = Zenrara.modFormMethods.Visible(f);
                        Infragistics.Win.UltraWinToolbars.StateButtonTool f2;

                        // The toggle runs only in the else branch, that is, when Visible reports
                        // true. When it reports false, nothing happens.
                        if (!f1)
                        {
                        }
                        else
                        {
                            Infragistics.Win.UltraWinToolbars.RootToolsCollection f3 = f.UltraToolbarsManager1.Tools;
                            // The indexer is reached through ToolsCollectionBase and yields a
                            // ToolBase. The cast on the next line throws InvalidCastException if
                            // the tool under Key is some other ToolBase type.
                            Infragistics.Win.UltraWinToolbars.ToolBase f4 = ((Infragistics.Win.UltraWinToolbars.ToolsCollectionBase)f3)[Key];
                            f2 = (Infragistics.Win.UltraWinToolbars.StateButtonTool)f4;
                            Infragistics.Win.UltraWinToolbars.StateButtonTool f5 = f2;
                            bool f6 = f2.Checked;
                            // f5 and f2 refer to the same tool. As a worked case, a tool whose
                            // Checked is false becomes true, and the next call sets it back to
                            // false.
                            f5.Checked = !f6;
                        }
                    }

                    /// <summary>
                    /// Scatter, BestFit and Scree work on the RadioPlot_ controls that share their
                    /// names. Each has a Pick that calls SetChecked and an IsPicked that reads
                    /// GetChecked.
                    /// </summary>
                    public class Scatter
                    {
                        public static void Pick()
                        {
                            Zenrara.NSSpecSearch.frmPlot f = Zenrara.NSSpecSearch.frmPlot.DefInstance;
                            f.RadioPlot_Scatter.SetChecked();
                        }
                        /// <summary>
                        /// Reads the control fresh each time, so the result reflects any change
                        /// made on the form since the last Pick.
                        /// </summary>
                        public static bool IsPicked()
                        {
                            Zenrara.NSSpecSearch.frmPlot f = Zenrara.NSSpecSearch.frmPlot.DefInstance;

                            bool f1 = f.RadioPlot_Scatter.GetChecked();
                            bool f2 = f1;
                            return f2;

                        }
                    }
                    public class BestFit
                    {
                        public static void Pick()
                        {
                            Zenrara.NSSpecSearch.frmPlot f = Zenrara.NSSpecSearch.frmPlot.DefInstance;
                            f.RadioPlot_BestFit.SetChecked();
                        }
                        public static bool IsPicked()
                        {
                            bool f = Zenrara.NSSpecSearch.frmPlot.DefInstance.RadioPlot_BestFit.GetChecked();

                            bool p = f;
                            return p;
                        }
                    }

                    public class Scree
                    {
                        public static void Pick()
                        {
                            Zenrara.NSSpecSearch.frmPlot f = Zenrara.NSSpecSearch.frmPlot.DefInstance;
                            f.RadioPlot_Scree.SetChecked();
                        }
                        public static bool IsPicked()
                        {
                            Zenrara.NSSpecSearch.frmPlot f = Zenrara.NSSpecSearch.frmPlot.DefInstance;

                            bool f1 = f.RadioPlot_Scree.GetChecked();
                            bool f2 = f1;
                            return f2;

                        }
                    }

                    /// <summary>
                    /// C, CMinusDf, AIC, BCC, BIC and COverDf do the same for the RadioFit_
                    /// controls. Some control names differ from the class names: C uses
                    /// RadioFit_CMin, CMinusDf uses RadioFit_Difference and COverDf uses
                    /// RadioFit_Ratio.
                    /// </summary>
                    public class C
                    {

                        public static void Pick()
                        {
                            Zenrara.NSSpecSearch.frmPlot f = Zenrara.NSSpecSearch.frmPlot.DefInstance;
                            f.RadioFit_CMin.SetChecked();
                        }
                        public static bool IsPicked()
                        {

                            bool f = Zenrara.NSSpecSearch.frmPlot.DefInstance.RadioFit_CMin.GetChecked();
                            bool p = f;
                            return p;
                        }
                    }
                    public class CMinusDf
                    {
                        public static void Pick()
                        {
                            Zenrara.NSSpecSearch.frmPlot f = Zenrara.NSSpecSearch.frmPlot.DefInstance;
                            f.RadioFit_Difference.SetChecked();
                        }
                        public static bool IsPicked()
                        {
                            Zenrara.NSSpecSearch.frmPlot f = Zenrara.NSSpecSearch.frmPlot.DefInstance;

                            bool f1 = f.RadioFit_Difference.GetChecked();
                            bool f2 = f1;
                            return f2;

                        }
                    }
                    public class AIC
                    {
                        public static void Pick()
                        {
                            Zenrara.NSSpecSearch.frmPlot.DefInstance.RadioFit_AIC.SetChecked();
                        }
                        public static bool IsPicked()
                        {

                            bool val1 = Zenrara.NSSpecSearch.frmPlot.DefInstance.RadioFit_AIC.GetChecked();
                            bool v = val1;
                            return v;
                        }
                    }
                    public class BCC
                    {

                        public static void Pick()
                        {
                            Zenrara.NSSpecSearch.frmPlot f = Zenrara.NSSpecSearch.frmPlot.DefInstance;
                            f.RadioFit_BCC.SetChecked();
                        }
                        public static bool IsPicked()
                        {
                            Zenrara.NSSpecSearch.frmPlot f = Zenrara.NSSpecSearch.frmPlot.DefInstance;

                            bool f1 = f.RadioFit_BCC.GetChecked();
                            bool f2 = f1;
                            return f2;

                        }
                    }
                    public class BIC
                    {
                        public static void Pick()
                        {
                            Zenrara.NSSpecSearch.frmPlot f = Zenrara.NSSpecSearch.frmPlot.DefInstance;
                            f.RadioFit_BIC.SetChecked();
                        }
                        public static bool IsPicked()
                        {
                            Zenrara.NSSpecSearch.frmPlot f = Zenrara.NSSpecSearch.frmPlot.DefInstance;

                            bool f1 = f.RadioFit_BIC.GetChecked();
                            bool f2 = f1;
                            return f2;

                        }
                    }

                    /// <summary>
                    /// Pick and IsPicked here both use RadioFit_Ratio, so code that looks for a
                    /// control named after the class will not find it.
                    /// </summary>
                    public class COverDf
                    {
                        public static void Pick()
                        {
                            Zenrara.NSSpecSearch.frmPlot.DefInstance.RadioFit_Ratio.SetChecked();
                        }

                        public static bool IsPicked()
                        {
                            bool val1 = Zenrara.NSSpecSearch.frmPlot.DefInstance.RadioFit_Ratio.GetChecked();
                            bool v = val1;
                            return v;
                        }
                    }

                }
            }

            public class MultipleGroupAnalysis
            {
                /// <summary>
                /// Calls pd.DoEvents before handing Cmd.MultipleGroupAnalysis to
                /// modAnalysisCommands.DoCommand. The Show methods of BayesianEstimation and
                /// DataImputation follow the same two steps with Cmd.Bayesian and Cmd.Imputation.
                /// </summary>
                public static void Show()
                {
                    pd.DoEvents();
                    Zenrara.modAnalysisCommands.DoCommand(Zenrara.modMain.Cmd.MultipleGroupAnalysis);

                }
                /// <summary>
                /// Model1 to Model3 map check boxes on the form that GetMultipleGroupMainForm
                /// returns, fetched again on each get and set. Their MeasurementWeights boxes are
                /// _Check1_0, _Check1_8 and _Check1_16, eight indexes apart, and Model1's
                /// MeasurementIntercepts uses _Check1_1.
                /// </summary>
                public class Model1
                {
                    public static bool MeasurementWeights {
                        get
                        {
                            Zenrara.NSMultipleGroups.MultipleGroupForm2 f = Zenrara.NSMultipleGroups.modAcrossGroup.GetMultipleGroupMainForm();

                            bool f2 = f._Check1_0.GetChecked();
                            bool f3 = f2;
                            return f3;

                        }
                        set
                        {
                            Zenrara.NSMultipleGroups.modAcrossGroup.GetMultipleGroupMainForm()._Check1_0.SetChecked(value);
                        }
                    }
                    public static bool MeasurementIntercepts {
                        get
                        {
                            Zenrara.NSMultipleGroups.MultipleGroupForm2 f = Zenrara.NSMultipleGroups.modAcrossGroup.GetMultipleGroupMainForm();

                            // Intercepts sit one index above Model1's weights box, _Check1_0, in
                            // the same control array.
                            bool f2 = f._Check1_1.GetChecked();
                            bool f3 = f2;
                            return f3;

                        }
                        set
                        {
                            Zenrara.NSMultipleGroups.MultipleGroupForm2 f = Zenrara.NSMultipleGroups.modAcrossGroup.GetMultipleGroupMainForm();
                            f._Check1_1.SetChecked(value);

                        }
                    }


                }

                public class Model2
                {
                    public static bool MeasurementWeights {
                        get
                        {
                            Zenrara.NSMultipleGroups.MultipleGroupForm2 f = Zenrara.NSMultipleGroups.modAcrossGroup.GetMultipleGroupMainForm();

                            bool f2 = f._Check1_8.GetChecked();
                            bool f3 = f2;
                            return f3;

                        }
                        set
                        {
                            Zenrara.NSMultipleGroups.modAcrossGroup.GetMultipleGroupMainForm()._Check1_8.SetChecked(value);
                        }
                    }

                }

                public class Model3
                {
                    /// <summary>
                    /// Same pattern as Model2, shifted eight indexes further to _Check1_16.
                    /// </summary>
                    public static bool MeasurementWeights {
                        get
                        {
                            Zenrara.NSMultipleGroups.MultipleGroupForm2 f = Zenrara.NSMultipleGroups.modAcrossGroup.GetMultipleGroupMainForm();

                            bool f2 = f._Check1_16.GetChecked();
                            bool f3 = f2;
                            return f3;

                        }
                        set
                        {
                            Zenrara.NSMultipleGroups.modAcrossGroup.GetMultipleGroupMainForm()._Check1_16.SetChecked(value);
                        }
                    }

                }
            }

            public class BayesianEstimation
            {
                public static void Show()
                {
                    pd.DoEvents();
                    Zenrara.modAnalysisCommands.DoCommand(Zenrara.modMain.Cmd.Bayesian);

                }
            }

            public class DataImputation
            {
                public static void Show()
                {
                    pd.DoEvents();
                    Zenrara.modAnalysisCommands.DoCommand(Zenrara.modMain.Cmd.Imputation);

                }
            }
        }

        public partial class Diagram
        {

            /// <summary>
            /// Issues the Observed draw command first. When both width and height are nonzero, it
            /// then drags a box centred on (x, y) and returns an element. When either is zero, it
            /// returns null after the command has already been issued, with no drag.
            /// </summary>
            public static PDElement DrawObserved(double x, double y, double width, double height)
            {
                pd.PDStatus();
                Zenrara.modDrawCommands.DoCommand(Zenrara.modMain.Cmd.Observed);

                double _crY;
                double _crX;
                _crY = 0;
                _crX = 0;

                // The single & evaluates both comparisons; neither has side effects, so the
                // outcome matches &&. A negative width or height still passes the test and
                // produces a drag whose start corner lies to the right of or below its end corner.
                if (width != 0 & height != 0)
                {
                    // Worked example: x=100, y=50, width=40 and height=20 give _crX=20 and
                    // _crY=10, so the drag runs from (80, 40) to (120, 60).
                    _crX = width / 2;
                    _crY = height / 2;
                    pd.DragMouse(x - _crX, y - _crY, x + _crX, y + _crY);

                    // The result is whatever Elements holds at the index equal to
                    // ElementCollection.Count, read after the drag has been made.
                    return Zenrara.modMain.Elements[Zenrara.modMain.ElementCollection.Count];

                }
                return null;
            }
            /// <summary>
            /// Only issues the Observed command and always returns null; no drag happens here.
            /// </summary>
            public static PDElement DrawObserved()
            {
                pd.PDStatus();
                Zenrara.modDrawCommands.DoCommand(Zenrara.modMain.Cmd.Observed);
                PDElement return_pDElement2 = null;
                return return_pDElement2;
            }
            /// <summary>
            /// Same steps and same null-on-zero rule as the coordinate overload of DrawObserved,
            /// but with Cmd.Unobserved.
            /// </summary>
            public static PDElement DrawUnobserved(double x, double y, double width, double height)
            {
                pd.PDStatus();
                Zenrara.modDrawCommands.DoCommand(Zenrara.modMain.Cmd.Unobserved);

                double _crY = 0;
                double _crX = 0;
                if (width != 0 & height != 0)
                {
                    _crX = width / 2;
                    _crY = height / 2;
                    pd.DragMouse(x - _crX, y - _crY, x + _crX, y + _crY);
                    return Zenrara.modMain.Elements[Zenrara.modMain.ElementCollection.Count];
                }

                return null;
            }
            /// <summary>
            /// Issues the Unobserved command and always returns null, like the parameterless
            /// DrawObserved.
            /// </summary>
            public static PDElement DrawUnobserved()
            {
                pd.PDStatus();
                Zenrara.modDrawCommands.DoCommand(Zenrara.modMain.Cmd.Unobserved);
                PDElement return_pDElement1 = null;
                return return_pDElement1;
            }


            /// <summary>
            /// Turns both numbers into PDElement values with pd.PDElement and passes them to the
            /// element overload, so the path runs from elementNumber1 to elementNumber2.
            /// </summary>
            public static PDElement DrawPath(int elementNumber1, int elementNumber2)
            {
                PDElement theElement1;
                theElement1 = pd.PDElement(elementNumber1);
                PDElement return_pDElement3;
                PDElement theElement2;
                theElement2 = pd.PDElement(elementNumber2);

                return_pDElement3 = DrawPath(theElement1, theElement2);
                return return_pDElement3;
            }
            /// <summary>
            /// Same as the number overload, but looks the elements up by variable name.
            /// </summary>
            public static PDElement DrawPath(string variableName1, string variableName2)
            {
                PDElement theElement1;
                theElement1 = pd.PDElement(variableName1);
                PDElement return_pDElement3;
                PDElement theElement2;
                theElement2 = pd.PDElement(variableName2);

                return_pDElement3 = DrawPath(theElement1, theElement2);
                return return_pDElement3;
            }
            /// <summary>
            /// pd.PDPosition writes into the ref locals, which start at 0. The path then runs from
            /// the first element's position to the second's through the coordinate overload.
            /// </summary>
            public static PDElement DrawPath(PDElement theElement1, PDElement theElement2)
            {
                double x1 = 0;
                double y1 = 0;
                double x2 = 0;
                double y2 = 0;
                pd.PDPosition(theElement1, ref x1, ref y1);
                pd.PDPosition(theElement2, ref x2, ref y2);
                PDElement return_pDElement1 = DrawPath(x1, y1, x2, y2);
                return return_pDElement1;
            }
            /// <summary>
            /// Calls DrawPath() to issue the Path command and discards its null result. It then
            /// drags from (x1, y1) to (x2, y2) and returns the element at index
            /// ElementCollection.Count.
            /// </summary>
            public static PDElement DrawPath(double x1, double y1, double x2, double y2)
            {
                DrawPath();
                pd.DragMouse(x1, y1, x2, y2);

                PDElement return_pDElement3 = Zenrara.modMain.Elements[Zenrara.modMain.ElementCollection.Count];
                return return_pDElement3;
            }
            /// <summary>
            /// Issues the Path command and always returns null; the coordinate overload relies on
            /// it only for the command.
            /// </summary>
            public static PDElement DrawPath()
            {
                pd.PDStatus();

                Zenrara.modDrawCommands.DoCommand(Zenrara.modMain.Cmd.Path);

                PDElement return_pDElement1 = null;
                return return_pDElement1;
            }

            /// <summary>
            /// Mirrors the DrawPath lookups, turning numbers or names into PDElement values for the
            /// element overload.
            /// </summary>
            public static PDElement DrawCovariance(int elementNumber1, int elementNumber2)
            {
                PDElement theElement1;
                theElement1 = pd.PDElement(elementNumber1);

                PDElement theElement2;
                theElement2 = pd.PDElement(elementNumber2);

                PDElement return_pDElement1 = DrawCovariance(theElement1, theElement2);
                return return_pDElement1;
            }
            public static PDElement DrawCovariance(string variableName1, string variableName2)
            {
                PDElement return_pDElement1;
                return_pDElement1 = DrawCovariance(pd.PDElement(variableName1), pd.PDElement(variableName2));
                return return_pDElement1;
            }
            /// <summary>
            /// Passes the elements to pd.Cov in the given order, except that when
            /// ThereIsBimutual(theElement1, theElement2) is true the order is swapped to
            /// (theElement2, theElement1). This overload issues no draw command or drag of its own.
            /// </summary>
            public static PDElement DrawCovariance(PDElement theElement1, PDElement theElement2)
            {
                if (ThereIsBimutual(theElement1, theElement2))
                {
                    PDElement return_PDElement1 = pd.Cov(theElement2, theElement1);
                    return return_PDElement1;
                }
                else
                {
                    PDElement return_PDElement1 =pd.Cov(theElement1, theElement2);
                    return return_PDElement1;
                }

            }
            /// <summary>
            /// Calls the parameterless DrawCovariance, whose result is replaced before returning.
            /// It then picks the drag direction from two angles measured at a reference point and
            /// returns the element at index ElementCollection.Count.
            /// </summary>
            public static PDElement DrawCovariance(double x1, double y1, double x2, double y2)
            {
                PDElement return_pDElement1;
                return_pDElement1 = DrawCovariance();

                double _crY;
                double _crX;

                _crY = 0;
                _crX = 0;
                // _crX and _crY are half of the extents XMax − XMin and YMax − YMin. For example,
                // XMax=800, XMin=0, YMax=600 and YMin=0 give (400, 300).
                _crX = (Zenrara.modMain.XMax -
                Zenrara.modMain.XMin) / 2;
                _crY = (Zenrara.modMain.YMax -
                 Zenrara.modMain.YMin) / 2;

                // modGeometry.Angle measures each endpoint from (_crX, _crY); only the difference
                // between the two angles is used below.
                double alpha1 = Zenrara.modGeometry.Angle(_crX, _crY, x1, y1);
                double alpha2 = Zenrara.modGeometry.Angle(_crX, _crY, x2, y2);

                double alpha;
                // A negative difference has 6.28318 added once, so values between -6.28318 and 0
                // move into the range from 0 up to 6.28318.
                alpha = alpha1 - alpha2;
                if (alpha < 0)
                {
                    alpha = alpha + 6.28318;
                }
                // Worked case: alpha1=2.0 and alpha2=1.0 give alpha=1.0, which is below 3.14159,
                // so the drag runs from point 1 to point 2. With alpha1=1.0 and alpha2=2.0, alpha
                // is -1.0, then 5.28318, so the drag runs from point 2 to point 1.
                if (alpha < 3.14159)
                {
                    pd.DragMouse(x1, y1, x2, y2);
                }
                else
                {
                    pd.DragMouse(x2, y2, x1, y1);
                }

                // Both branches drag, so the lookup at index ElementCollection.Count always
                // follows a drag here.
                return_pDElement1 = Zenrara.modMain.Elements[Zenrara.modMain.ElementCollection.Count];
                return return_pDElement1;
            }
        }
    }
}
