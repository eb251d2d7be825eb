using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using ClassLibrary1;
using Microsoft.VisualBasic;
using Clipboard = System.Windows.Forms.Clipboard;
using ContextMenu = System.Windows.Forms.ContextMenu;
using MenuItem = System.Windows.Forms.MenuItem;
using MessageBox = System.Windows.Forms.MessageBox;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace Zenrara
{
    static class Module1e
    {
        /// <summary>
        /// Fallback page height used by ReadAmw when the file leaves the target page width or
        /// height at zero. In landscape on a pre-18 file it is used as the width instead.
        /// </summary>
        public const double PageHeightDefault = 11d;

        /// <summary>
        /// Fallback page width paired with PageHeightDefault. Unlike the height, it is a mutable
        /// static field, so other code can change it before a read.
        /// </summary>
        public static double PageWidthDefault = 8.5;

        /// <summary>
        /// Outcome of ReadAmw. Only WrongFormat makes the caller show a "wrong format" message box.
        /// Failed cases have already been reported by Module1b.FileErrors or by the confirm and
        /// lock checks.
        /// </summary>
        private enum AmwReadStatus
        {
            Read,
            WrongFormat,
            Failed
        }

        /// <summary>
        /// Answer whether the version of the file being read is pre-18.0
        /// </summary>
        /// <returns></returns>
        public static bool IsVersionFromFilePre18()
        {
            // ADRAW.VersionFromFile is the integer that ReadAmw takes from the "ve"/"version"
            // section. Values below 1800 count as pre-18, which makes ReadAmw and
            // Read_object_from_file replace the colour and gradient fields with defaults.
            bool result = ADRAW.VersionFromFile < 1800;
            return result;
        }

        /// <summary>
        /// Answer whether the version of the file being read is pre-21.0
        /// </summary>
        /// <returns></returns>
        public static bool IsVersionFromFilePre21()
        {
            // Same scheme as IsVersionFromFilePre18, with the threshold at 2100.
            bool result = ADRAW.VersionFromFile < 2100;
            return result;
        }

        /// <summary>
        /// Turns an ellipse into a rectangle in place; elements of any other type are left alone.
        /// MODULE1.SaveDo runs before the change so it can be undone. The WPF shape is swapped for
        /// a rectangle built from the old one, and DrawingCanvas.SetPde then reattaches the element
        /// to the new shape before the layout is tidied by index.
        /// </summary>
        internal static void ConvertUnobservedToObserved(PDElement qqh)
        {
            if (qqh.o_type == Pd.PDElementType.o_type_ellipse)
            {
                MODULE1.SaveDo();
                qqh.o_type = Pd.PDElementType.o_type_rect;
                qqh.UIPicture = ADRAW.mf_wpf.ReplaceWithRectangle((System.Windows.Shapes.Ellipse)qqh.UIPicture);
                qqh.UpdateUI();

                DrawingCanvas.SetPde(qqh.UIPicture, qqh);
                Module1d.Mouseup_prettify(qqh.MyIndex);
            }
        }

        /// <summary>
        /// Mirror of ConvertUnobservedToObserved: only a rectangle is changed, into an ellipse,
        /// with the same order of steps (undo point, type change, shape swap, reattach, prettify).
        /// The cast assumes UIPicture really is a Rectangle.
        /// </summary>
        internal static void ConvertObservedToUnobserved(PDElement qqh)
        {
            if (qqh.o_type == Pd.PDElementType.o_type_rect)
            {
                MODULE1.SaveDo();
                qqh.o_type = Pd.PDElementType.o_type_ellipse;
                qqh.UIPicture = ADRAW.mf_wpf.ReplaceWithEllipse((System.Windows.Shapes.Rectangle)qqh.UIPicture);
                qqh.UpdateUI();

                DrawingCanvas.SetPde(qqh.UIPicture, qqh);
                Module1d.Mouseup_prettify(qqh.MyIndex);
            }
        }

        /// <summary>
        /// Switches the highlighted object between ellipse and rectangle. An index of 0 means
        /// nothing is highlighted, and objects of other types are ignored.
        /// </summary>
        public static void Mouseup_toggle()
        {
            if (ADRAW.highlighted_object > 0)
            {
                var qqh = ADRAW.qq[ADRAW.highlighted_object];
                if (qqh.o_type == Pd.PDElementType.o_type_ellipse)
                {
                    ConvertUnobservedToObserved(qqh);
                }
                else if (qqh.o_type == Pd.PDElementType.o_type_rect)
                {
                    ConvertObservedToUnobserved(qqh);
                }
            }
        }

        /// <summary>
        /// Grows the shared arrays so they can hold N objects and ng groups; it never shrinks them.
        /// The object capacity gets 5 slots of headroom, while the group capacity is set to exactly
        /// ng. For example, with maxobjects at 10, Need(3, 12) sets maxobjects to 17 and resizes
        /// md, tobjects, designated_list and PreMoveState to length 18, since slot 0 is unused. A
        /// call with N = 0 only ever raises the group count.
        /// </summary>
        public static void Need(int ng, int N)
        {
            bool M_Stt_Changed = false;
            if (N > ADRAW.maxobjects)
            {
                ADRAW.maxobjects = N + 5;
                M_Stt_Changed = true;
            }

            if (ng > ADRAW.maxgroups)
            {
                ADRAW.maxgroups = ng;
                // dbGraphics keeps its own per-group storage, so it is told about the larger group
                // count before any group index above the old maximum is used.
                CPublicVariables.dbGraphics.DbNeed(ng);
                M_Stt_Changed = true;
            }

            if (M_Stt_Changed)
            {
                Debug.Assert(ADRAW.md != null);
                // The arrays are resized even when only the group count changed. Their length
                // stays maxobjects + 1 because every object index runs from 1.
                Array.Resize(ref ADRAW.md, ADRAW.maxobjects + 1);
                Array.Resize(ref ADRAW.tobjects, ADRAW.maxobjects + 1);

                // Array.Resize leaves the new tobjects slots null, so they are filled before
                // anything swaps contents into them.
                CreateTobjectsAsNeeded();

                Array.Resize(ref ADRAW.designated_list, ADRAW.maxobjects + 1);
                Array.Resize(ref ADRAW.PreMoveState, ADRAW.maxobjects + 1);
            }
        }

        /// <summary>
        /// Fill position tobjects(i) with non-null reference for each i from 1 up to maxobjects.
        /// So that when an object is added, we can do an exchange of contents rather than having to create new
        /// each time.
        /// </summary>
        public static void CreateTobjectsAsNeeded()
        {
            // Starts at 1, so tobjects[0] is never filled. Slots that already hold an element keep
            // it, which makes repeated calls harmless.
            for (int i = 1; i <= ADRAW.maxobjects; ++i)
            {
                if (ADRAW.tobjects[i] == null)
                {
                    ADRAW.tobjects[i] = new PDElement();
                }
            }
        }

        public static void New_highlighted_object(int i)
        {
            Debug.WriteLine("New_highlighted_object");
            // Clears the current highlight first so that at most one object is highlighted.
            // Passing 0 or a negative index leaves nothing highlighted.
            MPicturePD.UnHighlightHighlightedObject();

            if (i > 0)
            {
                ADRAW.qq[i].IsHighlighted = true;
            }
        }

        /// <summary>
        /// Hides the output viewer if one exists. Any exception from Hide is swallowed.
        /// </summary>
        public static void HideViewers()
        {
            if (MODULE2.xOutputViewer != null)
            {
                try
                {
                    //Hide the xmaOutput window
                    MODULE2.xOutputViewer.Hide();
                }catch{}
            }
        }

        /// <summary>
        /// Only drops the reference to the output viewer; no Close or Hide is called here.
        /// </summary>
        public static void UnloadViewers()
        {
            if (MODULE2.xOutputViewer != null)
            {
                try
                {
                    MODULE2.xOutputViewer = null;
                }catch{}
            }
        }

        /// <summary>
        /// Resets everything to an empty, untitled project with a single group. The order matters.
        /// The group counters are set to 1 before the group list is rebuilt, and
        /// AddGroupToListboxAndSaveGroupName calls Need so that dbGraphics.ag has slot 1 before it
        /// is cleared and stowed. Undo and the dirty flags are reset last, so the fresh project
        /// starts clean.
        /// </summary>
        public static void New_project()
        {
            HideViewers();

            // The Dbfile form is created on first use and reused by later calls.
            if (ADRAW.Dbfile == null)
            {
                ADRAW.Dbfile = new Formclass_Dbfile();
            }

            ADRAW.Dbfile.DbNewModel();

            ADRAW.Dbfile.ListView1.Items.Clear();
            ADRAW.default_allow_distinct = false;
            ADRAW.default_allow_means = false;

            // A snap unit of 0 is allowed here; Normalize_coordinates raises any snap below 0.0002
            // to that minimum.
            ADRAW.base_snap_unit = 0;
            ADRAW.snap_unit = ADRAW.base_snap_unit;

            ADRAW.gCurrentModel = 0;

            CPublicVariables.dbGraphics.ngroups = 1;
            ADRAW.gCurrentGroup = 1;

            ADRAW.NObjects = 0;
            ADRAW.highlighted_object = 0;
            // An empty file name marks the project as untitled.
            LD.CDbfile.TheAmwFileName = "";

            ADRAW.mf_wpf.wpfListBoxRemark.Items.Clear();
            GRAPHOUT.ClearModelList();
            GRAPHOUT.GraphicsOutputInit();
            InitGroupCombo();
            AddGroupToListboxAndSaveGroupName(MODULE1.GroupNumberTextUnique(1));
            CPublicVariables.dbGraphics.DbClearDbciAndDataDimensions(CPublicVariables.dbGraphics.ag[CPublicVariables.dbGraphics.ngroups]);

            // Stows group 1 only after its name and data dimensions are set, so the stored group
            // matches the cleared state.
            MODULE1.Stow_current_group();
            Module1d.Init_undo();

            Dirty.InitializeDirtyFlags();

            ADRAW.mf_wpf.Wpf_zoom_page();
            Module1d.Make_project_name();
            MODULE2.Enable_all_buttons(true);
            // After every button is enabled, Scroll alone is turned back off.
            MODULE2.Enable_button(ADRAW.Cmd.Scroll, false);
            MODULE2.CheckAnyObjects();
        }

        /// <summary>
        /// The new group's number is the list count after the add. For example, adding a third
        /// group makes the count 3, selects list index 2, calls Need(3, 0) so that ag[3] exists,
        /// and names ag[3]. Need must run before ag is indexed.
        /// </summary>
        public static void AddGroupToListboxAndSaveGroupName(string GroupName)
        {
            ADRAW.cmf.MFGroupList.ItemsAdd(GroupName);
            ADRAW.cmf.MFGroupList.SetSelectedIndex(ADRAW.cmf.MFGroupList.ItemsCount() - 1, false);
            Module1e.Need(ADRAW.cmf.MFGroupList.ItemsCount(), 0);
            CPublicVariables.dbGraphics.ag[ADRAW.cmf.MFGroupList.ItemsCount()].Name = GroupName;
        }

        /// <summary>
        /// Empties the group list and refreshes the displayed group. Callers such as New_project
        /// add groups back afterwards.
        /// </summary>
        public static void InitGroupCombo()
        {
            ADRAW.cmf.MFGroupList.ItemsClear();
            MformCode.DisplaySelectedGroup(true);
        }

        /// <summary>
        /// Remembers the last cursor name applied. It also latches the "\DontRespond" and
        /// "\DoRespond" control names that Newcursor uses to freeze cursor changes.
        /// </summary>
        private static string newcursor_strOldCursorName;

        public static void Newcursor(string strCursorName)
        {
            //A project dependent routine! Call this to change the mouse 'cursor'. Sometimes you can not change the cursor back to orignial if you havent
            //exited. Use variable to trap for this possibility.

            //'\DontRespond' is the user is suppose to wait, so leave the cursor be until a '\DoRespond' comes along.
            if (string.Equals(strCursorName, "\\DontRespond", StringComparison.OrdinalIgnoreCase) || string.Equals(strCursorName, "\\DoRespond", StringComparison.OrdinalIgnoreCase))
            {
                // Either control name is only recorded. After "\DontRespond" every later request
                // is ignored until "\DoRespond" replaces it in this field.
                newcursor_strOldCursorName = strCursorName;
                return;
            }

            //All other thing require to do something.
            if (string.Equals(newcursor_strOldCursorName, "\\dontRespond", System.StringComparison.OrdinalIgnoreCase))
            { return; }
            // A request for the cursor already recorded does nothing. The comparison ignores case,
            // so "Hand" and "HAND" count as the same cursor.
            if (string.Equals(strCursorName, newcursor_strOldCursorName, StringComparison.OrdinalIgnoreCase))
            { return; } //asking for what is present.

            // The name is recorded before loading is tried. If the resource then fails to load,
            // asking for the same name again will not retry it.
            newcursor_strOldCursorName = strCursorName;

            // ADRAW.curse_orig stands for the default cursor, which is the WPF Arrow rather than a
            // resource file.
            if (string.Equals(strCursorName, ADRAW.curse_orig, System.StringComparison.OrdinalIgnoreCase))
            {
                ADRAW.mf_wpf.Canvas1.Cursor = System.Windows.Input.Cursors.Arrow;
            }
            else
            {
                try
                {
                    var assembly = System.Reflection.Assembly.GetExecutingAssembly();
                    // The resource is looked up in the namespace of the main WPF form's type, with
                    // the name upper-cased. For example, "hand" becomes "Miscellaneous.HAND.CUR".
                    var stream = assembly.GetManifestResourceStream(ADRAW.mf_wpf.GetType(),
                        "Miscellaneous." + strCursorName.ToUpper() + ".CUR");
                    ADRAW.mf_wpf.Canvas1.Cursor = new System.Windows.Input.Cursor(stream);
                }
                catch
                {
                    // Any failure to find or build the cursor falls back to the Arrow.
                    ADRAW.mf_wpf.Canvas1.Cursor = System.Windows.Input.Cursors.Arrow;
                }
            }
        }

        /// <summary>
        /// Records the command in the log, then behaves exactly like NewWithTemplate.
        /// </summary>
        public static Module1b.ResultOkCancelError NewWithTemplate_logging(string FileName, Pd.PDSaveChangesEnum SaveChanges)
        {
            MControls.NewLog(typeof(M.File), "NewWithTemplate");
            return NewWithTemplate(FileName, SaveChanges);
        }

        public static Module1b.ResultOkCancelError NewWithTemplate(string FileName, Pd.PDSaveChangesEnum SaveChanges)
        {
            // The alternate view, the button states and the PDChanged event are refreshed whatever
            // the read returned, so the UI matches whatever ended up loaded.
            Module1b.ResultOkCancelError result = NewWithTemplate0(FileName, SaveChanges);
            ADRAW.mf_wpf.CopyPathDiagramToAlternateView();
            Module1d.Button_out(ADRAW.Cmd.NewFile);
            Module1d.Button_out(ADRAW.Cmd.NewWithTemplate);
            Pd.RaisePDChanged();
            return result;
        }

        public static Module1b.ResultOkCancelError NewWithTemplate0(string FileName, Pd.PDSaveChangesEnum SaveChanges)
        {
            // The flag stays true for the whole template read and is cleared on both the failure
            // and the success path before CheckAnyObjects runs.
            ADRAW.reading_an_old_file = true;
            // The template is read as an "amt" file with messages shown; SaveChanges decides
            // whether the user is first asked to save the current project.
            var read_status = Module1d.ReadOldAmwAmtBkFileAndReinitialize(FileName, "amt", true, SaveChanges);

            if (read_status != Module1b.ResultOkCancelError.BOC_OK)
            {
                var tempResult = read_status;
                ADRAW.reading_an_old_file = false;
                MODULE2.CheckAnyObjects();
                return tempResult;
            }

            var result = read_status;
            ADRAW.reading_an_old_file = false;
            MODULE2.CheckAnyObjects();
            // On success the template path is remembered, then the project name and the previous
            // file name are cleared, so the new project does not carry the template's file name.
            ADRAW.gMostRecentTemplate = LD.CDbfile.TheAmwFileName;
            LD.CDbfile.TheAmwFileName = "";
            Module1c.SetPreviousFilename("");

            return result;
        }

        /// <summary>
        /// Reports variables that receive paths but are not the target of any md entry's
        /// unique_for_variable. It returns (2, message) when at least one exists, and (0, "")
        /// otherwise. The message names the first such object and adds a count when there are
        /// several.
        /// </summary>
        public static Tuple<int, string> No_residual()
        {
            int tuple_item1 = 0;
            // Slot i is true when qq[i] has at least one incoming path. The array is sized
            // NObjects + 1 for 1-based indexing.
            var has_formula = new bool[ADRAW.NObjects + 1];

            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                has_formula[i] = ADRAW.qq[i].Incoming > 0;
            }

            // Any object named by an md entry's unique_for_variable counts as covered and is
            // cleared from the list.
            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                if (ADRAW.md[i].unique_for_variable > 0)
                {
                    has_formula[ADRAW.md[i].unique_for_variable] = false;
                }
            }

            // k counts the objects still flagged. When warnings text is in use, the header is
            // written once, for the first one, and every flagged object gets its own bullet line.
            // For example, if only objects 3 and 5 remain, k ends at 2 and tuple_item1 is 3.
            int k = 0;
            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                if (has_formula[i])
                {
                    if (ADRAW.use_warnings_text)
                    {
                        if (k == 0)
                        {
                            MODULE1.AddToWarningsText(ADRAW.nl + ADRAW.nl + Module1b.In_group() + ClassLibrary1.Rr.Xr("88_The following variables are endogenous, but have no residual (error) variables.") + ADRAW.nl);
                        }

                        MODULE1.AddToWarningsText(ADRAW.nl + "     * " + Module1d.Label_to_zenrara(ADRAW.qq[i].NameOrCaption));
                    }

                    k++;
                    if (k == 1)
                    {
                        tuple_item1 = i;
                    }
                }
            }

            // Severity 2 lets Problems1 rank this warning against CovarianceAssumptions' result;
            // Problems1 keeps whichever has the higher first item.
            if (k > 0)
            {
                string S = Module1b.In_group() + ClassLibrary1.Rr.XrMacro("89_The variable \"%1\" is endogenous, but has no residual (error) variable.",
                    Module1d.Label_to_zenrara(ADRAW.qq[tuple_item1].NameOrCaption));

                if (k > 1)
                {
                    S = S + " " + ClassLibrary1.Rr.XrMacro("90_There are %1 such variables.", k.ToString());
                }

                return Tuple.Create<int, string>(2, S);
            }

            return Tuple.Create<int, string>(0, "");
        }

        /// <summary>
        /// Puts a box, given as an origin and a terminal point, into canonical form. A terminal
        /// coordinate below the origin is mirrored across it: origin 1.0 with terminal 0.6 becomes
        /// 1.4. Each extent is then raised to at least the snap unit, and both points are snapped.
        /// </summary>
        public static void Normalize_coordinates(ref double LOriginX, ref double LOriginY, ref double LTermX, ref double LTermY)
        {
            const double lowest_val = 0.0002;

            // A snap unit of zero or less falls back to 0.0002, so a degenerate box still gets a
            // tiny nonzero size.
            double usnap = ADRAW.snap_unit > 0 ? ADRAW.snap_unit : 0;
            if (usnap < lowest_val)
            {
                usnap = lowest_val;
            }

            if (LTermX < LOriginX)
            {
                LTermX = LOriginX + LOriginX - LTermX;
            }

            if (LTermY < LOriginY)
            {
                LTermY = LOriginY + LOriginY - LTermY;
            }

            // For example, with snap_unit 0.25, origin X 2.0 and terminal X 2.1, the terminal
            // becomes 2.25 before MODULE1.Snap runs.
            if (LTermX - LOriginX < usnap)
            {
                LTermX = LOriginX + usnap;
            }

            if (LTermY - LOriginY < usnap)
            {
                LTermY = LOriginY + usnap;
            }

            // The origin is snapped separately from the terminal, so snapping can change the
            // extent that was just enforced.
            MODULE1.Snap(ref LOriginX, ref LOriginY);
            MODULE1.Snap(ref LTermX, ref LTermY);
        }

        public static void Normalize_coordinates_snap(ref double LOriginX, ref double LOriginY, ref double LTermX, ref double LTermY)
        {
            // Halves the global snap unit just for the duration of Normalize_coordinates and
            // doubles it afterwards. Any code reading ADRAW.snap_unit during the call sees the
            // finer grid.
            ADRAW.snap_unit *= 0.5d;
            Normalize_coordinates(ref LOriginX, ref LOriginY, ref LTermX, ref LTermY);
            ADRAW.snap_unit *= 2;
        }

        /// <summary>
        /// Copies the element's coordinates into locals because properties cannot be passed by ref,
        /// normalizes them at half the snap unit, and writes all four back.
        /// </summary>
        public static void Normalize_object_snap(PDElement th)
        {
            double LOriginX = th.OriginX;
            double LOriginY = th.OriginY;
            double LTermX = th.TermX;
            double LTermY = th.TermY;
            Normalize_coordinates_snap(ref LOriginX, ref LOriginY, ref LTermX, ref LTermY);
            th.OriginX = LOriginX;
            th.OriginY = LOriginY;
            th.TermX = LTermX;
            th.TermY = LTermY;
        }

        /// <summary>
        /// The results of the function is ResultOkCancelError.BOC_OK if the file is Old.amw and is opened successfully, or BOC_ERROR
        /// If the project fails to be read, the most recent project data are cleared and the default template becomes visible.
        /// In that case, the result of the function is BOC_ERROR even if Normal.amt is opened successfully.
        /// </summary>
        /// <param name="oldfilename"></param>
        /// <param name="AmwAmtBk"></param>
        /// <param name="show_message"></param>
        /// <param name="SaveChanges"></param>
        /// <returns></returns>
        public static Module1b.ResultOkCancelError Oldfile_NewfileIfError(string oldfilename, string AmwAmtBk, bool show_message = true, Pd.PDSaveChangesEnum SaveChanges = Pd.PDSaveChangesEnum.pdPromptToSaveChanges)
        {
            // Any BOC_ERROR from the read, whether from a failed read, a cancelled dialog or an
            // exception, clears the project and opens Normal.amt. The caller then still receives
            // BOC_ERROR unless the template open itself returns another value.
            var result = OldFile_Doit(oldfilename, AmwAmtBk, show_message, SaveChanges);

            if (result == Module1b.ResultOkCancelError.BOC_ERROR)  // hence Normal.amt is to be opened.
            {
                New_project();
                Globe.CleanControlsInit(true);
                result = NewWithNormalTemplate();
            }

            return result;
        }

        public static Module1b.ResultOkCancelError NewWithNormalTemplate_Logging()
        {
            MControls.NewLog(typeof(M.File), "New_");
            return NewWithNormalTemplate();
        }

        /// <summary>
        /// Opens a new project from Normal.amt in the templates folder. If that file is missing it
        /// is first copied from an installed factory template. A copy failure is shown to the user
        /// and the template open is still attempted, so its own read error follows.
        /// </summary>
        public static Module1b.ResultOkCancelError NewWithNormalTemplate()
        {
            string templates_directory = ClassLibrary1.GetPaths.Templates();
            string normal_template_path = templates_directory + "Normal.amt";
            // The path is built by plain concatenation, which relies on GetPaths.Templates()
            // ending with a path separator; the EndsWith test below relies on the same thing.
            if (!File.Exists(normal_template_path)) // Replace from template
            {
                string installed_matching_template;
                // A templates folder ending in "english\" (any case) gets FactoryE.amt; any other
                // folder gets FactoryJ.amt.
                if (templates_directory.ToLower().EndsWith("english\\"))
                {                    
                    installed_matching_template = ClassLibrary1.GetPaths.ProgramPath() + "FactoryE.amt";
                }
                else
                {
                    installed_matching_template = ClassLibrary1.GetPaths.ProgramPath() + "FactoryJ.amt";
                }

                try
                {
                    File.Copy(installed_matching_template, normal_template_path);
                }
                catch (Exception ex)
                {
                    Su.WinformsErrorMessageBox(ex.Message);
                }
            }

            // The user is always offered the chance to save the current project before the
            // template replaces it.
            return NewWithTemplate(normal_template_path, Pd.PDSaveChangesEnum.pdPromptToSaveChanges);
        }

        public static Module1b.ResultOkCancelError OldFile_Doit(string oldfilename, string AmwAmtBk, bool show_message, Pd.PDSaveChangesEnum SaveChanges)
        {
            var result = Module1b.ResultOkCancelError.BOC_OK;

            // UI updates are suppressed while the file is read and resume when the suppressor is
            // disposed. Every object's UI is then refreshed once instead of after each change.
            using (new UIUpdateSuppressor())
            {
                result = Oldfile_Doit0(oldfilename, AmwAmtBk, show_message, SaveChanges);
            }

            foreach (var pde in ADRAW.Objects)
            {
                pde.UpdateUI();
            }

            // The alternate view is copied after the refresh so it reflects the final objects.
            ADRAW.mf_wpf.CopyPathDiagramToAlternateView();
            return result;
        }


        /// <summary>
        /// Opens block 1 of the file's trailer. A positive handle means the trailer exists: the
        /// handle is closed and spec search starts with an empty argument.
        /// </summary>
        private static void OpenSpecsearchIfTrailerPresent(string amwFileName)
        {
            var reader = new CFileTrailer();
            var trailerFile = reader.OpenBlockForRead(amwFileName, 1);
            if (trailerFile > 0)
            {
                FileSystem.FileClose(trailerFile);
                Zenrara.NSSpecSearch.ModSpecSearch.SpecSearchMain("");
            }
        }

        /// <summary>
        /// Same probe as OpenSpecsearchIfTrailerPresent, but only answers the question. Any
        /// exception, such as an unreadable file, counts as no trailer.
        /// </summary>
        public static bool IsTrailerPresent(string oldfilename)
        {
            try
            {
                var reader = new CFileTrailer();
                var trailerFile = reader.OpenBlockForRead(oldfilename, 1);
                if (trailerFile > 0)
                {
                    FileSystem.FileClose(trailerFile);
                    return true;
                }
            }
            catch{}

            return false;
        }

        public static Module1b.ResultOkCancelError Oldfile_Doit0(string oldfilename, string AmwAmtBk, bool show_message, Pd.PDSaveChangesEnum SaveChanges)
        {
            // Marks that an old file is being read. The flag is cleared on the normal path before
            // CheckAnyObjects runs, and in the catch block.
            ADRAW.reading_an_old_file = true;
            try
            {
                // The caption time is stamped before the read so that captions shown while loading
                // use the open time.
                ADRAW.CaptionDateTime = DateTime.Now;

                var read_status = Module1d.ReadOldAmwAmtBkFileAndReinitialize (oldfilename, AmwAmtBk, show_message, SaveChanges);
                // The process working directory becomes the folder of the file just read, so later
                // relative file names resolve against it.
                var divide = new CPathDivide(LD.CDbfile.TheAmwFileName);
                Directory.SetCurrentDirectory(divide.Directory);
                Wpf_Module2.Update_file_history_with_project_name();
                MODULE1.UpdateFileListbox();

                // The Distinct check box mirrors default_allow_distinct, which the read may have
                // changed.
                if (ADRAW.default_allow_distinct)
                {
                    ADRAW.InterfacePropertiesForm.DistinctCheck.CheckState = System.Windows.Forms.CheckState.Checked;
                }
                else
                {
                    ADRAW.InterfacePropertiesForm.DistinctCheck.CheckState = System.Windows.Forms.CheckState.Unchecked;
                }

                ADRAW.reading_an_old_file = false;
                MODULE2.CheckAnyObjects();

                // The version-change prompt only follows a successful read of a file that is not
                // version 4 or later and has a non-blank name. A template-based new project, whose
                // name is cleared, never triggers it.
                if (read_status == Module1b.ResultOkCancelError.BOC_OK)
                {
                    if (!ADRAW.InputFileIsVersion4OrLater)
                    {
                        if (!string.IsNullOrWhiteSpace(LD.CDbfile.TheAmwFileName))
                        {
                            VersionChange();
                        }
                    }
                }

                Module1d.Button_out(ADRAW.Cmd.OldFile);
                Module1d.Button_out(ADRAW.Cmd.Backup);
                Pd.RaisePDChanged();
                return read_status;
            }
            catch (Exception e)
            {
                // Exception details are shown only on a development machine. Elsewhere the failure
                // just becomes BOC_ERROR, which Oldfile_NewfileIfError answers by opening
                // Normal.amt.
                if (Su.OnDevelopmentMachine())
                {
                    Interaction.MsgBox("Error on development machine:\r\n" + e.Message, MsgBoxStyle.SystemModal);
                }
                ADRAW.reading_an_old_file = false;
                return Module1b.ResultOkCancelError.BOC_ERROR;
            }
        }

        /// <summary>
        /// Returns the file name plus extension without its folder, for use in messages.
        /// </summary>
        private static string UnqualifiedFileName(string FileName)
        {
            var divide = new CPathDivide(FileName);
            return divide.NamePlusExtension;
        }

        /// <summary>
        /// Establishes the attribute map: the number of attributes in the input file is read,
        /// and each attribute is mapped to the object attribute recognized by this version.
        /// Attributes not recognized by this version are ignored.
        /// </summary>
        /// <param name="zenraraReader"></param>
        internal static void SetObjectAttributeMap(CZenraraStreamReader zenraraReader)
        {
            // Builds ADRAW.attrib_map so that each attribute position in the file points to the
            // current attribute with the same name, compared without regard to case; 0 means the
            // attribute is unknown and Read_object_from_file skips it. While the file's names
            // match the current list position by position, each maps to its own index. After the
            // first mismatch, every later name is found by a linear search. At this point
            // attrib_current holds the current attribute names. It is cleared at the end so that
            // the same array can carry per-object values, which ReadAmw then asserts.
            MODULE1.InitializeObjectAttributes();
            // The count in the file can differ from n_attributes, so the three arrays are sized
            // from the file's count, 1-based.
            ADRAW.nf_attributes = zenraraReader.InputInteger();
            ADRAW.attrib_file = new String[ADRAW.nf_attributes + 1];
            ADRAW.attrib_ftype = new int[ADRAW.nf_attributes + 1];
            ADRAW.attrib_map = new int[ADRAW.nf_attributes + 1];
            // Once this is false it never becomes true again; a count mismatch starts it false, so
            // the search path is used for every attribute.
            bool still_in_sync = true;            
            if (ADRAW.nf_attributes != ADRAW.n_attributes)
            {
                still_in_sync = false; //can't be in sync if there is not the same number of parameters
            }
            
            for (int i = 1; i <= ADRAW.nf_attributes; i++)
            {
                ADRAW.attrib_map[i] = 0;
                string s = "";
                int fi = 0;
                // Each attribute line in the file carries a name and an integer type, which is
                // kept in attrib_ftype for mapped attributes only.
                zenraraReader.GetStringAndInteger( ref s, ref fi);
                if (still_in_sync)
                {                    
                    if (String.Equals(s, ADRAW.attrib_current[i], StringComparison.OrdinalIgnoreCase))
                    {
                        ADRAW.attrib_map[i] = i;
                        ADRAW.attrib_ftype[i] = fi;
                    }
                    else
                    {
                        still_in_sync = false;
                    }
                }
                
                //still in sync will have been set false if this attribute set read does not match the current list
                if (!still_in_sync)
                {
                    // For example, if the file inserts an unknown attribute at position 5,
                    // attrib_map[5] stays 0 and the attributes after it are found by name. If a
                    // name appears twice in the file, both positions map to the same current
                    // attribute, and when an object is read the later line's value wins.
                    for (int j = 1; j <= ADRAW.n_attributes; j++)
                    {
                        if (String.Equals(s, ADRAW.attrib_current[j], StringComparison.OrdinalIgnoreCase))
                        {
                            ADRAW.attrib_map[i] = j;
                            ADRAW.attrib_ftype[i] = fi;
                            break;
                        }
                    }
                }
            }

            // Clearing the names here is what lets Read_object_from_file tell a value that was
            // never supplied from one that was: attributes the file lacks stay empty.
            for (int i = 1; i <= ADRAW.n_attributes; i++)
            {
                ADRAW.attrib_current[i] = "";
            }
        }

        /// <summary>
        /// The results of the function is ResultOkCancelError.BOC_OK if file is successfully opened and read in, else ResultOkCancelError.BOC_Error.
        /// </summary>
        /// <param name="oldfilename"></param>
        /// <param name="AmwAmtBk"></param>
        /// <param name="show_message"></param>
        /// <param name="SaveChanges"></param>
        /// <returns></returns>
        public static Module1b.ResultOkCancelError ReadOldAmwAmtBkFileWithoutReinitializing(string oldfilename, string AmwAmtBk, bool show_message, Pd.PDSaveChangesEnum SaveChanges)
        {
            // The newline string is fixed before reading because Readtext joins multi-line text
            // with ADRAW.nl.
            ADRAW.nl = "\r\n";

            // Module1b.Backup_or_cancel may ask the user to save the current project; anything but
            // BOC_OK skips the whole read and is returned as it is.
            var result = Module1b.Backup_or_cancel(SaveChanges);
            if (result == Module1b.ResultOkCancelError.BOC_OK)
            {
                // The project is cleared before the file dialog opens, so a cancelled choice
                // leaves an empty project, not the old one.
                New_project();
                var dialog = new System.Windows.Forms.OpenFileDialog();

                if (!ChooseFileToRead(dialog, oldfilename, AmwAmtBk))
                {
                    result = CancelReading();
                }
                else
                {
                    // Clearing here means the group list holds only the groups that ReadAmw adds
                    // from the file.
                    InitGroupCombo();         // Removes the Group number 1/1 and any other groups

                    // For .amw files, a non-modifiable .ZenraraLock file in the same folder stops
                    // the read before anything is parsed.
                    if (ZenraraLockFilesAreReadOnly(LD.CDbfile.TheAmwFileName))
                    {
                        // This early return skips GRAPHOUT.Scan_graphics_output at the end of the
                        // method.
                        return Module1b.ResultOkCancelError.BOC_ERROR;
                    }

                    // A blank name after the chooser, such as an empty dialog result, is treated
                    // like a cancel.
                    if (string.IsNullOrWhiteSpace(LD.CDbfile.TheAmwFileName))
                    {
                        result = CancelReading();
                    }
                    else
                    {
                        var status = ReadAmw(show_message);
                        if (status == AmwReadStatus.Read)
                        {
                            // On success the main form gets focus and the first group becomes
                            // current. Dirty flags are reset so the freshly read project does not
                            // count as modified.
                            Module1b.Form_Focus(ADRAW.mf);

                            ADRAW.cmf.MFGroupList.SetSelectedIndex(0, false);
                            Module1d.SetCurrentGroupFromListbox();

                            Dirty.InitializeDirtyFlags();
                        }
                        else
                        {
                            // Only a format problem gets this message. Failed reads were already
                            // reported inside ReadAmw.
                            if (status == AmwReadStatus.WrongFormat)
                            {
                                MessageBox.Show(ClassLibrary1.Rr.XrMacro("91_The file, %1, is in the wrong format.", LD.CDbfile.TheAmwFileName), string.
                                    Empty, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                            }
                            // The partly read project is discarded. FileClose with no arguments
                            // closes every file opened through FileSystem, and errors from that
                            // are ignored.
                            New_project();
                            try
                            {
                                FileSystem.FileClose(Array.Empty<int>());
                            }
                            catch { }
                            result = Module1b.ResultOkCancelError.BOC_ERROR;
                        }
                    }
                }
            }

            // Runs after every path except the lock-file return, including cancels and failures.
            GRAPHOUT.Scan_graphics_output();

            return result;
        }

        /// <summary>
        /// Sets the name of the file to be read. Returns false if the user cancelled.
        /// </summary>
        private static bool ChooseFileToRead(System.Windows.Forms.OpenFileDialog dialog, string oldfilename, string AmwAmtBk)
        {
            // Picks the file to read and stores it in LD.CDbfile.TheAmwFileName, or lets
            // Module1b.Do_fileinfo do so. Do_fileinfo answers true when the user cancels, which is
            // why its result is negated. A "bk" request always shows the dialog.
            if (String.Equals(AmwAmtBk, "bk", StringComparison.OrdinalIgnoreCase))
            {
                return !Module1b.Do_fileinfo(dialog,"bk?", ADRAW.Cmd.Backup);
            }

            if (String.Equals(AmwAmtBk, "amw", StringComparison.OrdinalIgnoreCase))
            {
                if (!string.IsNullOrEmpty(oldfilename))
                {
                    // The extension is added only when the name contains no dot anywhere: "model"
                    // becomes "model.amw", while "model.v2" is left as it is.
                    if (oldfilename.IndexOf(".") + 1 == 0)
                    {
                        oldfilename = oldfilename + ".amw";
                    }

                    LD.CDbfile.TheAmwFileName = oldfilename;
                    dialog.FileName = oldfilename;
                    Module1d.Make_project_name();
                    return true;
                }

                return !Module1b.Do_fileinfo(dialog, "amw", ADRAW.Cmd.OldFile);
            }

            // Any AmwAmtBk value other than "bk" or "amw" is handled as a template. A given name
            // gets ".amt" under the same no-dot rule, but unlike the "amw" case, the project name
            // is not rebuilt.
            if (!string.IsNullOrEmpty(oldfilename))
            {
                if (oldfilename.IndexOf(".") + 1 == 0)
                {
                    oldfilename = oldfilename + ".amt";
                }

                LD.CDbfile.TheAmwFileName = oldfilename;
                return true;
            }

            // With no name given, the dialog opens in the templates folder with "Normal.amt"
            // preselected. The working directory and the dialog's folder and file name are saved
            // here and restored after it closes.
            string currentDirectory = Directory.GetCurrentDirectory();
            string currFilename = dialog.FileName;
            dialog.InitialDirectory = ClassLibrary1.GetPaths.Templates();
            dialog.FileName = "Normal.amt";
            bool notGood = Module1b.Do_fileinfo(dialog, "amt", ADRAW.Cmd.NewWithTemplate);
            // The dialog may change the process working directory, so it is put back before
            // returning.
            Directory.SetCurrentDirectory(currentDirectory);
            dialog.InitialDirectory = "";
            dialog.FileName = currFilename;
            return !notGood;
        }

        private static Module1b.ResultOkCancelError CancelReading()
        {
            // Closes every file opened through FileSystem, ignores any failure doing so, and
            // reports BOC_ERROR so the caller treats a cancel like a failed read.
            try
            {
                FileSystem.FileClose(Array.Empty<int>());
            }
            catch { }
            return Module1b.ResultOkCancelError.BOC_ERROR;
        }

        private static AmwReadStatus ReadAmw(bool show_message)
        {
            // Reads the whole .amw structure from LD.CDbfile.TheAmwFileName into the shared state.
            // Every Module1b.Expect that returns true means the expected tag was not next, and the
            // read ends as WrongFormat. Any exception is reported through FileErrors and ends as
            // Failed. The sections come in this order: pr, ee, dollar or da, ee, ti, ng, at, ee,
            // version, then one block per group, then xx.
            string Text = "";
            bool must_give_migration_warning = false;

            // Module1b.Confirmfile must answer 1 for the read-only check to pass; any other answer
            // ends the read as Failed.
            if (Module1b.Confirmfile(LD.CDbfile.TheAmwFileName, 2/* read-only */, show_message) != 1)
            {
                return AmwReadStatus.Failed;
            }

            // Results 2 and 3 from LD.CDbfile.LockAmw stop the read. Other results let it
            // continue.
            var lockfile_reader = LD.CDbfile.LockAmw(LD.CDbfile.TheAmwFileName);
            if (lockfile_reader == 2 || lockfile_reader == 3) return AmwReadStatus.Failed;

            CZenraraStreamReader zenraraReader;
            try
            {
                zenraraReader = new CZenraraStreamReader(LD.CDbfile.TheAmwFileName);
            }
            catch (Exception ex)
            {
                Module1b.FileErrors(0, ex.Message);
                return AmwReadStatus.Failed;
            }
            // The previous file name is recorded as soon as the file opens, before its contents
            // are checked.
            Module1c.SetPreviousFilename(LD.CDbfile.TheAmwFileName);

            try
            {
                if (Module1b.Expect(zenraraReader, "pr"))
                {             // {PROPERTIES}
                    return AmwReadStatus.WrongFormat;
                }

                if (Module1c.GetProfileFromAmw(zenraraReader))
                {
                    return AmwReadStatus.WrongFormat;
                }

                if (Module1b.Expect(zenraraReader, "ee"))
                { // {END PROPERTIES}
                    return AmwReadStatus.WrongFormat;
                }
            }
            catch (Exception ex)
            {
                Module1b.FileErrors(0, ex.Message);
                return AmwReadStatus.Failed;
            }

            // The snap unit and the analysis properties go back to their defaults before the
            // file's own settings are read.
            ADRAW.snap_unit = ADRAW.base_snap_unit;
            ADRAW.AnalysisPropertiesForm.SetDefaults();

            int numGroups;
            try
            {
                //'da' was a keyword used by very old versions, but current files should have '$'
                int expect = Module1b.Expect2(zenraraReader, "dollar", "da");

                // Expect2 answers 0 when neither tag is next, 1 for "dollar" and 2 for "da". Only
                // 1 marks a version 4 or later file. With "da", no dollar block is read, and the
                // three date strings follow directly.
                ADRAW.InputFileIsVersion4OrLater = expect == 1;
                if (expect == 0)
                {
                    return AmwReadStatus.WrongFormat;
                }
                else if (expect == 1)
                {   // DollarsWere
                    // The dollar block is read by the analysis properties form, and its "ee" must
                    // be followed by a "da" tag before the date strings.
                    ADRAW.AnalysisPropertiesForm.DollarReadAmw(zenraraReader);
                    
                    // {END DOLLARS}
                    if (Module1b.Expect(zenraraReader, "ee"))
                    {
                        return AmwReadStatus.WrongFormat;
                    }

                    if (Module1b.Expect(zenraraReader, "da"))
                    {
                        return AmwReadStatus.WrongFormat;
                    }
                }

                ADRAW.SOldDateTime1 = zenraraReader.InputString();
                ADRAW.SOldDateTime2 = zenraraReader.InputString();
                ADRAW.SOldDateTime3 = zenraraReader.InputString();

                if (Module1b.Expect(zenraraReader, "ee"))
                {
                    return AmwReadStatus.WrongFormat;
                }

                if (Module1b.Expect(zenraraReader, "ti"))
                {
                    return AmwReadStatus.WrongFormat;
                }

                // The "ti" section is free text that ends at the "!@!ee" line; it becomes the
                // analysis description.
                Readtext(zenraraReader, ref Text);
                ADRAW.AnalysisPropertiesForm.DescribeText.Text = Text;
                Text = "";
                if (Module1b.Expect(zenraraReader, "ng"))
                {
                    return AmwReadStatus.WrongFormat;
                }

                // The group count is read here but storage is only sized after this try block, so
                // a count that cannot be read never reaches Need.
                numGroups = zenraraReader.InputInteger();
            }
            catch (Exception ex)
            {
                Module1b.FileErrors(0, ex.Message);
                return AmwReadStatus.Failed;
            }

            // Grows the group storage before any group index is used.
            Need(numGroups, 0);

            try
            {
                if (Module1b.Expect(zenraraReader, "at"))
                {
                    return AmwReadStatus.WrongFormat;
                }

                // Must run before any object is read, because Read_object_from_file decodes values
                // through the map built here.
                SetObjectAttributeMap(zenraraReader);

                if (Module1b.Expect(zenraraReader, "ee"))
                {
                    return AmwReadStatus.WrongFormat;
                }

                int expectResult = Module1b.Expect2(zenraraReader, "ve", "version");
                if (expectResult == 0)
                {
                    return AmwReadStatus.WrongFormat;
                }

                // Pre-18 files get the current default colours, gradient angles and pen width,
                // plus fixed printer pixel sizes. For those files, page size defaults depend on
                // orientation: portrait gets 8.5 x 11, landscape gets 11 x 8.5.
                ADRAW.VersionFromFile = zenraraReader.InputInteger();                                    
                if (IsVersionFromFilePre18()) // Earlier than 18.0 file, update new fields
                {
                    ADRAW.ObjectFillColor = Module1_wpf.StringFromWindowsMediaColor(Module1_wpf.DefaultFillColor());
                    ADRAW.ObjectFillColor2 = Module1_wpf.StringFromWindowsMediaColor(Module1_wpf.DefaultFillColor2());
                    ADRAW.ObjectBorderColor = Module1_wpf.StringFromWindowsMediaColor(Module1_wpf.DefaultBorderColor());
                    ADRAW.ObjectBorderColor2 = Module1_wpf.StringFromWindowsMediaColor(Module1_wpf.DefaultBorderColor2());
                    ADRAW.ObjectNameColor = Module1_wpf.StringFromWindowsMediaColor(Module1_wpf.DefaultNameColor());
                    ADRAW.ObjectParameterColor = Module1_wpf.StringFromWindowsMediaColor(Module1_wpf.DefaultParameterColor());
                    ADRAW.ObjectFillAngle = Module1_wpf.DefaultFillAngle();
                    ADRAW.ObjectBorderAngle = Module1_wpf.DefaultBorderAngle();
                    ADRAW.ObjectPenwidth = 0;
                    //Most likely defaults
                    ADRAW.PrinterPenPixels = 2.0;
                    ADRAW.PrinterAheadPixels = 10.0;
                    PDElement.UpdateUIAHeadWidth();
                    if (ADRAW.target_page_width == 0 || ADRAW.target_page_height == 0)
                    {
                        if (ADRAW.gGraphicOrientation == CPrinterDummy.PageOrientation.Portrait)
                        {
                            ADRAW.target_page_height = PageHeightDefault;
                            ADRAW.target_page_width = PageWidthDefault;
                        }
                        else
                        {
                            ADRAW.target_page_height = PageWidthDefault;
                            ADRAW.target_page_width = PageHeightDefault;
                        }
                    }

                }
                // Applies to files of any version: a page width or height still at zero becomes
                // portrait 8.5 x 11.
                if (ADRAW.target_page_width == 0 || ADRAW.target_page_height == 0)
                {
                    ADRAW.target_page_height = PageHeightDefault;
                    ADRAW.target_page_width = PageWidthDefault;
                }
                // Confirms that SetObjectAttributeMap cleared every attribute name, so an empty
                // value later means that the file did not supply that attribute.
                for (int i = 1; i <=ADRAW.n_attributes ; i++)
                {
                    Trace.Assert(string.IsNullOrEmpty(ADRAW.attrib_current[i]));
                }

                // A fresh collection of per-group object collections is started for this read.
                ADRAW.ag_objects = null;
                ADRAW.ag_objects = new PDElementCollectionCollection();

                // For older files, the Unconverted window is created if needed, titled with the
                // file name and emptied, ready to collect syntax text that cannot be carried over.
                if (!ADRAW.InputFileIsVersion4OrLater)
                {
                    if (ADRAW.frmUnconverted == null)
                    {
                        ADRAW.frmUnconverted = new Formclass_frmUnconverted();
                    }
                    ADRAW.frmUnconverted.Text = ClassLibrary1.Rr.XrMacro("459_Unconverted lines in %1", UnqualifiedFileName(LD.CDbfile.TheAmwFileName));
                    ADRAW.frmUnconverted.RichText1.Text = "";
                }

                DRAW1.Portland(true);

                int NumGroups = numGroups;

                // The shared dbGraphics.ngroups counter is the loop variable, so code called
                // inside the loop sees the group being read as the current count. For example,
                // with 3 groups the loop leaves it at 4 and the line after the loop brings it back
                // to 3.
                for (CPublicVariables.dbGraphics.ngroups = 1; CPublicVariables.dbGraphics.ngroups <= NumGroups; CPublicVariables.dbGraphics.ngroups++)
                {
                    ADRAW.ag_objects.Add(new PDElementCollection());
                    MODULE2.ClearObjectsAndCanvas(); // they are repopulated when entry pertaining to that group in the allobjects file is read.
                    if (Module1b.Expect(zenraraReader, "ob"))
                    {
                        return AmwReadStatus.WrongFormat;
                    }

                    // Each group's block starts with its object count. Need is called again so
                    // that the object arrays fit the largest group read so far.
                    int num_objects = zenraraReader.InputInteger();

                    Need(NumGroups, num_objects);

                    // The group's data dimensions are cleared and it becomes the current group,
                    // with NObjects restarting at 0 before its objects are added.
                    CPublicVariables.dbGraphics.DbClearDbciAndDataDimensions(CPublicVariables.dbGraphics.ag[CPublicVariables.dbGraphics.ngroups]);
                    ADRAW.gCurrentGroup = CPublicVariables.dbGraphics.ngroups;
                    ADRAW.NObjects = 0;

                    for (int i = 1; i <= num_objects; i++)
                    {
                        // Read_object_from_file returns true on failure, which ends the whole read
                        // as WrongFormat.
                        if (Read_object_from_file(zenraraReader))
                        {
                            return AmwReadStatus.WrongFormat;
                        }
                    }

                    // Reordering and the postponed qq update run only after all of the group's
                    // objects are in, because objects can refer to ones that come later in the
                    // file.
                    ReorderObjectsIfNecessary();
                    MODULE2.DoUpdateQQThatWasPostponed();

                    if (Module1b.Expect(zenraraReader, "ee"))
                    {
                        return AmwReadStatus.WrongFormat;
                    }

                    if (Module1b.Expect(zenraraReader, "tx"))
                    {
                        return AmwReadStatus.WrongFormat;
                    }

                    Text = "";
                    Readtext(zenraraReader, ref Text);

                    // For version 4 or later, the group's text is kept as its syntax text. For
                    // older files, non-blank text is copied into the Unconverted window instead.
                    if (ADRAW.InputFileIsVersion4OrLater)
                    {
                        CPublicVariables.dbGraphics.ag[ADRAW.gCurrentGroup].SyntaxText = Text;
                    }
                    else
                    {
                        if (ADRAW.frmUnconverted == null)
                        {
                            ADRAW.frmUnconverted = new Formclass_frmUnconverted();
                        }
                        Text = Text.Trim(' ');
                        if (!string.IsNullOrEmpty(Text))
                        {
                            // The explanatory header is written once per file, before the first
                            // group that has leftover text.
                            if (!must_give_migration_warning)
                            {
                                must_give_migration_warning = true;
                                ADRAW.frmUnconverted.RichText1.SelectedText = ClassLibrary1.
                                    Rr.XrMacro("460_The following lines from the '$' window in %1 were not converted to the new Zenrara format. The information contained in these lines must be manually re-entered.",
                                    UnqualifiedFileName(LD.CDbfile.TheAmwFileName)) + "\r";
                            }

                            // Moving the selection start past the end makes the following
                            // insertions append. The group name is written bold and underlined,
                            // the text follows indented by 28, and the indent is then reset.
                            ADRAW.frmUnconverted.RichText1.SelectionStart = 99999;
                            ADRAW.frmUnconverted.RichText1.SelectedText = "\r";
                            ADRAW.frmUnconverted.RichText1.SelectionFont = new Font(ADRAW.frmUnconverted.RichText1.
                                SelectionFont, System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Underline);
                            ADRAW.frmUnconverted.RichText1.SelectedText = CPublicVariables.dbGraphics.ag[CPublicVariables.dbGraphics.ngroups].Name + "\r";
                            ADRAW.frmUnconverted.RichText1.SelectionIndent = 28;
                            ADRAW.frmUnconverted.RichText1.SelectedText = Text + "\r";
                            ADRAW.frmUnconverted.RichText1.SelectionIndent = 0;
                            ADRAW.frmUnconverted.Refresh();
                        }
                    }

                    Text = "";
                    // The "gn" tag is checked together with the current group number by
                    // DbFileRelated.ExpectWithOption; the group's name follows it.
                    if (DbFileRelated.ExpectWithOption(zenraraReader, "gn", CPublicVariables.dbGraphics.ngroups))
                    {
                        return AmwReadStatus.WrongFormat;
                    }

                    Text = zenraraReader.InputString();

                    AddGroupToListboxAndSaveGroupName(Text);
                    MODULE1.Stow_current_group1(); // Just stows the group name into memory
                    // An "nx" tag separates groups, so it is expected after every group except the
                    // last.
                    if (CPublicVariables.dbGraphics.ngroups != NumGroups)
                    {
                        if (Module1b.Expect(zenraraReader, "nx"))
                        {
                            return AmwReadStatus.WrongFormat;
                        }
                    }
                }
                // Undoes the loop's final increment so the counter equals the number of groups
                // read.
                CPublicVariables.dbGraphics.ngroups--;

                Globe.EnableOrDisableDistinctCheck();

                DbFileRelated.ReportAnyNondefaultFileNameInAMW();

                // "xx" marks the end of the file. The reader is closed only after it has been
                // seen.
                if (Module1b.Expect(zenraraReader, "xx"))
                {
                    return AmwReadStatus.WrongFormat;
                }

                if (zenraraReader != null)
                {
                    zenraraReader.DoClose();
                    zenraraReader = null;
                }

                // The file buttons, the versions plugin, the AmwFileRead event and the
                // kind-of-data setting are updated only after a complete read.
                PopFileButtons();

                VersionsLib.CVersionsPlugin.Pd_AmwFileRead(LD.CDbfile.TheAmwFileName);
                Pd.RaiseAmwFileRead(LD.CDbfile.TheAmwFileName);
                ADRAW.Dbfile.DbSetKindOfData();
            }
            catch (Exception ex)
            {
                Module1b.FileErrors(0, ex.Message);
                return AmwReadStatus.Failed;
            }

            return AmwReadStatus.Read;
        }

        /// <summary>
        /// For an .amw file, returns true and displays an error message if any file with the .ZenraraLock extension
        /// in the same folder cannot be modified.
        /// </summary>
        /// <param name="amwFileName"></param>
        /// <returns></returns>
        private static bool ZenraraLockFilesAreReadOnly(string amwFileName)
        {
            // Only files with an .amw extension, in any case, are checked. The .ZenraraLock files
            // are looked for in the project's own folder only, not in subfolders.
            var directory = Path.GetDirectoryName(amwFileName);
            var extension = Path.GetExtension(amwFileName);
            if(string.Equals(extension.ToLower(), ".amw", StringComparison.OrdinalIgnoreCase))
            {
                var files = Directory.GetFiles(directory, "*.ZenraraLock", SearchOption.TopDirectoryOnly);
                foreach(var file in files)
                {
                    // Stops at the first lock file that cannot be modified;
                    // FileExistsAndCantBeModified has already shown the message for it.
                    if(FileExistsAndCantBeModified(file)) return true;
                }                
            }
            return false;
        }

        public static bool FileExistsAndCantBeModified(string fileName)
        {
            // Probes the file by opening it for read and write and closing it again at once. Only
            // UnauthorizedAccessException counts as unmodifiable and shows the message. Other
            // exceptions, such as the file being in use, and a missing file all give false.
            if (File.Exists(fileName))
            {
                try
                {
                    var fs = new FileStream(fileName, FileMode.Open, FileAccess.ReadWrite);
                    fs.Close();
                }
                catch (UnauthorizedAccessException)
                {
                    Su.WinformsErrorMessageBox(Rr.Xr("11384_Zenrara may need to delete or modify the following file. However, Zenrara cannot do so because the file is read-only or because it is in a folder to which Zenrara does not have the required access permission.") + "\r\n\r\n" + fileName);
                    return true;
                }
                catch (Exception) { }
            }
            return false;
        }

        /// <summary>
        /// Generates a logically consistent set of visible buttons, given that a new project has been opened.
        /// </summary>
        public static void PopFileButtons()
        {
            // Resets the Old File, New File, New With Template and Backup buttons, in that order.
            Module1d.Button_out(ADRAW.Cmd.OldFile);
            Module1d.Button_out(ADRAW.Cmd.NewFile);
            Module1d.Button_out(ADRAW.Cmd.NewWithTemplate);
            Module1d.Button_out(ADRAW.Cmd.Backup);
        }

        internal static void ReorderObjectsIfNecessary()
        {
            // Module1d.UpdateQQPart1 runs before the check because OutOfOrder reads the ends of
            // paths and covariances from ADRAW.qq.
            Module1d.UpdateQQPart1();
            if (OutOfOrder())
            {                
                ReorderObjects();
            }
        }

        /// <summary>
        /// Puts the variables ahead of all other objects and renumbers the ends of paths and covariances.
        /// </summary>
        private static void ReorderObjects()
        {
            // Moves all ellipses and rectangles ahead of every other object, keeping the relative
            // order within each of the two sets. reorder[old] holds each object's new index;
            // qq_reordered is 1-based.
            int[] reorder = new int[ADRAW.NObjects + 1];
            PDElement[] qq_reordered = new PDElement[ADRAW.NObjects + 1];
            int sortedIndex = 0;

            // For example, with a path from 2 to 3 at index 1, an ellipse at 2 and a rectangle at
            // 3, the new order is ellipse 1, rectangle 2, path 3, and reorder becomes [_, 3, 1,
            // 2].
            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                if (ADRAW.qq[i].o_type == Pd.PDElementType.o_type_ellipse || ADRAW.qq[i].o_type == Pd.PDElementType.o_type_rect)
                {
                    sortedIndex++;
                    qq_reordered[sortedIndex] = ADRAW.qq[i];
                    reorder[i] = sortedIndex;
                }
            }

            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                if (ADRAW.qq[i].o_type != Pd.PDElementType.o_type_ellipse &&
                    ADRAW.qq[i].o_type != Pd.PDElementType.o_type_rect)
                {
                    sortedIndex++;
                    qq_reordered[sortedIndex] = ADRAW.qq[i];
                    reorder[i] = sortedIndex;
                }
            }

            // The ends still hold the old indices at this point, so they are mapped through
            // reorder. In the example, the path's ends 2 and 3 become 1 and 2.
            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                if (qq_reordered[i].o_type == Pd.PDElementType.o_type_covar || qq_reordered[i].o_type == Pd.PDElementType.o_type_path)
                {
                    qq_reordered[i].Obj1 = reorder[qq_reordered[i].Obj1];
                    qq_reordered[i].Obj2 = reorder[qq_reordered[i].Obj2];
                }
            }

            // Incoming and outgoing counts are rebuilt from scratch, and only paths count: the
            // path's first end gains an outgoing path and its second end an incoming one, while
            // covariances add nothing.
            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                if (qq_reordered[i].o_type == Pd.PDElementType.o_type_ellipse || qq_reordered[i].o_type == Pd.PDElementType.o_type_rect)
                {
                    qq_reordered[i].Incoming = 0;
                    qq_reordered[i].Outgoing = 0;
                }
            }

            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                if (qq_reordered[i].o_type == Pd.PDElementType.o_type_path)
                {
                    int optA = qq_reordered[i].Obj1;
                    int optB = qq_reordered[i].Obj2;
                    qq_reordered[optA].Outgoing = qq_reordered[optA].Outgoing + 1;
                    qq_reordered[optB].Incoming = qq_reordered[optB].Incoming + 1;
                }
            }

            // The canvas and object list are cleared, then the objects are added back in the new
            // order.
            MODULE2.ClearObjectsAndCanvas();
            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                MODULE1.ObjectsAdd(qq_reordered[i]);
            }
        }

        private static bool OutOfOrder()
        {
            // True as soon as any path or covariance refers to an object with a higher index than
            // its own. For example, a path at index 2 whose second end is 3 makes this true.
            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                PDElement o = ADRAW.qq[i];
                if (o.o_type == Pd.PDElementType.o_type_path || o.o_type == Pd.PDElementType.o_type_covar)
                {
                    if (o.Obj1 > i || o.Obj2 > i)
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        public static void VersionChange()
        {
            // For files older than version 4, the user is asked whether to save under a new name;
            // Yes opens Save As with an empty suggested name.
            if (!ADRAW.InputFileIsVersion4OrLater)
            {
                var divide = new CPathDivide(LD.CDbfile.TheAmwFileName);
                var message = ClassLibrary1.Rr.XrMacro("92_The file, %1, was created using an older version of Zenrara.", divide.NamePlusExtension);
                message = message + " " + ClassLibrary1.Rr.Xr("93_If you save this file without changing its name, it will no longer be readable by older versions of Zenrara.");
                message = message + " " + ClassLibrary1.Rr.Xr("94_Would you like to save this file now under a different name?");

                var result = Interaction.MsgBox(message, Constants.vbYesNo | Constants.vbQuestion | Constants.vbSystemModal);
                if (result == Constants.vbYes)
                {
                    MODULE1.FileSaveAs("");
                }
            }

            // Afterwards the Unconverted window, created if needed, is shown over the main form
            // with its caret at the top, and is given focus.
            if (!ADRAW.InputFileIsVersion4OrLater)
            {
                if (ADRAW.frmUnconverted == null)
                {
                    ADRAW.frmUnconverted = new Formclass_frmUnconverted();
                }
                ADRAW.frmUnconverted.RichText1.SelectionStart = 0;
                MODULE1.Show_wf_over_mainform(ADRAW.frmUnconverted);
                ADRAW.frmUnconverted.Refresh();
                Module1b.Form_Focus(ADRAW.frmUnconverted);
            }
        }

        public static void Pick_a_side(PDElement ARectangle, PDElement th, double arbitrary)
        {
            // arbitrary is the numeric default suggestion for where to drop a path when needed, expressed in the "numeric" range
            // of ellipses, from 0 < N < 1.0
            if (th.o_type == Pd.PDElementType.o_type_path)
            {
                // Paths get the tangent-based choice. Every other element type, not just
                // covariances, goes to Pick_a_side_covar.
                Pick_a_side_path(ARectangle, th, arbitrary);
                return;
            }

            Pick_a_side_covar(ARectangle, th, arbitrary);
        }

        public static void Pick_a_side_covar(PDElement ARectangle, PDElement th, double arbitrary)
        {
            // Chooses which side of ARectangle the covariance end that touches it should sit on.
            // The choice is made by comparing the angle from the covariance's centre to the middle
            // of each side with an ideal direction that depends on which end touches the
            // rectangle.
            double x0 = 0, y0 = 0;
            int space = ARectangle.MyIndex;
            // Top and left are derived by mirroring the terminal point through the origin, which
            // treats OriginX and OriginY as the rectangle's centre. For example, origin Y 5 with
            // terminal Y 6 gives Top 4 and Bot 6.
            double xc = th.CenterX, yc = th.CenterY, Top = ARectangle.OriginY + ARectangle.OriginY - ARectangle.TermY, Bot = ARectangle.TermY, left = ARectangle.OriginX + ARectangle.OriginX - ARectangle.TermX, right = ARectangle.TermX;
            
            ARectangle.Rect_point(ref x0, ref y0, xc, yc);
            // Position values come in quarters: top is arbitrary×0.25, right is 0.25 plus that,
            // bottom is 0.5 plus that, and left is 0.75 plus that. With nothing scored, the top
            // quarter is kept.
            double ok = arbitrary * 0.25d;
            double worst = 99999.0d, howbad = 99999.0d;
            double zz_x = (left + right) * 0.5d, zz_y = Top;
            // Pp_angle returns radians and 57.2958 converts them to degrees, so each howbad is an
            // angular distance in degrees from the ideal direction.
            double y1 = 57.295827908797776d * Pp_angle(xc, yc, zz_x, zz_y);
            // A side is scored only when the angle falls in the half-plane allowed for the end
            // that touches the rectangle. Otherwise howbad keeps its previous value, which cannot
            // be strictly below worst, so that side is not chosen.
            if (th.Obj1 == space)
            {
                if (y1 > 90.0d && y1 < 270.0d)
                {
                    howbad = Math.Abs(y1 - 180.0d);
                }
            }
            else
            {
                if (y1 < 90.0d || y1 > 270.0d)
                {
                    if (y1 > 270.0d)
                    {
                        howbad = 360.0d - y1;
                    }
                    else
                    {
                        howbad = y1;
                    }
                }
            }

            if (howbad < worst)
            {
                worst = howbad;
                ok = arbitrary * 0.25d;
            }

            zz_x = (left + right) * 0.5d;
            zz_y = Bot;
            y1 = 57.295827908797776d * Pp_angle(xc, yc, zz_x, zz_y);
            if (th.Obj1 == space)
            {
                if (y1 < 90.0d || y1 > 270.0d)
                {
                    if (y1 > 270.0d)
                    {
                        howbad = 360.0d - y1;
                    }
                    else
                    {
                        howbad = y1;
                    }
                }
            }
            else
            {
                if (y1 > 90.0d && y1 < 270.0d)
                {
                    howbad = Math.Abs(y1 - 180.0d);
                }
            }

            if (howbad < worst)
            {
                worst = howbad;
                ok = 0.5d + arbitrary * 0.25d;
            }

            zz_x = left;
            zz_y = (Top + Bot) * 0.5d;
            y1 = 57.295827908797776d * Pp_angle(xc, yc, zz_x, zz_y);
            if (th.Obj1 == space)
            {
                if (y1 > 180.0d && y1 < 360.0d)
                {
                    howbad = Math.Abs(y1 - 270.0d);
                }
            }
            else
            {
                if (y1 > 0.0d && y1 < 180.0d)
                {
                    howbad = Math.Abs(90.0d - y1);
                }
            }

            if (howbad < worst)
            {
                worst = howbad;
                ok = 0.75d + arbitrary * 0.25d;
            }

            zz_x = right;
            zz_y = (Top + Bot) * 0.5d;
            y1 = 57.295827908797776d * Pp_angle(xc, yc, zz_x, zz_y);
            if (th.Obj1 == space)
            {
                if (y1 > 0.0d && y1 < 180.0d)
                {
                    howbad = Math.Abs(90.0d - y1);
                }
            }
            else
            {
                if (y1 > 180.0d && y1 < 360.0d)
                {
                    howbad = Math.Abs(y1 - 270.0d);
                }
            }

            // The right side is the last candidate, so worst no longer needs updating.
            if (howbad < worst)
            {
                ok = 0.25d + arbitrary * 0.25d;
            }

            // The position moves only when the chosen side differs from the current one, so a
            // position already on the right side keeps its exact place. For example, arbitrary 0.5
            // with the right side winning gives 0.375, side 2; a current position of 0.3 is also
            // side 2 and stays as it is.
            if (th.Obj1 == space)
            {
                if (Position_to_side(th.Position1) != Position_to_side(ok))
                {
                    th.Position1 = ok;
                }
            }
            else
            {
                if (Position_to_side(th.Position2) != Position_to_side(ok))
                {
                    th.Position2 = ok;
                }
            }
        }

        public static void Pick_a_side_path(PDElement ARectangle, PDElement th, double arbitrary)
        {
            // Chooses the side of ARectangle for a path end. The far end's coordinates are
            // computed from the other object and its position, and Rect_point gives a region
            // number k from 1 to 8. Only the sides next to that region are tried.
            double outside_x = 0, outside_y = 0, x0 = 0, y0 = 0, cand_x = 0, cand_y = 0;
            
            // If the rectangle is the path's first end, the far point is the second end at
            // Position2, and the other way round.
            if (th.Obj1 == ARectangle.MyIndex)
            {
                ADRAW.qq[th.Obj2].Vposition_to_coordinates(th.Position2, ref outside_x, ref outside_y);
            }
            else
            {
                ADRAW.qq[th.Obj1].Vposition_to_coordinates(th.Position1, ref outside_x, ref outside_y);
            }
            
            int k = ARectangle.Rect_point(ref x0, ref y0, outside_x, outside_y);
            double tangent;
            // Default when no candidate is tried: the top quarter, scaled by arbitrary.
            double arbitrary_new = arbitrary * 0.25d;
          
            double tanx; // to avoid divide by zero
            double worst = 0.0d;
            // Each candidate is the middle of a side (0.125 top, 0.375 right, 0.625 bottom, 0.875
            // left). For top and bottom the score is |dy/dx| of the line to the far point, and for
            // left and right it is |dx/dy|. A higher score means the line meets that side more
            // squarely, and a zero denominator scores 99999, perfectly square.
            if (k >= 1 && k <= 3)
            {
                ARectangle.Vposition_to_coordinates(0.125d, ref cand_x, ref cand_y);
                tanx = (cand_x - outside_x);
                // For example, a top middle at (5, 2) with the far point at (5, 8) gives tanx 0,
                // so the score is 99999 and the top wins.
                tangent = tanx == 0.0d ? 99999 : Math.Abs((cand_y - outside_y) / (tanx));
                if (tangent > worst)
                {
                    x0 = cand_x;
                    y0 = cand_y;
                    worst = tangent;
                    arbitrary_new = arbitrary * 0.25d;
                }
            }

            if (k >= 3 && k <= 5)
            {
                ARectangle.Vposition_to_coordinates(0.375d, ref cand_x, ref cand_y);
                tanx = (cand_y - outside_y);
                tangent = tanx == 0.0d ? 99999 : Math.Abs((cand_x - outside_x) / (tanx));
                
                if (tangent > worst)
                {
                    x0 = cand_x;
                    y0 = cand_y;
                    worst = tangent;
                    arbitrary_new = 0.25d + arbitrary * 0.25d;
                }
            }

            if (k >= 5 && k <= 7)
            {
                ARectangle.Vposition_to_coordinates(0.625d, ref cand_x, ref cand_y);
                tanx = (cand_x - outside_x);
                tangent = tanx == 0.0d ? 99999 :  Math.Abs((cand_y - outside_y) / (tanx));
                if (tangent > worst)
                {
                    x0 = cand_x;
                    y0 = cand_y;
                    worst = tangent;
                    arbitrary_new = 0.5d + arbitrary * 0.25d;
                }
            }

            // Regions 7, 8 and 1 are next to the left side; k values outside 1..8 try no side and
            // keep the default.
            switch (k)
            {
                case 7:
                case 8:
                case 1:
                    ARectangle.Vposition_to_coordinates(0.875d, ref cand_x, ref cand_y);
                    tanx = (cand_y - outside_y);
                    tangent = tanx == 0.0d ? 99999 : Math.Abs((cand_x - outside_x) / (tanx));
                    if (tangent > worst)
                    {
                        x0 = cand_x;
                        y0 = cand_y;
                        worst = tangent;
                        arbitrary_new = 0.75d + arbitrary * 0.25d;
                    }

                    break;
            }

            // As in Pick_a_side_covar, the end that touches the rectangle changes only when its
            // side changes.
            if (th.Obj1 == ARectangle.MyIndex)
            {
                if (Position_to_side(th.Position1)!= Position_to_side(arbitrary_new))
                {
                    th.Position1 = arbitrary_new;
                }
            }
            else
            {
                if (Position_to_side(th.Position2) != Position_to_side(arbitrary_new))
                {
                    th.Position2 = arbitrary_new;
                }
            }
        }

        public static int Position_to_side(double p)
        {
            // Maps a position to its side: exactly 0 gives 0, [0, 0.25) gives 1, [0.25, 0.5) gives
            // 2, [0.5, 0.75) gives 3, and everything from 0.75 up, including values above 1, gives
            // 4. For example, 0.375 gives 2.
            int result;
            
            if (p == 0)
            {
                result = 0;
            }
            else if (p < 0.25d)
            {
                result = 1;
            }
            else if (p < 0.5d)
            {
                result = 2;
            }
            else if (p < 0.75d)
            {
                result = 3;
            }
            else
            {
                result = 4;
            }
            
            return result;
        }

        public static double Pp_angle(double x0, double y0, double X1, double Y1)
        {
            // Returns the direction from (x0, y0) to (X1, Y1) in radians, from 0 to about 2π,
            // measured anticlockwise on screen. The y difference is negated because screen y grows
            // downward.
            double x = X1 - x0;
            double y = -(Y1 - y0);
            double b;
            // A vertical line makes y/x infinite. Such a case is handled with about ±π/2 before π
            // is added: a point directly below on screen ends at about 3π/2 (270°), a point
            // directly above at about π/2 (90°). Identical points give NaN, which passes through
            // the checks below unchanged.
            double xdiv = y / x;
            if (double.IsInfinity(xdiv))
            {
                if (Y1 > y0)
                {
                    b = 1.570795d;
                }
                else
                {
                    b = -1.570795d;
                }
            }
            else
            {
                b = Math.Atan((y) / (x));
            }

            // Atan only covers half the circle, so π is added when the target lies to the left.
            // For example, (0,0) to (−1,0) gives 0 + π, which is 180°, and (0,0) to (1,−1) gives
            // π/4, which is 45°.
            double result = x > 0.0d ? b : b + 3.14159;
            
            // Negative angles from the right half are moved into range by adding about 2π.
            if (result < 0.0d)
            {
                result += 6.2832d;
            }

            return result;
        }

        public static void Prettify_covariance(PDElement OEllipse, PDElement covar)
        {
            try
            {
                // Places the covariance end that touches the ellipse at the position where
                // OEllipse.Ellipse_cov_angle changes from negative to non-negative. The position
                // is found by stepping 0.1 at a time, then by bisection. Each stepping phase gives
                // up silently after 12 steps, and any exception fails a trace assertion.
                bool from_covar = false;
                double out_x = 0, out_y = 0, low = 0, mid = 0, high = 0, mid_angle = 0, loangle = 0, hiangle = 0;

                // When the ellipse is the first end, Position1 is moved and the far point comes
                // from the second end at Position2, and the other way round.
                from_covar = covar.Obj1 == OEllipse.MyIndex;

                if (from_covar)
                {
                    ADRAW.qq[covar.Obj2].Vposition_to_coordinates(covar.Position2, ref out_x, ref out_y);
                }
                else
                {
                    ADRAW.qq[covar.Obj1].Vposition_to_coordinates(covar.Position1, ref out_x, ref out_y);
                }

                int j = 0;

                // Steps from 0.1 upward until the angle is no longer positive. This gives a start
                // with a negative or zero angle.
                do
                {
                    low = low + 0.1f;
                    j++;
                    if (j > 12)
                    {
                        return;
                    }

                    loangle = OEllipse.Ellipse_cov_angle(out_x, out_y, low, from_covar);
                } while (loangle > 0.0d);

                high = low;
                j = 0;

                // Steps on from low, wrapping past 1 back to the start of the scale, until the
                // angle is non-negative. low then becomes the previous step, so the change of sign
                // lies within one 0.1 step.
                do
                {
                    high = high + 0.1f;
                    j++;
                    if (j > 12)
                    {
                        return;
                    }

                    if (high > 1.0d)
                    {
                        high = high - 1.0d;
                    }

                    hiangle = OEllipse.Ellipse_cov_angle(out_x, out_y, high, from_covar);
                } while (hiangle < 0.0d);

                low = high - 0.1f;

                while (true)
                {
                    // If high has wrapped below low, adding 1 makes the interval increase again,
                    // so bisection can work across the 1/0 seam. For example, low 0.95 and high
                    // 0.05 become 0.95 and 1.05.
                    if (high < low)
                    {
                        high = high + 1.0d;
                    }

                    mid = (low + high) * 0.5d;
                    // The search stops once the interval is narrower than 0.01. The midpoint is
                    // stored before it is brought back below 1, so it can exceed 1 when the
                    // interval straddles the seam.
                    if (Math.Abs(high - low) < 0.01d)
                    {
                        if (from_covar)
                        {
                            covar.Position1 = mid;
                        }
                        else
                        {
                            covar.Position2 = mid;
                        }
                        return;
                    }

                    if (mid > 1.0d)
                    {
                        mid = mid - 1.0d;
                    }

                    // The midpoint replaces whichever end has the same sign, so the change of sign
                    // stays inside the interval.
                    mid_angle = OEllipse.Ellipse_cov_angle(out_x, out_y, mid, from_covar);
                    if (mid_angle < 0.0d)
                    {
                        low = mid;
                    }
                    else
                    {
                        high = mid;
                    }
                }
            }
            catch (Exception)
            {
                Trace.Assert(false, Rr.NoTranslate("Should never occur in prettify_covariance"));
            }
        }

        public static void Print_doit()
        {
                    // Scans the graphics output and stows the current group before the print
                    // picker opens, so the picker works from up-to-date group data. A new picker
                    // form is created on each call and shown modally after all highlights are
                    // cleared.
                    GRAPHOUT.Scan_graphics_output();
                    MODULE1.Stow_current_group();
                    ADRAW.mpick = new Formclass_mpick();
            MControls.NewLog(typeof(M.File.Print),"Show");
            ADRAW.mform_resizing = false;
            MODULE2.Unhighlight_all();
            ADRAW.mpick.ShowDialog();
        }

        /// <summary>
        /// Called only by Formclass_mpick.Cmd_draw_Click.
        /// Caution: if the value of the variable i passed to this procedure is as high as 1000 because, for example,
        /// there are 10 zoom-varying objects, normal priting will take more than 1000 seconds to finish
        /// because it draws 1000 x 10 = 10000 times even though it can do with only 1 time.
        /// </summary>
        /// <param name="j"></param>
        /// <param name="i"></param>
        /// <param name="FormatNumber_Renamed"></param>
        /// <param name="preview"></param>
        /// <returns></returns>
        public static int Print_model_group(int j, int i, int FormatNumber_Renamed, bool preview)
        {
            // The group is shown with i + 1 as its second argument, and the canvas is printed or
            // previewed. The result of PrintCanvas1 is returned unchanged.
            GRAPHOUT.Show_model_group(j, i + 1, FormatNumber_Renamed);
            return ADRAW.mf_wpf.PrintCanvas1(preview);
        }

        public static Tuple<int, string> Problems1(bool callerDisplaysError, bool ignoreWarnings)
        {
            // Returns a severity and a message: 0 means no problem, 2 is a warning from
            // No_residual or the covariance check, and 3 is an error that blocks analysis. The
            // message box is shown here only for an empty diagram, and only when the caller does
            // not show errors itself.
            Tuple<int, string> result = Tuple.Create<int, string>(0, "");

            string S;
            if (ADRAW.NObjects == 0)
            {
                S = ClassLibrary1.Rr.XrMacro("95_The path diagram for the group, %1, contains no variables.", ADRAW.cmf.MFGroupList.Text);
                if (!callerDisplaysError)
                {
                    ClassLibrary1.Su.WinformsErrorMessageBox(S);
                }
            }
            else
            {
                // A non-empty result means missing or duplicate names, and becomes severity 3 with
                // that text. When DbFileProblems1 reports a problem and the names are fine, the
                // result is (3, "").
                S = Module1d.Missing_or_duplicate_names(callerDisplaysError);
                if (string.IsNullOrEmpty(S) && !Module1d.DbFileProblems1 (ADRAW.gCurrentGroup, callerDisplaysError))
                {
                    // Warnings are checked only when global warnings are on and the caller does
                    // not ignore them. Objects are classified before the covariance check, and the
                    // larger severity wins, with ties keeping the earlier result.
                    if (ADRAW.global_give_warnings && !ignoreWarnings)
                    {
                        Module1b.Classify_Objects(0);
                        Tuple<int, string> res_2 = Module1b.CovarianceAssumptions(false, callerDisplaysError);

                        if (res_2.Item1 > result.Item1)
                        {
                            result = res_2;
                        }

                        Tuple<int, string> res3 = No_residual();
                        if (res3.Item1 > result.Item1)
                        {
                            result = res3;
                        }
                    }

                    return result;
                }
            }

            return new Tuple<int, string>(3, S);
        }

        public static void Read_arbitrary_text(int filenum, ref string Text)
        {
            // Reads every remaining line of an open FileSystem file and joins them with CRLF, with
            // no trailing newline; an empty file gives "".
            Text = "";
            ADRAW.nl = "\r\n";
            int lines = 0;

            while (!FileSystem.EOF(filenum))
            {
                string S = FileSystem.LineInput(filenum);
                if (lines == 0)
                {
                    Text = S;
                }
                else
                {
                    Text = Text + ADRAW.nl + S;
                }

                lines++;
            }
        }

        public static bool Read_object_from_file(CZenraraStreamReader zenraraReader)
        {
            // Reads one object: one line per attribute listed in the file, then a PDElement built
            // from attrib_current by fixed index. It returns true only when the lines themselves
            // cannot be read. The conversions below sit outside the try, so a malformed value
            // throws to ReadAmw's handler and ends as Failed. The new element is queued with its
            // qq update postponed until ReadAmw has read the whole group.
            PDElement presult = new PDElement();
            string s;

            try
            {
                for (int i = 1; i <= ADRAW.nf_attributes; i++)
                {
                    // Mapped attributes overwrite their slot for every object. Unknown ones are
                    // read and discarded, so the line count stays in step with the file.
                    int map_entry = ADRAW.attrib_map[i];
                    if (map_entry > 0)
                    {
                        ADRAW.attrib_current[map_entry] = zenraraReader.DoLineInput();
                    }
                    else
                    {
                        string temp = zenraraReader.DoLineInput();
                    }
                }
            }
            catch (Exception e1)
            {
                Module1b.FileErrors(0, e1.Message);
                return true;
            }

            for (int i = 28; i <= 32; i++) // ie color attributes used throughout project
            {
                // An empty slot here means the file does not carry that attribute, so the project
                // default is used instead.
                if (string.IsNullOrEmpty(ADRAW.attrib_current[i]))
                {
                    ADRAW.attrib_current[i] = ADRAW.attrib_default[i];
                }
            }

            for (int i = 37; i <= 42; i++) // ie gradient attributes used throughout project
            {
                if (string.IsNullOrEmpty(ADRAW.attrib_current[i]))
                {
                    ADRAW.attrib_current[i] = ADRAW.attrib_default[i];
                }
            }

            // The element type is the integer held in attribute 1; Convert.ToInt32 throws if the
            // slot is empty.
            presult.o_type = (Pd.PDElementType)Convert.ToInt32(ADRAW.attrib_current[1]);
            presult.NameFontSizeField = Convert.ToSingle(NumericHelper.Val(ADRAW.attrib_current[6]));
            presult.NameFontBoldField = Convert.ToInt32(ADRAW.attrib_current[7]);
            presult.NameFontItalicField = Convert.ToInt32(ADRAW.attrib_current[8]);
            presult.ParameterFontSizeField = Convert.ToSingle(NumericHelper.Val(ADRAW.attrib_current[9]));
            presult.ParameterFontBoldField = Convert.ToInt32(ADRAW.attrib_current[10]);
            presult.ParameterFontItalicField = Convert.ToInt32(ADRAW.attrib_current[11]);
            presult.ParameterOrientationField = Convert.ToInt32(ADRAW.attrib_current[12]);
            presult.PenwidthField = Convert.ToInt32(ADRAW.attrib_current[13]);
            presult.Obj1 = Convert.ToInt32(ADRAW.attrib_current[14]);
            presult.Obj2 = Convert.ToInt32(ADRAW.attrib_current[15]);
            presult.phi = Convert.ToDouble(NumericHelper.Val(ADRAW.attrib_current[16]));
            presult.curvatureField = Convert.ToDouble(NumericHelper.Val(ADRAW.attrib_current[17]));
            s = ADRAW.attrib_current[18];
            MODULE1.Set_value1(presult, s);
            s = ADRAW.attrib_current[19];
            MODULE1.Set_value2(presult, s);
            presult.ParameterPositionField = Convert.ToDouble(NumericHelper.Val(ADRAW.attrib_current[20]));

            presult.TitlePositionField = (PDElement.TitlePositionEnum)Convert.ToInt32(ADRAW.attrib_current[21]);
            presult.NameOrCaptionField = Module1d.Label_from_file(ADRAW.attrib_current[22]);
            presult.AlternateParameterFormats = ADRAW.attrib_current[23];
            presult.position1Field = Convert.ToDouble(NumericHelper.Val(ADRAW.attrib_current[24]));
            presult.position2Field = Convert.ToDouble(NumericHelper.Val(ADRAW.attrib_current[25]));
            presult.Link = Convert.ToInt32(ADRAW.attrib_current[26]);
            presult.Value_Allgroups = ClassLibrary1.Su.BoolFromString(ADRAW.attrib_current[27]);
            // Colours in pre-18 files are replaced by the current defaults whatever the file
            // holds, and the pen width is reset to 0.
            if (IsVersionFromFilePre18()) //Earlier than 18.0 file, update new fields if they are empty
            {
                presult.FillColorField = Module1_wpf.StringFromWindowsMediaColor(Module1_wpf.DefaultFillColor());
                presult.BorderColorField = Module1_wpf.StringFromWindowsMediaColor(Module1_wpf.DefaultBorderColor());
                presult.NameColorField = Module1_wpf.StringFromWindowsMediaColor(Module1_wpf.DefaultNameColor());
                presult.ParameterColorField = Module1_wpf.StringFromWindowsMediaColor(Module1_wpf.DefaultParameterColor());
                presult.PenwidthField = 0;
            }
            else
            {
                presult.FillColorField = ADRAW.attrib_current[28];
                presult.BorderColorField = ADRAW.attrib_current[29];
                presult.NameColorField = ADRAW.attrib_current[30];
                presult.ParameterColorField = ADRAW.attrib_current[31];
            }

            presult.UnusedTransparencyField = Convert.ToDouble(ADRAW.attrib_current[32]);
            presult.LongLabelField = Module1d.Label_from_file(ADRAW.attrib_current[33]);
            presult.InvisiblePictureField = ClassLibrary1.Su.BoolFromString(ADRAW.attrib_current[34]);
            presult.InvisibleNameField = ClassLibrary1.Su.BoolFromString(ADRAW.attrib_current[35]);
            presult.InvisibleParametersField = ClassLibrary1.Su.BoolFromString(ADRAW.attrib_current[36]);
            // Coordinates are stored in inches and converted to pixels. The terminal point is then
            // adjusted relative to the origin by MPicturePD.FixedUpTerm.
            presult.OriginXField = MODULE2.PixelsFromInches(Convert.ToDouble(NumericHelper.Val(ADRAW.attrib_current[2])));
            presult.OriginYField = MODULE2.PixelsFromInches(Convert.ToDouble(NumericHelper.Val(ADRAW.attrib_current[3])));
            presult.TermXField = MODULE2.PixelsFromInches(Convert.ToDouble(NumericHelper.Val(ADRAW.attrib_current[4])));
            presult.TermYField = MODULE2.PixelsFromInches(Convert.ToDouble(NumericHelper.Val(ADRAW.attrib_current[5])));
            presult.TermXField = MPicturePD.FixedUpTerm(presult.TermXField, presult.OriginXField);
            presult.TermYField = MPicturePD.FixedUpTerm(presult.TermYField, presult.OriginYField);
            if (IsVersionFromFilePre18()) //Earlier than 18.0 file, update new fields if they are empty
            {
                presult.FillColor2Field = Module1_wpf.StringFromWindowsMediaColor(Module1_wpf.DefaultFillColor2());
                presult.BorderColor2Field = Module1_wpf.StringFromWindowsMediaColor(Module1_wpf.DefaultBorderColor());
                presult.FillAngleField = Module1_wpf.DefaultFillAngle();
                presult.BorderAngleField = Module1_wpf.DefaultBorderAngle();
                presult.FillLinearOrRadialField = 0;
            }
            else
            {
                presult.FillColor2Field = ADRAW.attrib_current[37];
                presult.BorderColor2Field = ADRAW.attrib_current[38];
                presult.FillAngleField = Convert.ToDouble(NumericHelper.Val(ADRAW.attrib_current[39]));
                presult.BorderAngleField = Convert.ToDouble(NumericHelper.Val(ADRAW.attrib_current[40]));
                presult.FillLinearOrRadialField = Convert.ToInt32(NumericHelper.Val(ADRAW.attrib_current[41]));
            }

            presult.RandomSizeAndLocation = ClassLibrary1.Su.BoolFromString(ADRAW.attrib_current[42]);
            presult.CustomProperties = ADRAW.attrib_current[43];
            // Corrections run after every field is set, because they may depend on any of them.
            presult.MakeCorrections();
            presult.AddXObjectPostponeUpdateQQ();
            return false;
        }

        /// <summary>
        /// Read lines of text.  Terminated by amw tag of "ee".
        /// </summary>
        public static void Readtext(CZenraraStreamReader zenraraReader, ref string Text)
        {
            // Gathers lines into Text, joined with CRLF, until a line equal to "!@!ee" is read.
            // That terminator is consumed but not included. An immediate terminator gives "".
            Text = "";
            ADRAW.nl = "\r\n";
            int lines = 0;

            while (true)
            {
                var S = zenraraReader.DoLineInput();
                if (("!@!ee" == S))
                {
                    return;
                }

                if (lines == 0)
                {
                    Text = S;
                }
                else
                {
                    Text = Text + ADRAW.nl + S;
                }

                lines++;
            }
        }

        public static int GDIPlusColorValue(int ColorInt)
        {
            // Converts a stored colour integer to a GDI+ ARGB value. An alpha byte of 0 means the
            // value is taken as an OLE colour, whose layout is 0x00BBGGRR, and it comes back fully
            // opaque. For example, 0x000000FF becomes opaque red, ARGB 0xFFFF0000. Values with any
            // other alpha are returned unchanged, and any exception gives black.
            try
            {
                //A VB color OLE stream could have the Alpha channel set to 0... WPF does not understand that, and the Color dialog therefore
                //gets confused.  GDI+ interprets the int as OLE as well, but puts 255 on the alpha channel.
                if (Color.FromArgb(ColorInt).A == 0)
                {
                    return ColorTranslator.FromOle(ColorInt).ToArgb();
                }

                return ColorInt;
            }
            catch (Exception)
            {
                //If not an OLE or Color integer, return black
                return Color.Black.ToArgb();
            }
        }

        public static void Redo_doit()
        {
            // n_undone counts the steps that can be redone; with none left the user is told and
            // nothing changes.
            if (ADRAW.n_undone == 0)
            {
                ClassLibrary1.Rr.XrWinformsMessageBox("96_There is nothing to redo.");
                return;
            }

            // The just-saved index is advanced first, and the snapshot is taken from the slot
            // after it; both steps go through Module1d.Incrmod.
            ADRAW.n_justsaved = Module1d.Incrmod(ADRAW.n_justsaved);
            int last = Module1d.Incrmod(ADRAW.n_justsaved);
            ADRAW.NObjects = ADRAW.undo_data[last].NObjects;
            // Runs once NObjects has taken the snapshot's count, so FormerlyHO cannot point past
            // the objects about to be rebuilt.
            MakeFormerlyHOValid();
            MODULE2.ClearObjectsAndCanvas();
            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                // Every object is copied from the snapshot into a new element. Highlight and
                // visual references are cleared before AddUI, so the snapshot's own shapes are not
                // reused.
                PDElement Q = new PDElement();
                Q.OpEquals(ADRAW.Undo[last][i]);
                Q.IsHighlighted = false;
                Q.ZeroTheVisualRepresentationReferences();
                Q.AddUI();
                Q.UpdateUI();
                MODULE1.ObjectsAdd(Q);
            }

            // After rebuilding, nothing is highlighted. One step moves from undone to done, and
            // the undo and redo buttons are refreshed.
            ADRAW.highlighted_object = 0;
            Module1d.UpdateQQ();
            ADRAW.n_undone--;
            ADRAW.n_done = ADRAW.n_done + 1;
            MODULE2.Enable_undo();
            MODULE2.Enable_redo();
            MODULE2.CheckAnyObjects();
            ADRAW.mf_wpf.CopyPathDiagramToAlternateView();
        }

        public static void MakeFormerlyHOValid()
        {
            // Resets FormerlyHO to 0 when it is above the current object count.
            if (ADRAW.FormerlyHO > ADRAW.NObjects)
            {
                ADRAW.FormerlyHO = 0;
            }
        }

        public static double Reflect_ellipse_position_horizontal(double t)
        {
            // Mirrors a position on the ellipse scale about the axis that maps 0 to 1: for
            // example, 0.2 becomes 0.8.
            return 1.0d - t;
        }

        public static double Reflect_ellipse_position_vertical(double t)
        {
            // Positions below 0.5 map to 0.5 − t and the rest to 1.5 − t: for example, 0.1 becomes
            // 0.4 and 0.7 becomes 0.8.
            return t < 0.5d ? 0.5d - t : 1.5d - t;
        }

        public static double Reflect_rect_position_horizontal(double t)
        {
            // Positions below 0.75 map to 0.75 − t and the rest to 1.75 − t: for example, 0.5
            // becomes 0.25 and 0.8 becomes 0.95.
            return t < 0.75d ? 0.75d - t : 1.75d - t;
        }

        public static double Reflect_rect_position_vertical(double t)
        {
            // Positions below 0.25 map to 0.25 − t and the rest to 1.25 − t: for example, 0.1
            // becomes 0.15 and 0.6 becomes 0.65.
            return t < 0.25d ? 0.25d - t : 1.25d - t;
        }

        public static string Remove_jformat(Pd.PDElementType Otype, string fs)
        {
            // Replaces the first run of "x" characters with "1" for paths and removes it for every
            // other type. The first "y" run then becomes "0" and the first "z" run is removed.
            // Each step works on the result of the one before.
            if (Otype == Pd.PDElementType.o_type_path)
            {
                Remove_one_jformat(ref fs, "x", "1");
            }
            else
            {
                Remove_one_jformat(ref fs, "x", "");
            }

            Remove_one_jformat(ref fs, "y", "0");
            Remove_one_jformat(ref fs, "z", "");
            return fs;
        }

        public static string Remove_ok(string S)
        {
            int i;
            string result;
            // i is the 1-based position of the first colon. The result skips the colon and the
            // character after it: in "Result: OK" the colon is at position 7, so Substring(8)
            // gives "OK".
            i = S.IndexOf(":") + 1;

            if (i == 0)
            {
                result = S;
            }
            else if (i + 2 > S.Length)
            {
                // When the colon is the last or second-to-last character, the string is returned
                // unchanged: "ab:c" stays as it is.
                result = S;
            }
            else
            {
                result = S.Substring(i + 1);
            }

            return result;
        }
        public static void Remove_one_jformat(ref string fs, string char_Renamed, string substitute)
        {
            int k, n, j, i;

            // k is the 1-based position of the first char_Renamed, found by a case-sensitive
            // search. With no match the string is left as it is.
            k = fs.IndexOf(char_Renamed) + 1;
            if (k == 0)
            {
                k = fs.IndexOf("." + char_Renamed) + 1;
            }

            if (k == 0)
            {
                return;
            }

            j = 0;
            n = fs.Length;

            // The run that follows may contain the same character in either case plus at most one
            // dot. A second dot or any other character ends it, and i stops at the first position
            // after the run, or at length + 1.
            for (i = k + 1; i <= n; i++)
            {
                string ci = fs.Substring(i - 1, 1);

                if (String.Equals(ci, ".", System.StringComparison.OrdinalIgnoreCase) && j == 0)
                {
                    j = i;
                }
                else if (!string.Equals(ci, char_Renamed, System.StringComparison.OrdinalIgnoreCase))
                {
                    break;
                }
            }

            // The run, including any dot inside it, is replaced by substitute. For example,
            // "xx.x0" with "x" and "1" gives k 1, a run through position 4, and the result "10".
            // With "#,##0.xxx" and an empty substitute, the result is "#,##0.".
            if (k == 1)
            {
                fs = substitute + fs.Substring(i - 1);
            }
            else if (i == fs.Length + 1)
            {
                fs = fs.Substring(0, k - 1) + substitute;
            }
            else
            {
                fs = fs.Substring(0, k - 1) + substitute + fs.Substring(i - 1);
            }
        }

        public static string Remove_trailing(string X)
        {
            // First trims CR, LF and space from both ends, one character per end on each pass,
            // until a pass changes nothing. Then every space directly before ADRAW.nl is deleted.
            // For example, " a  \r\nb \r\n" becomes "a\r\nb". Tabs and other whitespace are kept.
            string nnl = " " + ADRAW.nl;

            while (true)
            {
                bool happened = false;

                if (X.Length == 0)
                {
                    break;
                }

                var ascii = Strings.Asc(X);
                switch (ascii)
                {
                    case 13: // cr
                    case 10: // lf
                    case 32: // space
                        X = X.Substring(1);
                        happened = true;
                        break;
                }

                if (X.Length == 0)
                {
                    break;
                }

                ascii = Strings.Asc(X.Substring(X.Length - 1));
                switch (ascii)
                {
                    case 13: // cr
                    case 10: // lf
                    case 32: // space
                        X = X.Substring(0, X.Length - 1);
                        happened = true;
                        break;
                }

                if (!happened)
                {
                    break;
                }
            }

            while (true)
            {
                // Removes one space at a time, rescanning after each. Two spaces before a newline
                // therefore take two passes, and the result has no space left in front of any
                // newline.
                int i = X.IndexOf(nnl) + 1;
                if (i == 0)
                {
                    break;
                }

                X = X.Substring(0, i - 1) + X.Substring(i);
            }

            return X;
        }

        public static void UpdateCaptionDateTime()
        {
            // Scans the title objects whose caption holds one of the listed date or time codes and
            // collects them into a local collection. It then stamps ADRAW.CaptionDateTime with the
            // current time.
            var coll = new VBCollection();
            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                var Q = ADRAW.qq[i];
                if (Q.o_type == Pd.PDElementType.o_type_title)
                {
                    if (Q.NameOrCaption.IndexOf("\\") + 1 > 0) // To save time, only bother to check if backward slash is there.
                    {
                        if (Q.NameOrCaption.IndexOf("\\date") + 1 > 0 || Q.NameOrCaption.IndexOf("\\time") + 1 > 0 || Q.NameOrCaption.IndexOf("\\longdate") + 1 > 0 || Q.NameOrCaption.IndexOf("longtime") + 1 > 0)
                        {
                            coll.Add(Q);
                        }
                    }
                }
            }
            ADRAW.CaptionDateTime = DateTime.Now;
        }

        #region Form Storage and Management Items

        /// <summary>
        /// Handles the Shift+Ctrl key combinations that switch between the main form and the tool windows.
        /// Returns true if the key combination was acted on.
        /// </summary>
        /// <returns></returns>
        public static bool SwitchForms(System.Windows.Forms.Keys KeyCode, System.Windows.Forms.Keys modifiers)
        {
            // Only the exact Shift+Ctrl combination is handled, so adding Alt returns false. Home
            // focuses the main form; M, D, P, I, A and O show a tool window; C hides them all. R
            // returns true without doing anything.
            if (modifiers == (System.Windows.Forms.Keys.Shift | System.Windows.Forms.Keys.Control))
            {
                switch (KeyCode)
                {
                    case System.Windows.Forms.Keys.Home:
                        {
                            //Shift Ctrl Home selects main form, and is program independent.
                            Module1b.Form_Focus(ADRAW.mf);
                            break;
                        }
                    case System.Windows.Forms.Keys.M:
                        {
                            ShowModelVariables();
                            break;
                        }
                    case System.Windows.Forms.Keys.D:
                        {
                            ShowDataVariables();
                            break;
                        }
                    case System.Windows.Forms.Keys.P:
                        {
                            ShowParameters();
                            break;
                        }
                    case System.Windows.Forms.Keys.R:
                        {
                            ShowMatrixRepresentation();
                            break;
                        }
                    case System.Windows.Forms.Keys.I:
                        {
                            ShowInterfaceProperties();
                            break;
                        }
                    case System.Windows.Forms.Keys.A:
                        {
                            ShowAnalysisProperties();
                            break;
                        }
                    case System.Windows.Forms.Keys.O:
                        {
                            ShowObjectProperties();
                            break;
                        }
                    case System.Windows.Forms.Keys.C:
                        {
                            HideAllForms();
                            break;
                        }
                    default:
                        //Not a key combination we are going to act on - for instance Ctrl shift alt:home
                        return false;
                }
            }
            else
            {
                //Not a key combination we are going to act on
                return false;
            }

            return true;
        }

        public static void CloseDataViewFormIfOpen()
        {
            // Closes the Data View editor and drops its reference. If closing throws, an error is
            // shown and the reference is kept.
            if (CLocalDataViewEditor.theDataViewEditorForm == null) return;
            try
            {
                ((System.Windows.Forms.Form)CLocalDataViewEditor.theDataViewEditorForm).Close();
                CLocalDataViewEditor.theDataViewEditorForm = null;
            }
            catch
            {
                ClassLibrary1.Su.WinformsErrorMessageBox(Rr.NoTranslate("An error occurred while attempting to close the Data View window."));
            }
        }

        public static void HideAllForms()
        {
            // Each tool window is hidden unless its zbutton entry has State 1, using the same
            // entry that the matching Show method checks. Forms that were never created are
            // skipped.
            if (!(ADRAW.zbutton[89].State == 1))
            {
                if (ADRAW.ListModelVariablesForm != null)
                {
                    ADRAW.ListModelVariablesForm.MakeInvisible();
                }
            }

            if (!(ADRAW.zbutton[90].State == 1))
            {
                if (ADRAW.ListDataVariablesForm != null)
                {
                    ADRAW.ListDataVariablesForm.MakeInvisible();
                }
            }

            if (!(ADRAW.zbutton[91].State == 1))
            {
                if (ADRAW.ListParametersForm != null)
                {
                    ADRAW.ListParametersForm.MakeInvisible();
                }
            }

            if (!(ADRAW.zbutton[79].State == 1))
            {
                if (ADRAW.DfForm != null)
                {
                    ADRAW.DfForm.MakeInvisible();
                }
            }

            if (!(ADRAW.zbutton[85].State == 1))
            {
                if (ADRAW.ObjectPropertiesForm != null)
                {
                    ADRAW.ObjectPropertiesForm.MakeInvisible();
                }
            }

            // Unlike the other windows, an existing Data View editor saves its view and is closed
            // and released rather than hidden.
            if(!CLocalDataViewEditor.TheDataViewEditorFormNeedsCreating())
            {
                CLocalDataViewEditor.theDataViewEditorForm.SaveDataView();
                ((System.Windows.Forms.Form)CLocalDataViewEditor.theDataViewEditorForm).Close();
                CLocalDataViewEditor.theDataViewEditorForm = null;
            }

            if (!(ADRAW.zbutton[88].State == 1))
            {
                if (ADRAW.AnalysisPropertiesForm != null)
                {
                    ADRAW.AnalysisPropertiesForm.MakeInvisible();
                }
            }
            
            if (!(ADRAW.zbutton[87].State == 1))
            {
                if (ADRAW.InterfacePropertiesForm != null)
                {
                    ADRAW.InterfacePropertiesForm.MakeInvisible();
                }
            }

            if (!(ADRAW.zbutton[86].State == 1))
            {
                if (ADRAW.DragPropertiesForm != null)
                {
                    ADRAW.DragPropertiesForm.MakeInvisible();
                }
            }
        }

        private static void ShowModelVariables()
        {
            // When the button entry has State 1, the toolbox button is pressed. Otherwise the
            // existing form is activated directly, which assumes it has been created.
            if (ADRAW.zbutton[89].State == 1)
            {
                TBox1Form.Push_rel_button(ADRAW.Cmd.ListModelVariables);
            }
            else
            {
                ADRAW.ListModelVariablesForm.Activate();
            }
        }

        private static void ShowMatrixRepresentation()
        {
            //May never be implemented.
        }

        private static void ShowDataVariables()
        {
            if (ADRAW.zbutton[90].State == 1)
            {
                TBox1Form.Push_rel_button(ADRAW.Cmd.ListDataVariables);
            }
            else
            {
                ADRAW.ListDataVariablesForm.Activate();
            }
        }

        private static void ShowParameters()
        {
            if (ADRAW.zbutton[91].State == 1)
            {
                TBox1Form.Push_rel_button(ADRAW.Cmd.ListParameters);
            }
            else
            {
                ADRAW.ListParametersForm.Activate();
            }
        }

        private static void ShowObjectProperties()
        {
           if ( ADRAW.zbutton[85].State == 1)
            {
                TBox1Form.Push_rel_button(ADRAW.Cmd.PropObject);
            }
            else
            {
                Module1b.Form_Focus(ADRAW.ObjectPropertiesForm);
            }
        }

        private static void ShowAnalysisProperties()
        {
            if (ADRAW.zbutton[88].State == 1)
            {
                TBox1Form.Push_rel_button(ADRAW.Cmd.PropAnalysis);
            }
            else
            {
                Module1b.Form_Focus(ADRAW.AnalysisPropertiesForm);
            }
        }

        private static void ShowInterfaceProperties()
        {
            if (ADRAW.zbutton[87].State == 1)
            {
                TBox1Form.Push_rel_button(ADRAW.Cmd.PropInterface);
            }
            else
            {
                Module1b.Form_Focus(ADRAW.InterfacePropertiesForm);
            }
        }

        private static void ShowDragProperties()
        {
            if ( ADRAW.zbutton[86].State == 1)
            {
                TBox1Form.Push_rel_button(ADRAW.Cmd.PropDrag);
            }
            else
            {
                Module1b.Form_Focus(ADRAW.DragPropertiesForm);
            }
        }

        #endregion

        #region strings to matrices

        public static string ReplaceCrLfWithSpace(string S)
        {
            // Replaces every CRLF pair with a single space; a lone CR or LF is left as it is.
            return Su.Replace_every_string(S, "\r\n", " ");
        }

        public static string MatrixReplaceCrLf(string S)
        {
            // Same result as ReplaceCrLfWithSpace.
            return ReplaceCrLfWithSpace(S);
        }        

        #endregion
    }   
}
