/*
 * Exposes menus, toolbar commands and dialogs as static calls for scripts. A command usually calls
 * Pd.MStart or Pd.MStartInputOnly, then presses a command through TBox1Form or MODULE2. Element
 * overloads turn a number or variable name into a PDElement with Pd.GetPDElement, select the tool
 * through the no-argument overload, then click or drag at the element. Dialog classes read and
 * write controls on shared form instances, such as FrmSpecSearch.DefInstance and the ADRAW forms,
 * through small helpers like MCheckBox and MTextBox. Tab Show methods return quietly when their
 * form is unavailable, but most property accessors do not check, so a script opens a dialog before
 * touching its values.
 */
using System;
using System.Drawing;
using System.Windows.Input;
using System.Windows.Media;
using Zenrara.NSMultipleGroups;

using ClassLibrary1;
using C1.Win.C1FlexGrid;
using System.ComponentModel;
using System.Windows.Forms;
using Zenrara.NSSpecSearch;
using Microsoft.VisualBasic;
using LD;

namespace Zenrara
{
    /// <summary>
    /// Static entry points that scripts and macros call. Each nested class mirrors one menu,
    /// toolbar or dialog, and most members act by pressing the same button or control that a user
    /// would.
    /// </summary>
    public class M
    {
        /// <summary>
        /// Always returns false. Outside preview builds it also writes a log entry, so callers can
        /// use it as a guard without branching on the build.
        /// </summary>
        protected internal static bool IsNotImplemented()
        {
            if (ClassLibrary1.Technical.Preview())
            {
                return false;
            }

            LogWriter.WriteLog(Rr.Xr("999999_The M class is not fully implemented."));

            return false;
        }

        /// <summary>
        /// In preview builds it starts the macro session and returns false; in all other builds it
        /// does nothing and returns true.
        /// </summary>
        protected internal static bool Unused_MStartNotImplemented()
        {
            if (ClassLibrary1.Technical.Preview())
            {
                Pd.MStart();
                return false;
            }

            return true;
        }

        /// <summary>
        /// Commands of the analysis group. The plain commands pair Pd.MStart with
        /// TBox1Form.GuaranteeButtonIn. The nested classes wrap the dialogs and windows reached
        /// from here, and some of them open through MODULE2.Button_execute instead of the toolbar.
        /// </summary>
        public class Analyze
        {
            public static void CalculateEstimates()
            {
                // MStart comes before every button press in this class so the press runs inside a
                // started session.
                Pd.MStart();
                // GuaranteeButtonIn leaves the command pressed, so calling this again does not
                // toggle it back off.
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.CalculateEstimates);
            }
            /// <summary>
            /// Resolves the element number with Pd.GetPDElement and hands the element to the
            /// PDElement overload, so a script gets the tool selection and the click in a single
            /// call.
            /// </summary>
            public static void ToggleObservedUnobserved(int elementNumber)
            {
                ToggleObservedUnobserved(Pd.GetPDElement(elementNumber));
            }
            /// <summary>
            /// Same as the number overload, but the element is looked up by its variable name. The
            /// rest of the work, selecting the tool and clicking, happens in the PDElement
            /// overload.
            /// </summary>
            public static void ToggleObservedUnobserved(string variableName)
            {
                ToggleObservedUnobserved(Pd.GetPDElement(variableName));
            }
            /// <summary>
            /// The tool has to be active before the click, because the click is what applies the
            /// toggle to the element.
            /// </summary>
            public static void ToggleObservedUnobserved(PDElement theElement)
            {
                ToggleObservedUnobserved();
                Pd.ClickMouse(theElement);
            }
            /// <summary>
            /// Selects the toggle tool without clicking anything. A caller that stops here leaves
            /// the choice of element to the next click on the diagram; the PDElement overload
            /// relies on this and clicks right after.
            /// </summary>
            public static void ToggleObservedUnobserved()
            {
                // MStartInputOnly is used here, unlike the plain commands, because a mouse click
                // on the diagram follows.
                Pd.MStartInputOnly();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Toggle);
            }
            /// <summary>
            /// Wraps the group-management dialog. Show presses the command; Add and Delete work
            /// through Globe and refresh the display. Hide and Rename reach ADRAW.ManageGroupsForm
            /// directly, without the availability check used in DegreesOfFreedom.Hide.
            /// </summary>
            public class ManageGroups
            {
                public static void Show()
                {
                    Pd.MStart();
                    TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.ManageGroups);
                    // The dialog is invalidated so it redraws with the group list as it stands
                    // now.
                    ADRAW.ManageGroupsForm.InvalidateVisual();
                }
                /// <summary>
                /// No session is started here. The form is made invisible rather than closed, so
                /// this is not the same as the Close calls that other Hide methods in this file
                /// make.
                /// </summary>
                public static void Hide()
                {
                    ADRAW.ManageGroupsForm.MakeInvisible();
                }
                public static void Add()
                {
                    Pd.MStart();
                    Globe.AddAGroup();
                    // The selection is refreshed after adding, so the display follows the group
                    // that was just added.
                    MformCode.DisplaySelectedGroup(false);
                }
                public static void Delete()
                {
                    Pd.MStart();
                    // Removes whichever group is current at the moment of the call, not a group
                    // named by the caller.
                    Globe.RemoveAGroup(ADRAW.gCurrentGroup);
                }
                /// <summary>
                /// The new name is handed to the dialog's rename routine. No group is named by the
                /// caller, so which group is renamed is decided by that routine and by the state of
                /// the form.
                /// </summary>
                public static void Rename(string newGroupName)
                {
                    Pd.MStart();
                    ADRAW.ManageGroupsForm.ModelFitManageGroupsRename(newGroupName);
                }
            }
            /// <summary>
            /// Only a Show is offered. There is no Hide here, so closing the models window is left
            /// to the user or to some other call.
            /// </summary>
            public class ManageModels
            {
                /// <summary>
                /// Presses ManageModels the same way Analyze.CalculateEstimates presses its
                /// command, so calling Show twice leaves the command pressed rather than switching
                /// it off.
                /// </summary>
                public static void Show()
                {
                    Pd.MStart();
                    TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.ManageModels);
                }
            }
            /// <summary>
            /// Like ManageModels, this class has a Show and no Hide. The command pressed is
            /// ADRAW.Cmd.Lab.
            /// </summary>
            public class ModelingLab
            {
                public static void Show()
                {
                    Pd.MStart();
                    TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Lab);
                }
            }
            /// <summary>
            /// Show presses the command through the toolbar, while Hide closes ADRAW.DfForm
            /// directly instead of releasing the button.
            /// </summary>
            public class DegreesOfFreedom
            {
                public static void Show()
                {
                    Pd.MStart();
                    TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Df);
                }
                public static void Hide()
                {
                    // Returns quietly when the form is unavailable, so this can be called even if
                    // the form was never opened.
                    if (MControls.Unavailable(ADRAW.DfForm)) return;
                    ADRAW.DfForm.Close();
                }
            }

            /// <summary>
            /// Wraps the specification search window. Show opens it through MODULE2.Button_execute.
            /// Most other members act on FrmSpecSearch.DefInstance, many of them by toggling a
            /// toolbar tool through ClickTool; MakeOptional and MakeRequired act on ADRAW.Objects
            /// instead.
            /// </summary>
            public class SpecificationSearch
            {
                /// <summary>
                /// Uses MODULE2.Button_execute here, the same call used by MultipleGroupAnalysis,
                /// BayesianEstimation and DataImputation, rather than TBox1Form.GuaranteeButtonIn.
                /// </summary>
                public static void Show()
                {
                    Pd.MStart();
                    MODULE2.Button_execute(ADRAW.Cmd.SpecificationSearch);
                }
                public static void HideAfterSaving(string fileName)
                {
                    // Every FrmSpecSearch helper reads DefInstance and returns without error when
                    // that form is unavailable.
                    FrmSpecSearch f;
                    // DefInstance is read once into f, so the availability check and the writes
                    // that follow all apply to the same form object.
                    f = FrmSpecSearch.DefInstance;
                    if (MControls.Unavailable(f)) return;
                    // HowClosed and the file name are set before Close, so the close handling sees
                    // a programmatic close that saves to this file instead of prompting.
                    f.HowClosed = FrmSpecSearch.HowClosedEnum.ProgrammaticallyWithSave;
                    f.FileNameForSaveAs = fileName;
                    f.Close();
                }
                /// <summary>
                /// Same steps as HideAfterSaving, but FileNameForSaveAs is left as it was, because
                /// no file is written on this path.
                /// </summary>
                public static void HideWithoutSaving()
                {
                    FrmSpecSearch f;
                    f = FrmSpecSearch.DefInstance;
                    if (MControls.Unavailable(f)) return;
                    // Marks the close as programmatic without saving, so no save prompt is shown.
                    f.HowClosed = FrmSpecSearch.HowClosedEnum.ProgramaticallyWithoutSave;
                    f.Close();
                }
                /// <summary>
                /// Toggles toolDrawOptional through ClickTool. Since ClickTool flips Checked,
                /// calling this while the tool is already checked switches it off rather than
                /// leaving it on.
                /// </summary>
                public static void MakeArrowsOptional()
                {
                    ClickTool("toolDrawOptional");
                }
                /// <summary>
                /// Toggles toolDrawRequired. Whether it ends up checked depends on its state before
                /// the call, as with every ClickTool wrapper.
                /// </summary>
                public static void MakeArrowsRequired()
                {
                    ClickTool("toolDrawRequired");
                }
                /// <summary>
                /// Starts the search by flipping toolRun. If the search form is unavailable,
                /// ClickTool returns at once and nothing runs, with no error passed back to the
                /// caller.
                /// </summary>
                public static void PerformSpecificationSearch()
                {
                    ClickTool("toolRun");
                }
                /// <summary>
                /// toolShowAll and toolHideAll are two separate tools, so showing and hiding are
                /// separate toggles rather than two states of one tool.
                /// </summary>
                public static void ShowAllOptionalArrows()
                {
                    ClickTool("toolShowAll");
                }
                /// <summary>
                /// Flips toolHideAll; it does not change the Checked state of toolShowAll.
                /// </summary>
                public static void HideAllOptionalArrows()
                {
                    ClickTool("toolHideAll");
                }
                /// <summary>
                /// One call is one flip of toolDecrease. Calling it again flips the same tool back,
                /// so a script that repeats it should not expect the checked state to stay put.
                /// </summary>
                public static void DecreaseDecimalPlaces()
                {
                    ClickTool("toolDecrease");
                }
                /// <summary>
                /// The counterpart of DecreaseDecimalPlaces, on toolIncrease, with the same
                /// one-flip-per-call rule.
                /// </summary>
                public static void IncreaseDecimalPlaces()
                {
                    ClickTool("toolIncrease");
                }
                /// <summary>
                /// Flips toolShortList on the search form's toolbar.
                /// </summary>
                public static void ShowShortList()
                {
                    ClickTool("toolShortList");
                }
                /// <summary>
                /// Flips toolDisplay, which is the toolbar key behind the path diagram display
                /// here.
                /// </summary>
                public static void ShowPathDiagram()
                {
                    ClickTool("toolDisplay");
                }
                /// <summary>
                /// Flips toolShowEstimates; the key differs from the method name, so a search of
                /// the toolbar setup must use the key.
                /// </summary>
                public static void ShowParameterEstimatesOnPathDiagram()
                {
                    ClickTool("toolShowEstimates");
                }
                /// <summary>
                /// Flips toolCopy on the search form. Nothing is returned, so a script that wants
                /// the rows reads the clipboard itself afterwards.
                /// </summary>
                public static void CopyRowsToClipboard()
                {
                    ClickTool("toolCopy");
                }
                /// <summary>
                /// The showPrintDialog flag lasts only for this one print.
                /// </summary>
                public static void Print(bool showPrintDialog)
                {
                    FrmSpecSearch f;
                    f = FrmSpecSearch.DefInstance;
                    if (MControls.Unavailable(f)) return;
                    // An exception from the print is swallowed, so the caller gets no sign that
                    // printing failed.
                    try
                    {
                        // The flag is set before the tool is toggled, so whatever handles
                        // toolPrint sees the caller's choice during this press.
                        f.PrintShowDialog = showPrintDialog;
                        ClickTool("toolPrint");
                    }
                    catch (Exception ex)
                    {
                        //do nothing
                    }
                    finally
                    {
                        // Runs even when printing throws, so later prints started by the user show
                        // the dialog again.
                        f.PrintShowDialog = true;
                    }
                }
                /// <summary>
                /// Unlike Print, no dialog flag is set and no exception is caught; the preview tool
                /// is simply toggled.
                /// </summary>
                public static void PrintPreview()
                {
                    ClickTool("toolPreview");
                }
                /// <summary>
                /// Toggles the search form's own toolHelpAbout, not the main window's About command
                /// that Help.AboutZenrara executes.
                /// </summary>
                public static void AboutThisProgram()
                {
                    ClickTool("toolHelpAbout");
                }
                /// <summary>
                /// Toggles toolHelpContents on the search form's toolbar, not the main Help
                /// command.
                /// </summary>
                public static void Help()
                {
                    ClickTool("toolHelpContents");
                }
                /// <summary>
                /// Presses a toolbar tool by flipping its Checked state. Each call toggles, so
                /// calling twice leaves the tool where it started.
                /// </summary>
                static void ClickTool(string Key)
                {
                    FrmSpecSearch f;
                    Infragistics.Win.UltraWinToolbars.StateButtonTool tool;
                    // DefInstance is read again on each call, so the tool is looked up in
                    // whichever search form instance exists at that moment.
                    f = FrmSpecSearch.DefInstance;
                    if (MControls.Unavailable(f)) return;

#pragma warning disable CA1416 // Validate platform compatibility
                    // The key has to name a tool in UBar1 that is a StateButtonTool; any other
                    // tool type makes the cast throw.
                    tool = (Infragistics.Win.UltraWinToolbars.StateButtonTool)(f.UBar1.Tools)[Key];
#pragma warning restore CA1416 // Validate platform compatibility
                    tool.Checked = !tool.Checked;
                }
                /// <summary>
                /// index is used directly as a position in ADRAW.Objects, so it is not the same as
                /// an element number.
                /// </summary>
                public static void MakeOptional(int index)
                {
                    // Isarrow decides the branch. Any other object type shows a system-modal
                    // message box and calls nothing else, so the object is left as it was and the
                    // script waits until the box is closed.
                    if (ADRAW.Objects[index].Isarrow())
                        ModSpecSearch.SpecSearch.OnArrow(ADRAW.Objects[index]);
                    else
                        Interaction.MsgBox("Not an arrow", MsgBoxStyle.SystemModal);
                }
                /// <summary>
                /// Mirror of MakeOptional that calls OffArrow instead of OnArrow, with the same
                /// index rule and the same message for objects that are not arrows.
                /// </summary>
                public static void MakeRequired(int index)
                {
                    if (ADRAW.Objects[index].Isarrow())
                        ModSpecSearch.SpecSearch.OffArrow(ADRAW.Objects[index]);
                    else
                        Interaction.MsgBox("Not an arrow", MsgBoxStyle.SystemModal);
                }
                /// <summary>
                /// Selects a single row by passing it as both the first and the last row.
                /// </summary>
                public static void SelectRows(int row)
                {
                    SelectRows(row, row);
                }
                /// <summary>
                /// row1 and row2 go straight to Grid1.Select with no range check. For example,
                /// SelectRows(2, 5) selects rows 2 to 5 in column 1, and SelectRows(4) selects row
                /// 4 alone.
                /// </summary>
                public static void SelectRows(int row1, int row2)
                {
                    FrmSpecSearch f;
                    f = FrmSpecSearch.DefInstance;
                    if (MControls.Unavailable(f)) return;
                    // The selection always spans only column 1, from row1 to row2.
                    f.Grid1.Select(row1, 1, row2, 1);
                }
                /// <summary>
                /// The options dialog of the search window. Show toggles its tool on the search
                /// form, and the nested classes switch tabs and work on controls of
                /// FrmOptions.DefInstance.
                /// </summary>
                public class Options
                {
                    /// <summary>
                    /// ClickTool is private to SpecificationSearch, but a nested class can call
                    /// private members of a class that encloses it, so this press works from here.
                    /// </summary>
                    public static void Show()
                    {
                        ClickTool("toolOptions");
                    }
                    /// <summary>
                    /// Settings on the current-results tab. Show brings the tab forward. The bool
                    /// properties hand values to MCheckBox.SetCheckBox and read them back through
                    /// MCheckBox.Value, and the nested classes cover the radio buttons and the
                    /// Reset button.
                    /// </summary>
                    public class CurrentResults
                    {
                        public static void Show()
                        {
                            // Only the tab-switching Show methods check availability; the option
                            // properties below read FrmOptions.DefInstance directly.
                            if (MControls.Unavailable(FrmOptions.DefInstance))
                                return;
                            MTabControl.Show(FrmOptions.DefInstance.tabCurrentResults);
                        }
                        /// <summary>
                        /// Backed by chkIgnore. The setter is written before the getter here; the
                        /// order inside a property has no effect on behaviour.
                        /// </summary>
                        public static bool IgnoreInadmissibilityAndInstability
                        {
                            set
                            {
                                MCheckBox.SetCheckBox(FrmOptions.DefInstance.chkIgnore, value);
                            }
                            get
                            {
                                return MCheckBox.Value(FrmOptions.DefInstance.chkIgnore);
                            }
                        }
                        /// <summary>
                        /// Backed by chkShowSaturated, through the same MCheckBox pair as the other
                        /// checkboxes on this tab.
                        /// </summary>
                        public static bool ShowSaturatedModel
                        {
                            set
                            {
                                MCheckBox.SetCheckBox(FrmOptions.DefInstance.chkShowSaturated, value);
                            }
                            get
                            {
                                return MCheckBox.Value(FrmOptions.DefInstance.chkShowSaturated);
                            }
                        }
                        /// <summary>
                        /// Backed by chkShowNull; a single checkbox stands for the null models
                        /// here.
                        /// </summary>
                        public static bool ShowNullModels
                        {
                            set
                            {
                                MCheckBox.SetCheckBox(FrmOptions.DefInstance.chkShowNull, value);
                            }
                            get
                            {
                                return MCheckBox.Value(FrmOptions.DefInstance.chkShowNull);
                            }
                        }
                        /// <summary>
                        /// Backed by chkKeepOnTop. Like the others, it reads FrmOptions.DefInstance
                        /// with no availability check.
                        /// </summary>
                        public static bool KeepOnTop
                        {
                            set
                            {
                                MCheckBox.SetCheckBox(FrmOptions.DefInstance.chkKeepOnTop, value);
                            }
                            get
                            {
                                return MCheckBox.Value(FrmOptions.DefInstance.chkKeepOnTop);
                            }
                        }
                        /// <summary>
                        /// Raw, ZeroBased, AkaikeWeightsBayesFactorsMax1 and
                        /// AkaikeWeightsBayesFactorsSum1 wrap one group of radio buttons, so
                        /// picking one clears the others.
                        /// </summary>
                        public class Raw
                        {
                            public static void Pick()
                            {
                                MRadioButton.PickRadioButton(FrmOptions.DefInstance._optionAIC_raw);
                            }

                            /// <summary>
                            /// IsPicked reports this button alone. To find which of the four is
                            /// picked, a script calls IsPicked on each class in turn.
                            /// </summary>
                            public static bool IsPicked()
                            {
                                return MRadioButton.RadioButtonIsPicked(FrmOptions.DefInstance._optionAIC_raw);
                            }
                        }

                        /// <summary>
                        /// Wraps _optionAIC_zero_based, with the same Pick and IsPicked pair as
                        /// Raw.
                        /// </summary>
                        public class ZeroBased
                        {
                            public static void Pick()
                            {
                                MRadioButton.PickRadioButton(FrmOptions.DefInstance._optionAIC_zero_based);
                            }

                            public static bool IsPicked()
                            {
                                return MRadioButton.RadioButtonIsPicked(FrmOptions.DefInstance._optionAIC_zero_based);
                            }
                        }

                        /// <summary>
                        /// Wraps _optionAIC_max1.
                        /// </summary>
                        public class AkaikeWeightsBayesFactorsMax1
                        {
                            public static void Pick()
                            {
                                MRadioButton.PickRadioButton(FrmOptions.DefInstance._optionAIC_max1);
                            }

                            public static bool IsPicked()
                            {
                                return MRadioButton.RadioButtonIsPicked(FrmOptions.DefInstance._optionAIC_max1);
                            }
                        }

                        /// <summary>
                        /// Wraps _optionAIC_sum1, the last of the four buttons named in the Raw
                        /// summary.
                        /// </summary>
                        public class AkaikeWeightsBayesFactorsSum1
                        {
                            public static void Pick()
                            {
                                MRadioButton.PickRadioButton(FrmOptions.DefInstance._optionAIC_sum1);
                            }

                            public static bool IsPicked()
                            {
                                return MRadioButton.RadioButtonIsPicked(FrmOptions.DefInstance._optionAIC_sum1);
                            }
                        }

                        /// <summary>
                        /// A button, not a setting, so the class has Push but no property. What
                        /// Reset restores is left to the handler of cmdReset on the options form.
                        /// </summary>
                        public class Reset
                        {
                            public static void Push()
                            {
                                MButton.Push(FrmOptions.DefInstance.cmdReset);
                            }
                        }

                        /// <summary>
                        /// Each property maps one fit-measure column to an item of the checked list
                        /// box List1.
                        /// </summary>
                        public class Display
                        {
                            /// <summary>
                            /// The other properties in this class follow this same get and set pair
                            /// over GetListboxChecked and SetListboxChecked, differing only in the
                            /// EnumFitMeasure value they pass.
                            /// </summary>
                            public static bool ModelNumber
                            {
                                get
                                {
                                    return GetListboxChecked(FrmSpecSearch.EnumFitMeasure.colModel);
                                }
                                set
                                {
                                    SetListboxChecked(FrmSpecSearch.EnumFitMeasure.colModel, value);
                                }
                            }

                            /// <summary>
                            /// Maps to colModelName; the list item read is one less than that enum
                            /// value.
                            /// </summary>
                            public static bool ModelName
                            {
                                get
                                {
                                    return GetListboxChecked(FrmSpecSearch.EnumFitMeasure.colModelName);
                                }
                                set
                                {
                                    SetListboxChecked(FrmSpecSearch.EnumFitMeasure.colModelName, value);
                                }
                            }

                            /// <summary>
                            /// Maps to colParams.
                            /// </summary>
                            public static bool Params
                            {
                                get
                                {
                                    return GetListboxChecked(FrmSpecSearch.EnumFitMeasure.colParams);
                                }
                                set
                                {
                                    SetListboxChecked(FrmSpecSearch.EnumFitMeasure.colParams, value);
                                }
                            }

                            /// <summary>
                            /// Maps to colDF.
                            /// </summary>
                            public static bool Df
                            {
                                get
                                {
                                    return GetListboxChecked(FrmSpecSearch.EnumFitMeasure.colDF);
                                }
                                set
                                {
                                    SetListboxChecked(FrmSpecSearch.EnumFitMeasure.colDF, value);
                                }
                            }

                            /// <summary>
                            /// C maps to colCMin, so the property name and the enum name differ.
                            /// </summary>
                            public static bool C
                            {
                                get
                                {
                                    return GetListboxChecked(FrmSpecSearch.EnumFitMeasure.colCMin);
                                }
                                set
                                {
                                    SetListboxChecked(FrmSpecSearch.EnumFitMeasure.colCMin, value);
                                }
                            }

                            /// <summary>
                            /// CMinusDf maps to colDifference.
                            /// </summary>
                            public static bool CMinusDf
                            {
                                get
                                {
                                    return GetListboxChecked(FrmSpecSearch.EnumFitMeasure.colDifference);
                                }
                                set
                                {
                                    SetListboxChecked(FrmSpecSearch.EnumFitMeasure.colDifference, value);
                                }
                            }

                            /// <summary>
                            /// Maps to colAIC.
                            /// </summary>
                            public static bool AIC
                            {
                                get
                                {
                                    return GetListboxChecked(FrmSpecSearch.EnumFitMeasure.colAIC);
                                }
                                set
                                {
                                    SetListboxChecked(FrmSpecSearch.EnumFitMeasure.colAIC, value);
                                }
                            }

                            /// <summary>
                            /// Maps to colBCC.
                            /// </summary>
                            public static bool BCC
                            {
                                get
                                {
                                    return GetListboxChecked(FrmSpecSearch.EnumFitMeasure.colBCC);
                                }
                                set
                                {
                                    SetListboxChecked(FrmSpecSearch.EnumFitMeasure.colBCC, value);
                                }
                            }

                            /// <summary>
                            /// Maps to colBIC.
                            /// </summary>
                            public static bool BIC
                            {
                                get
                                {
                                    return GetListboxChecked(FrmSpecSearch.EnumFitMeasure.colBIC);
                                }
                                set
                                {
                                    SetListboxChecked(FrmSpecSearch.EnumFitMeasure.colBIC, value);
                                }
                            }

                            /// <summary>
                            /// COverDf maps to colRatio.
                            /// </summary>
                            public static bool COverDf
                            {
                                get
                                {
                                    return GetListboxChecked(FrmSpecSearch.EnumFitMeasure.colRatio);
                                }
                                set
                                {
                                    SetListboxChecked(FrmSpecSearch.EnumFitMeasure.colRatio, value);
                                }
                            }

                            /// <summary>
                            /// P maps to colP.
                            /// </summary>
                            public static bool P
                            {
                                get
                                {
                                    return GetListboxChecked(FrmSpecSearch.EnumFitMeasure.colP);
                                }
                                set
                                {
                                    SetListboxChecked(FrmSpecSearch.EnumFitMeasure.colP, value);
                                }
                            }

                            /// <summary>
                            /// Notes maps to colNote, singular in the enum.
                            /// </summary>
                            public static bool Notes
                            {
                                get
                                {
                                    return GetListboxChecked(FrmSpecSearch.EnumFitMeasure.colNote);
                                }
                                set
                                {
                                    SetListboxChecked(FrmSpecSearch.EnumFitMeasure.colNote, value);
                                }
                            }

                            /// <summary>
                            /// DerivedFitIndices maps to colDerived.
                            /// </summary>
                            public static bool DerivedFitIndices
                            {
                                get
                                {
                                    return GetListboxChecked(FrmSpecSearch.EnumFitMeasure.colDerived);
                                }
                                set
                                {
                                    SetListboxChecked(FrmSpecSearch.EnumFitMeasure.colDerived, value);
                                }
                            }

                            /// <summary>
                            /// Returns false when either the search form or the options form is
                            /// unavailable, so false does not always mean unchecked.
                            /// </summary>
                            static bool GetListboxChecked(FrmSpecSearch.EnumFitMeasure fitMeasureNumber)
                            {
                                // The search form is checked first even though only the options
                                // form's list is read, so nothing is read from the options list
                                // once the search window is gone.
                                FrmSpecSearch frmSpecSearch = FrmSpecSearch.DefInstance;
                                if (MControls.Unavailable(frmSpecSearch))
                                    return false;

                                FrmOptions f = FrmOptions.DefInstance;
                                if (MControls.Unavailable(f))
                                    return false;

                                // EnumFitMeasure values start at 1 and list items start at 0, so
                                // measure n reads item n - 1. For example, a value of 3 reads item
                                // 2.
                                return f.List1.GetItemChecked((int)fitMeasureNumber - 1);
                            }

                            /// <summary>
                            /// Does nothing when either form is unavailable, so the caller gets no
                            /// sign that the setting was not applied.
                            /// </summary>
                            static void SetListboxChecked(FrmSpecSearch.EnumFitMeasure fitMeasureNumber, bool value)
                            {
                                // Same two availability checks as GetListboxChecked, in the same
                                // order, before anything is written.
                                FrmSpecSearch frmSpecSearch = FrmSpecSearch.DefInstance;
                                if (MControls.Unavailable(frmSpecSearch))
                                    return;

                                FrmOptions f = FrmOptions.DefInstance;
                                if (MControls.Unavailable(f))
                                    return;

                                // Uses the same n - 1 mapping as GetListboxChecked.
                                f.List1.SetItemChecked((int)fitMeasureNumber - 1, value);
                            }
                        }
                    }
                    /// <summary>
                    /// Settings on the next-search tab: two numeric limits, the saturated checkbox,
                    /// four null-model checkboxes and the algorithm radio buttons.
                    /// </summary>
                    public class NextSearch
                    {
                        public static void Show()
                        {
                            if (MControls.Unavailable(FrmOptions.DefInstance))
                                return;
                            MTabControl.Show(FrmOptions.DefInstance.tabNextSearch);
                        }

                        /// <summary>
                        /// The value passes through MNumericUpDown as an int. This code applies no
                        /// range of its own, so any limit comes from the control.
                        /// </summary>
                        public static int UseNoMoreThanOptionalParameters
                        {
                            get
                            {
                                return MNumericUpDown.GetValue(FrmOptions.DefInstance.NumericUpDownMaxOptional);
                            }
                            set
                            {
                                MNumericUpDown.SetValue(FrmOptions.DefInstance.NumericUpDownMaxOptional, value);
                            }
                        }
                        /// <summary>
                        /// The name is spelled Reitain; scripts must call it as written.
                        /// </summary>
                        public static int ReitainOnlyTheBestModels
                        {
                            get
                            {
                                return MNumericUpDown.GetValue(FrmOptions.DefInstance.NumericUpDownNBest);
                            }
                            set
                            {
                                MNumericUpDown.SetValue(FrmOptions.DefInstance.NumericUpDownNBest, value);
                            }
                        }
                        /// <summary>
                        /// Backed by chkSaturated. Here the getter comes first, the reverse of the
                        /// CurrentResults properties, which makes no difference.
                        /// </summary>
                        public static bool Saturated
                        {
                            get
                            {
                                return MCheckBox.Value(FrmOptions.DefInstance.chkSaturated);
                            }
                            set
                            {
                                MCheckBox.SetCheckBox(FrmOptions.DefInstance.chkSaturated, value);
                            }
                        }
                        /// <summary>
                        /// Null1 to Null4 each wrap their own checkbox, chkNull1 to chkNull4, so a
                        /// script can set them independently of one another.
                        /// </summary>
                        public static bool Null1
                        {
                            get
                            {
                                return MCheckBox.Value(FrmOptions.DefInstance.chkNull1);
                            }
                            set
                            {
                                MCheckBox.SetCheckBox(FrmOptions.DefInstance.chkNull1, value);
                            }
                        }
                        public static bool Null2
                        {
                            get
                            {
                                return MCheckBox.Value(FrmOptions.DefInstance.chkNull2);
                            }
                            set
                            {
                                MCheckBox.SetCheckBox(FrmOptions.DefInstance.chkNull2, value);
                            }
                        }
                        public static bool Null3
                        {
                            get
                            {
                                return MCheckBox.Value(FrmOptions.DefInstance.chkNull3);
                            }
                            set
                            {
                                MCheckBox.SetCheckBox(FrmOptions.DefInstance.chkNull3, value);
                            }
                        }
                        public static bool Null4
                        {
                            get
                            {
                                return MCheckBox.Value(FrmOptions.DefInstance.chkNull4);
                            }
                            set
                            {
                                MCheckBox.SetCheckBox(FrmOptions.DefInstance.chkNull4, value);
                            }
                        }
                        /// <summary>
                        /// AllSubsets, Stepwise, Forward and Backward wrap the four
                        /// _OptionAlgorithm radio buttons.
                        /// </summary>
                        public class AllSubsets
                        {
                            public static void Pick()
                            {
                                MRadioButton.PickRadioButton(FrmOptions.DefInstance._OptionAlgorithm_allsubsets);
                            }

                            public static bool IsPicked()
                            {
                                return MRadioButton.RadioButtonIsPicked(FrmOptions.DefInstance._OptionAlgorithm_allsubsets);
                            }
                        }

                        public class Stepwise
                        {
                            /// <summary>
                            /// Named Picked rather than Pick, unlike most sibling classes; scripts
                            /// must call it by this name.
                            /// </summary>
                            public static void Picked()
                            {
                                MRadioButton.PickRadioButton(FrmOptions.DefInstance._OptionAlgorithm_stepwise);
                            }

                            public static bool IsPicked()
                            {
                                return MRadioButton.RadioButtonIsPicked(FrmOptions.DefInstance._OptionAlgorithm_stepwise);
                            }
                        }

                        /// <summary>
                        /// Also named Picked, like Stepwise, so scripts call Forward.Picked rather
                        /// than Forward.Pick.
                        /// </summary>
                        public class Forward
                        {
                            public static void Picked()
                            {
                                MRadioButton.PickRadioButton(FrmOptions.DefInstance._OptionAlgorithm_forward);
                            }

                            public static bool IsPicked()
                            {
                                return MRadioButton.RadioButtonIsPicked(FrmOptions.DefInstance._OptionAlgorithm_forward);
                            }
                        }

                        /// <summary>
                        /// Uses the Pick name again, like AllSubsets.
                        /// </summary>
                        public class Backward
                        {
                            public static void Pick()
                            {
                                MRadioButton.PickRadioButton(FrmOptions.DefInstance._OptionAlgorithm_backward);
                            }

                            public static bool IsPicked()
                            {
                                return MRadioButton.RadioButtonIsPicked(FrmOptions.DefInstance._OptionAlgorithm_backward);
                            }
                        }
                    }
                    /// <summary>
                    /// The appearance tab. Its nested classes each push one button through
                    /// MButton.Push, and none of them take a value, so any choice made in a dialog
                    /// that opens is left to the user.
                    /// </summary>
                    public class Appearance
                    {
                        public static void Show()
                        {
                            if (MControls.Unavailable(FrmOptions.DefInstance))
                                return;
                            MTabControl.Show(FrmOptions.DefInstance.tabAppearance);
                        }

                        /// <summary>
                        /// Pushes cmdFont on the options form.
                        /// </summary>
                        public class Font
                        {
                            public static void Push()
                            {
                                MButton.Push(FrmOptions.DefInstance.cmdFont);
                            }
                        }

                        /// <summary>
                        /// Pushes cmdForecolor; the class name and the control name differ.
                        /// </summary>
                        public class TextColor
                        {
                            public static void Push()
                            {
                                MButton.Push(FrmOptions.DefInstance.cmdForecolor);
                            }
                        }

                        /// <summary>
                        /// Pushes cmdBackcolor.
                        /// </summary>
                        public class BackgroundColor
                        {
                            public static void Push()
                            {
                                MButton.Push(FrmOptions.DefInstance.cmdBackcolor);
                            }
                        }

                        /// <summary>
                        /// Pushes cmdLineColor.
                        /// </summary>
                        public class LineColor
                        {
                            public static void Push()
                            {
                                MButton.Push(FrmOptions.DefInstance.cmdLineColor);
                            }
                        }
                    }
                }
                /// <summary>
                /// The plot window of the search. Show toggles toolPlot on the search form, while
                /// the other members act on FrmPlot.DefInstance through PlotClickTool or its radio
                /// buttons.
                /// </summary>
                public class Plot
                {
                    public static void Show()
                    {
                        ClickTool("toolPlot");
                    }
                    /// <summary>
                    /// Closes FrmPlot directly. Unlike HideAfterSaving there is no HowClosed value
                    /// to set first, and the call returns quietly when the form is unavailable.
                    /// </summary>
                    public static void Hide()
                    {
                        FrmPlot f;
                        f = FrmPlot.DefInstance;
                        if (MControls.Unavailable(f)) return;
                        f.Close();
                    }
                    /// <summary>
                    /// Uses PlotClickTool, so toolCopy is looked up in the plot form's toolbar, not
                    /// the search form's, even though the key string is the same.
                    /// </summary>
                    public static void CopyToClipboard()
                    {
                        PlotClickTool("toolCopy");
                    }
                    /// <summary>
                    /// Unlike SpecificationSearch.Print there is no dialog flag and no exception
                    /// handling here.
                    /// </summary>
                    public static void Print()
                    {
                        PlotClickTool("toolPrint");
                    }
                    /// <summary>
                    /// Toggles toolPreview on the plot form.
                    /// </summary>
                    public static void PrintPreview()
                    {
                        PlotClickTool("toolPreview");
                    }
                    /// <summary>
                    /// Same keys as the search form's About and Help wrappers, but pressed on the
                    /// plot form's toolbar.
                    /// </summary>
                    public static void AboutThisProgram()
                    {
                        PlotClickTool("toolHelpAbout");
                    }
                    public static void Help()
                    {
                        PlotClickTool("toolHelpContents");
                    }
                    /// <summary>
                    /// Same toggle behavior as ClickTool, but it acts on the plot form's toolbar.
                    /// </summary>
                    static void PlotClickTool(string Key)
                    {
                        FrmPlot f;
                        Infragistics.Win.UltraWinToolbars.StateButtonTool tool;
                        f = FrmPlot.DefInstance;
                        if (MControls.Unavailable(f)) return;

#pragma warning disable CA1416 // Validate platform compatibility
                        // Same cast rule as ClickTool: Key must name a StateButtonTool in the plot
                        // form's UBar1.
                        tool = (Infragistics.Win.UltraWinToolbars.StateButtonTool)(f.UBar1.Tools)[Key];
#pragma warning restore CA1416 // Validate platform compatibility
                        tool.Checked = !tool.Checked;
                    }
                    /// <summary>
                    /// Scatter, BestFit and Scree wrap the RadioPlot_ buttons; C through COverDf
                    /// wrap the RadioFit_ buttons.
                    /// </summary>
                    public class Scatter
                    {
                        public static void Pick()
                        {
                            // Reads FrmPlot.DefInstance without the availability check that
                            // PlotClickTool makes.
                            MRadioButton.PickRadioButton(FrmPlot.DefInstance.RadioPlot_Scatter);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(FrmPlot.DefInstance.RadioPlot_Scatter);
                        }
                    }

                    /// <summary>
                    /// Wraps RadioPlot_BestFit.
                    /// </summary>
                    public class BestFit
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(FrmPlot.DefInstance.RadioPlot_BestFit);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(FrmPlot.DefInstance.RadioPlot_BestFit);
                        }
                    }

                    /// <summary>
                    /// Wraps RadioPlot_Scree.
                    /// </summary>
                    public class Scree
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(FrmPlot.DefInstance.RadioPlot_Scree);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(FrmPlot.DefInstance.RadioPlot_Scree);
                        }
                    }

                    /// <summary>
                    /// C maps to RadioFit_CMin, the same measure that Display.C maps to colCMin.
                    /// </summary>
                    public class C
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(FrmPlot.DefInstance.RadioFit_CMin);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(FrmPlot.DefInstance.RadioFit_CMin);
                        }
                    }

                    /// <summary>
                    /// CMinusDf maps to RadioFit_Difference.
                    /// </summary>
                    public class CMinusDf
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(FrmPlot.DefInstance.RadioFit_Difference);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(FrmPlot.DefInstance.RadioFit_Difference);
                        }
                    }

                    /// <summary>
                    /// Wraps RadioFit_AIC.
                    /// </summary>
                    public class AIC
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(FrmPlot.DefInstance.RadioFit_AIC);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(FrmPlot.DefInstance.RadioFit_AIC);
                        }
                    }

                    /// <summary>
                    /// Wraps RadioFit_BCC.
                    /// </summary>
                    public class BCC
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(FrmPlot.DefInstance.RadioFit_BCC);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(FrmPlot.DefInstance.RadioFit_BCC);
                        }
                    }

                    /// <summary>
                    /// Wraps RadioFit_BIC.
                    /// </summary>
                    public class BIC
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(FrmPlot.DefInstance.RadioFit_BIC);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(FrmPlot.DefInstance.RadioFit_BIC);
                        }
                    }

                    /// <summary>
                    /// COverDf maps to RadioFit_Ratio.
                    /// </summary>
                    public class COverDf
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(FrmPlot.DefInstance.RadioFit_Ratio);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(FrmPlot.DefInstance.RadioFit_Ratio);
                        }
                    }
                }
            }

            /// <summary>
            /// The multiple-group analysis dialog. Show executes the command, and the Model classes
            /// reach the form through ModAcrossGroup.GetMultipleGroupMainForm on each access rather
            /// than through a stored field.
            /// </summary>
            public class MultipleGroupAnalysis
            {
                public static void Show()
                {
                    Pd.MStart();
                    MODULE2.Button_execute(ADRAW.Cmd.MultipleGroupAnalysis);
                }
                public class Model1
                {
                    /// <summary>
                    /// Each Model class wraps one checkbox on the multiple-group form. Model1 uses
                    /// _Check1_0 and _Check1_1, Model2 uses _Check1_8, and Model3 uses _Check1_16.
                    /// </summary>
                    public static bool MeasurementWeights
                    {
                        set
                        {
                            // The form is fetched again on each get and set, so these properties
                            // act on whichever form instance GetMultipleGroupMainForm returns at
                            // that moment.
                            MCheckBox.SetCheckBox(ModAcrossGroup.GetMultipleGroupMainForm()._Check1_0, value);
                        }
                        get
                        {
                            return MCheckBox.Value(ModAcrossGroup.GetMultipleGroupMainForm()._Check1_0);
                        }
                    }

                    /// <summary>
                    /// Of the three Model classes, Model1 is the one with an intercepts property,
                    /// on _Check1_1.
                    /// </summary>
                    public static bool MeasurementIntercepts
                    {
                        set
                        {
                            MCheckBox.SetCheckBox(ModAcrossGroup.GetMultipleGroupMainForm()._Check1_1, value);
                        }
                        get
                        {
                            return MCheckBox.Value(ModAcrossGroup.GetMultipleGroupMainForm()._Check1_1);
                        }
                    }
                }
                public class Model2
                {
                    /// <summary>
                    /// Model2's weights box is _Check1_8, eight positions after Model1's _Check1_0,
                    /// and Model3's is _Check1_16, eight further on.
                    /// </summary>
                    public static bool MeasurementWeights
                    {
                        set
                        {
                            MCheckBox.SetCheckBox(ModAcrossGroup.GetMultipleGroupMainForm()._Check1_8, value);
                        }
                        get
                        {
                            return MCheckBox.Value(ModAcrossGroup.GetMultipleGroupMainForm()._Check1_8);
                        }
                    }
                }
                public class Model3
                {
                    public static bool MeasurementWeights
                    {
                        set
                        {
                            MCheckBox.SetCheckBox(ModAcrossGroup.GetMultipleGroupMainForm()._Check1_16, value);
                        }
                        get
                        {
                            return MCheckBox.Value(ModAcrossGroup.GetMultipleGroupMainForm()._Check1_16);
                        }
                    }
                }
            }
            /// <summary>
            /// Opens Bayesian estimation through MODULE2.Button_execute; there is no Hide.
            /// </summary>
            public class BayesianEstimation
            {
                public static void Show()
                {
                    Pd.MStart();
                    MODULE2.Button_execute(ADRAW.Cmd.Bayesian);
                }
            }
            /// <summary>
            /// Opens data imputation the same way as BayesianEstimation.
            /// </summary>
            public class DataImputation
            {
                public static void Show()
                {
                    Pd.MStart();
                    MODULE2.Button_execute(ADRAW.Cmd.Imputation);
                }
            }
        }
        /// <summary>
        /// Drawing and view commands for the path diagram. The drawing methods call
        /// Pd.MStartInputOnly, select a tool, and then drag or click at diagram coordinates; a
        /// returned PDElement is read from ADRAW.qq right after the drag. The zoom, scroll and
        /// refresh commands call Pd.MStart instead.
        /// </summary>
        public class Diagram
        {
            /// <summary>
            /// x and y give the centre of the new box, and width and height give its full size.
            /// </summary>
            public static PDElement DrawObserved(double x, double y, double width, double height)
            {
                Pd.MStartInputOnly();

                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Observed);
                // If either size is zero, only the drawing tool is selected and null is returned,
                // so the caller can draw by hand.
                if (width != 0 && height != 0)
                {
                    // Converts centre and size into opposite corners. For example, x=3, y=2,
                    // width=1, height=0.5 drags from (2.5, 1.75) to (3.5, 2.25).
                    double x1 = width / 2;
                    double Y1 = height / 2;

                    // With positive sizes the drag runs from the smaller corner to the larger. A
                    // negative size reverses it: x=0, width=-2 gives x1=-1 and a drag from x=1 to
                    // x=-1.
                    Pd.DragMouse(x - x1, y - Y1, x + x1, y + Y1);
                    // The new object is read from qq at the position equal to the object count, so
                    // this assumes the drag appended exactly one object.
                    return ADRAW.qq[(ADRAW.Objects).Count];
                }
                else
                    return null;
            }
            public static PDElement DrawObserved()
            {
                Pd.MStartInputOnly();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Observed);

                // Only selects the tool; there is no element yet, so it returns null.
                return null;
            }
            /// <summary>
            /// Same centre-and-size rule as DrawObserved, using the unobserved-variable tool. For
            /// example, x=4, y=4, width=2, height=1 drags from (3, 3.5) to (5, 4.5).
            /// </summary>
            public static PDElement DrawUnobserved(double x, double y, double width, double height)
            {
                Pd.MStartInputOnly();

                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Unobserved);
                if (width != 0 && height != 0)
                {
                    double width1 = width / 2;
                    double height1 = height / 2;

                    Pd.DragMouse(x - width1, y - height1, x + width1, y + height1);
                    // Same lookup as DrawObserved; the newest object is taken to sit at the index
                    // equal to the count.
                    return ADRAW.qq[(ADRAW.Objects).Count];
                }
                else
                    return null;
            }
            /// <summary>
            /// No-argument form: it selects the tool and returns null, leaving the shape to be
            /// drawn by a later drag.
            /// </summary>
            public static PDElement DrawUnobserved()
            {
                Pd.MStartInputOnly();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Unobserved);
                return null;
            }
            /// <summary>
            /// Resolves both element numbers first, in argument order, then draws through the
            /// PDElement overload.
            /// </summary>
            public static PDElement DrawPath(int elementNumber1, int elementNumber2)
            {
                return DrawPath(Pd.GetPDElement(elementNumber1), Pd.GetPDElement(elementNumber2));
            }
            /// <summary>
            /// Variable names are resolved the same way, and the first name becomes the first
            /// element passed on.
            /// </summary>
            public static PDElement DrawPath(string variableName1, string variableName2)
            {
                return DrawPath(Pd.GetPDElement(variableName1), Pd.GetPDElement(variableName2));
            }
            /// <summary>
            /// Draws from the reference point of element 1 to that of element 2, so the arrow
            /// points from the first element to the second.
            /// </summary>
            public static PDElement DrawPath(PDElement theElement1, PDElement theElement2)
            {
                // The variables are set to zero first because C# requires a ref argument to be
                // assigned before the call.
                double X1 = 0;
                double Y1 = 0;
                double X2 = 0;
                double Y2 = 0;

                Pd.GetXYFromElement(theElement1, ref X1, ref Y1);
                Pd.GetXYFromElement(theElement2, ref X2, ref Y2);

                return DrawPath(X1, Y1, X2, Y2);
            }
            /// <summary>
            /// Unlike DrawObserved there is no zero check: the drag happens even when both points
            /// are equal.
            /// </summary>
            public static PDElement DrawPath(double x1, double y1, double x2, double y2)
            {
                DrawPath();
                Pd.DragMouse(x1, y1, x2, y2);
                // The path created by the drag is taken to be the last object, at the index equal
                // to the count.
                return ADRAW.qq[(ADRAW.Objects).Count];
            }
            /// <summary>
            /// Returns null because it only selects the tool; the coordinate overloads return the
            /// new path.
            /// </summary>
            public static PDElement DrawPath()
            {
                Pd.MStartInputOnly();

                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Path);
                return null;
            }
            /// <summary>
            /// Resolves both numbers and passes them to the PDElement overload, which decides the
            /// endpoint order.
            /// </summary>
            public static PDElement DrawCovariance(int elementNumber1, int elementNumber2)
            {
                return DrawCovariance(Pd.GetPDElement(elementNumber1), Pd.GetPDElement(elementNumber2));
            }
            /// <summary>
            /// Name-based form of the same call.
            /// </summary>
            public static PDElement DrawCovariance(string variableName1, string variableName2)
            {
                return DrawCovariance(Pd.GetPDElement(variableName1), Pd.GetPDElement(variableName2));
            }
            /// <summary>
            /// The covariance is drawn by Pd.Cov with its endpoints in an order set by their angle
            /// around the page centre. Swapping the arguments gives the same order.
            /// </summary>
            public static PDElement DrawCovariance(PDElement theElement1, PDElement theElement2)
            {
                // SenseOfCovarianceIsWrong picks one of two orders. For elements A and B where it
                // returns true, the call becomes Pd.Cov(B, A).
                if (SenseOfCovarianceIsWrong(theElement1, theElement2))
                    return Pd.Cov(theElement2, theElement1);
                else
                    return Pd.Cov(theElement1, theElement2);
            }
            /// <summary>
            /// The drag direction is chosen from the angular order of the two points around a page
            /// centre.
            /// </summary>
            public static PDElement DrawCovariance(double x1, double y1, double x2, double y2)
            {
                DrawCovariance();
                // X0 and Y0 are half the page extent in each direction, taken from the ADRAW page
                // edges. For example, page_left=0 and page_right=8 give X0=4.
                double X0 = (ADRAW.page_right - ADRAW.page_left) / 2;
                double Y0 = (ADRAW.page_bottom - ADRAW.page_top) / 2;
                // A is the angle of point 1 minus the angle of point 2, as seen from (X0, Y0).
                double A = Module1e.Pp_angle(X0, Y0, x1, y1) - Module1e.Pp_angle(X0, Y0, x2, y2);
                // Shifts A into the range 0 to 2π, using 6.28318 as an approximation of 2π.
                if (A < 0)
                    A += 6.28318;
                // If A is under about π, the drag runs from point 1 to point 2; otherwise the
                // endpoints are swapped. For example, A = -1 becomes 5.28318, so the drag goes
                // from point 2 to point 1.
                if (A < 3.14159)
                    Pd.DragMouse(x1, y1, x2, y2);
                else
                    Pd.DragMouse(x2, y2, x1, y1);

                // The object is read at the count index whichever way the drag ran.
                return ADRAW.qq[(ADRAW.Objects).Count];
            }
            /// <summary>
            /// True when e1 lies less than about π radians counter-angle from e2 around the page
            /// centre. In that case the caller swaps the pair.
            /// </summary>
            static bool SenseOfCovarianceIsWrong(PDElement e1, PDElement e2)
            {
                // The page centre is the midpoint of the page edges, converted from inches to
                // pixels so it matches OriginX and OriginY.
                double x0 = MODULE2.PixelsFromInches(ADRAW.page_right + ADRAW.page_left) / 2;
                double y0 = MODULE2.PixelsFromInches(ADRAW.page_bottom + ADRAW.page_top) / 2;
                double a = Module1e.Pp_angle(x0, y0, e1.OriginX, e1.OriginY) - Module1e.Pp_angle(x0, y0, e2.OriginX, e2.OriginY);
                // Same normalisation to the range 0 to 2π as in DrawCovariance.
                if (a < 0)
                    a = a + 6.28318;
                // For example, angles of 0.5 and 2.0 give a = -1.5, which shifts to 4.78318, so
                // the result is false and the order is kept.
                return a < 3.14159;
            }
            /// <summary>
            /// Passes 4 to MStartInputOnly, unlike the other drawing tools, which call it with no
            /// argument.
            /// </summary>
            public static PDElement DrawCovariance()
            {
                Pd.MStartInputOnly(4);

                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Covar);
                return null;
            }

            /// <summary>
            /// Resolves the number and passes it on. There is no name overload for captions, unlike
            /// DrawIndicatorVariable and DrawUniqueVariable.
            /// </summary>
            public static void FigureCaption(int elementNumber)
            {
                FigureCaption(Pd.GetPDElement(elementNumber));
            }
            /// <summary>
            /// The caption tool is selected first, then the click is aimed at the element passed
            /// in.
            /// </summary>
            public static void FigureCaption(PDElement theElement)
            {
                FigureCaption();
                Pd.ClickMouse(theElement);
            }
            /// <summary>
            /// Only selects the caption tool; the next click on the diagram decides where it
            /// applies.
            /// </summary>
            public static void FigureCaption()
            {
                Pd.MStartInputOnly();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Title);
            }
            /// <summary>
            /// Resolves the number to an element and passes it to the PDElement overload.
            /// </summary>
            public static void DrawIndicatorVariable(int elementNumber)
            {
                DrawIndicatorVariable(Pd.GetPDElement(elementNumber));
            }
            public static void DrawIndicatorVariable(string variableName)
            {
                DrawIndicatorVariable(Pd.GetPDElement(variableName));
            }
            /// <summary>
            /// The indicator tool is selected, then the element is clicked. Nothing is returned, so
            /// a script that needs the new indicator has to find it another way.
            /// </summary>
            public static void DrawIndicatorVariable(PDElement theElement)
            {
                DrawIndicatorVariable();
                Pd.ClickMouse(theElement);
            }
            public static void DrawIndicatorVariable()
            {
                Pd.MStartInputOnly();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Indicator);
            }
            /// <summary>
            /// Same pattern as DrawIndicatorVariable, using the unique-variable tool.
            /// </summary>
            public static void DrawUniqueVariable(int elementNumber)
            {
                DrawUniqueVariable(Pd.GetPDElement(elementNumber));
            }
            public static void DrawUniqueVariable(string variableName)
            {
                DrawUniqueVariable(Pd.GetPDElement(variableName));
            }
            /// <summary>
            /// Selects the unique-variable tool, then clicks the element. As with the indicator,
            /// nothing is returned.
            /// </summary>
            public static void DrawUniqueVariable(PDElement theElement)
            {
                DrawUniqueVariable();
                Pd.ClickMouse(theElement);
            }
            public static void DrawUniqueVariable()
            {
                Pd.MStartInputOnly();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Unique);
            }
            /// <summary>
            /// The zoom tool is selected, then the rectangle from (x1, y1) to (x2, y2) is dragged
            /// with DragMouse, not the one-step drag that Scroll uses.
            /// </summary>
            public static void Zoom(double x1, double y1, double x2, double y2)
            {
                Zoom();
                Pd.DragMouse(x1, y1, x2, y2);
            }
            public static void Zoom()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Zoom);
            }
            /// <summary>
            /// A plain command with no coordinates, so no drag follows.
            /// </summary>
            public static void ZoomIn()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.ZoomIn);
            }
            /// <summary>
            /// Same form as ZoomIn, using the ZoomOut command.
            /// </summary>
            public static void ZoomOut()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.ZoomOut);
            }
            /// <summary>
            /// Presses ZoomPage, with no coordinates.
            /// </summary>
            public static void ZoomPage()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.ZoomPage);
            }
            /// <summary>
            /// The scroll is a one-step drag from (0, 0) to (x, Y), so x and Y act as an offset,
            /// not as a position.
            /// </summary>
            public static void Scroll(double x, double Y)
            {
                Scroll();
                // For example, Scroll(1, -0.5) drags from (0, 0) to (1, -0.5) in one step.
                Pd.DragMouseOneStep(0, 0, x, Y);
            }
            public static void Scroll()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Scroll);
            }
            /// <summary>
            /// Presses the Magnifier command; the magnification is set through
            /// InterfaceProperties.Accessibility.
            /// </summary>
            public static void Loupe()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Magnifier);
            }
            /// <summary>
            /// Presses the Refresh command.
            /// </summary>
            public static void RedrawDiagram()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Refresh);
            }
        }
        /// <summary>
        /// Editing commands. Plain ones press a command after Pd.MStart. Element overloads resolve
        /// a number or variable name, select the tool, then click or drag the element.
        /// Erase_(PDElement) and DragProperties with elements work more directly.
        /// </summary>
        public class Edit
        {
            public static void Undo()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Undo);
            }
            public static void Redo()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Redo);
            }
            /// <summary>
            /// Presses the Clipboard command. ADRAW.Cmd.Copy is pressed by Duplicate, not here.
            /// </summary>
            public static void Copy()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Clipboard);
            }
            public static void Paste()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Paste);
            }
            /// <summary>
            /// Resolves the number and selects through the PDElement overload. Scripts call the
            /// method with its trailing underscore.
            /// </summary>
            public static void Select_(int elementNumber)
            {
                Select_(Pd.GetPDElement(elementNumber));
            }
            public static void Select_(string variableName)
            {
                Select_(Pd.GetPDElement(variableName));
            }
            /// <summary>
            /// Here the tool is selected with MStart, not MStartInputOnly, before the element is
            /// clicked.
            /// </summary>
            public static void Select_(PDElement theElement)
            {
                Select_();
                Pd.ClickMouse(theElement);
            }
            public static void Select_()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Select_c);
            }
            /// <summary>
            /// Presses SelectAll; it takes no element.
            /// </summary>
            public static void SelectAll()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.SelectAll);
            }
            /// <summary>
            /// Presses DeselectAll, the opposite of SelectAll.
            /// </summary>
            public static void DeselectAll()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.DeselectAll);
            }
            /// <summary>
            /// Presses Link with no element; what it links is left to the command.
            /// </summary>
            public static void Link()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Link);
            }
            /// <summary>
            /// x2 and y2 are the drop point. The start point comes from the element in the
            /// PDElement overload.
            /// </summary>
            public static void Move(int elementNumber, double x2, double y2)
            {
                Move(Pd.GetPDElement(elementNumber), x2, y2);
            }
            public static void Move(string variableName, double x2, double y2)
            {
                Move(Pd.GetPDElement(variableName), x2, y2);
            }
            /// <summary>
            /// Selects the Move tool first; the drag then moves theElement to (x2, y2).
            /// </summary>
            public static void Move(PDElement theElement, double x2, double y2)
            {
                Move();
                // DragMouse has an overload that takes a PDElement as its start, so no coordinates
                // are read here the way DrawPath reads them.
                Pd.DragMouse(theElement, x2, y2);
            }
            /// <summary>
            /// Uses MStartInputOnly because a drag follows in the element overloads.
            /// </summary>
            public static void Move()
            {
                Pd.MStartInputOnly();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Move);
            }
            /// <summary>
            /// Resolves the number; x2 and y2 are where the copy is dropped.
            /// </summary>
            public static void Duplicate(int elementNumber, double x2, double y2)
            {
                Duplicate(Pd.GetPDElement(elementNumber), x2, y2);
            }
            public static void Duplicate(string variableName, double x2, double y2)
            {
                Duplicate(Pd.GetPDElement(variableName), x2, y2);
            }
            /// <summary>
            /// Works like Move, but with the duplicate tool, so the copy ends at (x2, y2) and the
            /// original stays in place.
            /// </summary>
            public static void Duplicate(PDElement theElement, double x2, double y2)
            {
                Duplicate();
                Pd.DragMouse(theElement, x2, y2);
            }
            /// <summary>
            /// Presses ADRAW.Cmd.Copy, not a command named Duplicate, while Edit.Copy presses
            /// ADRAW.Cmd.Clipboard.
            /// </summary>
            public static void Duplicate()
            {
                Pd.MStartInputOnly();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Copy);
            }
            /// <summary>
            /// The number is resolved to an element, which the PDElement overload deletes directly.
            /// </summary>
            public static void Erase_(int elementNumber)
            {
                Erase_(Pd.GetPDElement(elementNumber));
            }
            public static void Erase_(string variableName)
            {
                Erase_(Pd.GetPDElement(variableName));
            }
            /// <summary>
            /// Deletes the element directly instead of clicking with the erase tool, so no session
            /// is started here. A null element throws.
            /// </summary>
            public static void Erase_(PDElement theElement)
            {
                theElement.Delete_object();
            }
            /// <summary>
            /// This no-argument form is the one that selects the erase tool; the element forms
            /// delete without it.
            /// </summary>
            public static void Erase_()
            {
                Pd.MStartInputOnly();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Erase_c);
            }
            /// <summary>
            /// Presses MoveP with no element; the parameter to move is chosen on the diagram
            /// afterwards.
            /// </summary>
            public static void MoveParameter()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.MoveP);
            }
            /// <summary>
            /// Resolves the number and reflects through the PDElement overload.
            /// </summary>
            public static void Reflect(int elementNumber)
            {
                Reflect(Pd.GetPDElement(elementNumber));
            }
            public static void Reflect(string variableName)
            {
                Reflect(Pd.GetPDElement(variableName));
            }
            /// <summary>
            /// The reflect tool is selected with MStart, then the element is clicked.
            /// </summary>
            public static void Reflect(PDElement theElement)
            {
                Reflect();
                Pd.ClickMouse(theElement);
            }
            public static void Reflect()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Reflect);
            }
            /// <summary>
            /// Resolves the number and rotates through the PDElement overload.
            /// </summary>
            public static void Rotate(int elementNumber)
            {
                Rotate(Pd.GetPDElement(elementNumber));
            }
            public static void Rotate(string variableName)
            {
                Rotate(Pd.GetPDElement(variableName));
            }
            /// <summary>
            /// Same pattern as Reflect, using the Rotate command.
            /// </summary>
            public static void Rotate(PDElement theElement)
            {
                Rotate();
                Pd.ClickMouse(theElement);
            }
            public static void Rotate()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Rotate);
            }
            /// <summary>
            /// Takes no element, so it presses the Shape command and leaves any further input to
            /// the user.
            /// </summary>
            public static void ShapeOfObject()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Shape);
            }
            /// <summary>
            /// Presses SpaceH; SpaceVertically presses SpaceV in the same way.
            /// </summary>
            public static void SpaceHorizontally()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.SpaceH);
            }
            public static void SpaceVertically()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.SpaceV);
            }

            /// <summary>
            /// Sets the checkbox to exactly Checked or Unchecked, never to Indeterminate.
            /// </summary>
            static void ConditionalCheck(bool P1, CheckBox cBox)
            {
                if (P1)
                    cBox.CheckState = System.Windows.Forms.CheckState.Checked;
                else
                    cBox.CheckState = System.Windows.Forms.CheckState.Unchecked;
            }

            /// <summary>
            /// Every option defaults to false, so any property not named is left out of the drag.
            /// </summary>
            public static void DragProperties(PDElement theElement1, PDElement theElement2,
                bool height = false, bool width = false, bool x = false, bool y = false,
                bool nameOrCaption = false, bool parameterConstraints = false, bool parameterPosition = false, bool font = false,
                bool parameterFont = false, bool penwidth = false, bool curvature = false, bool colors = false, bool visibility = false)
            {
                // The tool and checkbox states are set first, so they are in effect when the
                // properties are copied.
                DragProperties();
                // The thirteen option flags map in parameter order to thirteen checkboxes on
                // ADRAW.DragPropertiesForm. For example, DragProperties(a, b, height: true) leaves
                // only chkHeight checked when the copy runs.
                ConditionalCheck(height, ADRAW.DragPropertiesForm.chkHeight);
                ConditionalCheck(width, ADRAW.DragPropertiesForm.chkWidth);
                ConditionalCheck(x, ADRAW.DragPropertiesForm.chkXCoordinate);
                ConditionalCheck(y, ADRAW.DragPropertiesForm.chkYCoordinate);
                ConditionalCheck(nameOrCaption, ADRAW.DragPropertiesForm.chkName);
                ConditionalCheck(parameterConstraints, ADRAW.DragPropertiesForm.chkParameterConstraints);
                ConditionalCheck(parameterPosition, ADRAW.DragPropertiesForm.chkParameterPosition);
                ConditionalCheck(font, ADRAW.DragPropertiesForm.chkFont);
                ConditionalCheck(parameterFont, ADRAW.DragPropertiesForm.chkParameterFont);
                ConditionalCheck(penwidth, ADRAW.DragPropertiesForm.chkPenwidth);
                ConditionalCheck(curvature, ADRAW.DragPropertiesForm.chkCurvature);
                ConditionalCheck(colors, ADRAW.DragPropertiesForm.chkColors);
                ConditionalCheck(visibility, ADRAW.DragPropertiesForm.chkVisibility);
                // If either element is null, the call ends with the tool selected and the boxes
                // set, and nothing is copied.
                if (theElement1 != null && theElement2 != null)
                {
                    // Saves state before copying, so one Undo reverses the copy.
                    MODULE1.SaveDo(); // for Undo purposes

                    // Arguments are passed as element 2 and then element 1, the reverse of this
                    // method's parameter order.
                    MPicturePD.DragPropertiesForOneElement(
                        Pd.GetPDElement(theElement2),
                        Pd.GetPDElement(theElement1));
                }
            }
            /// <summary>
            /// The flags are passed on unchanged and in the same order once both numbers are
            /// resolved.
            /// </summary>
            public static void DragProperties(int elementNumber1, int elementNumber2,
                bool height = false, bool width = false, bool x = false, bool y = false,
                bool nameOrCaption = false, bool parameterConstraints = false, bool parameterPosition = false, bool font = false,
                bool parameterFont = false, bool penwidth = false, bool curvature = false, bool colors = false, bool visibility = false)
            {
                DragProperties(Pd.GetPDElement(elementNumber1), Pd.GetPDElement(elementNumber2), height, width, x, y, nameOrCaption, parameterConstraints, parameterPosition, font,
                parameterFont, penwidth, curvature, colors, visibility);
            }
            /// <summary>
            /// Name-based form; it passes all thirteen flags on in order.
            /// </summary>
            public static void DragProperties(string variableName1, string variableName2,
                bool height = false, bool width = false, bool x = false, bool y = false,
                bool nameOrCaption = false, bool parameterConstraints = false, bool parameterPosition = false, bool font = false,
                bool parameterFont = false, bool penwidth = false, bool curvature = false, bool colors = false, bool visibility = false)
            {
                DragProperties(Pd.GetPDElement(variableName1), Pd.GetPDElement(variableName2), height, width, x, y, nameOrCaption, parameterConstraints, parameterPosition, font,
                parameterFont, penwidth, curvature, colors, visibility);
            }
            /// <summary>
            /// Selects the property-drag tool. The element overloads call this before setting the
            /// checkboxes.
            /// </summary>
            public static void DragProperties()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.PropDrag);
            }
            /// <summary>
            /// Presses PageFit.
            /// </summary>
            public static void FitToPage()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.PageFit);
            }
            /// <summary>
            /// Resolves the number and touches up through the PDElement overload.
            /// </summary>
            public static void TouchUp(int elementNumber)
            {
                TouchUp(Pd.GetPDElement(elementNumber));
            }
            public static void TouchUp(string variableName)
            {
                TouchUp(Pd.GetPDElement(variableName));
            }
            /// <summary>
            /// The Pretty command is pressed, then the element is clicked.
            /// </summary>
            public static void TouchUp(PDElement theElement)
            {
                TouchUp();
                Pd.ClickMouse(theElement);
            }
            public static void TouchUp()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Pretty);
            }
        }
        /// <summary>
        /// File operations. New_, Open and the save methods return a bool mapped from a result
        /// value, and the rest press commands. Overloads without saveOptions pass
        /// pdPromptToSaveChanges.
        /// </summary>
        public class File
        {
            /// <summary>
            /// Starts from the Normal.amt template in the templates folder. Returns false only for
            /// the DoneErr_doit result.
            /// </summary>
            public static bool New_(Pd.PDSaveChangesEnum saveOptions)
            {
                Pd.MStart();
                // Every result other than DoneErr_doit, including any other error value, counts as
                // success.
                return Module1e.NewWithTemplate(ClassLibrary1.GetPaths.Templates() + "Normal.amt", saveOptions) != MODULE1.ErrEnum.DoneErr_doit;
            }
            /// <summary>
            /// Defaults to prompting the user to save changes.
            /// </summary>
            public static bool New_()
            {
                return New_(Pd.PDSaveChangesEnum.pdPromptToSaveChanges);
            }
            /// <summary>
            /// Prompts to save changes by default, like New_().
            /// </summary>
            public static bool NewWithTemplate(string templateFileName)
            {
                return NewWithTemplate(templateFileName, Pd.PDSaveChangesEnum.pdPromptToSaveChanges);
            }
            public static bool NewWithTemplate(string templateFileName, Pd.PDSaveChangesEnum saveOptions)
            {
                // Same result rule as New_: only DoneErr_doit gives false.
                Pd.MStart();
                return Module1e.NewWithTemplate(templateFileName, saveOptions) != MODULE1.ErrEnum.DoneErr_doit;
            }
            public static bool NewWithTemplate()
            {
                // An empty name is passed through, and Module1e decides what an empty template
                // name means.
                return NewWithTemplate("");
            }
            /// <summary>
            /// Prompts to save changes by default.
            /// </summary>
            public static bool Open(string fileName)
            {
                return Open(fileName, Pd.PDSaveChangesEnum.pdPromptToSaveChanges);
            }
            public static bool Open(string fileName, Pd.PDSaveChangesEnum saveOptions)
            {
                Pd.MStart();
                // Opens with the "amw" extension. As with New_, only DoneErr_doit gives false.
                return Module1e.OldFile_Doit(fileName, "amw", true, saveOptions) != MODULE1.ErrEnum.DoneErr_doit;
            }
            /// <summary>
            /// Passes an empty file name; what is done with it is left to OldFile_Doit.
            /// </summary>
            public static bool Open()
            {
                return Open("");
            }
            /// <summary>
            /// Presses Backup.
            /// </summary>
            public static void RetrieveBackup()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Backup);
            }
            public static bool Save()
            {
                Pd.MStart();
                // Savefile_doit gets no file name here, unlike FileSaveAs in SaveAs.
                var doitRslt = MODULE1.Savefile_doit();
                // PromptRslt counts as success together with OkRslt, while CancelRslt and
                // ErrorRslt give false. Any other value also gives false.
                switch (doitRslt)
                {
                    case Module1b.ResultOkCancelError.OkRslt:
                    case Module1b.ResultOkCancelError.PromptRslt:
                        return true;
                    case Module1b.ResultOkCancelError.CancelRslt:
                    case Module1b.ResultOkCancelError.ErrorRslt:
                        return false;
                }
                return false;
            }
            public static bool SaveAs(string fileName)
            {
                Pd.MStart();
                // Uses MODULE1.FileSaveAs, with the same result mapping as Save.
                var doitRslt = MODULE1.FileSaveAs(fileName);
                switch (doitRslt)
                {
                    case Module1b.ResultOkCancelError.OkRslt:
                    case Module1b.ResultOkCancelError.PromptRslt:
                        return true;
                    case Module1b.ResultOkCancelError.CancelRslt:
                    case Module1b.ResultOkCancelError.ErrorRslt:
                        return false;
                }
                return false;
            }
            public static bool SaveAs()
            {
                // An empty name is passed through to FileSaveAs, which decides how to handle it.
                return SaveAs("");
            }
            public static bool SaveAsTemplate(string templateFileName)
            {
                Pd.MStart();
                // Calls MODULE2.FileSaveAsTemplate, not a MODULE1 routine, with the same result
                // mapping as Save.
                var doitRslt = MODULE2.FileSaveAsTemplate(templateFileName);
                switch (doitRslt)
                {
                    case Module1b.ResultOkCancelError.OkRslt:
                    case Module1b.ResultOkCancelError.PromptRslt:
                        return true;
                    case Module1b.ResultOkCancelError.CancelRslt:
                    case Module1b.ResultOkCancelError.ErrorRslt:
                        return false;
                }
                return false;
            }
            /// <summary>
            /// Passes an empty template name; FileSaveAsTemplate decides how to handle it.
            /// </summary>
            public static bool SaveAsTemplate()
            {
                return SaveAsTemplate("");
            }
            /// <summary>
            /// Presses BrowsePathDiagrams.
            /// </summary>
            public static void BrowsePathDiagrams()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.BrowsePathDiagrams);
            }
            /// <summary>
            /// Presses FileManager.
            /// </summary>
            public static void FileManager()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.FileManager);
            }
            /// <summary>
            /// No save option is passed here, unlike New_ and Open, so any prompt depends on how
            /// the window handles its close.
            /// </summary>
            public static void Exit_()
            {
                Pd.MStart();
                // Closes the main WPF window, which is how the user exits.
                ADRAW.mf_wpf.Close();
            }
            /// <summary>
            /// The two bool properties work on DbfileModuleCommon globals rather than on dialog
            /// controls. Their setters keep the rule that AssignCasesToGroups being true implies
            /// AllowNonnumericData is true.
            /// </summary>
            public class DataFiles
            {
                public static void Show()
                {
                    Pd.MStart();
                    TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.DataFile);
                }
                /// <summary>
                /// Maps to global_UseDataScalingOptions, so the property name and the flag name
                /// differ.
                /// </summary>
                public static bool AllowNonnumericData
                {
                    get
                    {
                        return DbfileModuleCommon.global_UseDataScalingOptions;
                    }
                    // Acts only when the value changes, so setting the same value does not mark
                    // the file dirty.
                    set
                    {
                        if (DbfileModuleCommon.global_UseDataScalingOptions != value)
                        {
                            // The file is marked dirty before the flags change.
                            Module1d.Make_dirty(3);
                            // For example, with both flags true, setting this to false leaves both
                            // false; setting it back to true leaves clustering false.
                            DbfileModuleCommon.global_UseDataScalingOptions = value;
                            // Turning scaling options off also turns clustering off, which keeps
                            // the rule that clustering implies scaling options.
                            if (!DbfileModuleCommon.global_UseDataScalingOptions)
                                DbfileModuleCommon.global_AllowClustering = false;
                            // Control enablement is refreshed after both flags are final.
                            MODULE2.EnableBasedOnDataScalingUse();
                        }
                    }
                }

                /// <summary>
                /// Maps to global_AllowClustering.
                /// </summary>
                public static bool AssignCasesToGroups
                {
                    get
                    {
                        return DbfileModuleCommon.global_AllowClustering;
                    }
                    set
                    {
                        if (DbfileModuleCommon.global_AllowClustering != value)
                        {
                            Module1d.Make_dirty(3);
                            // For example, with both flags false, setting this to true leaves both
                            // true; setting it to false afterwards leaves scaling on.
                            DbfileModuleCommon.global_AllowClustering = value;
                            // Turning clustering on forces scaling options on, the other half of
                            // the same rule. Turning clustering off leaves scaling options as they
                            // are.
                            if (DbfileModuleCommon.global_AllowClustering)
                                DbfileModuleCommon.global_UseDataScalingOptions = true;
                            MODULE2.EnableBasedOnDataScalingUse();
                        }
                    }
                }
            }
            /// <summary>
            /// Opens the print command. No print settings are exposed here.
            /// </summary>
            public class Print
            {
                public static void Show()
                {
                    Pd.MStart();
                    TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Print);
                }
            }
        }
        public class Help
        {
            /// <summary>
            /// Presses the Help command.
            /// </summary>
            public static void Contents()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Help);
            }
            /// <summary>
            /// Uses Button_execute0, not Button_execute or GuaranteeButtonIn.
            /// </summary>
            public static void AboutZenrara()
            {
                Pd.MStart();
                MODULE2.Button_execute0(ADRAW.Cmd.About);
            }
            /// <summary>
            /// Calls ADRAW.cmf.OnTheWeb directly instead of pressing a command.
            /// </summary>
            public static void ZenraraOnTheWeb()
            {
                Pd.MStart();
                ADRAW.cmf.OnTheWeb();
            }
        }
        public class Plugins
        {
            public static void Plugins_Conflict()
            {
                Pd.MStart();
                // After the command runs, ADRAW.frmMacros is refreshed so its display is redrawn.
                MODULE2.Button_execute0(ADRAW.Cmd.Plugins);
                ADRAW.frmMacros.Refresh();
            }
        }
        public class Tools
        {
            /// <summary>
            /// Presses PreserveSymmetries, under a method named Smart.
            /// </summary>
            public static void Smart()
            {
                Pd.MStart();
                // Push_rel_button is used for these tools instead of GuaranteeButtonIn.
                TBox1Form.Push_rel_button(ADRAW.Cmd.PreserveSymmetries);
            }
            /// <summary>
            /// Presses Outline with Push_rel_button.
            /// </summary>
            public static void Outline()
            {
                Pd.MStart();
                TBox1Form.Push_rel_button(ADRAW.Cmd.Outline);
            }
            /// <summary>
            /// Presses Square with Push_rel_button.
            /// </summary>
            public static void Square()
            {
                Pd.MStart();
                TBox1Form.Push_rel_button(ADRAW.Cmd.Square);
            }
            /// <summary>
            /// Presses Golden with Push_rel_button.
            /// </summary>
            public static void Golden()
            {
                Pd.MStart();
                TBox1Form.Push_rel_button(ADRAW.Cmd.Golden);
            }
            /// <summary>
            /// Hidden from IntelliSense but still public, so scripts can still call it.
            /// </summary>
            [EditorBrowsable(EditorBrowsableState.Never)]
            public static void Customize()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Arrange);
            }
            /// <summary>
            /// Executed through MODULE2.Button_execute rather than the toolbar.
            /// </summary>
            public static void ListFont()
            {
                Pd.MStart();
                MODULE2.Button_execute(ADRAW.Cmd.ListFont);
            }
            /// <summary>
            /// Executed through MODULE2.Button_execute, like ListFont.
            /// </summary>
            public static void SeedManager()
            {
                Pd.MStart();
                MODULE2.Button_execute(ADRAW.Cmd.SeedManager);
            }
            public class WriteAProgram
            {
                public static void Show()
                {
                    Pd.MStart();
                    // Uses Push_rel_button, like the layout tools above.
                    TBox1Form.Push_rel_button(ADRAW.Cmd.WriteProgram);
                }
            }
            public class ExportTo
            {
                public static void DAGitty()
                {
                    Pd.MStart();
                    // Presses ExportDAGitty with Push_rel_button.
                    TBox1Form.Push_rel_button(ADRAW.Cmd.ExportDAGitty);
                }
            }
        }
        public class View
        {
            /// <summary>
            /// Presses Matrix, under a method named SwitchToOtherView.
            /// </summary>
            public static void SwitchToOtherView()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.Matrix);
            }
            /// <summary>
            /// Presses ViewOutput.
            /// </summary>
            public static void TextOutput()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.ViewOutput);
            }
            public static void FullScreen(bool TF)
            {
                Pd.MStart();
                // true forces full screen on and false forces it off, whatever the current state.
                if (TF)
                    TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.FullScreen);
                else
                    TBox1Form.GuaranteeButtonOut(ADRAW.Cmd.FullScreen);
            }
            /// <summary>
            /// Presses ViewApiLog.
            /// </summary>
            public static void ScriptingLog()
            {
                Pd.MStart();
                TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.ViewApiLog);
            }
            public static void VersionHistory()
            {
                Pd.MStart();
                // Uses Push_rel_button rather than GuaranteeButtonIn.
                TBox1Form.Push_rel_button(ADRAW.Cmd.VersionsView);
            }
            /// <summary>
            /// The interface properties dialog on ADRAW.InterfacePropertiesForm. Show presses the
            /// command and refreshes the form, and Hide closes it. Each nested class has a Show
            /// that brings its tab forward, and most also expose properties over that tab's
            /// controls.
            /// </summary>
            public class InterfaceProperties
            {
                public static void Show()
                {
                    Pd.MStart();
                    TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.PropInterface);
                    // Refreshed after opening so the controls show the current settings before
                    // they are read.
                    ADRAW.InterfacePropertiesForm.Refresh();
                }
                public static void Hide()
                {
                    // Closes the form and processes pending messages, so the close finishes before
                    // the next script step.
                    MControls.CloseAndDoevents(ADRAW.InterfacePropertiesForm);
                }
                public class PageLayout
                {
                    public static void Show()
                    {
                        if (MControls.Unavailable(ADRAW.InterfacePropertiesForm))
                            return;
                        MTabControl.Show(ADRAW.InterfacePropertiesForm.TabPageLayout);
                    }

                    /// <summary>
                    /// Margins are strings, so a script passes text as it would be typed, such as
                    /// "1". No number conversion happens here.
                    /// </summary>
                    public static string Top
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.InterfacePropertiesForm.TextMarginTop);
                        }
                        set
                        {
                            // The third argument is a label control passed along with the text
                            // value; every text setter in this file passes one.
                            MTextBox.SetValue(ADRAW.InterfacePropertiesForm.TextMarginTop, value, ADRAW.InterfacePropertiesForm.LabelPaperSize);
                        }
                    }

                    public static string Bottom
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.InterfacePropertiesForm.TextMarginBottom);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.InterfacePropertiesForm.TextMarginBottom, value, ADRAW.InterfacePropertiesForm.LabelPaperSize);
                        }
                    }

                    public static string Left
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.InterfacePropertiesForm.TextMarginLeft);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.InterfacePropertiesForm.TextMarginLeft, value, ADRAW.InterfacePropertiesForm.LabelPaperSize);
                        }
                    }

                    public static string Right
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.InterfacePropertiesForm.TextMarginRight);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.InterfacePropertiesForm.TextMarginRight, value, ADRAW.InterfacePropertiesForm.LabelPaperSize);
                        }
                    }

                    /// <summary>
                    /// A combo value, set by its text through MCombo rather than by index.
                    /// </summary>
                    public static string PaperSize
                    {
                        get
                        {
                            return MCombo.GetValue(ADRAW.InterfacePropertiesForm.ComboPaperSize);
                        }
                        set
                        {
                            MCombo.SetValue(ADRAW.InterfacePropertiesForm.ComboPaperSize, value);
                        }
                    }

                    /// <summary>
                    /// Layout height is a text box paired with LabelPaperSize, like the margins.
                    /// </summary>
                    public static string Height
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.InterfacePropertiesForm.TextLayoutHeight);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.InterfacePropertiesForm.TextLayoutHeight, value, ADRAW.InterfacePropertiesForm.LabelPaperSize);
                        }
                    }

                    public static string Width
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.InterfacePropertiesForm.TextLayoutWidth);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.InterfacePropertiesForm.TextLayoutWidth, value, ADRAW.InterfacePropertiesForm.LabelPaperSize);
                        }
                    }

                    /// <summary>
                    /// Inches and Centimeters wrap the OptionUnits_ radio buttons.
                    /// </summary>
                    public class Inches
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(ADRAW.InterfacePropertiesForm.OptionUnits_Inches);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(ADRAW.InterfacePropertiesForm.OptionUnits_Inches);
                        }
                    }

                    public class Centimeters
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(ADRAW.InterfacePropertiesForm.OptionUnits_Centimeters);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(ADRAW.InterfacePropertiesForm.OptionUnits_Centimeters);
                        }
                    }
                }
                /// <summary>
                /// This class has a Show only; no settings on this tab are exposed.
                /// </summary>
                public class Formats
                {
                    public static void Show()
                    {
                        if (MControls.Unavailable(ADRAW.InterfacePropertiesForm))
                            return;
                        MTabControl.Show(ADRAW.InterfacePropertiesForm.TabFormats);
                    }
                }
                public class Colors
                {
                    public static void Show()
                    {
                        if (MControls.Unavailable(ADRAW.InterfacePropertiesForm))
                            return;
                        MTabControl.Show(ADRAW.InterfacePropertiesForm.TabColors);
                    }

                    /// <summary>
                    /// Backed by ColorsCombo1 and set by its text.
                    /// </summary>
                    public static string SystemColors
                    {
                        get
                        {
                            return MCombo.GetValue(ADRAW.InterfacePropertiesForm.ColorsCombo1);
                        }
                        set
                        {
                            MCombo.SetValue(ADRAW.InterfacePropertiesForm.ColorsCombo1, value);
                        }
                    }

                    /// <summary>
                    /// Highlighted, Selected and Background wrap the OptionColors_ radio buttons.
                    /// </summary>
                    public class Highlighted
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(ADRAW.InterfacePropertiesForm.OptionColors_Highlighted);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(ADRAW.InterfacePropertiesForm.OptionColors_Highlighted);
                        }
                    }

                    public class Selected
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(ADRAW.InterfacePropertiesForm.OptionColors_Selected);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(ADRAW.InterfacePropertiesForm.OptionColors_Selected);
                        }
                    }

                    public class Background
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(ADRAW.InterfacePropertiesForm.OptionColors_Background);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(ADRAW.InterfacePropertiesForm.OptionColors_Background);
                        }
                    }

                    /// <summary>
                    /// A button only, with no value to pass.
                    /// </summary>
                    public class MoreColors
                    {
                        public static void Push()
                        {
                            MButton.Push(ADRAW.InterfacePropertiesForm.ColorsMore);
                        }
                    }
                }
                public class Typefaces
                {
                    public static void Show()
                    {
                        if (MControls.Unavailable(ADRAW.InterfacePropertiesForm))
                            return;
                        MTabControl.Show(ADRAW.InterfacePropertiesForm.TabTypefaces);
                    }

                    /// <summary>
                    /// The three typeface properties are combos, set by text.
                    /// </summary>
                    public static string VariableNames
                    {
                        get
                        {
                            return MCombo.GetValue(ADRAW.InterfacePropertiesForm.ComboTypefaces_VariableNames);
                        }
                        set
                        {
                            MCombo.SetValue(ADRAW.InterfacePropertiesForm.ComboTypefaces_VariableNames, value);
                        }
                    }

                    public static string ParameterValues
                    {
                        get
                        {
                            return MCombo.GetValue(ADRAW.InterfacePropertiesForm.ComboTypefaces_ParameterValues);
                        }
                        set
                        {
                            MCombo.SetValue(ADRAW.InterfacePropertiesForm.ComboTypefaces_ParameterValues, value);
                        }
                    }

                    public static string FigureCaptions
                    {
                        get
                        {
                            return MCombo.GetValue(ADRAW.InterfacePropertiesForm.ComboTypefaces_Captions);
                        }
                        set
                        {
                            MCombo.SetValue(ADRAW.InterfacePropertiesForm.ComboTypefaces_Captions, value);
                        }
                    }
                }
                public class PenWidth
                {
                    public static void Show()
                    {
                        if (MControls.Unavailable(ADRAW.InterfacePropertiesForm))
                            return;
                        MTabControl.Show(ADRAW.InterfacePropertiesForm.TabPenWidth);
                    }

                    /// <summary>
                    /// Ints through MNumericUpDown, with no range of their own here.
                    /// </summary>
                    public static int PrinterPenWidth
                    {
                        get
                        {
                            return MNumericUpDown.GetValue(ADRAW.InterfacePropertiesForm.NUpDownPenWidth);
                        }
                        set
                        {
                            MNumericUpDown.SetValue(ADRAW.InterfacePropertiesForm.NUpDownPenWidth, value);
                        }
                    }

                    /// <summary>
                    /// Maps to NUpDownArrowHeadWidth.
                    /// </summary>
                    public static int ArrowheadSize
                    {
                        get
                        {
                            return MNumericUpDown.GetValue(ADRAW.InterfacePropertiesForm.NUpDownArrowHeadWidth);
                        }
                        set
                        {
                            MNumericUpDown.SetValue(ADRAW.InterfacePropertiesForm.NUpDownArrowHeadWidth, value);
                        }
                    }
                }
                public class Misc
                {
                    public static void Show()
                    {
                        if (MControls.Unavailable(ADRAW.InterfacePropertiesForm))
                            return;
                        MTabControl.Show(ADRAW.InterfacePropertiesForm.TabMisc);
                    }

                    /// <summary>
                    /// A string even though it names a count, because it is set as combo text.
                    /// </summary>
                    public static string NumberOfBackups
                    {
                        get
                        {
                            return MCombo.GetValue(ADRAW.InterfacePropertiesForm.MiscOptCombo);
                        }
                        set
                        {
                            MCombo.SetValue(ADRAW.InterfacePropertiesForm.MiscOptCombo, value);
                        }
                    }

                    /// <summary>
                    /// Backed by ComboDplacesGeneral, while DecimalPlacesForTextMacros uses
                    /// ComboDplaces.
                    /// </summary>
                    public static string DecimalPlaces
                    {
                        get
                        {
                            return MCombo.GetValue(ADRAW.InterfacePropertiesForm.ComboDplacesGeneral);
                        }
                        set
                        {
                            MCombo.SetValue(ADRAW.InterfacePropertiesForm.ComboDplacesGeneral, value);
                        }
                    }

                    public static string DecimalPlacesForTextMacros
                    {
                        get
                        {
                            return MCombo.GetValue(ADRAW.InterfacePropertiesForm.ComboDplaces);
                        }
                        set
                        {
                            MCombo.SetValue(ADRAW.InterfacePropertiesForm.ComboDplaces, value);
                        }
                    }

                    public static string SnapSpacing
                    {
                        get
                        {
                            return MCombo.GetValue(ADRAW.InterfacePropertiesForm.SnapComboSnap);
                        }
                        set
                        {
                            MCombo.SetValue(ADRAW.InterfacePropertiesForm.SnapComboSnap, value);
                        }
                    }

                    public static bool DisplayVariableLabels
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.InterfacePropertiesForm.chkDisplayVariableLabels);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.InterfacePropertiesForm.chkDisplayVariableLabels, value);
                        }
                    }

                    /// <summary>
                    /// MiscOptCheck1 to MiscOptCheck3 back this property and the next two, in
                    /// order.
                    /// </summary>
                    public static bool AllowArrowsToChangeSidesDuringTouchup
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.InterfacePropertiesForm.MiscOptCheck1);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.InterfacePropertiesForm.MiscOptCheck1, value);
                        }
                    }

                    public static bool GiveWarningMessages
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.InterfacePropertiesForm.MiscOptCheck2);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.InterfacePropertiesForm.MiscOptCheck2, value);
                        }
                    }

                    public static bool DisplayDoubleArrowheads
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.InterfacePropertiesForm.MiscOptCheck3);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.InterfacePropertiesForm.MiscOptCheck3, value);
                        }
                    }

                    /// <summary>
                    /// Backed by DistinctCheck.
                    /// </summary>
                    public static bool AllowDifferentPathDiagramsForDifferentGroups
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.InterfacePropertiesForm.DistinctCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.InterfacePropertiesForm.DistinctCheck, value);
                        }
                    }

                    public static bool ShowTabs
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.InterfacePropertiesForm.CheckBoxShowTabs);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.InterfacePropertiesForm.CheckBoxShowTabs, value);
                        }
                    }

                    public static bool ShowTheStatusBar
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.InterfacePropertiesForm.CheckBoxShowStatusBar);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.InterfacePropertiesForm.CheckBoxShowStatusBar, value);
                        }
                    }
                }
                public class More
                {
                    public static void Show()
                    {
                        if (MControls.Unavailable(ADRAW.InterfacePropertiesForm))
                            return;
                        MTabControl.Show(ADRAW.InterfacePropertiesForm.TabMore);
                    }

                    /// <summary>
                    /// Backed by CheckAutoShowGraphicsOutput.
                    /// </summary>
                    public static bool ShowGraphicsOutputAutomatically
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.InterfacePropertiesForm.CheckAutoShowGraphicsOutput);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.InterfacePropertiesForm.CheckAutoShowGraphicsOutput, value);
                        }
                    }

                    public static bool ShowTextOutputAutomatically
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.InterfacePropertiesForm.CheckAutoShowTextOutput);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.InterfacePropertiesForm.CheckAutoShowTextOutput, value);
                        }
                    }
                    /// <summary>
                    /// Backed by CheckDataFocus.
                    /// </summary>
                    public static bool DataFocus
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.InterfacePropertiesForm.CheckDataFocus);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.InterfacePropertiesForm.CheckDataFocus, value);
                        }
                    }
                }
                public class Accessibility
                {
                    public static void Show()
                    {
                        if (MControls.Unavailable(ADRAW.InterfacePropertiesForm))
                            return;
                        MTabControl.Show(ADRAW.InterfacePropertiesForm.TabAccessibility);
                    }

                    /// <summary>
                    /// Backed by LoupeCombo.
                    /// </summary>
                    public static string MagnifierMagnification
                    {
                        get
                        {
                            return MCombo.GetValue(ADRAW.InterfacePropertiesForm.LoupeCombo);
                        }
                        set
                        {
                            MCombo.SetValue(ADRAW.InterfacePropertiesForm.LoupeCombo, value);
                        }
                    }

                    public static string FocusRectangleThickness
                    {
                        get
                        {
                            return MCombo.GetValue(ADRAW.InterfacePropertiesForm.ComboBoxFocusRectangle);
                        }
                        set
                        {
                            MCombo.SetValue(ADRAW.InterfacePropertiesForm.ComboBoxFocusRectangle, value);
                        }
                    }

                    /// <summary>
                    /// Backed by chkColorAlternative.
                    /// </summary>
                    public static bool AlternativeToColor
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.InterfacePropertiesForm.chkColorAlternative);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.InterfacePropertiesForm.chkColorAlternative, value);
                        }
                    }
                }

                public class Syntax
                {
                    public static void Show()
                    {
                        if (MControls.Unavailable(ADRAW.InterfacePropertiesForm))
                            return;
                        MTabControl.Show(ADRAW.InterfacePropertiesForm.TabSyntax);
                    }
                    /// <summary>
                    /// The six bool properties wrap the highlighting checkboxes. The Pick classes
                    /// below choose an entry in CheckedListBoxSyntax.
                    /// </summary>
                    public class SyntaxHighlighting
                    {
                        public static bool ForegroundColor
                        {
                            get
                            {
                                return MCheckBox.Value(ADRAW.InterfacePropertiesForm.CheckSyntaxForeColor);
                            }
                            set
                            {
                                MCheckBox.SetCheckBox(ADRAW.InterfacePropertiesForm.CheckSyntaxForeColor, value);
                            }
                        }

                        public static bool BackgroundColor
                        {
                            get
                            {
                                return MCheckBox.Value(ADRAW.InterfacePropertiesForm.CheckSyntaxBackColor);
                            }
                            set
                            {
                                MCheckBox.SetCheckBox(ADRAW.InterfacePropertiesForm.CheckSyntaxBackColor, value);
                            }
                        }

                        public static bool Bold
                        {
                            get
                            {
                                return MCheckBox.Value(ADRAW.InterfacePropertiesForm.CheckBoxSyntaxBold);
                            }
                            set
                            {
                                MCheckBox.SetCheckBox(ADRAW.InterfacePropertiesForm.CheckBoxSyntaxBold, value);
                            }
                        }

                        public static bool Italic
                        {
                            get
                            {
                                return MCheckBox.Value(ADRAW.InterfacePropertiesForm.CheckBoxSyntaxItalic);
                            }
                            set
                            {
                                MCheckBox.SetCheckBox(ADRAW.InterfacePropertiesForm.CheckBoxSyntaxItalic, value);
                            }
                        }

                        public static bool Underline
                        {
                            get
                            {
                                return MCheckBox.Value(ADRAW.InterfacePropertiesForm.CheckBoxSyntaxUnderline);
                            }
                            set
                            {
                                MCheckBox.SetCheckBox(ADRAW.InterfacePropertiesForm.CheckBoxSyntaxUnderline, value);
                            }
                        }

                        public static bool Border
                        {
                            get
                            {
                                return MCheckBox.Value(ADRAW.InterfacePropertiesForm.CheckBoxSyntaxBorder);
                            }
                            set
                            {
                                MCheckBox.SetCheckBox(ADRAW.InterfacePropertiesForm.CheckBoxSyntaxBorder, value);
                            }
                        }

                        public class LatentVariables
                        {
                            public static void Pick()
                            {
                                // Syntax categories map to fixed list positions 0 to 5: latent,
                                // unique, observed, parameters, matching strings, comments.
                                // Reordering the list breaks these classes.
                                ADRAW.InterfacePropertiesForm.CheckedListBoxSyntax.SelectedIndex = 0;
                            }
                        }

                        public class UniqueVariables
                        {
                            public static void Pick()
                            {
                                // Setting SelectedIndex selects the entry without changing its
                                // checked state.
                                ADRAW.InterfacePropertiesForm.CheckedListBoxSyntax.SelectedIndex = 1;
                            }
                        }

                        public class ObservedVariables
                        {
                            public static void Pick()
                            {
                                ADRAW.InterfacePropertiesForm.CheckedListBoxSyntax.SelectedIndex = 2;
                            }
                        }

                        public class Parameters
                        {
                            public static void Pick()
                            {
                                ADRAW.InterfacePropertiesForm.CheckedListBoxSyntax.SelectedIndex = 3;
                            }
                        }

                        public class MatchingStrings
                        {
                            public static void Pick()
                            {
                                ADRAW.InterfacePropertiesForm.CheckedListBoxSyntax.SelectedIndex = 4;
                            }
                        }

                        public class Comments
                        {
                            public static void Pick()
                            {
                                ADRAW.InterfacePropertiesForm.CheckedListBoxSyntax.SelectedIndex = 5;
                            }
                        }

                        /// <summary>
                        /// A button only; pushes ButtonSyntaxForeground.
                        /// </summary>
                        public class ForegroundColorButton
                        {
                            public static void Push()
                            {
                                MButton.Push(ADRAW.InterfacePropertiesForm.ButtonSyntaxForeground);
                            }
                        }

                        public class BackgroundColorButton
                        {
                            public static void Push()
                            {
                                MButton.Push(ADRAW.InterfacePropertiesForm.ButtonSyntaxBackground);
                            }
                        }
                    }

                    /// <summary>
                    /// Buttons that hold no value.
                    /// </summary>
                    public class DefaultColors
                    {
                        /// <summary>
                        /// The class name is spelled ForgroundColor; scripts must use it as
                        /// written.
                        /// </summary>
                        public class ForgroundColor
                        {
                            public static void Push()
                            {
                                MButton.Push(ADRAW.InterfacePropertiesForm.ButtonSyntaxDefaultForeground);
                            }
                        }

                        public class BackgroundColor
                        {
                            public static void Push()
                            {
                                MButton.Push(ADRAW.InterfacePropertiesForm.ButtonSyntaxDefaultBackground);
                            }
                        }
                    }

                    public class ColorThemes
                    {
                        /// <summary>
                        /// Backed by ComboThemes and set by its text.
                        /// </summary>
                        public static string Theme
                        {
                            get
                            {
                                return MCombo.GetValue(ADRAW.InterfacePropertiesForm.ComboThemes);
                            }
                            set
                            {
                                MCombo.SetValue(ADRAW.InterfacePropertiesForm.ComboThemes, value);
                            }
                        }

                        /// <summary>
                        /// Pushes ButtonAddTheme.
                        /// </summary>
                        public class Add
                        {
                            public static void Push()
                            {
                                MButton.Push(ADRAW.InterfacePropertiesForm.ButtonAddTheme);
                            }
                        }

                        /// <summary>
                        /// Pushes ButtonDeleteTheme.
                        /// </summary>
                        public class Delete
                        {
                            public static void Push()
                            {
                                MButton.Push(ADRAW.InterfacePropertiesForm.ButtonDeleteTheme);
                            }
                        }
                    }

                    /// <summary>
                    /// Four checkboxes, each named after the symbol it prefers.
                    /// </summary>
                    public class SyntaxPreferences
                    {
                        public static bool Asterisk
                        {
                            get
                            {
                                return MCheckBox.Value(ADRAW.InterfacePropertiesForm.CheckPreferAsterisk);
                            }
                            set
                            {
                                MCheckBox.SetCheckBox(ADRAW.InterfacePropertiesForm.CheckPreferAsterisk, value);
                            }
                        }

                        public static bool Plus
                        {
                            get
                            {
                                return MCheckBox.Value(ADRAW.InterfacePropertiesForm.CheckPreferPlus);
                            }
                            set
                            {
                                MCheckBox.SetCheckBox(ADRAW.InterfacePropertiesForm.CheckPreferPlus, value);
                            }
                        }

                        public static bool AngleBrackets
                        {
                            get
                            {
                                return MCheckBox.Value(ADRAW.InterfacePropertiesForm.CheckPreferAngleBrackets);
                            }
                            set
                            {
                                MCheckBox.SetCheckBox(ADRAW.InterfacePropertiesForm.CheckPreferAngleBrackets, value);
                            }
                        }

                        public static bool Parentheses
                        {
                            get
                            {
                                return MCheckBox.Value(ADRAW.InterfacePropertiesForm.CheckPreferParentheses);
                            }
                            set
                            {
                                MCheckBox.SetCheckBox(ADRAW.InterfacePropertiesForm.CheckPreferParentheses, value);
                            }
                        }
                    }
                }
                public class Stan
                {
                    /// <summary>
                    /// Brings TabExport forward, not a tab named after the class.
                    /// </summary>
                    public static void Show()
                    {
                        if (MControls.Unavailable(ADRAW.InterfacePropertiesForm))
                            return;
                        MTabControl.Show(ADRAW.InterfacePropertiesForm.TabExport);
                    }

                    /// <summary>
                    /// Backed by CheckBoxAskStanFolder.
                    /// </summary>
                    public static bool AskWhere
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.InterfacePropertiesForm.CheckBoxAskStanFolder);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.InterfacePropertiesForm.CheckBoxAskStanFolder, value);
                        }
                    }

                    /// <summary>
                    /// Each location has its own label, LabelCmdStanLocation or
                    /// LabelRStudioLocation.
                    /// </summary>
                    public static string LocationCmdStan
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.InterfacePropertiesForm.TextBoxCmdStanLocation);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.InterfacePropertiesForm.TextBoxCmdStanLocation, value, ADRAW.InterfacePropertiesForm.LabelCmdStanLocation);
                        }
                    }

                    public static string LocationRStudio
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.InterfacePropertiesForm.TextBoxRStudioLocation);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.InterfacePropertiesForm.TextBoxRStudioLocation, value, ADRAW.InterfacePropertiesForm.LabelRStudioLocation);
                        }
                    }

                    public class FileExplorer
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(ADRAW.InterfacePropertiesForm.RadioFileExplorer);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(ADRAW.InterfacePropertiesForm.RadioFileExplorer);
                        }
                    }

                    public class CommandPrompt
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(ADRAW.InterfacePropertiesForm.RadioCommandPrompt);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(ADRAW.InterfacePropertiesForm.RadioCommandPrompt);
                        }
                    }

                    /// <summary>
                    /// IDE maps to RadioCmdStan.
                    /// </summary>
                    public class IDE
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(ADRAW.InterfacePropertiesForm.RadioCmdStan);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(ADRAW.InterfacePropertiesForm.RadioCmdStan);
                        }
                    }

                    public class RStudio
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(ADRAW.InterfacePropertiesForm.RadioRStudio);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(ADRAW.InterfacePropertiesForm.RadioRStudio);
                        }
                    }
                }
                /// <summary>
                /// Two radio buttons that choose when snapshots are taken.
                /// </summary>
                public class Versions
                {
                    public static void Show()
                    {
                        if (MControls.Unavailable(ADRAW.InterfacePropertiesForm))
                            return;
                        MTabControl.Show(ADRAW.InterfacePropertiesForm.TabVersions);
                    }

                    public class SnapshotWhenSave
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(ADRAW.InterfacePropertiesForm.RadioSnapshotWhenSave);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(ADRAW.InterfacePropertiesForm.RadioSnapshotWhenSave);
                        }
                    }

                    public class Manual
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(ADRAW.InterfacePropertiesForm.RadioManual);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(ADRAW.InterfacePropertiesForm.RadioManual);
                        }
                    }
                }
            }
            /// <summary>
            /// The same pattern as InterfaceProperties, here on ADRAW.AnalysisPropertiesForm.
            /// </summary>
            public class AnalysisProperties
            {
                public static void Show()
                {
                    Pd.MStart();
                    TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.PropAnalysis);
                    // Refreshed after opening so the controls show the current settings.
                    ADRAW.AnalysisPropertiesForm.Refresh();
                }
                public static void Hide()
                {
                    MControls.CloseAndDoevents(ADRAW.AnalysisPropertiesForm);
                }
                public class Estimation
                {
                    public static void Show()
                    {
                        if (MControls.Unavailable(ADRAW.AnalysisPropertiesForm))
                            return;
                        MTabControl.Show(ADRAW.AnalysisPropertiesForm.TabEstimation);
                    }
                    public static bool EstimateMeansAndIntercepts
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.MeansInterceptsCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.MeansInterceptsCheck, value);
                        }
                    }

                    public static bool Emulisrel6
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.EmulisrelCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.EmulisrelCheck, value);
                        }
                    }

                    /// <summary>
                    /// Passes Label4, while the other text setters in this dialog pass _Label2_3.
                    /// </summary>
                    public static string Chicorrect
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.AnalysisPropertiesForm.ChicorrectText);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.AnalysisPropertiesForm.ChicorrectText, value, ADRAW.AnalysisPropertiesForm.Label4);
                        }
                    }

                    /// <summary>
                    /// The five discrepancy classes wrap the OptionDiscrepancy_ radio buttons.
                    /// </summary>
                    public class MaximumLikelihood
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(ADRAW.AnalysisPropertiesForm.OptionDiscrepancy_ML);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(ADRAW.AnalysisPropertiesForm.OptionDiscrepancy_ML);
                        }
                    }

                    public class GeneralizedLeastSquares
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(ADRAW.AnalysisPropertiesForm.OptionDiscrepancy_GLS);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(ADRAW.AnalysisPropertiesForm.OptionDiscrepancy_GLS);
                        }
                    }

                    public class UnweightedLeastSquares
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(ADRAW.AnalysisPropertiesForm.OptionDiscrepancy_ULS);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(ADRAW.AnalysisPropertiesForm.OptionDiscrepancy_ULS);
                        }
                    }

                    public class ScaleFreeLeastSquares
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(ADRAW.AnalysisPropertiesForm.OptionDiscrepancy_SLS);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(ADRAW.AnalysisPropertiesForm.OptionDiscrepancy_SLS);
                        }
                    }

                    public class AsymptoticallyDistributionFree
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(ADRAW.AnalysisPropertiesForm.OptionDiscrepancy_ADF);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(ADRAW.AnalysisPropertiesForm.OptionDiscrepancy_ADF);
                        }
                    }

                    /// <summary>
                    /// These three classes wrap the OptionIncompleteData_ radio buttons.
                    /// </summary>
                    public class FitTheSaturatedAndIndependenceModels
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(ADRAW.AnalysisPropertiesForm.OptionIncompleteData_SatInd);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(ADRAW.AnalysisPropertiesForm.OptionIncompleteData_SatInd);
                        }
                    }

                    public class FitTheSaturatedModelOnly
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(ADRAW.AnalysisPropertiesForm.OptionIncompleteData_Sat);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(ADRAW.AnalysisPropertiesForm.OptionIncompleteData_Sat);
                        }
                    }

                    public class FitNeitherModel
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(ADRAW.AnalysisPropertiesForm.OptionIncompleteData_None);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(ADRAW.AnalysisPropertiesForm.OptionIncompleteData_None);
                        }
                    }
                }
                public class Numerical
                {
                    public static void Show()
                    {
                        if (MControls.Unavailable(ADRAW.AnalysisPropertiesForm))
                            return;
                        MTabControl.Show(ADRAW.AnalysisPropertiesForm.TabNumerical);
                    }
                    /// <summary>
                    /// Crit1 and Crit2 are strings, passed as text.
                    /// </summary>
                    public static string Crit1
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.AnalysisPropertiesForm.Crit1Text);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.AnalysisPropertiesForm.Crit1Text, value, ADRAW.AnalysisPropertiesForm._Label2_3);
                        }
                    }

                    public static string Crit2
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.AnalysisPropertiesForm.Crit2Text);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.AnalysisPropertiesForm.Crit2Text, value, ADRAW.AnalysisPropertiesForm._Label2_3);
                        }
                    }

                    public static string IterationLimit
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.AnalysisPropertiesForm.IterationText);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.AnalysisPropertiesForm.IterationText, value, ADRAW.AnalysisPropertiesForm._Label2_3);
                        }
                    }

                    /// <summary>
                    /// Maps to FisherText.
                    /// </summary>
                    public static string NumberOfGaussNewtonIterations
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.AnalysisPropertiesForm.FisherText);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.AnalysisPropertiesForm.FisherText, value, ADRAW.AnalysisPropertiesForm._Label2_3);
                        }
                    }

                    public static bool AllowNonPositiveDefiniteSampleCovarianceMatrices
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.NonpositiveCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.NonpositiveCheck, value);
                        }
                    }

                    public static bool TryTofitUnidentifiedModels
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.UnidentifiedCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.UnidentifiedCheck, value);
                        }
                    }
                }
                public class Bias
                {
                    public static void Show()
                    {
                        if (MControls.Unavailable(ADRAW.AnalysisPropertiesForm))
                            return;
                        MTabControl.Show(ADRAW.AnalysisPropertiesForm.TabBias);
                    }

                    /// <summary>
                    /// Two pairs: OptionInputBias_ for the input, OptionUseBias_ for the analysis.
                    /// </summary>
                    public class InputMaximumLikelihood
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(ADRAW.AnalysisPropertiesForm.OptionInputBias_ML);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(ADRAW.AnalysisPropertiesForm.OptionInputBias_ML);
                        }
                    }

                    public class InputUnbiased
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(ADRAW.AnalysisPropertiesForm.OptionInputBias_Unbiased);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(ADRAW.AnalysisPropertiesForm.OptionInputBias_Unbiased);
                        }
                    }

                    public class AnalyzeMaximumLikelihood
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(ADRAW.AnalysisPropertiesForm.OptionUseBias_ML);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(ADRAW.AnalysisPropertiesForm.OptionUseBias_ML);
                        }
                    }

                    public class AnalyzeUnbiased
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(ADRAW.AnalysisPropertiesForm.OptionUseBias_Unbiased);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(ADRAW.AnalysisPropertiesForm.OptionUseBias_Unbiased);
                        }
                    }
                }
                public class Output
                {
                    public static void Show()
                    {
                        if (MControls.Unavailable(ADRAW.AnalysisPropertiesForm))
                            return;
                        MTabControl.Show(ADRAW.AnalysisPropertiesForm.TabOutput);
                    }

                    /// <summary>
                    /// Maps to TechnicalCheck.
                    /// </summary>
                    public static bool MinimizationHistory
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.TechnicalCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.TechnicalCheck, value);
                        }
                    }

                    public static bool StandardizedEstimates
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.StandardizedCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.StandardizedCheck, value);
                        }
                    }

                    public static bool SquaredMultipleCorrelations
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.SmcCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.SmcCheck, value);
                        }
                    }

                    public static bool SampleMoments
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.SampleMomCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.SampleMomCheck, value);
                        }
                    }

                    public static bool DSeparation
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.DSeparationCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.DSeparationCheck, value);
                        }
                    }

                    /// <summary>
                    /// ImpliedMoments and AllImpliedMoments are separate checkboxes.
                    /// </summary>
                    public static bool ImpliedMoments
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.ImpliedMomCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.ImpliedMomCheck, value);
                        }
                    }

                    public static bool AllImpliedMoments
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.AllImpliedMomCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.AllImpliedMomCheck, value);
                        }
                    }

                    public static bool ResidualMoments
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.ResidualMomCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.ResidualMomCheck, value);
                        }
                    }

                    public static bool ModificationIndices
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.ModsCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.ModsCheck, value);
                        }
                    }

                    public static bool IndirectDirectAndTotalEffects
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.TotalEffectsCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.TotalEffectsCheck, value);
                        }
                    }

                    public static bool FactorScoreWeights
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.FactorScoresCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.FactorScoresCheck, value);
                        }
                    }

                    public static bool CovariancesOfEstimates
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.CovestCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.CovestCheck, value);
                        }
                    }

                    public static bool CorrelationsOfEstimates
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.CorestCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.CorestCheck, value);
                        }
                    }

                    public static bool CriticalRatiosForDifferences
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.CrdiffCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.CrdiffCheck, value);
                        }
                    }

                    /// <summary>
                    /// Maps to NormalityCheckCheck.
                    /// </summary>
                    public static bool TestsForNormalityAndOutliers
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.NormalityCheckCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.NormalityCheckCheck, value);
                        }
                    }

                    public static bool ObservedInformationMatrix
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.ObservedInfoCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.ObservedInfoCheck, value);
                        }
                    }

                    /// <summary>
                    /// A string, and the one text setting on this tab.
                    /// </summary>
                    public static string ThresholdForModificationIndices
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.AnalysisPropertiesForm.ModsText);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.AnalysisPropertiesForm.ModsText, value, ADRAW.AnalysisPropertiesForm._Label2_3);
                        }
                    }
                }
                public class Bootstrap
                {
                    public static void Show()
                    {
                        if (MControls.Unavailable(ADRAW.AnalysisPropertiesForm))
                            return;
                        MTabControl.Show(ADRAW.AnalysisPropertiesForm.TabBootstrap);
                    }

                    public static bool PerformBootstrap
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.DoBootstrapCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.DoBootstrapCheck, value);
                        }
                    }

                    public static bool PercentileConfidenceIntervals
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.ConfidencePCCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.ConfidencePCCheck, value);
                        }
                    }

                    public static bool BiasCorrectedConfidenceIntervals
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.ConfidenceBCCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.ConfidenceBCCheck, value);
                        }
                    }

                    public static bool BootstrapADF
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.BootADFCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.BootADFCheck, value);
                        }
                    }

                    public static bool BootstrapML
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.BootMLCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.BootMLCheck, value);
                        }
                    }

                    public static bool BootstrapGLS
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.BootGLSCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.BootGLSCheck, value);
                        }
                    }

                    public static bool BootstrapSLS
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.BootSLSCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.BootSLSCheck, value);
                        }
                    }

                    public static bool BootstrapULS
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.BootULSCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.BootULSCheck, value);
                        }
                    }

                    /// <summary>
                    /// Counts are strings, passed as text.
                    /// </summary>
                    public static string NumberOfBootstrapSamples
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.AnalysisPropertiesForm.BootstrapText);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.AnalysisPropertiesForm.BootstrapText, value, ADRAW.AnalysisPropertiesForm._Label2_3);
                        }
                    }

                    public static string PCConfidenceLevel
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.AnalysisPropertiesForm.ConfidencePCText);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.AnalysisPropertiesForm.ConfidencePCText, value, ADRAW.AnalysisPropertiesForm._Label2_3);
                        }
                    }

                    public static string BCConfidenceLevel
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.AnalysisPropertiesForm.ConfidenceBCText);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.AnalysisPropertiesForm.ConfidenceBCText, value, ADRAW.AnalysisPropertiesForm._Label2_3);
                        }
                    }

                    /// <summary>
                    /// Maps to BootNormalCheck.
                    /// </summary>
                    public static bool MonteCarlo
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.BootNormalCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.BootNormalCheck, value);
                        }
                    }

                    /// <summary>
                    /// Maps to BootVerifyCheck.
                    /// </summary>
                    public static bool ReportDetailsOfEachBootstrapSample
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.BootVerifyCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.BootVerifyCheck, value);
                        }
                    }

                    /// <summary>
                    /// Maps to BootBSCheck.
                    /// </summary>
                    public static bool BollenStineBootstrap
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.BootBSCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.BootBSCheck, value);
                        }
                    }

                    public static string Bootfactor
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.AnalysisPropertiesForm.BootFactorText);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.AnalysisPropertiesForm.BootFactorText, value, ADRAW.AnalysisPropertiesForm._Label2_3);
                        }
                    }
                }
                public class Permutations
                {
                    public static void Show()
                    {
                        if (MControls.Unavailable(ADRAW.AnalysisPropertiesForm))
                            return;
                        MTabControl.Show(ADRAW.AnalysisPropertiesForm.TabPermutations);
                    }

                    public static bool PerformPermutationsTest
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.DoPermuteCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.DoPermuteCheck, value);
                        }
                    }

                    public static bool ReportDetails
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.PermuteDetailCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.PermuteDetailCheck, value);
                        }
                    }

                    /// <summary>
                    /// A string count, passed as text.
                    /// </summary>
                    public static string NumberOfRandomPermutations
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.AnalysisPropertiesForm.PermuteText);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.AnalysisPropertiesForm.PermuteText, value, ADRAW.AnalysisPropertiesForm._Label2_3);
                        }
                    }

                    /// <summary>
                    /// AllPermutations and RandomPermutations wrap the OptionPermute_ buttons.
                    /// </summary>
                    public class AllPermutations
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(ADRAW.AnalysisPropertiesForm.OptionPermute_All);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(ADRAW.AnalysisPropertiesForm.OptionPermute_All);
                        }
                    }

                    public class RandomPermutations
                    {
                        public static void Pick()
                        {
                            MRadioButton.PickRadioButton(ADRAW.AnalysisPropertiesForm.OptionPermute_Random);
                        }

                        public static bool IsPicked()
                        {
                            return MRadioButton.RadioButtonIsPicked(ADRAW.AnalysisPropertiesForm.OptionPermute_Random);
                        }
                    }
                }
                public class RandomNumbers
                {
                    public static void Show()
                    {
                        if (MControls.Unavailable(ADRAW.AnalysisPropertiesForm))
                            return;
                        MTabControl.Show(ADRAW.AnalysisPropertiesForm.TabRandomNumbers);
                    }

                    /// <summary>
                    /// The seed is a string, passed as text.
                    /// </summary>
                    public static string SeedForRandomNumbers
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.AnalysisPropertiesForm.SeedText);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.AnalysisPropertiesForm.SeedText, value, ADRAW.AnalysisPropertiesForm._Label2_3);
                        }
                    }

                    /// <summary>
                    /// Maps to SpecranCheck.
                    /// </summary>
                    public static bool UseOriginalRandomNumberGenerator
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.AnalysisPropertiesForm.SpecranCheck);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.AnalysisPropertiesForm.SpecranCheck, value);
                        }
                    }
                }
                public class Title
                {
                    public static void Show()
                    {
                        if (MControls.Unavailable(ADRAW.AnalysisPropertiesForm))
                            return;
                        MTabControl.Show(ADRAW.AnalysisPropertiesForm.TabTitle);
                    }

                    /// <summary>
                    /// Maps to DescribeText.
                    /// </summary>
                    public static string TitleAndDescriptionOfAnalysis
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.AnalysisPropertiesForm.DescribeText);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.AnalysisPropertiesForm.DescribeText, value, ADRAW.AnalysisPropertiesForm._Label2_3);
                        }
                    }
                }
            }

            public class ObjectProperties
            {
                public static void Show(int elementNumber)
                {
                    Show(Pd.GetPDElement(elementNumber));
                }
                public static void Show(string variableName)
                {
                    Show(Pd.GetPDElement(variableName));
                }
                /// <summary>
                /// The property tool is selected, then the element is clicked.
                /// </summary>
                public static void Show(PDElement theElement)
                {
                    Show();
                    Pd.ClickMouse(theElement);
                }
                /// <summary>
                /// Opening the dialog selects the property tool. Clicking an element afterwards is
                /// what loads its properties into the dialog.
                /// </summary>
                public static void Show()
                {
                    Pd.MStart();
                    TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.PropObject);
                }
                /// <summary>
                /// Returns quietly when the form is unavailable, like DegreesOfFreedom.Hide.
                /// </summary>
                public static void Hide()
                {
                    if (MControls.Unavailable(ADRAW.ObjectPropertiesForm))
                        return;
                    ADRAW.ObjectPropertiesForm.Close();
                }
                public class Text
                {
                    public static void Show()
                    {
                        if (MControls.Unavailable(ADRAW.ObjectPropertiesForm))
                            return;
                        MTabControl.Show(ADRAW.ObjectPropertiesForm.TabPageText);
                    }

                    public static string FontSize
                    {
                        get
                        {
                            return MCombo.GetValue(ADRAW.ObjectPropertiesForm.VariableSizeCombo);
                        }
                        set
                        {
                            MCombo.SetValue(ADRAW.ObjectPropertiesForm.VariableSizeCombo, value);
                        }
                    }

                    public static string FontStyle
                    {
                        get
                        {
                            return MCombo.GetValue(ADRAW.ObjectPropertiesForm.VariableStyleCombo);
                        }
                        set
                        {
                            MCombo.SetValue(ADRAW.ObjectPropertiesForm.VariableStyleCombo, value);
                        }
                    }

                    /// <summary>
                    /// VariableText_0 and VariableText_1 have matching labels.
                    /// </summary>
                    public static string VariableName
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.ObjectPropertiesForm.VariableText_0);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.ObjectPropertiesForm.VariableText_0, value, ADRAW.ObjectPropertiesForm._VariableLabel_0);
                        }
                    }

                    public static string VariableLabel
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.ObjectPropertiesForm.VariableText_1);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.ObjectPropertiesForm.VariableText_1, value, ADRAW.ObjectPropertiesForm._VariableLabel_1);
                        }
                    }
                }

                public class Parameters
                {
                    public static void Show()
                    {
                        if (MControls.Unavailable(ADRAW.ObjectPropertiesForm))
                            return;
                        MTabControl.Show(ADRAW.ObjectPropertiesForm.TabPageParameters);
                    }

                    public static string FontSize
                    {
                        get
                        {
                            return MCombo.GetValue(ADRAW.ObjectPropertiesForm.ParameterSizeCombo);
                        }
                        set
                        {
                            MCombo.SetValue(ADRAW.ObjectPropertiesForm.ParameterSizeCombo, value);
                        }
                    }

                    public static string FontStyle
                    {
                        get
                        {
                            return MCombo.GetValue(ADRAW.ObjectPropertiesForm.ParameterStyleCombo);
                        }
                        set
                        {
                            MCombo.SetValue(ADRAW.ObjectPropertiesForm.ParameterStyleCombo, value);
                        }
                    }

                    public static string Orientation
                    {
                        get
                        {
                            return MCombo.GetValue(ADRAW.ObjectPropertiesForm.ParameterOrientationCombo);
                        }
                        set
                        {
                            MCombo.SetValue(ADRAW.ObjectPropertiesForm.ParameterOrientationCombo, value);
                        }
                    }

                    /// <summary>
                    /// Variance, Covariance and RegressionWeight all read and write ParameterText2,
                    /// so they are one field under three names; the element shown decides which one
                    /// it means.
                    /// </summary>
                    public static string Variance
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.ObjectPropertiesForm.ParameterText2);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.ObjectPropertiesForm.ParameterText2, value, ADRAW.ObjectPropertiesForm.ParameterLabel2);
                        }
                    }

                    public static string Covariance
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.ObjectPropertiesForm.ParameterText2);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.ObjectPropertiesForm.ParameterText2, value, ADRAW.ObjectPropertiesForm.ParameterLabel2);
                        }
                    }

                    public static string RegressionWeight
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.ObjectPropertiesForm.ParameterText2);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.ObjectPropertiesForm.ParameterText2, value, ADRAW.ObjectPropertiesForm.ParameterLabel2);
                        }
                    }

                    /// <summary>
                    /// Mean and Intercept share ParameterText1 in the same way.
                    /// </summary>
                    public static string Mean
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.ObjectPropertiesForm.ParameterText1);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.ObjectPropertiesForm.ParameterText1, value, ADRAW.ObjectPropertiesForm.ParameterLabel1);
                        }
                    }

                    public static string Intercept
                    {
                        get
                        {
                            return MTextBox.GetValue(ADRAW.ObjectPropertiesForm.ParameterText1);
                        }
                        set
                        {
                            MTextBox.SetValue(ADRAW.ObjectPropertiesForm.ParameterText1, value, ADRAW.ObjectPropertiesForm.ParameterLabel1);
                        }
                    }
                }

                public class Colors
                {
                    public static void Show()
                    {
                        if (MControls.Unavailable(ADRAW.ObjectPropertiesForm))
                            return;
                        MTabControl.Show(ADRAW.ObjectPropertiesForm.TabPageParameters);
                    }

                    /// <summary>
                    /// Backed by PenwidthCombo.
                    /// </summary>
                    public static string LineWidth
                    {
                        get
                        {
                            return MCombo.GetValue(ADRAW.ObjectPropertiesForm.PenwidthCombo);
                        }
                        set
                        {
                            MCombo.SetValue(ADRAW.ObjectPropertiesForm.PenwidthCombo, value);
                        }
                    }
                }
                /// <summary>
                /// This class has a Show only.
                /// </summary>
                public class Format
                {
                    public static void Show()
                    {
                        if (MControls.Unavailable(ADRAW.ObjectPropertiesForm))
                            return;
                        MTabControl.Show(ADRAW.ObjectPropertiesForm.TabPageFormat);
                    }
                }
                public class Visibility
                {
                    public static void Show()
                    {
                        if (MControls.Unavailable(ADRAW.ObjectPropertiesForm))
                            return;
                        MTabControl.Show(ADRAW.ObjectPropertiesForm.TabPageVisibility);
                    }

                    /// <summary>
                    /// Four checkboxes on the visibility tab.
                    /// </summary>
                    public static bool UseVisibilitySettings
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.ObjectPropertiesForm.checkUseVisibility);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.ObjectPropertiesForm.checkUseVisibility, value);
                        }
                    }

                    public static bool ShowPicture
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.ObjectPropertiesForm.CheckVisible_Picture);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.ObjectPropertiesForm.CheckVisible_Picture, value);
                        }
                    }

                    public static bool ShowParameters
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.ObjectPropertiesForm.CheckVisible_Parameters);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.ObjectPropertiesForm.CheckVisible_Parameters, value);
                        }
                    }

                    public static bool ShowName
                    {
                        get
                        {
                            return MCheckBox.Value(ADRAW.ObjectPropertiesForm.CheckVisible_Name);
                        }
                        set
                        {
                            MCheckBox.SetCheckBox(ADRAW.ObjectPropertiesForm.CheckVisible_Name, value);
                        }
                    }
                }
            }
            public class VariablesInModel
            {
                public static void Show()
                {
                    Pd.MStart();
                    TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.ListModelVariables);
                }
                public static void Hide()
                {
                    Pd.MStart();
                    // GuaranteeButtonOut forces the list off, the opposite of Show.
                    TBox1Form.GuaranteeButtonOut(ADRAW.Cmd.ListModelVariables);
                }
            }
            /// <summary>
            /// Show and Hide force the list on and off, so repeating a call gives the same result.
            /// </summary>
            public class VariablesInDataset
            {
                public static void Show()
                {
                    Pd.MStart();
                    TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.ListDataVariables);
                }
                public static void Hide()
                {
                    Pd.MStart();
                    TBox1Form.GuaranteeButtonOut(ADRAW.Cmd.ListDataVariables);
                }
            }
            /// <summary>
            /// The same on-off pair as VariablesInModel, for the parameters list.
            /// </summary>
            public class Parameters
            {
                public static void Show()
                {
                    Pd.MStart();
                    TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.ListParameters);
                }
                public static void Hide()
                {
                    Pd.MStart();
                    TBox1Form.GuaranteeButtonOut(ADRAW.Cmd.ListParameters);
                }
            }
        }
    }
}
