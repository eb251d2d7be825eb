/*
 * Dispatches every command of the main window and carries the smaller commands it handles itself.
 * Button_execute wraps Button_execute0 so that an exception from any handler is reported instead
 * of escaping. Button_execute0 reads the command's button state once and switches to the handler.
 * The handlers here scale or space diagram objects, toggle tool windows, export the model and show
 * output. The enable helpers write ADRAW.zbutton and then ask WPF to re-query its commands, and
 * the list builders walk every group through Pd.GroupSelect before selecting the current group
 * again.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Input;
using ClassLibrary1;
using LD;
using SyleLia;

namespace Zenrara
{
    /// <summary>
    /// The command dispatcher of the main window and what goes with it: every menu, toolbar, key
    /// and script command ends in Button_execute (TBox1Form.Release_button), which runs the
    /// command's handler; the buttons' enabled state; the engine glue of Calculate Estimates;
    /// zoom; the name lists handed to the script editors; the shared viewer, help and printer
    /// objects.
    /// </summary>
    internal static partial class MODULE2
    {
        #region Shared objects

        /// <summary>The output viewer (016), made when output is first viewed.</summary>
        public static PAAppViewer3.CAAViewer3 xOutputViewer;

        /// <summary>Context help; Formclass_mf makes it when it loads.</summary>
        public static CContextHelper gContextHelper;

        /// <summary>The default printer, null when there is none.</summary>
        public static System.Printing.PrintQueue ThePrintQueue = DefaultPrintQueue();

        /// <summary>The page that the diagram is laid out on (its orientation follows the printer's).</summary>
        public static CPrinterDummy gPrinterDummy = new CPrinterDummy(ThePrintQueue);

        /// <summary>How much the loupe magnifies (the interface properties set it).</summary>
        public static double LoupeMagnification = 2.0;

        /// <summary>
        /// Static initializers in one file run in textual order, so ThePrintQueue is set by this
        /// method before gPrinterDummy is built from it.
        /// </summary>
        private static System.Printing.PrintQueue DefaultPrintQueue()
        {
            try
            {
                // Any failure, such as no default printer or an unreachable print server, is
                // caught below, so the class can still load.
                return System.Printing.LocalPrintServer.GetDefaultPrintQueue();
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>Object coordinates are WPF units: 96 to the inch.</summary>
        public static double PixelsFromInches(double inches)
        {
            // For example, 8.5 inches gives 816 units and 11 inches gives 1056.
            return inches * 96.0;
        }

        #endregion

        #region Dispatcher

        /// <summary>Runs a command, reporting any error it raises.</summary>
        public static void Button_execute(ADRAW.Cmd command)
        {
            try
            {
                // When a handler throws, the rest of Button_execute0 is skipped, including the
                // command re-query at its end.
                Button_execute0(command);
            }
            catch (Exception ex)
            {
                // The error is reported and swallowed, so one failing command leaves the program
                // running.
                GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// The handler of each command. Tools and windows that stay down act on their state: On
        /// when just pressed, Out when released again.
        /// </summary>
        public static void Button_execute0(ADRAW.Cmd command)
        {
            // zbutton is indexed by the command's integer value; any state other than Out counts
            // as on.
            bool on = ADRAW.zbutton[(int)command].State != ADRAW.Buttonstate.Out;
            switch (command)
            {
                // Drawing tools: the mouse does the work while the tool is down.
                case ADRAW.Cmd.Observed:
                case ADRAW.Cmd.Unobserved:
                case ADRAW.Cmd.Path:
                case ADRAW.Cmd.Covar:
                case ADRAW.Cmd.Erase_c:
                case ADRAW.Cmd.Title:
                case ADRAW.Cmd.Zoom:
                case ADRAW.Cmd.Move:
                case ADRAW.Cmd.Copy:
                case ADRAW.Cmd.Select_c:
                case ADRAW.Cmd.Toggle:
                case ADRAW.Cmd.MoveP:
                case ADRAW.Cmd.Shape:
                case ADRAW.Cmd.Scroll:
                case ADRAW.Cmd.Pretty:
                case ADRAW.Cmd.Rotate:
                case ADRAW.Cmd.Reflect:
                case ADRAW.Cmd.Indicator:
                case ADRAW.Cmd.Unique:
                    DRAW1.Make_p_lastb();
                    break;
                case ADRAW.Cmd.Magnifier:
                    // On shows the loupe and off hides it; ZoomChanged0 runs in both cases.
                    ADRAW.mf_wpf.LoupeCanvas.Visibility = on ? System.Windows.Visibility.Visible : System.Windows.Visibility.Hidden;
                    ADRAW.mf_wpf.ZoomChanged0();
                    break;

                case ADRAW.Cmd.CalculateEstimates:
                    CalculateEstimates();
                    break;
                case ADRAW.Cmd.Stop_c:
                    break;

                // Page and zoom.
                case ADRAW.Cmd.ZoomIn:
                    // 1.25 and 0.8 are reciprocals, so one Zoom In followed by one Zoom Out gives
                    // back the same size.
                    Zoom_factor(1.25f);
                    break;
                case ADRAW.Cmd.ZoomOut:
                    Zoom_factor(0.8f);
                    break;
                case ADRAW.Cmd.ZoomPage:
                    ADRAW.mf_wpf.Wpf_zoom_page();
                    break;
                case ADRAW.Cmd.PageFit:
                    FitToPage();
                    break;
                case ADRAW.Cmd.SpaceH:
                    SpaceEvenly(true);
                    break;
                case ADRAW.Cmd.SpaceV:
                    SpaceEvenly(false);
                    break;
                case ADRAW.Cmd.Square:
                case ADRAW.Cmd.Golden:
                    // Square and Golden exclude each other: pressing one pushes the other out, and
                    // the cursor is updated either way.
                    if (on)
                    {
                        ADRAW.Cmd other = command == ADRAW.Cmd.Square ? ADRAW.Cmd.Golden : ADRAW.Cmd.Square;
                        Module1d.Button_out(other);
                    }
                    Draw3.Cursor_square_golden();
                    break;
                case ADRAW.Cmd.Outline:
                    // Outline hides both the variable names and the parameter names while it is
                    // down; RedrawAll then repaints every object with the new flags.
                    ADRAW.global_show_variable_names = !on;
                    ADRAW.global_show_parameter_names = !on;
                    RedrawAll();
                    break;
                case ADRAW.Cmd.PreserveSymmetries:
                    ADRAW.be_smart = on;
                    break;
                case ADRAW.Cmd.FullScreen:
                    FullScreen(on);
                    break;
                case ADRAW.Cmd.Refresh:
                    RedrawAll();
                    break;

                // Files.
                case ADRAW.Cmd.NewFile:
                    Module1e.NewWithNormalTemplate_Logging();
                    break;
                case ADRAW.Cmd.NewWithTemplate:
                    // New with template, Open and Backup all pass an empty file name and ask to
                    // save changes first.
                    Module1e.NewWithTemplate_logging("", Pd.PDSaveChangesEnum.pdPromptToSaveChanges);
                    break;
                case ADRAW.Cmd.OldFile:
                    Module1e.OldFile_Doit("", "amw", true, Pd.PDSaveChangesEnum.pdPromptToSaveChanges);
                    break;
                case ADRAW.Cmd.Backup:
                    // Open and Backup share OldFile_Doit and differ only in the extension, amw or
                    // bk.
                    Module1e.OldFile_Doit("", "bk", true, Pd.PDSaveChangesEnum.pdPromptToSaveChanges);
                    break;
                case ADRAW.Cmd.SaveFile:
                    MODULE1.Savefile_doit();
                    break;
                case ADRAW.Cmd.SaveFileAs:
                    MODULE1.FileSaveAs();
                    break;
                case ADRAW.Cmd.SaveTemplate:
                    FileSaveAsTemplate("");
                    break;
                case ADRAW.Cmd.Print:
                    Module1e.Print_doit();
                    break;
                case ADRAW.Cmd.PSetup:
                    ShowInterfacePropertiesPage(ADRAW.InterfacePropertiesForm.TabPageLayout);
                    break;
                case ADRAW.Cmd.Exit_c:
                    ADRAW.mf_wpf.Close();
                    break;
                case ADRAW.Cmd.BrowsePathDiagrams:
                    new WindowPDBrowser { Owner = ADRAW.mf_wpf }.Show();
                    break;
                case ADRAW.Cmd.FileExplorer:
                    OpenFolderOfTheModel();
                    break;
                case ADRAW.Cmd.FileManager:
                    ADRAW.cmf.FileManagerClick();
                    break;
                case ADRAW.Cmd.VersionCommit:
                    // The commit happens only after a save that returns OK, so the saved file
                    // matches the diagram on screen; Cancel or an error commits nothing.
                    if (MODULE1.Savefile_doit() == Module1b.ResultOkCancelError.BOC_OK)
                    {
                        VersionsLib.CVersionsPlugin.CommitTheSavedModel(CDbfile.TheAmwFileName);
                    }
                    break;
                case ADRAW.Cmd.VersionsView:
                    VersionsLib.CVersionsPlugin.MainSub();
                    break;

                // Edit.
                case ADRAW.Cmd.Undo:
                    MODULE1.Undo_doit();
                    break;
                case ADRAW.Cmd.Redo:
                    Module1e.Redo_doit();
                    break;
                case ADRAW.Cmd.Clipboard:
                    METAFILE.Copy_objects_to_clipboard();
                    break;
                case ADRAW.Cmd.Paste:
                    METAFILE.Paste_objects_from_clipboard();
                    break;
                case ADRAW.Cmd.SelectAll:
                    MODULE1.Select_all_objects();
                    break;
                case ADRAW.Cmd.DeselectAll:
                    DeselectAll();
                    break;
                case ADRAW.Cmd.Link:
                    LinkSelectedObjects();
                    break;

                // Windows of the diagram.
                case ADRAW.Cmd.PropObject:
                    // Each tool window is created on its first On and reused after that; when it
                    // is switched off before it was ever made, the null-conditional call does
                    // nothing.
                    if (on) (ADRAW.ObjectPropertiesForm ?? (ADRAW.ObjectPropertiesForm = new Formclass_ObjectPropertiesForm())).MakeVisible(); else ADRAW.ObjectPropertiesForm?.MakeInvisible();
                    break;
                case ADRAW.Cmd.PropDrag:
                    if (on) (ADRAW.DragPropertiesForm ?? (ADRAW.DragPropertiesForm = new Formclass_DragPropertiesForm())).MakeVisible(); else ADRAW.DragPropertiesForm?.MakeInvisible();
                    break;
                case ADRAW.Cmd.PropInterface:
                    // The interface and analysis forms are used without a null check, so they must
                    // exist before these commands can run.
                    if (on) ADRAW.InterfacePropertiesForm.MakeVisible(); else ADRAW.InterfacePropertiesForm.MakeInvisible();
                    break;
                case ADRAW.Cmd.PropAnalysis:
                    if (on) ADRAW.AnalysisPropertiesForm.MakeVisible(); else ADRAW.AnalysisPropertiesForm.MakeInvisible();
                    break;
                case ADRAW.Cmd.ListModelVariables:
                    if (on) (ADRAW.ListModelVariablesForm ?? (ADRAW.ListModelVariablesForm = new Formclass_ListModelVariablesForm())).MakeVisible(); else ADRAW.ListModelVariablesForm?.MakeInvisible();
                    break;
                case ADRAW.Cmd.ListDataVariables:
                    if (on) (ADRAW.ListDataVariablesForm ?? (ADRAW.ListDataVariablesForm = new Formclass_ListDataVariablesForm())).MakeVisible(); else ADRAW.ListDataVariablesForm?.MakeInvisible();
                    break;
                case ADRAW.Cmd.ListParameters:
                    if (on) (ADRAW.ListParametersForm ?? (ADRAW.ListParametersForm = new Formclass_ListParametersForm())).MakeVisible(); else ADRAW.ListParametersForm?.MakeInvisible();
                    break;
                case ADRAW.Cmd.ManageModels:
                    if (on) (ADRAW.ManageModelsForm ?? (ADRAW.ManageModelsForm = new Formclass_ManageModelsForm())).MakeVisible(); else ADRAW.ManageModelsForm?.MakeInvisible();
                    break;
                case ADRAW.Cmd.ManageGroups:
                    if (on) (ADRAW.ManageGroupsForm ?? (ADRAW.ManageGroupsForm = new Formclass_ManageGroupsForm())).MakeVisible(); else ADRAW.ManageGroupsForm?.MakeInvisible();
                    break;
                case ADRAW.Cmd.Df:
                    if (on) (ADRAW.DfForm ?? (ADRAW.DfForm = new Formclass_DfForm())).MakeVisible(); else ADRAW.DfForm?.MakeInvisible();
                    break;
                case ADRAW.Cmd.Lab:
                    if (on) (ADRAW.Tutor ?? (ADRAW.Tutor = new Formclass_Tutor())).MakeVisible(); else ADRAW.Tutor?.MakeInvisible();
                    break;
                case ADRAW.Cmd.Matrix:
                    ADRAW.mf_wpf.SwitchToOtherView();
                    break;
                case ADRAW.Cmd.DataFile:
                    // A WPF window that has closed cannot be shown again: each showing gets its
                    // own, which lists the groups (DbfileBeforeShow); Cancel puts them back.
                    ADRAW.Dbfile = new Formclass_Dbfile();
                    ADRAW.Dbfile.Owner = ADRAW.mf_wpf;
                    DbFileRelated.DbfileBeforeShow();
                    // ShowDialog blocks until the window closes, so DbfileAfterHide sees the
                    // user's final choice.
                    ADRAW.Dbfile.ShowDialog();
                    DbFileRelated.DbfileAfterHide();
                    break;
                case ADRAW.Cmd.DataRecode:
                    CLocalDataViewEditor.ShowDataViewEditor(ADRAW.gCurrentGroup, "");
                    break;
                case ADRAW.Cmd.ListFont:
                    ADRAW.cmf.ListFontDialog();
                    break;
                case ADRAW.Cmd.ViewOutput:
                    ViewOutput();
                    break;

                // Help.
                case ADRAW.Cmd.Help:
                    DRAW1.Show_help(ADRAW.current_topic);
                    break;
                case ADRAW.Cmd.WhatIs:
                    // What-is mode only sets the flag and the question cursor here.
                    ADRAW.bhelp = true;
                    Module1e.Newcursor(ADRAW.curse_quest);
                    break;
                case ADRAW.Cmd.About:
                    new Formclass_frmAbout().ShowDialog();
                    break;
                case ADRAW.Cmd.OnTheWeb:
                    ADRAW.cmf.OnTheWeb();
                    break;
                case ADRAW.Cmd.Arrange:
                    Module1b.RestoreDefaultToolBar();
                    break;

                // Tools.
                case ADRAW.Cmd.Plugins:
                    ADRAW.cmf.ShowMacrosDialog();
                    break;
                case ADRAW.Cmd.ProgramEditor:
                    ADRAW.cmf.BasicEditorCreateNewPluginFile();
                    break;
                case ADRAW.Cmd.SpecificationSearch:
                    NSSpecSearch.ModSpecSearch.SpecSearchMain("");
                    break;
                case ADRAW.Cmd.WriteProgram:
                    NSWriteBasic.ModWriteBasic.OldSubMain();
                    break;
                case ADRAW.Cmd.ExportLavaan:
                    ModExportToLavaan.ExportToLavaan();
                    break;
                case ADRAW.Cmd.ExportStan:
                    ExportStan();
                    break;
                case ADRAW.Cmd.DSeparation:
                    DSeparation.MakeDSeparationLists(true);
                    break;
                case ADRAW.Cmd.ExportDAGitty:
                    DSeparation.ExportDAGitty();
                    break;
                case ADRAW.Cmd.MultipleGroupAnalysis:
                    NSMultipleGroups.ModAcrossGroup.AcrossGroupMain("");
                    break;
                case ADRAW.Cmd.Bayesian:
                    Bayesian();
                    break;
                case ADRAW.Cmd.Imputation:
                    NSImputation.DataImputationModule1.DataImputationMain();
                    break;
                case ADRAW.Cmd.SeedManager:
                    new PZenraraSeedManager3.CZenraraSeedManager3(false).Show();
                    break;
            }
            // Every command that finishes without an exception ends here, so WPF re-reads
            // CanExecute for any button whose state the handler changed.
            CommandManager.InvalidateRequerySuggested();
        }

        /// <summary>Interface properties, open on one of its pages.</summary>
        internal static void ShowInterfacePropertiesPage(TabPage page)
        {
            // Page Setup comes here to open the Layout page; the button is pressed in before the
            // tab is selected.
            TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.PropInterface);
            ADRAW.InterfacePropertiesForm.TabControl1.SelectedTab = page;
        }

        #endregion

        #region Commands written here

        public static void Zoom_factor(float factor)
        {
            var mf = ADRAW.mf_wpf;
            // A NaN width means no explicit size has been set yet, so the rendered size is used.
            double width = double.IsNaN(mf.OuterViewBox.Width) ? mf.OuterViewBox.ActualWidth : mf.OuterViewBox.Width;
            double height = double.IsNaN(mf.OuterViewBox.Height) ? mf.OuterViewBox.ActualHeight : mf.OuterViewBox.Height;
            // A zero size would make the centre fractions divide by zero, so nothing happens
            // before the first layout.
            if (width <= 0 || height <= 0)
            {
                return;
            }
            // The viewport centre is kept as a fraction of the content. For example, with offset
            // 200, viewport 400 and width 1000, the fraction is (200 + 200) / 1000 = 0.4.
            double centerX = (mf.MyScrollViewer.HorizontalOffset + 0.5 * mf.MyScrollViewer.ViewportWidth) / width;
            double centerY = (mf.MyScrollViewer.VerticalOffset + 0.5 * mf.MyScrollViewer.ViewportHeight) / height;
            mf.OuterViewBox.Width = width * factor;
            mf.OuterViewBox.Height = height * factor;
            // UpdateLayout makes the scroll viewer take on the new extent first; otherwise the
            // offsets below would be clamped to the old size.
            mf.MyScrollViewer.UpdateLayout();
            // Continuing the example, Zoom In makes the width 1250 and the offset 0.4 × 1250 − 200
            // = 300, so the same point stays in the middle.
            mf.MyScrollViewer.ScrollToHorizontalOffset(centerX * mf.OuterViewBox.Width - 0.5 * mf.MyScrollViewer.ViewportWidth);
            mf.MyScrollViewer.ScrollToVerticalOffset(centerY * mf.OuterViewBox.Height - 0.5 * mf.MyScrollViewer.ViewportHeight);
        }

        /// <summary>The diagram is scaled and moved so that it fills the page inside its margins.</summary>
        private static void FitToPage()
        {
            // An empty diagram has nothing to fit.
            if (ADRAW.NObjects == 0)
            {
                return;
            }
            // The bounding box covers variables and captions only; both corners of each are used
            // with Min and Max, because the origin may lie right of or below the term.
            double left = double.MaxValue, top = double.MaxValue, right = double.MinValue, bottom = double.MinValue;
            foreach (PDElement pde in ADRAW.Objects)
            {
                if (pde.IsVariable() || pde.IsCaption())
                {
                    left = Math.Min(left, Math.Min(pde.OriginX, pde.TermX));
                    right = Math.Max(right, Math.Max(pde.OriginX, pde.TermX));
                    top = Math.Min(top, Math.Min(pde.OriginY, pde.TermY));
                    bottom = Math.Max(bottom, Math.Max(pde.OriginY, pde.TermY));
                }
            }
            // A box with no width or no height, such as one object or objects in a line, would
            // give an infinite scale, so the diagram is left as it is.
            if (right <= left || bottom <= top)
            {
                return;
            }
            double pageLeft = PixelsFromInches(ADRAW.page_left + ADRAW.left_margin);
            double pageTop = PixelsFromInches(ADRAW.page_top + ADRAW.top_margin);
            double pageWidth = PixelsFromInches(ADRAW.TargetPageWidthWithDefault() - ADRAW.left_margin - ADRAW.right_margin);
            double pageHeight = PixelsFromInches(ADRAW.TargetPageHeightWithDefault() - ADRAW.top_margin - ADRAW.bottom_margin);
            // One scale serves both axes, so shapes keep their proportions. For example, a box 400
            // × 200 units on a printable area of 624 × 864 gives min(1.56, 4.32) = 1.56.
            double scale = Math.Min(pageWidth / (right - left), pageHeight / (bottom - top));
            // SaveDo runs once, before the first object moves.
            MODULE1.SaveDo();
            foreach (PDElement pde in ADRAW.Objects)
            {
                if (pde.IsVariable() || pde.IsCaption())
                {
                    // Each point is shifted so the box's top left lands on the margin corner, then
                    // scaled from there.
                    pde.SetOrigin(pageLeft + (pde.OriginX - left) * scale, pageTop + (pde.OriginY - top) * scale);
                    pde.SetTerm(pageLeft + (pde.TermX - left) * scale, pageTop + (pde.TermY - top) * scale);
                    pde.UpdateUI();
                }
            }
            // Arrows are repositioned in a second pass, after every variable has moved, so each
            // arrow sees both of its ends in their new places.
            foreach (PDElement pde in ADRAW.Objects)
            {
                if (pde.IsVariable())
                {
                    pde.RepositionConnectedArrows();
                }
            }
            // Make_dirty marks the diagram as changed.
            Module1d.Make_dirty(1);
        }

        /// <summary>The selected variables (at least three) get equal gaps between them, across or down.</summary>
        private static void SpaceEvenly(bool horizontally)
        {
            // Objects are sorted by centre along the chosen axis; the first and the last keep
            // their places.
            var chosen = ADRAW.Objects.Cast<PDElement>().Where(p => p.IsSelected && (p.IsVariable() || p.IsCaption()))
                .OrderBy(p => horizontally ? p.GetCenterX() : p.GetCenterY()).ToList();
            if (chosen.Count < 3)
            {
                Rr.XrWinformsMessageBox(Rr.NoTranslate("Select at least three objects to space them evenly."));
                return;
            }
            MODULE1.SaveDo();
            double first = horizontally ? chosen[0].GetCenterX() : chosen[0].GetCenterY();
            double last = horizontally ? chosen[chosen.Count - 1].GetCenterX() : chosen[chosen.Count - 1].GetCenterY();
            for (int k = 1; k < chosen.Count - 1; k++)
            {
                PDElement pde = chosen[k];
                // Centres are spread evenly between the two ends. For example, centres 0, 10, 50
                // and 90 become 0, 30, 60 and 90: k = 1 gives 0 + 90 × 1/3 = 30.
                double target = first + (last - first) * k / (chosen.Count - 1);
                double shift = target - (horizontally ? pde.GetCenterX() : pde.GetCenterY());
                if (horizontally)
                {
                    // Origin and term move by the same shift, so the object keeps its size.
                    pde.SetOrigin(pde.OriginX + shift, pde.OriginY);
                    pde.SetTerm(pde.TermX + shift, pde.TermY);
                }
                else
                {
                    pde.SetOrigin(pde.OriginX, pde.OriginY + shift);
                    pde.SetTerm(pde.TermX, pde.TermY + shift);
                }
                pde.UpdateUI();
                // Only the middle objects move, so only their arrows need new positions.
                pde.RepositionConnectedArrows();
            }
            Module1d.Make_dirty(1);
        }

        private static void FullScreen(bool on)
        {
            if (on)
            {
                // The window coordinates are saved before the style changes, so leaving full
                // screen can restore them.
                ADRAW.mf_wpf.SaveMFormWindowCoordinates();
                ADRAW.mf_wpf.WindowStyle = System.Windows.WindowStyle.None;
                ADRAW.mf_wpf.WindowState = System.Windows.WindowState.Maximized;
            }
            else
            {
                ADRAW.mf_wpf.WindowStyle = System.Windows.WindowStyle.SingleBorderWindow;
                // Leaving full screen restores the border first and then the saved position and
                // size.
                ADRAW.mf_wpf.RestoreMFormWindowCoordinates();
            }
        }

        private static void RedrawAll()
        {
            foreach (PDElement pde in ADRAW.Objects)
            {
                pde.UpdateUI();
            }
        }

        private static void DeselectAll()
        {
            foreach (PDElement pde in ADRAW.Objects)
            {
                pde.IsSelected = false;
            }
            // CheckAnyObjects runs after the selection is cleared and updates the object buttons.
            CheckAnyObjects();
        }

        /// <summary>The selected objects get one new link number, so that they are moved and picked together.</summary>
        private static void LinkSelectedObjects()
        {
            // The new number is one more than the largest link in use, and at least 1. For
            // example, existing links 0 and 3 give 4, so no earlier group is joined by mistake.
            int link = 1;
            foreach (PDElement pde in ADRAW.Objects)
            {
                link = Math.Max(link, pde.Link + 1);
            }
            foreach (PDElement pde in ADRAW.Objects)
            {
                if (pde.IsSelected)
                {
                    pde.Link = link;
                }
            }
            // The diagram is marked changed even when nothing is selected.
            Module1d.Make_dirty(1);
        }

        private static void OpenFolderOfTheModel()
        {
            // An unsaved model has no file name, so the current directory is opened instead.
            string folder = string.IsNullOrWhiteSpace(CDbfile.TheAmwFileName) ? Directory.GetCurrentDirectory() : Path.GetDirectoryName(Path.GetFullPath(CDbfile.TheAmwFileName));
            // A folder path given to Process.Start opens through the shell.
            Process.Start(folder);
        }

        /// <summary>Saves the diagram as a template (a .amt file in the templates folder by default).</summary>
        public static Module1b.ResultOkCancelError FileSaveAsTemplate(string templateFileName)
        {
            string previous = CDbfile.TheAmwFileName;
            if (string.IsNullOrEmpty(templateFileName))
            {
                // The dialog starts in the templates folder with Normal.amt as the proposed name.
                var dialog = new SaveFileDialog { InitialDirectory = GetPaths.Templates(), FileName = "Normal.amt" };
                // A true result from Do_fileinfo is treated as Cancel: the previous model name is
                // put back and nothing is written.
                if (Module1b.Do_fileinfo(dialog, "amt", ADRAW.Cmd.SaveTemplate))
                {
                    CDbfile.TheAmwFileName = previous;
                    Module1d.Make_project_name();
                    return Module1b.ResultOkCancelError.BOC_CANCEL;
                }
            }
            else
            {
                // With a name given, no dialog is shown and the model is written under that name.
                CDbfile.TheAmwFileName = templateFileName;
            }
            // Write_amw writes to whatever TheAmwFileName holds at this moment, which is the
            // template's name.
            Module1b.ResultOkCancelError result = Module1c.Write_amw(6, true);
            // The model's own name is restored even when the write fails, so later saves still go
            // to the model's file.
            CDbfile.TheAmwFileName = previous;
            Module1d.Make_project_name();
            return result;
        }

        /// <summary>Shows the output document of the last estimation in the output viewer.</summary>
        private static void ViewOutput()
        {
            string output = GRAPHOUT.GetAmoFilename();
            // An unsaved model or a missing output file gives a message instead of an empty
            // viewer.
            if (string.IsNullOrWhiteSpace(CDbfile.TheAmwFileName) || !File.Exists(output))
            {
                Rr.XrWinformsMessageBox(Rr.NoTranslate("There is no output for this model yet."));
                return;
            }
            // One viewer is made and kept; later calls point it at the current output and bring it
            // to the front.
            if (xOutputViewer == null)
            {
                xOutputViewer = new PAAppViewer3.CAAViewer3(false, output);
            }
            else
            {
                xOutputViewer.SetNewURL(output);
            }
            xOutputViewer.Show();
            xOutputViewer.BringToTop();
        }

        /// <summary>
        /// The Stan export is a plug-in (004), loaded from the program's folder: it writes the
        /// Stan program, its data and an R script into a folder named after the model.
        /// </summary>
        private static void ExportStan()
        {
            if (string.IsNullOrWhiteSpace(CDbfile.TheAmwFileName))
            {
                Rr.XrWinformsMessageBox(Rr.NoTranslate("Please save the model first."));
                return;
            }
            string dll = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NSExportStan.dll");
            // The plug-in is loaded by file and type name at run time and cast to IBuiltIn;
            // LoadFrom throws if the file is missing, and Button_execute reports that.
            var exporter = (IBuiltIn)System.Reflection.Assembly.LoadFrom(dll).CreateInstance("NS_ExportStan.ExportStan");
            string name = Path.GetFileNameWithoutExtension(CDbfile.TheAmwFileName);
            // The default folder sits next to the model. For example, Model.amw gives a folder
            // Model.stan holding Model.stan, Model.Data.R and Model.R.
            string folder = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(CDbfile.TheAmwFileName)), name + ".stan");
            if (ADRAW.global_stanaskfolder)
            {
                // The dialog allows a new folder; an empty result means it was cancelled, and
                // nothing is exported.
                string chosen = GetFolderFromDialog(folder, true);
                if (string.IsNullOrWhiteSpace(chosen))
                {
                    return;
                }
                folder = chosen;
            }
            // CreateDirectory succeeds when the folder already exists.
            Directory.CreateDirectory(folder);
            string result = exporter.FFF(folder, name + ".stan", name + ".Data.R", name + ".R");
            // Any non-empty result from FFF ends the export without opening anything.
            if (result != "")
            {
                return;
            }
            // What opens afterwards is the choice on the Stan page of Interface properties.
            if (ADRAW.global_stanopenfileexplorer)
            {
                Process.Start(folder);
            }
            if (ADRAW.global_stanopencommandprompt)
            {
                // Each of the four options is checked on its own, so several programs can open
                // after one export.
                Process.Start(new ProcessStartInfo("cmd.exe") { WorkingDirectory = folder });
            }
            if (ADRAW.global_stanopencmdstan)
            {
                // CmdStan builds a model from its own folder (make <folder>/<name>).
                Process.Start(new ProcessStartInfo("cmd.exe") { WorkingDirectory = CConfig.ConfigZenrara.CmdStanLocation });
            }
            if (ADRAW.global_stanopenrstudio)
            {
                // The script path is quoted so that spaces in the folder keep it a single
                // argument.
                Process.Start(Path.Combine(CConfig.ConfigZenrara.RStudioLocation, "rstudio.exe"), "\"" + Path.Combine(folder, name + ".R") + "\"");
            }
        }

        /// <summary>The Bayesian window (NSBayes) on the diagram's model.</summary>
        private static void Bayesian()
        {
            string xml = "";
            // A non-zero result from GetXML ends the command before any Bayesian object is made.
            if (Pd.GetXML(ref xml) != 0)
            {
                return;
            }
            var bayes = new NSBayes.CZenraraBayes();
            try
            {
                // Init gives the reason it cannot start in its exception (none when the user cancels).
                bayes.Init(xml);
                // When Init returns without making the main form, nothing is run or cleaned up
                // here.
                if (NSBayes.Module1.gMainForm != null)
                {
                    bayes.RunSampler0(0, false, false);
                    bayes.UnInit(true);
                }
            }
            catch (Exception ex)
            {
                // An empty message is taken as a cancel and shows no box; any other message is
                // shown as an error.
                if (ex.Message != "")
                {
                    Su.WinformsErrorMessageBox(ex.Message);
                }
            }
            finally
            {
                // The Bayes window disables the main window while it is open.
                ADRAW.mf_wpf.IsEnabled = true;
            }
        }

        /// <summary>A folder from the folder dialog, "" when cancelled.</summary>
        public static string GetFolderFromDialog(string initialFolder, bool allowNewFolder)
        {
            // A null initial folder becomes empty; the using block disposes the dialog after its
            // one use.
            using (var dialog = new FolderBrowserDialog { SelectedPath = initialFolder ?? "", ShowNewFolderButton = allowNewFolder })
            {
                return dialog.ShowDialog() == DialogResult.OK ? dialog.SelectedPath : "";
            }
        }

        #endregion

        #region Buttons

        public static void Enable_button(ADRAW.Cmd command, bool enabled)
        {
            // The button is changed first, then WPF is asked to re-query its commands so the
            // change shows.
            ADRAW.zbutton[(int)command].Enabled = enabled;
            CommandManager.InvalidateRequerySuggested();
        }

        public static void Enable_all_buttons(bool enabled)
        {
            // Index 0 is skipped because the button array is indexed from 1 by command value.
            for (int i = 1; i < ADRAW.zbutton.Length; i++)
            {
                ADRAW.zbutton[i].Enabled = enabled;
            }
            CommandManager.InvalidateRequerySuggested();
        }

        public static void Enable_undo()
        {
            // Undo is enabled exactly when at least one step has been done; Redo below does the
            // same with the undone count.
            Enable_button(ADRAW.Cmd.Undo, ADRAW.n_done > 0);
        }

        public static void Enable_redo()
        {
            Enable_button(ADRAW.Cmd.Redo, ADRAW.n_undone > 0);
        }

        /// <summary>Paste needs copied objects (the clipboard file that METAFILE writes).</summary>
        public static void EnableDisablePaste()
        {
            Enable_button(ADRAW.Cmd.Paste, PDElementCollection.PathDiagramIsOnClipboard());
        }

        /// <summary>The scroll tool is of use only when the diagram does not fit in the window.</summary>
        public static void EnableDisableScroll()
        {
            var viewer = ADRAW.mf_wpf.MyScrollViewer;
            // ScrollableWidth or ScrollableHeight is positive only when the content is larger than
            // the viewport.
            Enable_button(ADRAW.Cmd.Scroll, viewer.ScrollableWidth > 0 || viewer.ScrollableHeight > 0);
        }

        /// <summary>
        /// With data scaling (non-numeric variables) the model can be fitted only by the Bayesian
        /// tools: the commands that fit or use numeric data are off. While the buttons are locked
        /// (DisableAllButtonsAndMenus) they stay off.
        /// </summary>
        public static void EnableBasedOnDataScalingUse()
        {
            // Locked interaction turns these commands off just as data scaling does.
            bool numeric = !DbfileModuleCommon.global_UseDataScalingOptions && !ADRAW.UserInteractionDisabled;
            foreach (ADRAW.Cmd command in new[] { ADRAW.Cmd.CalculateEstimates, ADRAW.Cmd.SpecificationSearch,
                ADRAW.Cmd.MultipleGroupAnalysis, ADRAW.Cmd.DSeparation, ADRAW.Cmd.ExportStan })
            {
                // Calculate Estimates also needs at least one object. For example, with numeric
                // data and an empty diagram it is off while the other four are on.
                ADRAW.zbutton[(int)command].Enabled = numeric && (command != ADRAW.Cmd.CalculateEstimates || ADRAW.NObjects > 0);
            }
            CommandManager.InvalidateRequerySuggested();
        }

        /// <summary>The commands that act on objects are enabled only when the diagram has some.</summary>
        public static void CheckAnyObjects()
        {
            // Locked interaction turns every object command off, as an empty diagram does.
            bool any = ADRAW.NObjects > 0 && !ADRAW.UserInteractionDisabled;
            foreach (ADRAW.Cmd command in new[] { ADRAW.Cmd.Erase_c, ADRAW.Cmd.Move, ADRAW.Cmd.Copy, ADRAW.Cmd.Select_c,
                ADRAW.Cmd.SelectAll, ADRAW.Cmd.DeselectAll, ADRAW.Cmd.Shape, ADRAW.Cmd.MoveP, ADRAW.Cmd.Toggle, ADRAW.Cmd.Pretty,
                ADRAW.Cmd.Rotate, ADRAW.Cmd.Reflect, ADRAW.Cmd.Indicator, ADRAW.Cmd.Unique, ADRAW.Cmd.Path, ADRAW.Cmd.Covar,
                ADRAW.Cmd.SpaceH, ADRAW.Cmd.SpaceV, ADRAW.Cmd.PageFit, ADRAW.Cmd.Link, ADRAW.Cmd.Clipboard, ADRAW.Cmd.PropObject,
                ADRAW.Cmd.CalculateEstimates })
            {
                ADRAW.zbutton[(int)command].Enabled = any;
            }
            // This must run after the loop, because it sets Calculate Estimates again and can turn
            // it back off for data scaling or the lock.
            EnableBasedOnDataScalingUse();
        }

        #endregion

        #region Selection

        public static bool Some_objects_selected()
        {
            return ADRAW.Objects.Cast<PDElement>().Any(p => p.IsSelected);
        }

        public static bool All_designated_are_latent()
        {
            // designated_list is indexed from 1 up to n_designated.
            for (int i = 1; i <= ADRAW.n_designated; i++)
            {
                if (!Is_latent_variable(ADRAW.designated_list[i]))
                {
                    return false;
                }
            }
            // An empty designation gives false, so the result is true only when at least one is
            // designated and all are latent.
            return ADRAW.n_designated > 0;
        }

        /// <summary>A latent variable with indicators (Module1b.Classify_Objects).</summary>
        public static bool Is_unique_variable(int i)
        {
            // The bounds are checked before qq is read, so an out-of-range index gives false.
            return i >= 1 && i <= ADRAW.NObjects && ADRAW.qq[i].IsUniqueVariable();
        }

        /// <summary>The loupe goes away (the window is being laid out anew).</summary>
        public static void Undo_Loupe()
        {
            // The button is pushed out only when it is not already out.
            if (ADRAW.zbutton[(int)ADRAW.Cmd.Magnifier].State != ADRAW.Buttonstate.Out)
            {
                TBox1Form.GuaranteeButtonOut(ADRAW.Cmd.Magnifier);
            }
        }

        public static bool Is_latent_variable(int i)
        {
            // Observed variables and out-of-range indexes are rejected before any classification
            // is done.
            if (i < 1 || i > ADRAW.NObjects || !ADRAW.qq[i].IsUnobservedVariable())
            {
                return false;
            }
            // Classification runs on every call before md is read, so latent is read after the
            // objects are classified.
            Module1b.Classify_Objects(0);
            return ADRAW.md[i].latent != 0;
        }

        public static void Unhighlight_all()
        {
            // The picture's own highlight is cleared first, then the flag on every object.
            MPicturePD.UnHighlightHighlightedObject();
            foreach (PDElement pde in ADRAW.Objects)
            {
                pde.IsHighlighted = false;
            }
        }

        /// <summary>Nothing shows highlighted while a dialog of the diagram is open.</summary>
        public static DialogResult Unhighlight_all_and_show_form(Form form)
        {
            Unhighlight_all();
            // The dialog is modal and owned by the main form.
            return form.ShowDialog(ADRAW.mf);
        }

        /// <summary>In the modeling lab, a click on an object puts its parameters into the lab's panel.</summary>
        public static void Mouseup_parametervalue(int obj)
        {
            // When the lab window has not been made, the null-conditional call does nothing.
            ADRAW.Tutor?.ShowParametersOf(obj);
        }

        /// <summary>Removes every object and its visuals (the count is left to the caller).</summary>
        public static void ClearObjectsAndCanvas()
        {
            // Visuals are removed while the elements can still be reached; after the collection is
            // emptied they could not be.
            foreach (PDElement pde in ADRAW.Objects)
            {
                pde.RemoveVisualsFromCanvas();
            }
            MODULE1.EmptyCollection(ADRAW.Objects);
        }

        public static void DoUpdateQQThatWasPostponed()
        {
            Module1d.UpdateQQ();
        }

        #endregion

        #region Lists

        /// <summary>Appends a name not yet in the 1-based list; the result is its position.</summary>
        public static int Add_to_stringlist(ref string[] list, string name)
        {
            // Slot 0 is unused, so the search starts at 1; the match ignores case, so adding "b"
            // to {_, "A", "B"} returns 2.
            for (int i = 1; i < list.Length; i++)
            {
                if (string.Equals(list[i], name, StringComparison.OrdinalIgnoreCase))
                {
                    return i;
                }
            }
            // Array.Resize creates a new array, which is why the list is passed by ref. Adding "C"
            // to the list above makes its length 4 and returns 3.
            Array.Resize(ref list, list.Length + 1);
            list[list.Length - 1] = name;
            return list.Length - 1;
        }

        public static void AddToStringList(string name, List<string> list)
        {
            // Duplicates are found without regard to case, so the first spelling added stays.
            if (!list.Contains(name, StringComparer.OrdinalIgnoreCase))
            {
                list.Add(name);
            }
        }

        /// <summary>The variables of every group, by kind, for the estimand editors.</summary>
        public static CyveTia.FrmScript.NameLists GetVariableLists()
        {
            var lists = new CyveTia.FrmScript.NameLists
            {
                VariableNamesAll = new List<string>(),
                VariableNamesEndogenous = new List<string>(),
                variableNamesExogenous = new List<string>(),
                variableNamesLatent = new List<string>(),
                variableNamesObserved = new List<string>(),
                variableNamesUnique = new List<string>(),
                variableNamesNotUnique = new List<string>(),
                variableNamesUnobserved = new List<string>(),
            };
            // The current group is saved here because the loop selects every group in turn.
            int current = ADRAW.gCurrentGroup;
            for (int g = 1; g <= CPublicVariables.dbGraphics.ngroups; g++)
            {
                Pd.GroupSelect(g);
                foreach (PDElement pde in ADRAW.Objects)
                {
                    if (!pde.IsVariable())
                    {
                        continue;
                    }
                    // Line breaks in a caption become underscores, so a two-line name becomes one
                    // identifier; "Job\r\nsatisfaction" becomes "Job_satisfaction".
                    string name = Su.Replace_every_string(pde.NameOrCaption, "\r\n", "_");
                    AddToStringList(name, lists.VariableNamesAll);
                    // Each variable goes into exactly one list of each pair; latent below is an
                    // extra list with no partner.
                    AddToStringList(name, pde.IsEndogenousVariable() ? lists.VariableNamesEndogenous : lists.variableNamesExogenous);
                    AddToStringList(name, pde.IsObservedVariable() ? lists.variableNamesObserved : lists.variableNamesUnobserved);
                    AddToStringList(name, pde.IsUniqueVariable() ? lists.variableNamesUnique : lists.variableNamesNotUnique);
                    if (pde.IsLatentVariable())
                    {
                        AddToStringList(name, lists.variableNamesLatent);
                    }
                }
            }
            // The user's group is selected again after the walk.
            Pd.GroupSelect(current);
            foreach (List<string> list in new[] { lists.VariableNamesAll, lists.VariableNamesEndogenous, lists.variableNamesExogenous,
                lists.variableNamesLatent, lists.variableNamesObserved, lists.variableNamesUnique, lists.variableNamesNotUnique, lists.variableNamesUnobserved })
            {
                // Each list is sorted once, after every group has been added.
                list.Sort();
            }
            return lists;
        }

        /// <summary>The parameter names of the diagram.</summary>
        public static List<string> GetParameterNameList()
        {
            var names = new List<string>();
            int current = ADRAW.gCurrentGroup;
            for (int g = 1; g <= CPublicVariables.dbGraphics.ngroups; g++)
            {
                Pd.GroupSelect(g);
                // Parameter symbols from all groups go into one list, without duplicates and
                // ignoring case.
                foreach (ADRAW.SymbolAndType symbol in ADRAW.MakeSymbolList(true))
                {
                    AddToStringList(symbol.Symbol, names);
                }
            }
            // The group in use before the walk is selected again before sorting.
            Pd.GroupSelect(current);
            names.Sort();
            return names;
        }

        public static List<string> GetGroupNameList()
        {
            var names = new List<string>();
            for (int g = 1; g <= CPublicVariables.dbGraphics.ngroups; g++)
            {
                // Group names stay in group order; they are neither sorted nor de-duplicated.
                names.Add(CPublicVariables.dbGraphics.ag[g].Name);
            }
            return names;
        }

        /// <summary>True (and reported) when a name in the lists cannot be a script identifier.</summary>
        public static bool NameListsContainInvalidSymbols(CyveTia.FrmScript.NameLists lists)
        {
            foreach (List<string> list in new[] { lists.VariableNamesAll, lists.ParameterNames, lists.GroupNames })
            {
                // A list that was never filled is skipped; GetVariableLists alone leaves
                // ParameterNames and GroupNames unset.
                if (list == null)
                {
                    continue;
                }
                foreach (string name in list)
                {
                    if (!CyveTia.FrmScript.IsValidIdentifier(name))
                    {
                        // Only the first bad name is reported, and the check stops there.
                        Su.WinformsErrorMessageBox(Rr.NoTranslate("This name cannot be used in an estimand: ") + name);
                        return true;
                    }
                }
            }
            return false;
        }

        public static bool NameListsContainInvalidIdentifiers()
        {
            CyveTia.FrmScript.NameLists lists = GetVariableLists();
            // The parameter and group lists are filled in before the check, so all three are
            // tested.
            lists.ParameterNames = GetParameterNameList();
            lists.GroupNames = GetGroupNameList();
            return NameListsContainInvalidSymbols(lists);
        }

        #endregion

        #region Views

        public static void DisplayInput()
        {
            // Switching happens only when the output diagram is showing, so a second call does
            // nothing.
            if (GRAPHOUT.ShowingOutputPD())
            {
                ADRAW.mf_wpf.PushInputButton(true);
            }
        }

        public static void DisplayOutput()
        {
            // Output is shown only when its button is enabled and the output diagram is not
            // already showing.
            if (ADRAW.mf_wpf.ButtonOutput.IsEnabled && !GRAPHOUT.ShowingOutputPD())
            {
                ADRAW.mf_wpf.ButtonOutputClickSub();
            }
        }

        public static void Debugging_on()
        {
            ADRAW.debugging = true;
            // Each call adds another trace listener; Debugging_off below clears only the flag.
            Trace.Listeners.Add(new DefaultTraceListener());
        }

        public static void Debugging_off()
        {
            ADRAW.debugging = false;
        }

        #endregion

        #region Start and end

        /// <summary>The parameter-format delimiters of the .amw file and the style lists.</summary>
        public static void InitializeFormatConstants()
        {
            ADRAW.style_delimiter = "\u0001";
            ADRAW.Delimiter1 = "\u0002";
            ADRAW.Delimiter2 = "\u0003";
            ADRAW.nl = "\r\n";
        }

        /// <summary>
        /// Closes the main window when the start cannot go on (inconsistent settings): as after an
        /// error during the load, the close asks nothing more.
        /// </summary>
        public static void FixupUnload(Formclass_mf host)
        {
            // The flag is set before Close, so it is already true when closing begins.
            host.ErrorDuringLoad = true;
            ADRAW.mf_wpf.Close();
        }

        /// <summary>True (and reported) when the printer's paper is smaller than the diagram's page.</summary>
        public static bool Paper_too_small()
        {
            // With a printer, the pixel size is divided by 96 (WPF units per inch) to give inches.
            double scale = ThePrintQueue == null ? 1.0 : 96.0;
            double paperWidth = gPrinterDummy.PrinterPixelWidth() / scale;
            double paperHeight = gPrinterDummy.PrinterPixelHeight() / scale;
            // The page's shorter side is checked against the paper width and its longer side
            // against the paper height. For example, a 11 × 8.5 page against paper of 816 × 1056
            // units (8.5 × 11 inches) fits.
            double width = Math.Min(ADRAW.TargetPageWidthWithDefault(), ADRAW.TargetPageHeightWithDefault());
            double height = Math.Max(ADRAW.TargetPageWidthWithDefault(), ADRAW.TargetPageHeightWithDefault());
            // A tolerance of 0.01 inch keeps rounding from calling equal sizes too small.
            if (width <= paperWidth + 0.01 && height <= paperHeight + 0.01)
            {
                return false;
            }
            Su.WinformsErrorMessageBox(Rr.NoTranslate("The printer's paper is smaller than the page of the path diagram."));
            return true;
        }

        #endregion
    }
}
