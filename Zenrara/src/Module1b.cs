using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using ClassLibrary1;

namespace Zenrara
{
    /// <summary>
    /// The part of the old Module1 that deals with files (tags of the .amw format, confirming,
    /// backing up, the save prompt), the kinds of variables in a diagram, the copy tool, the
    /// grouping variable of a group, and focus.
    /// </summary>
    internal static class Module1b
    {
        /// <summary>The outcome of a file command. Callers test BOC_OK (0) against the rest.</summary>
        public enum ResultOkCancelError
        {
            BOC_OK = 0,
            BOC_CANCEL = 1,
            BOC_ERROR = 2,
            /// <summary>The user was asked and the command went ahead.</summary>
            PromptRslt = 3,
            OkRslt = BOC_OK,
            CancelRslt = BOC_CANCEL,
            ErrorRslt = BOC_ERROR,
            BOC_Error = BOC_ERROR,
        }

        /// <summary>The dialog of Save As, kept so that it remembers its folder and file type.</summary>
        public static SaveFileDialog TheSaveFileDialog;

        #region Reading tags

        /// <summary>
        /// Reads the next tag line ("!@!" + tag), passing over comment lines ("!@!!..."). True
        /// when the line is not the expected tag.
        /// </summary>
        public static bool Expect(CZenraraStreamReader reader, string tag)
        {
            return !string.Equals(NextTagLine(reader), "!@!" + tag, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>1 when the next tag is tag1, 2 when it is tag2, 0 otherwise.</summary>
        public static int Expect2(CZenraraStreamReader reader, string tag1, string tag2)
        {
            string line = NextTagLine(reader);
            if (string.Equals(line, "!@!" + tag1, StringComparison.OrdinalIgnoreCase))
            {
                return 1;
            }
            if (string.Equals(line, "!@!" + tag2, StringComparison.OrdinalIgnoreCase))
            {
                return 2;
            }
            return 0;
        }

        private static string NextTagLine(CZenraraStreamReader reader)
        {
            while (true)
            {
                string line = reader.DoLineInput();
                if (line == null || !line.StartsWith("!@!!", StringComparison.Ordinal))
                {
                    return line;
                }
            }
        }

        #endregion

        #region Files

        /// <summary>Reports a file error; the code is that of the old runtime, 0 when there is none.</summary>
        public static void FileErrors(int errorNumber, string description)
        {
            Su.ErrorMsgBox(LD.CDbfile.TheAmwFileName + "\r\n\r\n" + description);
        }

        /// <summary>
        /// 1 when the file may be used: mode 2 reads it, so it must exist; the other modes write
        /// it, so an existing file must not be read-only. Otherwise the problem is shown (when
        /// showMessage) and the result is 0.
        /// </summary>
        public static int Confirmfile(string fileName, int mode, bool showMessage)
        {
            string message = null;
            if (mode == 2)
            {
                if (!File.Exists(fileName))
                {
                    message = Rr.NoTranslate("The file does not exist: ") + fileName;
                }
            }
            else if (File.Exists(fileName) && (File.GetAttributes(fileName) & FileAttributes.ReadOnly) != 0)
            {
                message = Rr.XrMacro("11366_An error occurred while attempting to write to the file, '%1'.", fileName);
            }
            if (message == null)
            {
                return 1;
            }
            if (showMessage)
            {
                Su.ErrorMsgBox(message);
            }
            return 0;
        }

        /// <summary>
        /// Keeps the previous version of the file as name.bk1 (and older ones as .bk2 ...), as
        /// many as global_nbackups. True on failure.
        /// </summary>
        public static bool File_backup(string fileName)
        {
            if (ADRAW.global_nbackups < 1 || !File.Exists(fileName))
            {
                return false;
            }
            try
            {
                for (int k = ADRAW.global_nbackups; k > 1; k--)
                {
                    string older = Path.ChangeExtension(fileName, "bk" + (k - 1));
                    if (File.Exists(older))
                    {
                        File.Copy(older, Path.ChangeExtension(fileName, "bk" + k), true);
                    }
                }
                File.Copy(fileName, Path.ChangeExtension(fileName, "bk1"), true);
                return false;
            }
            catch (Exception ex)
            {
                FileErrors(0, ex.Message);
                return true;
            }
        }

        /// <summary>
        /// Before the diagram is replaced: a changed diagram is saved, or the user is asked
        /// (pdPromptToSaveChanges). BOC_OK lets the caller go ahead.
        /// </summary>
        public static ResultOkCancelError Backup_or_cancel(Pd.PDSaveChangesEnum saveChanges)
        {
            if (Dirty.dirty_flag_amw == 0 || saveChanges == Pd.PDSaveChangesEnum.pdDoNotSaveChanges)
            {
                return ResultOkCancelError.BOC_OK;
            }
            if (saveChanges == Pd.PDSaveChangesEnum.pdPromptToSaveChanges)
            {
                DialogResult answer = Su.WinformsMessageBox(
                    Rr.NoTranslate("Save changes to ") + (string.IsNullOrEmpty(LD.CDbfile.TheAmwFileName) ? ADRAW.project_name : LD.CDbfile.TheAmwFileName) + "?",
                    MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
                if (answer == DialogResult.Cancel)
                {
                    return ResultOkCancelError.BOC_CANCEL;
                }
                if (answer == DialogResult.No)
                {
                    return ResultOkCancelError.BOC_OK;
                }
            }
            return MODULE1.Savefile_doit() == ResultOkCancelError.BOC_OK ? ResultOkCancelError.BOC_OK : ResultOkCancelError.BOC_CANCEL;
        }

        /// <summary>
        /// Asks for a file name with the file dialog of the kind (amw, amt, bk?) and makes it
        /// the diagram's file. True when the user cancelled.
        /// </summary>
        public static bool Do_fileinfo(FileDialog dialog, string extension, ADRAW.Cmd command)
        {
            switch (extension.ToLowerInvariant())
            {
                case "amt":
                    dialog.Filter = Rr.NoTranslate("Templates (*.amt)|*.amt");
                    dialog.DefaultExt = "amt";
                    break;
                case "bk?":
                    dialog.Filter = Rr.NoTranslate("Backups (*.bk?)|*.bk?");
                    dialog.DefaultExt = "bk1";
                    break;
                default:
                    dialog.Filter = Rr.NoTranslate("Path diagrams (*.amw)|*.amw");
                    dialog.DefaultExt = "amw";
                    break;
            }
            if (dialog.ShowDialog() != DialogResult.OK || string.IsNullOrWhiteSpace(dialog.FileName))
            {
                return true;
            }
            LD.CDbfile.TheAmwFileName = dialog.FileName;
            Module1d.Make_project_name();
            return false;
        }

        /// <summary>
        /// A model file may carry results of a specification search at its end; saving over it
        /// drops them, so the user is asked first. True when the save may go ahead.
        /// </summary>
        public static bool AllowOverwriteTrailer(string caller, string fileName)
        {
            if (!File.Exists(fileName) || !Module1e.IsTrailerPresent(fileName))
            {
                return true;
            }
            return Su.WinformsMessageBox(
                Rr.NoTranslate("The file holds the results of a specification search. Saving it drops them. Save anyway?"),
                MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) == DialogResult.OK;
        }

        /// <summary>At the end: engine, viewers and the temporary data files go; with include_vars the data files close too.</summary>
        public static void Clean_up(bool include_vars)
        {
            MODULE2.CloseZenraraEngineIfOpen(ref ADRAW.gAE);
            Module1e.UnloadViewers();
            DbFileRelated.DbDeleteFiles();
            if (include_vars)
            {
                CPublicVariables.dbGraphics.AdoClose();
            }
        }

        #endregion

        #region Groups

        /// <summary>"Group name: " in front of a message when there is more than one group.</summary>
        public static string In_group()
        {
            if (CPublicVariables.dbGraphics == null || CPublicVariables.dbGraphics.ngroups < 2)
            {
                return "";
            }
            return Rr.NoTranslate("Group ") + CPublicVariables.dbGraphics.ag[ADRAW.gCurrentGroup].Name + ": ";
        }

        public static int GetGroupingVariableIndex(LD.CAg G)
        {
            return G.GroupingVariableIndex;
        }

        public static string GVName(LD.CAg G)
        {
            return G.GroupingVariableName;
        }

        /// <summary>
        /// The check box "different path diagrams for different groups" changed: the diagram on
        /// the screen is stored again, which (when the groups share one diagram) gives every group
        /// a copy of it.
        /// </summary>
        public static void Dup_start()
        {
            MODULE1.Stow_current_group();
            Globe.EnableOrDisableDistinctCheck();
            Module1d.Make_dirty(3);
        }

        #endregion

        #region Kinds of variables

        /// <summary>
        /// Fills md[] for the current group: a latent variable is an unobserved one that is not a
        /// residual (latent = number of its indicators); an indicator is an observed variable
        /// with a single path into it, coming from a latent variable; a residual (unique) is an
        /// unobserved variable with no path into it and a single path out of it
        /// (unique_for_variable), and unique_for_latent is the latent variable whose indicator
        /// (or which itself) it points to. The argument is not used.
        /// </summary>
        public static void Classify_Objects(int unused)
        {
            Module1e.Need(0, ADRAW.NObjects);
            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                ADRAW.md[i].latent = 0;
                ADRAW.md[i].indicator_for_latent = 0;
                ADRAW.md[i].unique_for_variable = 0;
                ADRAW.md[i].unique_for_latent = 0;
            }
            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                PDElement pde = ADRAW.qq[i];
                if (pde.IsUnobservedVariable() && pde.IsUniqueVariable())
                {
                    foreach (PDElement arrow in ADRAW.Objects)
                    {
                        if (arrow.IsPath() && arrow.Obj1 == i)
                        {
                            ADRAW.md[i].unique_for_variable = arrow.Obj2;
                        }
                    }
                }
            }
            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                PDElement pde = ADRAW.qq[i];
                if (!pde.IsObservedVariable())
                {
                    continue;
                }
                int source = 0;
                int count = 0;
                foreach (PDElement arrow in ADRAW.Objects)
                {
                    if (arrow.IsPath() && arrow.Obj2 == i && ADRAW.md[arrow.Obj1].unique_for_variable == 0)
                    {
                        source = arrow.Obj1;
                        count++;
                    }
                }
                if (count == 1 && ADRAW.qq[source].IsUnobservedVariable())
                {
                    ADRAW.md[i].indicator_for_latent = source;
                    ADRAW.md[source].latent++;
                }
            }
            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                int v = ADRAW.md[i].unique_for_variable;
                if (v > 0)
                {
                    ADRAW.md[i].unique_for_latent = ADRAW.md[v].indicator_for_latent > 0 ? ADRAW.md[v].indicator_for_latent
                        : (ADRAW.md[v].latent > 0 ? v : 0);
                }
            }
        }

        /// <summary>
        /// Two exogenous variables with no covariance between them are taken to be uncorrelated;
        /// residuals are left out. Severity 2 with a message when there are such pairs.
        /// </summary>
        public static Tuple<int, string> CovarianceAssumptions(bool unused, bool callerDisplaysError)
        {
            var exogenous = new List<int>();
            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                if (ADRAW.qq[i].IsExogenousVariable() && ADRAW.md[i].unique_for_variable == 0)
                {
                    exogenous.Add(i);
                }
            }
            var pairs = new List<string>();
            for (int a = 0; a < exogenous.Count; a++)
            {
                for (int b = a + 1; b < exogenous.Count; b++)
                {
                    bool joined = false;
                    foreach (PDElement arrow in ADRAW.Objects)
                    {
                        if (arrow.IsCovariance() && ((arrow.Obj1 == exogenous[a] && arrow.Obj2 == exogenous[b]) || (arrow.Obj1 == exogenous[b] && arrow.Obj2 == exogenous[a])))
                        {
                            joined = true;
                        }
                    }
                    if (!joined)
                    {
                        pairs.Add(Module1d.Label_to_zenrara(ADRAW.qq[exogenous[a]].NameOrCaption) + " <> " + Module1d.Label_to_zenrara(ADRAW.qq[exogenous[b]].NameOrCaption));
                    }
                }
            }
            if (pairs.Count == 0)
            {
                return Tuple.Create(0, "");
            }
            string message = In_group() + Rr.NoTranslate("These exogenous variables are assumed to be uncorrelated:") + ADRAW.nl + "     " + string.Join(ADRAW.nl + "     ", pairs);
            if (ADRAW.use_warnings_text)
            {
                MODULE1.AddToWarningsText(ADRAW.nl + ADRAW.nl + message);
            }
            return Tuple.Create(2, message);
        }

        /// <summary>
        /// The number of distinct parameters of the diagram: each free weight, covariance,
        /// variance (and, with means, mean or intercept) counts once, and a name shared by several
        /// of them counts once.
        /// </summary>
        public static void Df_recalc(ref int nptot)
        {
            var names = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            int free = 0;
            bool means = ADRAW.AnalysisPropertiesForm != null && ADRAW.AnalysisPropertiesForm.IsEstimatingMeans();
            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                PDElement pde = ADRAW.qq[i];
                if (pde.Isarrow() || pde.IsExogenousVariable())
                {
                    CountParameter(pde.Value1, names, ref free);
                }
                if (means && pde.IsVariable() && !pde.IsUnobservedVariable())
                {
                    CountParameter(pde.Value2, names, ref free);
                }
            }
            nptot = free + names.Count;
        }

        private static void CountParameter(string value, HashSet<string> names, ref int free)
        {
            value = (value ?? "").Trim();
            if (value.Length == 0)
            {
                free++;
            }
            else if (!NumericHelper.IsNumeric(value))
            {
                names.Add(value);
            }
        }

        /// <summary>True when the segments from the shared variable to the two other ends cross.</summary>
        public static bool Crossed_covar(double x1, double y1, double x2, double y2, double x3, double y3, double x4, double y4)
        {
            return Module1d.Intersect(ref x1, ref y1, ref x2, ref y2, ref x3, ref y3, ref x4, ref y4);
        }

        #endregion

        #region Copy tool

        /// <summary>
        /// The copy tool's mouse-up: the designated objects, dragged as copies (tobjects), become
        /// new objects, and the arrows that join two of them are copied too.
        /// </summary>
        public static void Do_copy(double X, double Y)
        {
            if (ADRAW.n_designated == 0)
            {
                return;
            }
            MPicturePD.Draw_stop();
            int before = ADRAW.NObjects;
            int[] map = new int[before + 1];
            bool[] designated = new bool[before + 1];
            for (int j = 1; j <= ADRAW.n_designated; j++)
            {
                designated[ADRAW.designated_list[j]] = true;
            }
            for (int j = 1; j <= ADRAW.n_designated; j++)
            {
                int k = ADRAW.designated_list[j];
                if (ADRAW.qq[k].Isarrow())
                {
                    continue;
                }
                PDElement copy = Module1d.NewXObjectWith(ADRAW.tobjects[k]);
                ADRAW.tobjects[k].ZeroTheVisualRepresentationReferences();
                copy.IsHighlightedField = false;
                copy.IsSelectedField = false;
                copy.AddUI();
                copy.AddXObjectAndDiscard();
                Module1e.Normalize_object_snap(copy);
                map[k] = ADRAW.NObjects;
            }
            for (int i = 1; i <= before; i++)
            {
                PDElement arrow = ADRAW.qq[i];
                if (arrow.Isarrow() && arrow.Obj1 <= before && arrow.Obj2 <= before && map[arrow.Obj1] > 0 && map[arrow.Obj2] > 0)
                {
                    PDElement copy = Module1d.NewXObjectWith(arrow);
                    copy.ZeroTheVisualRepresentationReferences();
                    copy.IsHighlightedField = false;
                    copy.IsSelectedField = false;
                    copy.Obj1 = map[arrow.Obj1];
                    copy.Obj2 = map[arrow.Obj2];
                    copy.AddArrowCovAndDiscard();
                }
            }
            foreach (PDElement pde in ADRAW.Objects)
            {
                if (pde.MyIndex > before)
                {
                    pde.RepositionConnectedArrows();
                    pde.UpdateUI();
                }
            }
            Module1d.Make_dirty(3);
            MODULE2.CheckAnyObjects();
        }

        #endregion

        #region Focus and layout

        public static void Form_Focus(Form form)
        {
            if (form != null && form.Visible)
            {
                form.Activate();
            }
        }

        public static void Form_Focus(System.Windows.Window window)
        {
            if (window != null && window.IsVisible)
            {
                window.Activate();
            }
        }

        /// <summary>Keyboard focus goes to the diagram, where no edit box takes the keys.</summary>
        public static void SetFocusToSafePlace()
        {
            ADRAW.mf_wpf?.Canvas1.Focus();
        }

        /// <summary>The panes of the syntax view get back the sizes of the layout.</summary>
        public static void RestoreSplitterLayout()
        {
            if (ADRAW.mf_wpf?.GridSyntaxRowSplitter != null)
            {
                ADRAW.mf_wpf.GridSyntaxRowSplitter.Height = System.Windows.GridLength.Auto;
            }
        }

        /// <summary>The toolbars go back to their places of the layout, one band each in order.</summary>
        public static void RestoreDefaultToolBar()
        {
            int index = 0;
            foreach (System.Windows.Controls.ToolBar toolBar in ADRAW.mf_wpf.ToolBarTray1.ToolBars)
            {
                toolBar.Band = 0;
                toolBar.BandIndex = index++;
            }
        }

        #endregion
    }
}
