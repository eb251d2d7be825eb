/*
 * Connects the window's controls to their handler methods and turns routed-command executions into
 * calls on a shared command dispatcher. AttachEventHandlers subscribes every control, window and
 * menu event exactly once, guarded by the eventHandlersAttached flag. Almost every CmdNNN_ method
 * matches the ExecutedRoutedEventHandler signature, ignores its arguments and passes one
 * A.Globals.Cmd value through RunCommand to A.CommandProcessor.Execute. Cmd046_Exit and
 * Cmd106_BasicEditor are the two exceptions that bypass RunCommand. The method names do not always
 * match the enum value they send, so the body of each method is the real mapping.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace Zenrara
{
    public partial class wpf_Mform : System.Windows.Window, System.Windows.Markup.IComponentConnector
    {
        /// <summary>
        /// Subscribes all handlers in one pass and can be called again with no effect. A C# `+=` on
        /// an event adds another delegate rather than replacing one, so without the flag check a
        /// second call would make every handler below run twice per event.
        /// </summary>
        private void AttachEventHandlers()
        {
            // The flag is copied into a local only to drive the branch. When it is already true,
            // the empty if-branch runs and the method returns without subscribing anything.
            bool b = eventHandlersAttached;
            if (b)
            { }
            else
            {
                // The flag is set before any subscription. If one of the lines below throws, a
                // later call still skips the whole block and does not retry the remaining
                // subscriptions.
                eventHandlersAttached = true;

                // KeyUp fires after the key has been processed. The PreviewKeyDown on the next
                // line tunnels, so its handler sees each key press before InteractiveText's own
                // KeyDown handling and can mark it handled.
                this.InteractiveText.KeyUp += new System.Windows.Input.KeyEventHandler(InteractiveText_KeyUp);
                InteractiveText.PreviewKeyDown += new System.Windows.Input.KeyEventHandler(InteractiveText_PreviewKeyDown);
                // ViewSelectionChanged is the SyntaxEditor control's own CLR event rather than a
                // WPF routed event. It uses the generic EventHandler with
                // EditorViewSelectionEventArgs.
                editor.ViewSelectionChanged += new System.EventHandler<ActiproSoftware.Windows.Controls.SyntaxEditor.EditorViewSelectionEventArgs>(editor_ViewSelectionChanged);
                // Each of the three list boxes has its own double-click handler. A double-click
                // therefore reaches only the handler for the list it happened in.
                GroupListBase.MouseDoubleClick += new System.Windows.Input.MouseButtonEventHandler(GroupListBase_MouseDoubleClick);
                ModelListBase.MouseDoubleClick += new System.Windows.Input.MouseButtonEventHandler(ModelListBase_MouseDoubleClick);
                StyleListBase.MouseDoubleClick += new System.Windows.Input.MouseButtonEventHandler(StyleListBase_MouseDoubleClick);
                // ListboxAmwFiles gets keyboard and left-button-release handlers. Later in this
                // method it also joins the shared focus handlers, which are wired together with
                // the other list boxes.
                this.ListboxAmwFiles.KeyDown += new System.Windows.Input.KeyEventHandler(ListboxAmwFiles_KeyDown);
                ListboxAmwFiles.MouseLeftButtonUp += new System.Windows.Input.MouseButtonEventHandler(ListboxAmwFiles_MouseLeftButtonUp);
                ButtonInput.Click += new System.Windows.RoutedEventHandler(ButtonInput_Click);
                ButtonOutput.Click += new System.Windows.RoutedEventHandler(ButtonOutput_Click);
                // DragOver and Drop on Canvas1 are bubbling events. InnerGrid's PreviewDragOver
                // and PreviewDrop are tunneling events, so wherever both elements lie on the same
                // route, InnerGrid's handlers run first and can set Handled before Canvas1 sees
                // the drag.
                Canvas1.DragOver += new System.Windows.DragEventHandler(Canvas1_DragOver);
                Canvas1.Drop += new System.Windows.DragEventHandler(Canvas1_Drop);
                InnerGrid.PreviewDragOver += new System.Windows.DragEventHandler(InnerGrid_PreviewDragOver);
                InnerGrid.PreviewDrop += new System.Windows.DragEventHandler(InnerGrid_PreviewDrop);
                // Down, move and up are all hooked on Canvas1, so a press, drag and release
                // sequence on the canvas reaches three separate handlers in that order.
                Canvas1.MouseDown += new System.Windows.Input.MouseButtonEventHandler(Canvas1_MouseDown);
                Canvas1.MouseMove += new System.Windows.Input.MouseEventHandler(Canvas1_MouseMove);
                Canvas1.MouseUp += new System.Windows.Input.MouseButtonEventHandler(Canvas1_MouseUp);
                buttonDiagnostics.Click += new System.Windows.RoutedEventHandler(buttonDiagnostics_Click);
                // PreviewMouseMove on the scroll viewer tunnels. Its handler sees pointer movement
                // over the viewer's content before Canvas1_MouseMove, which is a bubbling event.
                MyScrollViewer.PreviewMouseMove += new System.Windows.Input.MouseEventHandler(MyScrollViewer_PreviewMouseMove);
                // Handling the wheel at the Preview stage lets the handler act before any bubbling
                // MouseWheel handling further along the route. Setting Handled there keeps that
                // later handling from seeing the event.
                Canvas1.PreviewMouseWheel += new System.Windows.Input.MouseWheelEventHandler(Canvas1_PreviewMouseWheel);
                Canvas1.ContextMenuOpening += new System.Windows.Controls.ContextMenuEventHandler(Canvas1_ContextMenuOpening);
                // Activated fires each time the window gains activation, not just once. Loaded
                // fires only once, so if this method were first called after the window had
                // loaded, wpf_Mform_Loaded would never run.
                this.Activated += new System.EventHandler(wpf_Mform_Activated);
                // Closing uses a CancelEventHandler. Setting e.Cancel to true in wpf_Mform_Closing
                // stops the window from closing, while Closed, wired later, fires only after the
                // close has gone through.
                this.Closing += new System.ComponentModel.CancelEventHandler(wpf_Mform_Closing);
                this.Loaded += new RoutedEventHandler(wpf_Mform_Loaded);
                buttonSpare.Click += new System.Windows.RoutedEventHandler(buttonSpare_Click);
                MenuPlugins.Click += new System.Windows.RoutedEventHandler(MenuPlugins_Click);
                MenuFile.Click += new System.Windows.RoutedEventHandler(MenuFile_Click);
                // ScrollChanged is raised for changes to offset, extent or viewport size. Its
                // handler therefore also runs when the content or window is resized, not only when
                // the user scrolls.
                MyScrollViewer.ScrollChanged += new System.Windows.Controls.ScrollChangedEventHandler(MyScrollViewer_ScrollChanged);
                // This tunneling left-button handler runs before the bubbling Canvas1_MouseDown
                // subscribed above for the same press. Setting Handled here stops
                // Canvas1_MouseDown from seeing it.
                Canvas1.PreviewMouseLeftButtonDown += new System.Windows.Input.MouseButtonEventHandler(Canvas1_PreviewMouseLeftButtonDown);
                // KeyDown on the window bubbles up from the focused child. The handler only
                // receives keys that no control along the route has already marked handled.
                KeyDown += new System.Windows.Input.KeyEventHandler(wpf_Mform_KeyDown);
                // Each status-bar context menu item gets its own Click handler, and no two items
                // share one.
                ContextMenuStatusCreateNewEstimand.Click += new System.Windows.RoutedEventHandler(ContextMenuStatusCreateNewEstimand_Click);
                ContextMenuStatusDisplayFullPath.Click += new System.Windows.RoutedEventHandler(ContextMenuStatusDisplayFullPath_Click);
                ContextMenuStatusEdit.Click += new System.Windows.RoutedEventHandler(ContextMenuStatusEdit_Click);
                ContextMenuStatusEditSomeEstimand.Click += new System.Windows.RoutedEventHandler(ContextMenuStatusEditSomeEstimand_Click);
                ContextMenuStatusDoNotUse.Click += new System.Windows.RoutedEventHandler(ContextMenuStatusDoNotUse_Click);
                ContextMenuStatusSelectEstimand.Click += new System.Windows.RoutedEventHandler(ContextMenuStatusSelectEstimand_Click);
                // The status bar item takes both key-up and left-button-down events, so it can
                // react to the keyboard as well as the mouse.
                StatusBarItem1.KeyUp += new System.Windows.Input.KeyEventHandler(StatusBarItem1_KeyUp);
                StatusBarItem1.MouseLeftButtonDown += new System.Windows.Input.MouseButtonEventHandler(StatusBarItem1_MouseLeftButtonDown);
                // SelectionChanged is a bubbling routed event. Any Selector nested inside
                // TabControlView also raises it here, so the handler receives more than tab
                // switches unless it checks e.OriginalSource or a nested control marks the event
                // handled.
                this.TabControlView.SelectionChanged += new System.Windows.Controls.SelectionChangedEventHandler(TabControlView_SelectionChanged);
                // Closed fires after Closing has run without cancelling. By that point the close
                // can no longer be stopped.
                Closed += new System.EventHandler(wpf_Mform_Closed);
                // Five list boxes share the same focus handler, even though it is named after
                // ModelListBase. Keyboard focus events bubble, so the handler also fires when
                // focus moves onto or between items inside any of the five; the sender tells which
                // list box raised it.
                this.GroupListBase.GotKeyboardFocus += new System.Windows.Input.KeyboardFocusChangedEventHandler(ModelListBase_GotKeyboardFocus);
                this.ModelListBase.GotKeyboardFocus += new System.Windows.Input.KeyboardFocusChangedEventHandler(ModelListBase_GotKeyboardFocus);
                this.StyleListBase.GotKeyboardFocus += new System.Windows.Input.KeyboardFocusChangedEventHandler(ModelListBase_GotKeyboardFocus);
                this.ObjectListBase.GotKeyboardFocus += new System.Windows.Input.KeyboardFocusChangedEventHandler(ModelListBase_GotKeyboardFocus);
                this.ListboxAmwFiles.GotKeyboardFocus += new System.Windows.Input.KeyboardFocusChangedEventHandler(ModelListBase_GotKeyboardFocus);
                // The matching lost-focus handler is shared by the same five list boxes. It pairs
                // with the got-focus subscriptions above, so each list box reports both gaining
                // and losing focus.
                this.GroupListBase.LostKeyboardFocus += new System.Windows.Input.KeyboardFocusChangedEventHandler(ModelListBase_LostKeyboardFocus);
                this.ModelListBase.LostKeyboardFocus += new System.Windows.Input.KeyboardFocusChangedEventHandler(ModelListBase_LostKeyboardFocus);
                this.StyleListBase.LostKeyboardFocus += new System.Windows.Input.KeyboardFocusChangedEventHandler(ModelListBase_LostKeyboardFocus);
                this.ObjectListBase.LostKeyboardFocus += new System.Windows.Input.KeyboardFocusChangedEventHandler(ModelListBase_LostKeyboardFocus);
                this.ListboxAmwFiles.LostKeyboardFocus += new System.Windows.Input.KeyboardFocusChangedEventHandler(ModelListBase_LostKeyboardFocus);
                // The tab control has its own focus pair rather than joining the shared list-box
                // handlers. Like those, these events bubble up from whichever element inside the
                // tab control actually takes focus.
                this.TabControlView.GotKeyboardFocus += new System.Windows.Input.KeyboardFocusChangedEventHandler(TabControlView_GotKeyboardFocus);
                this.TabControlView.LostKeyboardFocus += new System.Windows.Input.KeyboardFocusChangedEventHandler(TabControlView_LostKeyboardFocus);
                // TabSyntax receives the bubbling MouseUp and the routed GotFocus event. GotFocus
                // concerns logical focus and can fire when keyboard focus is elsewhere.
                TabSyntax.MouseUp += new MouseButtonEventHandler(TabSyntax_MouseUp);
                TabSyntax.GotFocus += new RoutedEventHandler(TabSyntax_GotFocus);
            }
        }

        /// <summary>
        /// The single funnel used by almost all CmdNNN_ handlers. Only the enum value reaches the
        /// dispatcher; the ExecutedRoutedEventArgs, including any command Parameter, are not passed
        /// on.
        /// </summary>
        private void RunCommand(A.Globals.Cmd command)
        {
            A.CommandProcessor.Execute(command);
        }

        /// <summary>
        /// Matches ExecutedRoutedEventHandler so it can serve as a CommandBinding's Executed
        /// callback. Neither sender nor e is read, and the same is true of every handler below.
        /// </summary>
        private void Cmd002_Unobserved(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Unobserved);
        }
        /// <summary>
        /// The method is named Arrow but sends Cmd.Path. Search by the enum value, not the method
        /// name, when tracing this command.
        /// </summary>
        private void Cmd003_Arrow(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Path);
        }
        private void Cmd004_Covar(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Covar);
        }
        private void Cmd005_Erase(object sender, ExecutedRoutedEventArgs e)
        {
            // The enum member carries an _c suffix, as Select_c and Stop_c do further down.
            this.RunCommand(A.Globals.Cmd.Erase_c);
        }
        private void Cmd006_Title(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Title);
        }
        /// <summary>
        /// Although named Zenrara, this handler sends Cmd.CalculateEstimates.
        /// </summary>
        private void Cmd007_Zenrara(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.CalculateEstimates);
        }
        private void Cmd008_Zoom(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Zoom);
        }
        private void Cmd009_Move(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Move);
        }
        private void Cmd010_Copy(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Copy);
        }
        private void Cmd014_Select(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Select_c);
        }
        private void Cmd020_SpaceH(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.SpaceH);
        }
        private void Cmd021_SpaceV(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.SpaceV);
        }
        private void Cmd022_Toggle(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Toggle);
        }
        private void Cmd023_MoveP(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.MoveP);
        }
        /// <summary>
        /// The method is named CShape but sends Cmd.Shape.
        /// </summary>
        private void Cmd024_CShape(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Shape);
        }
        /// <summary>
        /// The method is named Loupe but sends Cmd.Magnifier.
        /// </summary>
        private void Cmd025_Loupe(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Magnifier);
        }
        private void Cmd030_Scroll(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Scroll);
        }
        private void Cmd031_ZoomIn(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.ZoomIn);
        }
        private void Cmd032_ZoomOut(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.ZoomOut);
        }
        private void Cmd033_ZoomPage(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.ZoomPage);
        }
        private void Cmd037_PageFit(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.PageFit);
        }
        private void Cmd038_NewFile(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.NewFile);
        }
        private void Cmd039_OldFile(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.OldFile);
        }
        private void Cmd040_SaveFile(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.SaveFile);
        }
        private void Cmd041_SaveFileAs(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.SaveFileAs);
        }
        private void Cmd042_ViewOut(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.ViewOutput);
        }
        private void Cmd043_DataFile(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.DataFile);
        }
        private void Cmd044_Print(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Print);
        }
        private void Cmd045_PSetup(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.PSetup);
        }
        /// <summary>
        /// Does not go through RunCommand. It calls Close on A.Globals.MainForm directly; if that
        /// is this window, the Closing handler wired above runs first and can cancel the close.
        /// </summary>
        private void Cmd046_Exit(object sender, ExecutedRoutedEventArgs e)
        {
            A.Globals.MainForm.Close();
        }
        private void Cmd051_Undo(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Undo);
        }
        private void Cmd052_Redo(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Redo);
        }
        private void Cmd053_ClipB(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Clipboard);
        }
        private void Cmd054_Square(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Square);
        }
        private void Cmd055_Golden(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Golden);
        }
        private void Cmd056_Arrange(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Arrange);
        }
        private void Cmd057_Help(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Help);
        }
        private void Cmd058_About(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.About);
        }
        private void Cmd059_WhatIs(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.WhatIs);
        }
        private void Cmd060_FullScreen(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.FullScreen);
        }
        private void Cmd066_Pretty(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Pretty);
        }
        private void Cmd067_SelectA(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.SelectAll);
        }
        private void Cmd068_Deselect(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.DeselectAll);
        }
        private void Cmd070_Backup(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Backup);
        }
        private void Cmd071_Lab(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Lab);
        }
        private void Cmd072_Outline(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Outline);
        }
        /// <summary>
        /// The method is named Smart but sends Cmd.PreserveSymmetries.
        /// </summary>
        private void Cmd074_Smart(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.PreserveSymmetries);
        }
        private void Cmd075_Rotate(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Rotate);
        }
        private void Cmd076_Reflect(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Reflect);
        }
        private void Cmd077_Indicator(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Indicator);
        }
        private void Cmd078_Unique(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Unique);
        }
        private void Cmd079_Df(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Df);
        }
        private void Cmd080_Link(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Link);
        }
        private void Cmd083_Refresh(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Refresh);
        }
        private void Cmd085_PropObject(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.PropObject);
        }
        private void Cmd086_PropDrag(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.PropDrag);
        }
        private void Cmd087_PropInterface(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.PropInterface);
        }
        private void Cmd088_PropAnalysis(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.PropAnalysis);
        }
        private void Cmd089_ListModelVariables(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.ListModelVariables);
        }
        private void Cmd090_ListDataVariables(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.ListDataVariables);
        }
        private void Cmd091_ListParameters(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.ListParameters);
        }
        private void Cmd092_Matrix(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Matrix);
        }
        private void Cmd093_ManageModels(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.ManageModels);
        }
        private void Cmd094_ManageGroups(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.ManageGroups);
        }
        private void Cmd095_NewWithTemplate(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.NewWithTemplate);
        }
        private void Cmd096_SaveTemplate(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.SaveTemplate);
        }
        private void Cmd098_Stop(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Stop_c);
        }
        private void Cmd101_Observed(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Observed);
        }
        private void Cmd102_ListFont(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.ListFont);
        }
        private void Cmd103_OnTheWeb(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.OnTheWeb);
        }
        private void Cmd104_FileManager(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.FileManager);
        }
        private void Cmd105_Plugins(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Plugins);
        }
        /// <summary>
        /// The second handler that bypasses RunCommand. It calls A.Globals.PluginManager directly,
        /// so any dispatcher-level handling applied to Cmd values does not apply here.
        /// </summary>
        private void Cmd106_BasicEditor(object sender, ExecutedRoutedEventArgs e)
        {
            A.Globals.PluginManager.BasicEditorEditPreviousPluginFile();
        }
        private void Cmd107_SpecificationSearch(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.SpecificationSearch);
        }
        private void Cmd108_MultipleGroupAnalysis(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.MultipleGroupAnalysis);
        }
        private void Cmd109_SeedManager(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.SeedManager);
        }
        private void Cmd110_Bayesian(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Bayesian);
        }
        private void Cmd111_Imputation(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Imputation);
        }
        private void Cmd112_DataRecode(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.DataRecode);
        }
        private void Cmd113_Paste(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.Paste);
        }
        private void Cmd114_WriteProgram(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.WriteProgram);
        }
        private void Cmd115_BrowsePathDiagrams(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.BrowsePathDiagrams);
        }
        private void Cmd116_ViewApiLog(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.ViewApiLog);
        }

        /// <summary>
        /// Follows the same one-line pattern as the handlers above. Adding a command means adding a
        /// method like this and binding it to a routed command; no change to AttachEventHandlers is
        /// needed.
        /// </summary>
        private void Cmd117_DSeparation(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.DSeparation);
        }

        private void Cmd118_ExportDAGitty(object sender, ExecutedRoutedEventArgs e)
        {
            this.RunCommand(A.Globals.Cmd.ExportDAGitty);
        }
    }
}
