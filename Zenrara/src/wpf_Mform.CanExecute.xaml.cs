/*
 * Supplies the enable/disable answers for a block of routed commands on the main form, handles the
 * diagram canvas's right-click menu, and refreshes the form when it is activated. Each CanExecute
 * handler passes one Cmd value to CanCommand, so the actual enabling rules are kept in one place
 * and these handlers only map a command binding to its Cmd value. The context-menu handler first
 * collapses every item and then re-shows a fixed set. That set depends on whether a drawing
 * element is selected and, if so, on its element type. Activation sets grid column headers, sets a
 * DiagramState flag, rebuilds the toggle-button borders and state, and brings the Bayesian and
 * imputation windows forward if they exist.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using static Zenrara.DiagramState;

namespace Zenrara
{
    public partial class wpf_Mform
    {
        /// <summary>
        /// WPF disables the menu items and buttons bound to a command while this reports false, and
        /// it may query these handlers many times, so each one only forwards its Cmd value to
        /// CanCommand.
        /// </summary>
        private void Cmd071_Lab_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.Lab);
        }

        private void Cmd072_Outline_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.Outline);
        }

        private void Cmd074_Smart_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // The handler is called Smart but asks about Cmd.PreserveSymmetries, which is the same
            // command shown by the PreserveSymmetries menu item on the canvas.
            e.CanExecute = CanCommand(Cmd.PreserveSymmetries);
        }

        private void Cmd075_Rotate_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.Rotate);
        }

        private void Cmd076_Reflect_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.Reflect);
        }

        private void Cmd077_Indicator_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.Indicator);
        }

        private void Cmd078_Unique_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.Unique);
        }

        private void Cmd079_Df_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.Df);
        }

        private void Cmd080_Link_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.Link);
        }

        private void Cmd083_Refresh_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.Refresh);
        }

        private void Cmd085_PropObject_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.PropObject);
        }

        private void Cmd086_PropDrag_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.PropDrag);
        }

        private void Cmd087_PropInterface_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.PropInterface);
        }

        private void Cmd088_PropAnalysis_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.PropAnalysis);
        }

        private void Cmd089_ListModelVariables_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.ListModelVariables);
        }

        private void Cmd090_ListDataVariables_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.ListDataVariables);
        }

        private void Cmd091_ListParameters_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.ListParameters);
        }

        private void Cmd092_Matrix_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.Matrix);
        }

        private void Cmd093_ManageModels_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.ManageModels);
        }

        private void Cmd094_ManageGroups_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.ManageGroups);
        }

        private void Cmd095_NewWithTemplate_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.NewWithTemplate);
        }

        private void Cmd096_SaveTemplate_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.SaveTemplate);
        }

        private void Cmd098_Stop_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // The Cmd member for Stop carries a trailing _c, unlike the other members used here.
            e.CanExecute = CanCommand(Cmd.Stop_c);
        }

        private void Cmd101_Observed_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.Observed);
        }

        private void Cmd102_ListFont_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.ListFont);
        }

        private void Cmd103_OnTheWeb_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.OnTheWeb);
        }

        private void Cmd104_FileManager_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.FileManager);
        }

        private void Cmd105_Plugins_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.Plugins);
        }

        private void Cmd106_BasicEditor_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // Named BasicEditor, but the rule it reports is that of Cmd.ProgramEditor.
            e.CanExecute = CanCommand(Cmd.ProgramEditor);
        }

        private void Cmd107_SpecificationSearch_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.SpecificationSearch);
        }

        private void Cmd108_MultipleGroupAnalysis_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.MultipleGroupAnalysis);
        }

        private void Cmd109_SeedManager_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.SeedManager);
        }

        private void Cmd110_Bayesian_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.Bayesian);
        }

        private void Cmd111_Imputation_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.Imputation);
        }

        private void Cmd112_DataRecode_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.DataRecode);
        }

        private void Cmd113_Paste_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // The clipboard format state is refreshed before CanCommand runs, so Paste is enabled
            // or disabled from what the clipboard holds now rather than from an earlier check;
            // this call repeats on every query WPF makes.
            Global.RefreshClipboardFormatsItem();
            e.CanExecute = CanCommand(Cmd.Paste);
        }

        private void Cmd114_WriteProgram_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.WriteProgram);
        }

        private void Cmd115_BrowsePathDiagrams_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.BrowsePathDiagrams);
        }

        private void Cmd116_ViewApiLog_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.ViewApiLog);
        }

        private void Cmd117_DSeparation_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.DSeparation);
        }

        private void Cmd118_ExportDAGitty_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.ExportDAGitty);
        }

        private void Cmd119_ExportLavaan_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.ExportLavaan);
        }

        private void Cmd120_ExportOpenMx_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.ExportOpenMx);
        }

        private void Cmd121_FileExplorer_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.FileExplorer);
        }

        private void Cmd122_ExportStan_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.ExportStan);
        }

        private void Cmd123_SpareCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanCommand(Cmd.SpareCommand);
        }

        /// <summary>
        /// Builds the canvas context menu each time it opens, starting from an all-hidden menu so
        /// that nothing left visible by the previous opening carries over.
        /// </summary>
        private void Canvas1_ContextMenuOpening(object sender, ContextMenuEventArgs e)
        {
            //hide every menu item first; the ones that apply are shown below
            foreach (var item in CanvasContextMenu.Items)
            {
                // Only items that derive from Control are collapsed; Separator is a Control, so
                // separators are hidden too and stay hidden unless made visible by name below,
                // while any non-Control item keeps its visibility.
                if (item is Control c)
                {
                    c.Visibility = Visibility.Collapsed;
                }
            }

            // The direct cast throws InvalidCastException if the event source is not a UIElement.
            UIElement o = (UIElement)e.Source;
            // Maps the clicked visual back to its drawing element; a null result means the click
            // did not land on one, and no highlight is set.
            PDElement pde = DrawingCanvas.GetPde(o);

            //were we right-clicking a drawing element, or not...?
            if (pde != null)
            {
                // The highlight is turned on here and nothing in this handler turns it off.
                pde.IsHighlighted = true;
            }

            // Zero is used as "no element selected"; the else branch relies on a non-zero value
            // being a valid index into Elements.
            if (SelectedDrawingElement == 0)
            {
                //not right clicking on an ELEMENT... you get these choices only...
                ConcursiveDependence.Visibility = Visibility.Visible;
                ConcursiveResiduals.Visibility = Visibility.Visible;
                Constrain.Visibility = Visibility.Visible;
                Df.Visibility = Visibility.Visible;
                Link.Visibility = Visibility.Visible;
                Outline.Visibility = Visibility.Visible;
                PreserveSymmetries.Visibility = Visibility.Visible;
                Let.Visibility = Visibility.Visible;
                ManifestIndicators.Visibility = Visibility.Visible;
                CreateTimeIndex.Visibility = Visibility.Visible;
            }
            else
            {
                // The selected element number is stored in RedoLastMirrorImage before the menu
                // appears, whatever the element's type, including unused elements.
                RedoLastMirrorImage = SelectedDrawingElement;
                // Label is enabled only for an exogenous variable, but it is still collapsed
                // unless the element is observed or unobserved, the two cases below that make it
                // visible.
                Label.IsEnabled = Elements[SelectedDrawingElement].IsExogenousVariable();

                switch (Elements[SelectedDrawingElement].o_type)
                {
                    // Observed variables get the fullest set; they are the only case that shows
                    // Link and Reflect, and unlike latent variables they get no ManifestIndicators
                    // or RemoveMirrorImageTag.
                    case pd.PDElementType.o_type_observed:
                        ObjectConcursiveResiduals.Visibility = Visibility.Visible;
                        ObjectLink.Visibility = Visibility.Visible;
                        ObjectConstrain.Visibility = Visibility.Visible;
                        Label.Visibility = Visibility.Visible;
                        ObjectOutline.Visibility = Visibility.Visible;
                        ObjectLet.Visibility = Visibility.Visible;
                        ObjectPropertiesView.Visibility = Visibility.Visible;
                        ObjectPropertiesMove.Visibility = Visibility.Visible;
                        ObjectPropertiesInterface.Visibility = Visibility.Visible;
                        ObjectPropertiesAnalysis.Visibility = Visibility.Visible;
                        Rotate.Visibility = Visibility.Visible;
                        Reflect.Visibility = Visibility.Visible;
                        Texteditor.Visibility = Visibility.Visible;
                        break;
                    case pd.PDElementType.o_type_unobserved:
                    {
                        // Unobserved variables split on the latent test. The latent branch adds
                        // Rotate, ManifestIndicators and RemoveMirrorImageTag to the items common
                        // to both branches.
                        if (Global.TreeNodeIsLatent(SelectedDrawingElement))
                        {
                            ObjectConcursiveResiduals.Visibility = Visibility.Visible;
                            ObjectConstrain.Visibility = Visibility.Visible;
                            Label.Visibility = Visibility.Visible;
                            ObjectOutline.Visibility = Visibility.Visible;
                            ObjectLet.Visibility = Visibility.Visible;
                            ObjectPropertiesView.Visibility = Visibility.Visible;
                            ObjectPropertiesMove.Visibility = Visibility.Visible;
                            ObjectPropertiesInterface.Visibility = Visibility.Visible;
                            ObjectPropertiesAnalysis.Visibility = Visibility.Visible;
                            Rotate.Visibility = Visibility.Visible;
                            ObjectManifestIndicators.Visibility = Visibility.Visible;
                            RemoveMirrorImageTag.Visibility = Visibility.Visible;
                            ObjectConcursiveDependence.Visibility = Visibility.Visible;
                            Texteditor.Visibility = Visibility.Visible;
                        }
                        else
                        {
                            // A non-latent unobserved variable gets the shared set without Rotate,
                            // so it cannot be rotated from this menu.
                            ObjectConcursiveResiduals.Visibility = Visibility.Visible;
                            ObjectConstrain.Visibility = Visibility.Visible;
                            Label.Visibility = Visibility.Visible;
                            ObjectOutline.Visibility = Visibility.Visible;
                            ObjectLet.Visibility = Visibility.Visible;
                            ObjectPropertiesView.Visibility = Visibility.Visible;
                            ObjectPropertiesMove.Visibility = Visibility.Visible;
                            ObjectPropertiesInterface.Visibility = Visibility.Visible;
                            ObjectPropertiesAnalysis.Visibility = Visibility.Visible;
                            ObjectConcursiveDependence.Visibility = Visibility.Visible;
                            Texteditor.Visibility = Visibility.Visible;
                        }
                        break;
                    }
                    // An unused element shows nothing, so the menu opens with every item
                    // collapsed.
                    case pd.PDElementType.o_type_unused:
                        break;
                    // Paths get only the residuals, outline, let, move and dependence items, with
                    // no properties view or interface.
                    case pd.PDElementType.o_type_path:
                        ObjectConcursiveResiduals.Visibility = Visibility.Visible;
                        ObjectOutline.Visibility = Visibility.Visible;
                        ObjectLet.Visibility = Visibility.Visible;
                        ObjectPropertiesMove.Visibility = Visibility.Visible;
                        ObjectConcursiveDependence.Visibility = Visibility.Visible;
                        break;
                    // A covariance differs from a path only by also showing the interface
                    // properties item.
                    case pd.PDElementType.o_type_covar:
                        ObjectConcursiveResiduals.Visibility = Visibility.Visible;
                        ObjectOutline.Visibility = Visibility.Visible;
                        ObjectLet.Visibility = Visibility.Visible;
                        ObjectPropertiesMove.Visibility = Visibility.Visible;
                        ObjectPropertiesInterface.Visibility = Visibility.Visible;
                        ObjectConcursiveDependence.Visibility = Visibility.Visible;
                        break;
                    // A title shows the properties view item instead of the move item that paths
                    // and covariances get.
                    case pd.PDElementType.o_type_title:
                        ObjectConcursiveResiduals.Visibility = Visibility.Visible;
                        ObjectOutline.Visibility = Visibility.Visible;
                        ObjectLet.Visibility = Visibility.Visible;
                        ObjectPropertiesView.Visibility = Visibility.Visible;
                        ObjectConcursiveDependence.Visibility = Visibility.Visible;
                        break;
                }
            }
        }

        /// <summary>
        /// Runs each time the main window becomes the active window. The work that follows (flag,
        /// borders, toggle state, bringing the child windows forward) therefore repeats on every
        /// activation.
        /// </summary>
        private void wpf_Mform_Activated(object sender, EventArgs e)
        {
            bool haveTriedOnce = false;

            if (!haveTriedOnce)
            {
                haveTriedOnce = true;
                // The Bayesian and seed grids take their first column header from the rr.xr
                // lookup, while the imputed-data grid gets a literal "Data File".
                GCBayesianColumnName.Header = ClassLibrary1.rr.xr("Model Column1");
                GCImputedDataColumnName.Header = "Data File";
                GCSeedColumnName.Header = ClassLibrary1.rr.xr("Model Column1");
            }

            // The flag is set before the button borders and toggle states are refreshed.
            DiagramState.OnFormActivated_ConstructorEvents = true;
            // Borders are rebuilt from the current focus-rectangle thickness first, then
            // RefreshToggleButtons updates the buttons' state.
            UpdateToggleButtonBorders();
            RefreshToggleButtons();
            try
            {
                // The Bayesian window is brought forward only if it exists and is not closed; the
                // imputation window below is checked only for null.
                if (PMGR.BayesForm != null && !PMGR.BayesForm.IsClosed())
                {
                    PMGR.BayesForm.BringToFront();
                }
                if (ImputationForm.ImputationForm3 != null)
                {
                    ImputationForm.ImputationForm3.BringToFront();
                }
            }
            catch (Exception)
            {
                // Any exception from bringing the windows forward is caught. A message box appears
                // only on a development machine, and elsewhere the failure is silent and
                // activation carries on.
                if (ClassLibrary1.Su.OnDevelopmentMachine())
                {
                    var dr = ClassLibrary1.Su.WinformsErrorMessageBox("Error serializing form state... ");
                }
            }
        }

        /// <summary>
        /// Gives the six mode toggle buttons the same border width, taken from the focus-rectangle
        /// thickness setting; it is called on every activation so that a changed setting is picked
        /// up.
        /// </summary>
        internal void UpdateToggleButtonBorders()
        {
            var extent = ClassLibrary1.CFocusRectangle.GetFocusRectangleThickness();
            // The single-value Thickness constructor applies the extent to all four sides, so a
            // value of 2 gives a 2-unit border on the left, top, right and bottom alike.
            var t1 = new Thickness(extent);
            HotButton.BorderThickness = t1;
            MouseButton.BorderThickness = t1;
            StarButton.BorderThickness = t1;
            SmartButton.BorderThickness = t1;
            ObjectButton.BorderThickness = t1;
            DragButton.BorderThickness = t1;
        }
    }
}
