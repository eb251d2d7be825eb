/*
 * Static wrappers drive the analysis user interface from code. Each method invokes a command
 * object, works a control on a form's default instance, or flips a toolbar state button on the
 * specification-search form. Nested classes follow a menu and dialog hierarchy: Analyze covers
 * estimates and observed/unobserved toggling, and its nested classes cover groups, models, the
 * modeling lab, degrees of freedom and specification search, whose Options class reaches the
 * options form's tabs, check boxes, radio buttons and column list. Most specification-search
 * actions pass through DispatchSpecSearchMenu. The only shared state is the DefInstance singletons
 * of frmSpecSearch and frmOptions, so every call acts on whatever those instances hold when it
 * runs.
 */
using System;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Implementation;
using ActiproSoftware.Text.Utility;
using Infragistics.Win.UltraWinToolbars;
using Microsoft.VisualBasic;

namespace Zenrara
{
    /// <summary>
    /// Holds no state and no behavior of its own; it is only the outer container, so callers reach
    /// everything as under_development_do_not_use.Analyze and the classes nested below it.
    /// </summary>
    public class under_development_do_not_use
    {
        public under_development_do_not_use()
        {
        }



        /// <summary>
        /// Every member of Analyze and its nested classes is static and every constructor is empty,
        /// so creating an instance has no effect; the classes exist only to group entry points by
        /// menu area.
        /// </summary>
        public class Analyze
        {
            public Analyze()
            {
            }


            /// <summary>
            /// The pd.VerifyHaveInput call comes first, so if it throws, the CalculateEstimates
            /// command is never invoked; most other entry points in this class follow the same
            /// check-then-invoke order.
            /// </summary>
            public static void CalculateEstimates()
            {
                pd.VerifyHaveInput();
                Cmd.CalculateEstimates.Invoke();
            }


            /// <summary>
            /// Resolves the element from its number through pd.GetElement and hands it to the
            /// PDElement overload, so the number and name overloads share one code path that ends
            /// in the parameterless overload plus a click.
            /// </summary>
            public static void ToggleObservedUnobserved( int elementNumber )
            {
                ToggleObservedUnobserved( pd.GetElement( elementNumber ) );
            }


            public static void ToggleObservedUnobserved( string variableName )
            {
                ToggleObservedUnobserved( pd.GetElement( variableName ) );
            }


            /// <summary>
            /// The parameterless overload runs first, invoking the Toggle command, and only then is
            /// the element clicked; swapping the two calls would send the click before the toggle
            /// command had been invoked.
            /// </summary>
            public static void ToggleObservedUnobserved( PDElement theElement )
            {
                ToggleObservedUnobserved();
                pd.ClickMouse( theElement );
            }


            /// <summary>
            /// Unlike the other entry points here, this one calls pd.VerifyDoesNotHaveInput rather
            /// than pd.VerifyHaveInput before invoking its command; each element-taking overload
            /// passes through this check as well.
            /// </summary>
            public static void ToggleObservedUnobserved()
            {
                pd.VerifyDoesNotHaveInput();
                Cmd.Toggle.Invoke();
            }


            /// <summary>
            /// Group-management actions reached through the main MDI form; Show, Add, Delete and
            /// Rename each begin with pd.VerifyHaveInput, while Hide does not.
            /// </summary>
            public class ManageGroups
            {
                public ManageGroups()
                {
                }


                public static void Show()
                {
                    pd.VerifyHaveInput();
                    Cmd.ManageGroups.Invoke();
                    // Refresh runs after the command has been invoked, so it acts on the
                    // ManageGroups form as the command left it rather than on its earlier state.
                    MDIU.frmMDIMain.ManageGroups.Refresh();
                }


                public static void Hide()
                {
                    // No pd check precedes the unload, so Hide can be called in the same
                    // situations where Show would stop at VerifyHaveInput.
                    def.Unload( MDIU.frmMDIMain.ManageGroups );
                }


                public static void Add()
                {
                    pd.VerifyHaveInput();
                    frmGroupNameU.Add();
                    // The group-name display update runs only after frmGroupNameU.Add returns,
                    // with false passed as its argument.
                    DisplayU.UpdateGroupName( false );
                }


                public static void Delete()
                {
                    pd.VerifyHaveInput();
                    // The main form's DeleteGroup member is handed to frmGroupNameU.Delete; unlike
                    // Add, no DisplayU.UpdateGroupName call follows the delete.
                    frmGroupNameU.Delete( MDIU.frmMDIMain.DeleteGroup );
                }


                public static void Rename( string newGroupName )
                {
                    pd.VerifyHaveInput();
                    // No group is chosen here: the rename is applied by RenameSelectedGroupTo on
                    // the ManageGroups form, so which group changes depends on that form's current
                    // selection.
                    MDIU.frmMDIMain.ManageGroups.RenameSelectedGroupTo( newGroupName );
                }
            }


            /// <summary>
            /// Opens model management through its command after the usual pd.VerifyHaveInput check;
            /// it has no Hide counterpart.
            /// </summary>
            public class ManageModels
            {
                public ManageModels()
                {
                }


                public static void Show()
                {
                    pd.VerifyHaveInput();
                    Cmd.ManageModels.Invoke();
                }
            }


            /// <summary>
            /// Opens the modeling lab by invoking Cmd.Lab after the pd.VerifyHaveInput check.
            /// </summary>
            public class ModelingLab
            {
                public ModelingLab()
                {
                }


                public static void Show()
                {
                    pd.VerifyHaveInput();
                    Cmd.Lab.Invoke();
                }
            }


            /// <summary>
            /// Show invokes the Df command after the input check; Hide closes the DegreesOfFreedom
            /// form reached through the main MDI form.
            /// </summary>
            public class DegreesOfFreedom
            {
                public DegreesOfFreedom()
                {
                }


                public static void Show()
                {
                    pd.VerifyHaveInput();
                    Cmd.Df.Invoke();
                }


                public static void Hide()
                {
                    if( !def.IsLoaded( MDIU.frmMDIMain.DegreesOfFreedom ) ) MDIU.frmMDIMain.DegreesOfFreedom.Close();
                }
            }


            /// <summary>
            /// Actions on the specification-search form, frmSpecSearch.DefInstance. Most of them
            /// look up a message through Translator and pass it to DispatchSpecSearchMenu as a
            /// toolbar key; the rest set form fields, select grid rows or change arrows on
            /// elements.
            /// </summary>
            public class SpecificationSearch
            {
                public SpecificationSearch()
                {
                }


                public static void Show()
                {
                    pd.VerifyHaveInput();
                    // This is the one Show in the class that goes through CmdU.InvokeModeless
                    // instead of calling Invoke on the command.
                    CmdU.InvokeModeless( Cmd.SpecificationSearch );
                }

                /// <summary>
                /// Result and FileName are both assigned before Close, so they are already on the
                /// form when the close happens; moving Close above them would close the form
                /// without them.
                /// </summary>
                public static void HideAfterSaving( string fileName )
                {
                    var theFrm = Zenrara.NSSpecSearch.frmSpecSearch.DefInstance;
                    if( def.IsLoaded( theFrm ) ) return;
                    theFrm.Result = Zenrara.NSSpecSearch.frmSpecSearch.Exits.CloseAndSave;
                    theFrm.FileName = fileName;
                    theFrm.Close();
                }


                /// <summary>
                /// Same sequence as HideAfterSaving, but Result is set to CloseWithoutSaving and
                /// FileName is left as it was.
                /// </summary>
                public static void HideWithoutSaving()
                {
                    var theFrm = Zenrara.NSSpecSearch.frmSpecSearch.DefInstance;
                    if( def.IsLoaded( theFrm ) ) return;
                    theFrm.Result = Zenrara.NSSpecSearch.frmSpecSearch.Exits.CloseWithoutSaving;
                    theFrm.Close();
                }


                /// <summary>
                /// The translated message serves as the key into the toolbar's Tools collection, so
                /// the text Translator returns must match a tool key on UBar1 exactly or the lookup
                /// will not reach the intended button.
                /// </summary>
                public static void MakeArrowsOptional()
                {
                    var toolName = Translator.GetSpecsearchmsg( 118212 );

                    DispatchSpecSearchMenu( toolName );
                }


                public static void MakeArrowsRequired()
                {
                    var toolName = Translator.GetSpecsearchmsg( 118245 );

                    DispatchSpecSearchMenu( toolName );
                }


                public static void PerformSpecificationSearch()
                {
                    var toolName = Translator.GetSpecsearchmsg( 121909 );

                    DispatchSpecSearchMenu( toolName );
                }


                public static void ShowAllOptionalArrows()
                {
                    var toolName = Translator.GetSpecsearchmsg( 121924 );

                    DispatchSpecSearchMenu( toolName );
                }


                public static void HideAllOptionalArrows()
                {
                    var toolName = Translator.GetSpecsearchmsg( 121947 );

                    DispatchSpecSearchMenu( toolName );
                }


                /// <summary>
                /// Same pattern as the other toolbar actions, with the lookup inlined into the
                /// dispatch call instead of held in a local.
                /// </summary>
                public static void DecreaseDecimalPlaces()
                {
                    DispatchSpecSearchMenu( Translator.GetSpecsearchmsg( 121993 ) );
                }


                public static void IncreaseDecimalPlaces()
                {
                    var toolName = Translator.GetSpecsearchmsg( 122018 );

                    DispatchSpecSearchMenu( toolName );
                }


                public static void ShowShortList()
                {
                    DispatchSpecSearchMenu( Translator.GetSpecsearchmsg( 122043 ) );
                }


                public static void ShowPathDiagram()
                {
                    DispatchSpecSearchMenu( Translator.GetSpecsearchmsg( 122087 ) );
                }


                public static void ShowParameterEstimatesOnPathDiagram()
                {
                    var toolName = Translator.GetSpecsearchmsg( 122110 );

                    DispatchSpecSearchMenu( toolName );
                }


                public static void CopyRowsToClipboard()
                {
                    var toolName = Translator.GetSpecsearchmsg( 122145 );

                    DispatchSpecSearchMenu( toolName );
                }


                /// <summary>
                /// The showPrintDialog argument overrides the form's ShowPrintDialogBeforePrinting
                /// flag only while the print tool is being dispatched.
                /// </summary>
                public static void Print( bool showPrintDialog )
                {
                    var theFrm = Zenrara.NSSpecSearch.frmSpecSearch.DefInstance;
                    if( def.IsLoaded( theFrm ) ) return;

                    try
                    {
                        // The flag is set before the dispatch so that it is already in place when
                        // the print tool's state changes.
                        theFrm.ShowPrintDialogBeforePrinting = showPrintDialog;
                        var toolName = Translator.GetSpecsearchmsg( 122162 );

                        DispatchSpecSearchMenu( toolName );
                    }
                    catch( Exception e )
                    {
                    }
                    finally
                    {
                        // The finally block runs on every path, including when the tool lookup or
                        // cast throws, so after any call the flag is back at true whatever
                        // showPrintDialog was.
                        theFrm.ShowPrintDialogBeforePrinting = true; // Restore it.
                    }
                }


                public static void PrintPreview()
                {
                    DispatchSpecSearchMenu( Translator.GetSpecsearchmsg( 122181 ) );
                }


                public static void AboutThisProgram()
                {
                    var toolName = Translator.GetSpecsearchmsg( 122204 );

                    DispatchSpecSearchMenu( toolName );
                }


                public static void Help()
                {
                    var toolName = Translator.GetSpecsearchmsg( 122231 );

                    DispatchSpecSearchMenu( toolName );
                }


                /// <summary>
                /// Shared by the toolbar actions above and by Options.Show. It finds the tool by
                /// key in UBar1.Tools, casts it to StateButtonTool and reverses its Checked state.
                /// The cast throws InvalidCastException if the key names a tool of another type.
                /// </summary>
                private static void DispatchSpecSearchMenu( string toolName )
                {
                    var theFrm = Zenrara.NSSpecSearch.frmSpecSearch.DefInstance;
                    if( def.IsLoaded( theFrm ) ) return;

                    var tool = (StateButtonTool)theFrm.UBar1.Tools[toolName];
                    // Flipping rather than assigning means each call reverses the current state: a
                    // checked tool ends unchecked, and two calls in a row restore where it
                    // started.
                    tool.Checked = !tool.Checked;
                }


                /// <summary>
                /// The element at index must report HasCausalEffect for OnArrow to run. For
                /// example, an element at index 3 without a causal effect gets no OnArrow call; a
                /// system-modal message box is shown instead.
                /// </summary>
                public static void MakeOptional( int index )
                {
                    var anElement = IllegalGroupNameU.Elements[index];
                    if( anElement.HasCausalEffect())
                    {
                        SpecSearchU.TheSpecSearch.OnArrow( IllegalGroupNameU.Elements[index] );
                    }
                    else
                    {
                        var message = Translator.GetSpecsearchmsg( 175314 );
                        Interaction.MsgBox( message, MsgBoxStyle.SystemModal );
                    }
                }


                /// <summary>
                /// Mirrors MakeOptional with OffArrow in place of OnArrow, using the same
                /// HasCausalEffect test and the same message ID when that test fails.
                /// </summary>
                public static void MakeRequired( int index )
                {
                    PDElement element = IllegalGroupNameU.Elements[index];
                    if (element.HasCausalEffect())
                    {
                        SpecSearchU.TheSpecSearch.OffArrow(IllegalGroupNameU.Elements[index]);
                    }
                    else
                    {
                        var message = Translator.GetSpecsearchmsg(175314);
                        Interaction.MsgBox(message, MsgBoxStyle.SystemModal);
                    }
                    
                }


                /// <summary>
                /// A single row is treated as a range whose two ends are equal.
                /// </summary>
                public static void SelectRows( int row )
                {
                    SelectRows( row, row );
                }


                public static void SelectRows( int row1, int row2 )
                {
                    var theFrm = Zenrara.NSSpecSearch.frmSpecSearch.DefInstance;
                    if( def.IsLoaded( theFrm ) ) return;

                    // Column 1 is passed as both column arguments, so only the row bounds vary:
                    // SelectRows(4) ends up calling Select(4, 1, 4, 1), and SelectRows(2, 5) calls
                    // Select(2, 1, 5, 1).
                    theFrm.Grid1.Select( row1, 1, row2, 1 );
                }


                /// <summary>
                /// Entry points for the specification-search options: Show goes through the main
                /// form's toolbar, and the nested classes work the frmOptions dialog directly.
                /// </summary>
                public class Options
                {
                    public Options()
                    {
                    }

                    public static void Show()
                    {
                        // A nested class may call a private static member of its enclosing class,
                        // so this reuses the same toolbar-flip path as the other
                        // SpecificationSearch actions.
                        under_development_do_not_use.Analyze.SpecificationSearch.DispatchSpecSearchMenu( Translator.GetSpecsearchmsg( 121579 ) );
                    }

                    /// <summary>
                    /// Controls on the Current Results tab of frmOptions.DefInstance. The
                    /// properties read and write check boxes through optionsU, and the nested
                    /// classes wrap radio buttons, the reset button and the column list.
                    /// </summary>
                    public class CurrentResults
                    {
                        public CurrentResults()
                        {
                        }


                        public static void Show()
                        {
                            var theFrm = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                            if( def.IsLoaded( theFrm ) ) return;
                            var theFrm2 = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                            // TabsU.Show is given the form's CurrentResults member, the tab this
                            // class is named for.
                            TabsU.Show( theFrm2.CurrentResults );
                        }


                        /// <summary>
                        /// Nothing is cached: each get calls optionsU.GetCheckBox on the live check
                        /// box, and each set passes value to optionsU.SetCheckBox, so reads always
                        /// reflect the control's current state. The three properties that follow
                        /// use the same pattern on their own check boxes.
                        /// </summary>
                        public static bool IgnoreInadmissibilityAndInstability
                        {
                            get
                            {
                                var retVal = optionsU.GetCheckBox( Zenrara.NSSpecSearch.frmOptions.DefInstance.chkIgnore );
                                return ( retVal );
                            }
                            
                            set
                            {
                                var form = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                optionsU.SetCheckBox( form.chkIgnore, value );
                            }
                        }


                        public static bool ShowSaturatedModel
                        {
                            get
                            {
                                var form = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                var retVal = optionsU.GetCheckBox( form.chkShowSaturated );
                                return ( retVal );
                            }
                            set
                            {
                                var form = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                optionsU.SetCheckBox( form.chkShowSaturated, value );
                            }
                        }


                        public static bool ShowNullModels
                        {
                            get
                            {
                                var form = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                var retVal = optionsU.GetCheckBox( form.chkShowNull );
                                return ( retVal );
                            }
                            set
                            {
                                var form = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                optionsU.SetCheckBox( form.chkShowNull, value );
                            }
                        }


                        public static bool KeepOnTop
                        {
                            get
                            {
                                var form = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                var retVal = optionsU.GetCheckBox( form.chkKeepOnTop );
                                return ( retVal );
                            }
                            set
                            {
                                var form = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                optionsU.SetCheckBox( form.chkKeepOnTop, value );
                            }
                        }

                        /// <summary>
                        /// Raw, ZeroBased, AkaikeWeightsBayesFactorsMax1 and
                        /// AkaikeWeightsBayesFactorsSum1 each wrap one radio button on frmOptions.
                        /// Pick selects that button through radioButtonsU, and IsPicked returns
                        /// radioButtonsU's answer for the same button.
                        /// </summary>
                        public class Raw
                        {
                            public Raw()
                            {
                            }


                            public static void Pick()
                            {
                                var form = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                radioButtonsU.PickRadioButton( form._optionAIC_raw );
                            }


                            public static bool IsPicked()
                            {
                                var form = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                var retVal = radioButtonsU.IsPickedRadioButton( form._optionAIC_raw );
                                return ( retVal );
                            }
                        }

                        /// <summary>
                        /// Same Pick and IsPicked pair as Raw, bound to the _optionAIC_zero_based
                        /// radio button.
                        /// </summary>
                        public class ZeroBased
                        {
                            public ZeroBased()
                            {
                            }


                            public static void Pick()
                            {
                                var form = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                radioButtonsU.PickRadioButton( form._optionAIC_zero_based );
                            }


                            public static bool IsPicked()
                            {
                                var form = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                var retVal = radioButtonsU.IsPickedRadioButton( form._optionAIC_zero_based );
                                return ( retVal );
                            }
                        }

                        /// <summary>
                        /// Same pattern, bound to the _optionAIC_max1 radio button.
                        /// </summary>
                        public class AkaikeWeightsBayesFactorsMax1
                        {
                            public AkaikeWeightsBayesFactorsMax1()
                            {
                            }


                            public static void Pick()
                            {
                                var form = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                radioButtonsU.PickRadioButton(form._optionAIC_max1);
                            }


                            public static bool IsPicked()
                            {
                                var form = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                var retVal = radioButtonsU.IsPickedRadioButton(form._optionAIC_max1);
                                return (retVal);
                            }
                        }

                        /// <summary>
                        /// Same pattern, bound to _optionAIC_sum1, with the form reached inline
                        /// rather than through a local.
                        /// </summary>
                        public class AkaikeWeightsBayesFactorsSum1
                        {
                            public AkaikeWeightsBayesFactorsSum1()
                            {
                            }


                            public static void Pick()
                            {
                                radioButtonsU.PickRadioButton(Zenrara.NSSpecSearch.frmOptions.DefInstance._optionAIC_sum1);
                            }


                            public static bool IsPicked()
                            {
                                var retVal = radioButtonsU.IsPickedRadioButton(Zenrara.NSSpecSearch.frmOptions.DefInstance._optionAIC_sum1);
                                return (retVal);
                            }
                        }

                        public class Reset
                        {
                            public Reset()
                            {
                            }


                            /// <summary>
                            /// Pushes cmdReset through buttonsU; which options change as a result
                            /// depends on that button's own handler, not on anything here.
                            /// </summary>
                            public static void Push()
                            {
                                var form = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                buttonsU.PushButton( form.cmdReset );
                            }
                        }

                        /// <summary>
                        /// Each property maps one frmSpecSearch.Cols value to an item in the
                        /// options form's List1 and reads or writes that item's checked state
                        /// through the two private helpers at the end of the class.
                        /// </summary>
                        public class Display
                        {
                            public Display()
                            {
                            }


                            /// <summary>
                            /// Reads and writes the list item for colModel.
                            /// </summary>
                            public static bool ModelNumber
                            {
                                get
                                {
                                    var retVal = GetCheckListBoxItem(Zenrara.NSSpecSearch.frmSpecSearch.Cols.colModel);
                                    return ( retVal );
                                }
                                set
                                {
                                    SetCheckListBoxItem( Zenrara.NSSpecSearch.frmSpecSearch.Cols.colModel, value );
                                }

                            }


                            public static bool ModelName
                            {
                                get
                                {
                                    var retVal = GetCheckListBoxItem(Zenrara.NSSpecSearch.frmSpecSearch.Cols.colModelName);
                                    return ( retVal );
                                }
                                set
                                {
                                    SetCheckListBoxItem( Zenrara.NSSpecSearch.frmSpecSearch.Cols.colModelName, value );
                                }

                            }


                            public static bool Params
                            {
                                get
                                {
                                    var retVal = GetCheckListBoxItem(Zenrara.NSSpecSearch.frmSpecSearch.Cols.colParams);
                                    return ( retVal );
                                }
                                set
                                {
                                    SetCheckListBoxItem( Zenrara.NSSpecSearch.frmSpecSearch.Cols.colParams, value );
                                }

                            }


                            public static bool Df
                            {
                                get
                                {
                                    var retVal = GetCheckListBoxItem(Zenrara.NSSpecSearch.frmSpecSearch.Cols.colDF);
                                    return ( retVal );
                                }
                                set
                                {
                                    SetCheckListBoxItem( Zenrara.NSSpecSearch.frmSpecSearch.Cols.colDF, value );
                                }

                            }


                            /// <summary>
                            /// Property names do not always match the column they map to: C uses
                            /// colCMin, CMinusDf uses colDifference, COverDf uses colRatio, Notes
                            /// uses colNote and DerivedFitIndices uses colDerived.
                            /// </summary>
                            public static bool C
                            {
                                get
                                {
                                    var retVal = GetCheckListBoxItem(Zenrara.NSSpecSearch.frmSpecSearch.Cols.colCMin);
                                    return ( retVal );
                                }
                                set
                                {
                                    SetCheckListBoxItem( Zenrara.NSSpecSearch.frmSpecSearch.Cols.colCMin, value );
                                }

                            }


                            public static bool CMinusDf
                            {
                                get
                                {
                                    var retVal = GetCheckListBoxItem(Zenrara.NSSpecSearch.frmSpecSearch.Cols.colDifference);
                                    return ( retVal );
                                }
                                set
                                {
                                    SetCheckListBoxItem( Zenrara.NSSpecSearch.frmSpecSearch.Cols.colDifference, value );
                                }

                            }


                            public static bool AIC
                            {
                                get
                                {
                                    var retVal = GetCheckListBoxItem(Zenrara.NSSpecSearch.frmSpecSearch.Cols.colAIC);
                                    return ( retVal );
                                }
                                set
                                {
                                    SetCheckListBoxItem( Zenrara.NSSpecSearch.frmSpecSearch.Cols.colAIC, value );
                                }

                            }


                            public static bool BCC
                            {
                                get
                                {
                                    var retVal = GetCheckListBoxItem(Zenrara.NSSpecSearch.frmSpecSearch.Cols.colBCC);
                                    return ( retVal );
                                }
                                set
                                {
                                    SetCheckListBoxItem( Zenrara.NSSpecSearch.frmSpecSearch.Cols.colBCC, value );
                                }

                            }

                            public static bool BIC
                            {
                                get
                                {
                                    var retVal = GetCheckListBoxItem(Zenrara.NSSpecSearch.frmSpecSearch.Cols.colBIC);
                                    return ( retVal );
                                }
                                set
                                {
                                    SetCheckListBoxItem( Zenrara.NSSpecSearch.frmSpecSearch.Cols.colBIC, value );
                                }

                            }


                            public static bool COverDf
                            {
                                get
                                {
                                    var retVal = GetCheckListBoxItem(Zenrara.NSSpecSearch.frmSpecSearch.Cols.colRatio);
                                    return ( retVal );
                                }
                                set
                                {
                                    SetCheckListBoxItem( Zenrara.NSSpecSearch.frmSpecSearch.Cols.colRatio, value );
                                }
                            }


                            /// <summary>
                            /// Maps to colP through the same helpers.
                            /// </summary>
                            public static bool P
                            {
                                get
                                {
                                    var retVal = GetCheckListBoxItem(Zenrara.NSSpecSearch.frmSpecSearch.Cols.colP);
                                    return ( retVal );
                                }
                                set
                                {
                                    SetCheckListBoxItem( Zenrara.NSSpecSearch.frmSpecSearch.Cols.colP, value );
                                }
                            }


                            public static bool Notes
                            {
                                get
                                {
                                    var retVal = GetCheckListBoxItem(Zenrara.NSSpecSearch.frmSpecSearch.Cols.colNote);
                                    return ( retVal );
                                }
                                set
                                {
                                    SetCheckListBoxItem( Zenrara.NSSpecSearch.frmSpecSearch.Cols.colNote, value );
                                }
                            }


                            public static bool DerivedFitIndices
                            {
                                get
                                {
                                    var retVal = GetCheckListBoxItem(Zenrara.NSSpecSearch.frmSpecSearch.Cols.colDerived);
                                    return ( retVal );
                                }
                                set
                                {
                                    SetCheckListBoxItem( Zenrara.NSSpecSearch.frmSpecSearch.Cols.colDerived, value );
                                }

                            }


                            /// <summary>
                            /// The list index is the Cols value minus one. For example, a column
                            /// whose enum value is 3 reads List1 item 2. Either early exit returns
                            /// false, so a false result cannot be told apart from an unchecked
                            /// item.
                            /// </summary>
                            private static bool GetCheckListBoxItem( Zenrara.NSSpecSearch.frmSpecSearch.Cols col )
                            {
                                var theFrm = Zenrara.NSSpecSearch.frmSpecSearch.DefInstance;
                                if( def.IsLoaded( theFrm ) ) return ( false );

                                var theFrm2 = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                if( def.IsLoaded( theFrm2 ) ) return ( false );

                                return ( theFrm2.List1.GetItemChecked( (int)( col ) - 1 ) );
                            }


                            /// <summary>
                            /// Uses the same value-minus-one index as GetCheckListBoxItem, so a
                            /// property's getter and setter always address the same list item. On
                            /// either early return the value is dropped without notice.
                            /// </summary>
                            private static void SetCheckListBoxItem( Zenrara.NSSpecSearch.frmSpecSearch.Cols col, bool value )
                            {
                                var theFrm = Zenrara.NSSpecSearch.frmSpecSearch.DefInstance;
                                if( def.IsLoaded( theFrm ) ) return;

                                var theFrm2 = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                                if( def.IsLoaded( theFrm2 ) ) return;
                                theFrm2.List1.SetItemChecked( (int)( col ) - 1, value );
                            }
                        }
                    }

                    /// <summary>
                    /// Counterpart of CurrentResults for the form's NextSearch tab; it has only a
                    /// Show method.
                    /// </summary>
                    public class NextSearch
                    {
                        public NextSearch()
                        {
                        }


                        public static void Show()
                        {
                            var theFrm = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                            if( def.IsLoaded( theFrm ) ) return;
                            var theFrm2 = Zenrara.NSSpecSearch.frmOptions.DefInstance;
                            // TabsU.Show is given the NextSearch member of frmOptions, following
                            // the same sequence as CurrentResults.Show.
                            TabsU.Show( theFrm2.NextSearch );
                        }
                    }
                }
            }
        }
    }
}
