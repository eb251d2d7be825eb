/*
 * Routes the main window's WPF input into the older drawing code and draws temporary feedback on
 * the canvas. Canvas mouse events become a WinForms button value, a Shift/Ctrl/Alt bitmask and a
 * canvas-relative point, which are passed to MPicturePD; that code calls back into the capture,
 * rubber-band and arrow-following methods here. One RubberBand shape is shared: Band<T> replaces
 * it when a different kind is needed, and Wpf_MouseUp releases capture and removes it. Canvas
 * drag/drop goes to ADRAW.cmf, while a single dropped .amw file opens as a model. The input/output
 * buttons switch between the drawn diagram and estimates, stowing the current group when leaving
 * one view.
 */
using System;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Shapes;
using WinForms = System.Windows.Forms;

namespace Zenrara
{
    /// <summary>
    /// The handlers of the main window that its layout wires (SubscribeToEvents) and the drawing
    /// code calls: the canvas mouse and drag/drop, the rubber bands shown while drawing, the
    /// input/output buttons, the lists' double-clicks and the model file list.
    /// </summary>
    public partial class Wpf_Mform
    {
        /// <summary>The outline shown while a variable, a zoom rectangle or an arrow is drawn.</summary>
        private Shape RubberBand;

        #region Canvas mouse

        /// <summary>The old mouse handlers take the button, the shift state (1 Shift, 2 Ctrl, 4 Alt) and the canvas point.</summary>
        private static WinForms.MouseButtons Button(MouseButton button)
        {
            // Buttons other than left, right and middle, such as the extra side buttons, map to
            // None.
            switch (button)
            {
                case MouseButton.Left:
                    return WinForms.MouseButtons.Left;
                case MouseButton.Right:
                    return WinForms.MouseButtons.Right;
                case MouseButton.Middle:
                    return WinForms.MouseButtons.Middle;
                default:
                    return WinForms.MouseButtons.None;
            }
        }

        private static int ShiftState()
        {
            // The state is read from the keyboard at call time, not from the event; for example
            // Ctrl+Alt gives 2|4 = 6.
            int shift = 0;
            if ((Keyboard.Modifiers & ModifierKeys.Shift) != 0) shift |= 1;
            if ((Keyboard.Modifiers & ModifierKeys.Control) != 0) shift |= 2;
            if ((Keyboard.Modifiers & ModifierKeys.Alt) != 0) shift |= 4;
            return shift;
        }

        private void Canvas1_MouseDown(object sender, MouseButtonEventArgs e)
        {
            try
            {
                Point p = e.GetPosition(Canvas1);
                double x = p.X, y = p.Y;
                // x and y are passed by ref, so the callee may change them, but they are not read
                // again here.
                MPicturePD.PicturePD_MouseDown(Button(e.ChangedButton), ShiftState(), ref x, ref y, e);
            }
            catch (Exception ex)
            {
                // Any exception goes to the shared handler instead of leaving the WPF event
                // handler.
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        private void Canvas1_MouseMove(object sender, MouseEventArgs e)
        {
            try
            {
                Point p = e.GetPosition(Canvas1);
                double x = p.X, y = p.Y;
                // A move has no changed button, so the pressed state is sampled: left wins when
                // both are down, and a held middle button is reported as None.
                WinForms.MouseButtons button = e.LeftButton == MouseButtonState.Pressed ? WinForms.MouseButtons.Left
                    : e.RightButton == MouseButtonState.Pressed ? WinForms.MouseButtons.Right : WinForms.MouseButtons.None;
                MPicturePD.PicturePD_MouseMove(button, ShiftState(), ref x, ref y, e);
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        private void Canvas1_MouseUp(object sender, MouseButtonEventArgs e)
        {
            try
            {
                Point p = e.GetPosition(Canvas1);
                double x = p.X, y = p.Y;
                MPicturePD.PicturePD_MouseUp(Button(e.ChangedButton), ShiftState(), ref x, ref y, e);
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>A drag on the diagram starts: the canvas keeps the mouse until the button is released.</summary>
        internal void Wpf_MouseLeftButtonDown_Draw(MouseButtonEventArgs e)
        {
            if (e != null)
            {
                // Capture keeps move and up events coming to the canvas even when the pointer
                // leaves it, so the end of the drag is still seen; a null event skips capture.
                Canvas1.CaptureMouse();
            }
        }

        internal void Wpf_MouseUp()
        {
            if (Canvas1.IsMouseCaptured)
            {
                Canvas1.ReleaseMouseCapture();
            }
            // The band is removed whether or not the canvas held the capture.
            DiscardAnyRubberBands();
        }

        internal void DiscardAnyRubberBands()
        {
            if (RubberBand != null)
            {
                Canvas1.Children.Remove(RubberBand);
                RubberBand = null;
            }
        }

        /// <summary>
        /// Reuses the current band when it is already a T; otherwise it removes the old one and
        /// adds a new dashed gray shape, so at most one band is on the canvas. Hit testing is off,
        /// so the band never takes the canvas mouse events.
        /// </summary>
        private T Band<T>() where T : Shape, new()
        {
            if (!(RubberBand is T))
            {
                DiscardAnyRubberBands();
                RubberBand = new T { Stroke = Brushes.Gray, StrokeThickness = 1, StrokeDashArray = new DoubleCollection { 4, 2 }, IsHitTestVisible = false };
                Canvas1.Children.Add(RubberBand);
            }
            return (T)RubberBand;
        }

        /// <summary>The outline of the variable (or zoom rectangle) being drawn, from its start to the pointer.</summary>
        internal void Wpf_MouseMove_DrawVariable(MouseEventArgs e)
        {
            // Taking the minimum corner gives the top-left for any drag direction: origin (100,50)
            // and pointer (40,80) give left 40, top 50, width 60, height 30.
            double left = Math.Min(ADRAW.GlobalOriginX, ADRAW.GlobalWorkX);
            double top = Math.Min(ADRAW.GlobalOriginY, ADRAW.GlobalWorkY);
            Shape band;
            // Only the Unobserved command draws an ellipse; every other command, zoom included,
            // draws a rectangle.
            if (ADRAW.p_lastb == ADRAW.Cmd.Unobserved)
            {
                band = Band<Ellipse>();
            }
            else
            {
                band = Band<Rectangle>();
            }
            band.Width = Math.Abs(ADRAW.GlobalWorkX - ADRAW.GlobalOriginX);
            band.Height = Math.Abs(ADRAW.GlobalWorkY - ADRAW.GlobalOriginY);
            Canvas.SetLeft(band, left);
            Canvas.SetTop(band, top);
        }

        /// <summary>The line of the path or covariance being drawn.</summary>
        internal void Wpf_MouseMoveDrawPath(MouseEventArgs e)
        {
            Line line = Band<Line>();
            // The endpoints come from ADRAW's rubber coordinates, which the caller sets before
            // this runs.
            line.X1 = ADRAW.rubberx1;
            line.Y1 = ADRAW.rubbery1;
            line.X2 = ADRAW.rubberx2;
            line.Y2 = ADRAW.rubbery2;
        }

        internal void Wpf_MouseMoveDrawCovar(MouseEventArgs e)
        {
            // A covariance shows the same straight-line band as a path.
            Wpf_MouseMoveDrawPath(e);
        }

        /// <summary>
        /// While objects are moved, the arrows attached to one (dpoint, at its old place) follow
        /// its moved copy (dobject); a moved arrow or caption without a copy is redrawn where it is.
        /// </summary>
        internal void Wpf_MouseMove_MoveVariableOrCaption(MouseEventArgs e, PDElement dpoint, PDElement dobject)
        {
            if (dobject == null)
            {
                // With no moved copy, the element only refreshes its display at its own place.
                dpoint.UpdateUI();
                return;
            }
            FollowWithArrows(dpoint, dobject);
        }

        /// <summary>During the shape tool's drag, the arrows of the reshaped variable follow its new outline.</summary>
        internal void MoveConnectedArrowsAfterShape(PDElement th)
        {
            FollowWithArrows(th, ADRAW.tobjects[th.MyIndex]);
        }

        private static void FollowWithArrows(PDElement original, PDElement moved)
        {
            // Every object is scanned; only arrows with either end at the original's index are
            // repositioned, and all other objects are skipped.
            foreach (PDElement arrow in ADRAW.Objects)
            {
                if (!arrow.Isarrow() || (arrow.Obj1 != original.MyIndex && arrow.Obj2 != original.MyIndex))
                {
                    continue;
                }
                // Each end uses the moved copy when it is the original, otherwise its moving or
                // fixed object, so an arrow between two moved objects follows both, and an arrow
                // with both ends on the original follows the copy at both ends.
                PDElement from = arrow.Obj1 == original.MyIndex ? moved : MovingOrFixed(arrow.Obj1);
                PDElement to = arrow.Obj2 == original.MyIndex ? moved : MovingOrFixed(arrow.Obj2);
                arrow.PositionAPath(from, to);
                arrow.UpdateUIVariableLocation();
            }
        }

        /// <summary>An arrow's other end: its moving copy when it is being moved too.</summary>
        private static PDElement MovingOrFixed(int index)
        {
            // designated_list is read from 1 to n_designated inclusive, so it is used as a 1-based
            // list here.
            for (int i = 1; i <= ADRAW.n_designated; i++)
            {
                if (ADRAW.designated_list[i] == index)
                {
                    // A designated object is one being moved, so its copy in tobjects stands for
                    // it.
                    return ADRAW.tobjects[index];
                }
            }
            // An end that is not moving is taken from qq at the same index.
            return ADRAW.qq[index];
        }

        #endregion

        #region Drag and drop

        private void Canvas1_DragOver(object sender, DragEventArgs e)
        {
            try
            {
                // Canvas drag-over and drop go to the wrapped handlers on ADRAW.cmf, which decide
                // the effect.
                ADRAW.cmf.WrappedPicturePD_DragOver(e);
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        private void Canvas1_Drop(object sender, DragEventArgs e)
        {
            try
            {
                ADRAW.cmf.WrappedPicturePD_DragDrop(e);
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>A model file dropped on the window (from a file window) is opened.</summary>
        private void InnerGrid_PreviewDragOver(object sender, DragEventArgs e)
        {
            // Marking the event handled in the tunneling preview stops later handlers on the route
            // from handling a model file drag; any other data passes through untouched.
            if (DroppedModelFile(e) != null)
            {
                e.Effects = DragDropEffects.Copy;
                e.Handled = true;
            }
        }

        private void InnerGrid_PreviewDrop(object sender, DragEventArgs e)
        {
            string file = DroppedModelFile(e);
            if (file != null)
            {
                e.Handled = true;
                // The drop is handled before the file is opened, so no later drop handler sees it.
                OpenAmwFile(file);
            }
        }

        private static string DroppedModelFile(DragEventArgs e)
        {
            // Only one file whose extension is .amw in any letter case qualifies; several files,
            // another extension or non-file data give null.
            if (e.Data.GetData(DataFormats.FileDrop) is string[] files && files.Length == 1
                && string.Equals(System.IO.Path.GetExtension(files[0]), ".amw", StringComparison.OrdinalIgnoreCase))
            {
                return files[0];
            }
            return null;
        }

        /// <summary>Access keys of the menu stay within the menu item that has the focus.</summary>
        private void AccessKeyPressed(object sender, AccessKeyPressedEventArgs e)
        {
            // Making the sender the scope keeps an access key from reaching items outside the
            // focused menu item.
            e.Scope = sender;
            e.Handled = true;
        }

        #endregion

        #region Input and output

        private void ButtonInput_Click(object sender, RoutedEventArgs e)
        {
            ButtonInputClickSub();
        }

        private void ButtonOutput_Click(object sender, RoutedEventArgs e)
        {
            ButtonOutputClickSub();
        }

        /// <summary>The diagram as drawn: the group's objects with their own values again.</summary>
        internal void ButtonInputClickSub()
        {
            // Whether output was shown is recorded before the check states change below.
            bool wasOutput = ButtonOutput.IsChecked == true;
            if (wasOutput)
            {
                // The group's state is stowed only when leaving the output view.
                MODULE1.Stow_current_group();
            }
            ButtonInput.IsChecked = true;
            ButtonOutput.IsChecked = false;
            StyleListBase.Visibility = VisibleForOutput(false);
            // The input view sets gCurrentModel to 0, so the diagram is rebuilt only when leaving
            // output or when a model is still current.
            if (wasOutput || ADRAW.gCurrentModel != 0)
            {
                ADRAW.gCurrentModel = 0;
                Module1d.MakeCurrentGroup(ADRAW.gCurrentGroup);
                CopyPathDiagramToAlternateView();
            }
            MODULE2.CheckAnyObjects();
        }

        /// <summary>The diagram with the estimates of the model and format chosen in the lists.</summary>
        internal void ButtonOutputClickSub()
        {
            // A disabled output button is just unchecked and nothing else changes.
            if (!ButtonOutput.IsEnabled)
            {
                ButtonOutput.IsChecked = false;
                return;
            }
            // The group is stowed when coming from the input view or when no model is current.
            if (ButtonOutput.IsChecked != true || ADRAW.gCurrentModel == 0)
            {
                MODULE1.Stow_current_group();
            }
            ButtonOutput.IsChecked = true;
            ButtonInput.IsChecked = false;
            StyleListBase.Visibility = VisibleForOutput(true);
            // When no model is selected the first is chosen, with false passed to
            // SetSelectedIndex, so estimates can be shown.
            if (ADRAW.cmf.MFmodelList.SelectedIndex < 0)
            {
                ADRAW.cmf.MFmodelList.SetSelectedIndex(0, false);
            }
            GRAPHOUT.ShowCurrentModelGroup();
        }

        /// <summary>Puts the view back on the input diagram (always, or only when it shows output).</summary>
        internal void PushInputButton(bool onlyIfShowingOutput)
        {
            // When the view is already on input and onlyIfShowingOutput is true, only the input
            // button is checked and nothing is redrawn.
            if (!onlyIfShowingOutput || ButtonOutput.IsChecked == true)
            {
                ButtonInputClickSub();
            }
            else
            {
                ButtonInput.IsChecked = true;
            }
        }

        private void ButtonDiagnostics_Click(object sender, RoutedEventArgs e)
        {
            // The diagnostics button runs the TestMyIndex check.
            ModuleTickTock.TestMyIndex();
        }

        #endregion

        #region Lists

        private void GroupListBase_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            RunIfOut(ADRAW.Cmd.ManageGroups);
        }

        private void ModelListBase_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            RunIfOut(ADRAW.Cmd.ManageModels);
        }

        /// <summary>The formats are edited on the Formats page of the interface properties.</summary>
        private void StyleListBase_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            try
            {
                MODULE2.ShowInterfacePropertiesPage(ADRAW.InterfacePropertiesForm.TabFormats);
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        private static void RunIfOut(ADRAW.Cmd command)
        {
            try
            {
                // A list's double-click runs its command only when that command's toolbar button
                // is Out.
                if (ADRAW.zbutton[(int)command].State == ADRAW.Buttonstate.Out)
                {
                    TBox1Form.Push_rel_button(command);
                }
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        private void ListboxAmwFiles_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Enter)
            {
                OpenSelectedAmwFile();
                e.Handled = true;
            }
        }

        private void ListboxAmwFiles_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            OpenSelectedAmwFile();
        }

        /// <summary>The model files of the current folder are listed by name; the chosen one is opened.</summary>
        private void OpenSelectedAmwFile()
        {
            int index = ListboxAmwFiles.SelectedIndex;
            // -1 means nothing is selected.
            if (index == -1)
            {
                return;
            }
            // The list holds names without folder or extension, so the path is the viewer folder,
            // with a separator, plus the name plus ".amw".
            string folder = ClassLibrary1.Su.Append_separator(ClassLibrary1.CPDViewerPath.GetValue());
            string file = folder + ListboxAmwFiles.SelectedItem + ".amw";
            // Full paths are compared case-insensitively so the file already open is not reopened;
            // with no file open the comparison is against an empty string.
            if (string.Equals(System.IO.Path.GetFullPath(file), string.IsNullOrEmpty(LD.CDbfile.TheAmwFileName) ? "" : System.IO.Path.GetFullPath(LD.CDbfile.TheAmwFileName), StringComparison.OrdinalIgnoreCase))
            {
                return;
            }
            OpenAmwFile(file);
            // Opening may refill the list, so the old selection is restored only while its index
            // is still in range.
            if (index < ListboxAmwFiles.Items.Count)
            {
                ListboxAmwFiles.SelectedIndex = index;
            }
        }

        internal void OpenAmwFile(string AMWPath)
        {
            try
            {
                // Other toolbar buttons are popped before opening, and the last argument asks to
                // prompt to save changes to the current model.
                TBox1Form.PopAllOtherButtons(ADRAW.Cmd.OldFile);
                Module1e.OldFile_Doit(AMWPath, "amw", true, Pd.PDSaveChangesEnum.pdPromptToSaveChanges);
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        #endregion
    }
}
