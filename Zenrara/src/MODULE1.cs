/*
 * Holds shared helpers for a path-diagram editor, all working on static drawing state in ADRAW.
 * They cover rotation and grid-snap geometry, a five-slot undo ring that SaveDo fills and
 * Undo_doit reads back, and saving the .amw project through Savefile_doit, FileSaveAs and
 * Write_amw_or_ami_wrap. They also refresh the listbox of .amw files and copy the 1-based object
 * array qq into per-group collections in ag_objects. Other helpers build the designated list of
 * objects a command acts on, reorder or uncross arrow endpoints on a side of an object, and gather
 * warning text. Callers must keep NObjects, qq and gCurrentGroup consistent before calling in,
 * because nearly every method reads or writes them.
 */
using System;
using Zenrara;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace Zenrara
{
	internal static class MODULE1
	{
		/// <summary>The outcome of a file command as the script API tests it: DoneErr_doit is the failure.</summary>
		public static class ErrEnum
		{
			/// <summary>
			/// Aliases BOC_ERROR, so script code compares against the same value that Savefile_doit
			/// and FileSaveAs return when they fail or are cancelled in the dialog step.
			/// </summary>
			public const Module1b.ResultOkCancelError DoneErr_doit = Module1b.ResultOkCancelError.BOC_ERROR;
		}
		///Disables the save as undo/redo. if true, we just don't save the current objects
		///this is used to disable undo / redo when we load a file
		public static bool SaveDoIsDisabled;
		/// <summary>
		/// Rotates the point (X, Y) about the origin by angle radians, counter-clockwise in
		/// ordinary math axes; for example (1, 0) at π/2 becomes about (0, 1).
		/// </summary>
		public static void Rotate(ref double X, ref double Y, double angle)
		{
			double s, c;
			double XTemp, YTemp;
			// A zero angle leaves the point exactly as it was and skips the trigonometry.
			if (angle == 0.0)
			{
				return;
			}
			else
			{
				s = Math.Sin(angle);
				c = Math.Cos(angle);
				// The old X is kept because X is overwritten before the new Y, which still needs
				// it, is computed.
				XTemp = X;
				YTemp = Y;
				X = XTemp * c - YTemp * s;
				Y = XTemp * s + YTemp * c;
			}
        }

        /// <summary>
        /// Positions are fractions of a full turn; adding 0.125 moves one eighth of a turn.
        /// Example: 0.9 becomes 1.025 and wraps to 0.025, while 0.875 gives exactly 1.0, which the
        /// strict comparison leaves unwrapped.
        /// </summary>
        public static double Rotate_position_45(double sngOldPosition)
        {
            double sngNewPosition = sngOldPosition;
            sngNewPosition += 0.125;
            if (sngNewPosition > 1)
            {
                sngNewPosition -= 1.0;
            }
            return sngNewPosition;
        }
        /// <summary>
        /// Same as the 45 version with a quarter turn: 0.8 becomes 1.05 and wraps to 0.05, while
        /// 0.75 stays at 1.0.
        /// </summary>
        public static double Rotate_position_90(double sngOldPosition)
        {
            double sngNewPosition = sngOldPosition;
            sngNewPosition += 0.25;
            if (sngNewPosition > 1)
            {
                sngNewPosition -= 1.0;
            }
            return sngNewPosition;
        }
		/// <summary>
		/// Set once 1/√2 has been computed, so later calls reuse the cached factor.
		/// </summary>
		static bool rotate_right_45_BeenHere;
		static double rotate_right_45_t;
        /// <summary>
        /// Rotates by +45° in the same sense as Rotate, using ((x − y)/√2, (x + y)/√2); (1, 0)
        /// becomes about (0.7071, 0.7071).
        /// </summary>
        public static void Rotate_right_45(ref double X, ref double Y)
		{
			if (!rotate_right_45_BeenHere)
			{
                rotate_right_45_t = 1 / Math.Sqrt(2.0);
				rotate_right_45_BeenHere = true;
			}
			double XTemp = X;
			X = (XTemp - Y) * rotate_right_45_t;
			Y = (XTemp + Y) * rotate_right_45_t;
        }
        /// <summary>
        /// Quarter-turn rotation (x, y) → (−y, x), so (1, 0) becomes (0, 1), with no trigonometry
        /// and no rounding error.
        /// </summary>
        public static void Rotate_right_90(ref double X, ref double Y)
        {
            double XTemp = X;
            X = -Y;
            Y = XTemp;
        }
        /// <summary>
        /// Increments i before writing, so a caller that starts i at 0 fills slot 1 first and slot
        /// 0 is never written. An index past the arrays' upper bound throws
        /// IndexOutOfRangeException.
        /// </summary>
        public static void Sat(ref int i, string KeyName, string Default, int at_type)
		{
			i = checked(i + 1);
			ADRAW.attrib_current[i] = KeyName;
			ADRAW.attrib_default[i] = Default;
			ADRAW.attrib_type[i] = at_type;
		}
		/// <summary>
		/// Uses each command's enum value as an index into zbutton. It returns true as soon as one
		/// of those buttons has a State other than 1, and false when all of them are at 1 or the
		/// list is empty.
		/// </summary>
		private static bool OnForbiddenButtonList(params ADRAW.Cmd[] srtCommands)
		{
			foreach (ADRAW.Cmd aCommand in srtCommands)
			{
				int i = (int)aCommand;
				if (ADRAW.zbutton[i].State != 1)
				{
					return true;
				}
			}
			return false;
		}
        /// <summary>
        /// Passes true so that CanRespondUntranslated shows no message box itself; a non-empty
        /// reason is then handed to TranslateRaise.
        /// </summary>
        public static void VerifyThatCanRespond()
        {
            string untranslated = CanRespondUntranslated(true);
            if (!String.IsNullOrEmpty(untranslated))
            {
                DbFileRelated.TranslateRaise(untranslated, null, null);
            }
        }
        /// <summary>
        /// Tests three blockers in order and keeps the first one that applies: a listed command
        /// button not in state 1, the WPF main window disabled, then the WinForms main handle
        /// disabled. The result is the untranslated numbered resource string, or "" when the
        /// program can respond.
        /// </summary>
        public static string CanRespondUntranslated(bool CallerDisplaysErrorMessage)
        {
            string Result;


            if (OnForbiddenButtonList(ADRAW.Cmd.NewFile, ADRAW.Cmd.NewWithTemplate, ADRAW.Cmd.OldFile, ADRAW.Cmd.Backup, ADRAW.Cmd.SaveFile, ADRAW.Cmd.SaveFileAs, ADRAW.Cmd.SaveTemplate, ADRAW.Cmd.DataFile, ADRAW.Cmd.Print, ADRAW.Cmd.Title, ADRAW.Cmd.Lab, ADRAW.Cmd.Arrange))
			{
                Result = "299_Zenrara Graphics has an open dialog that prevents it from responding to new requests. Please close the dialog and try again.";
			}
            else if (!ADRAW.mf_wpf.IsEnabled)
			{
                Result = "314_Zenrara Graphics cannot respond to automation clients at this time.";
			}
			else if (ADRAW.IsWindowEnabled(ADRAW.mf.Handle.ToInt32()) == 0)
			{
                Result = "339_Zenrara Graphics can't respond to a request because of a modal dialog. Please close the modal dialog.";
            }
			else
			{
                Result = "";
			}

			// show the error to the user unless the caller displays it
			if (!CallerDisplaysErrorMessage)
			{
				if (!string.IsNullOrEmpty(Result))
				{
                    // The caller expects the translated version of Result. But we don't have
                    // a convenient library for translating that is unaffected by different threads
                    //   using different languages. So we translate now, at the expense of some
                    //   possible efficiency. But we doubt that this subroutine gets called frequently
                    //   enough for the inefficiency to mater.
                    LD.DbfileModuleCommon.MsgboxAndZorder(ClassLibrary1.Rr.Xr(Result));
				}
			}
            return Result;
		}
		/// <summary>
		/// Adds one snapshot of qq[1..NObjects] to a ring of five undo slots numbered 1 to 5.
		/// n_justsaved moves to the next slot and wraps 5 → 1, overwriting the oldest snapshot.
		/// n_done counts undoable snapshots and is capped at 5.
		/// </summary>
		public static void SaveDo()
		{
            if(SaveDoIsDisabled)
            {
                return;
            }
            // A fresh snapshot ends any redo run; Undo_doit reads n_undone == 0 as meaning the
            // live drawing has not yet been captured.
            ADRAW.n_undone = 0;
			MODULE2.Enable_redo();
			if (ADRAW.n_done < 5)
			{
				ADRAW.n_done = checked(ADRAW.n_done + 1);
				MODULE2.Enable_undo();
			}
			ADRAW.n_justsaved = checked(ADRAW.n_justsaved + 1);
			// Ring wrap: with n_justsaved at 5, the increment gives 6, so this snapshot goes into
			// slot 1.
			if (ADRAW.n_justsaved > 5)
			{
				ADRAW.n_justsaved = 1;
			}
            ADRAW.undo_data[ADRAW.n_justsaved].NObjects = ADRAW.NObjects;
			// The slot gets a new collection, filled with new PDElement instances that OpEquals
			// loads from qq. Indexing right after each Add shows the collection is 1-based.
			ADRAW.Undo[ADRAW.n_justsaved] = new PDElementCollection();
			int i = 1;
			for (; i <= ADRAW.NObjects; )
			{
                ADRAW.Undo[ADRAW.n_justsaved].Add(new PDElement());
                ADRAW.Undo[ADRAW.n_justsaved][i].OpEquals(ADRAW.qq[i]);
				i = checked(i + 1);
			}
        }
        /// <summary>
        /// Chooses how to save. With no file name it goes to Save As. If the name is a backup, it
        /// also goes to Save As. Otherwise it writes in place only when AllowOverwriteTrailer
        /// agrees; a refusal returns BOC_ERROR.
        /// </summary>
        public static Module1b.ResultOkCancelError Savefile_doit()
        {
            Module1b.ResultOkCancelError Result;
            if (string.IsNullOrWhiteSpace(LD.CDbfile.TheAmwFileName))
            {
                Result = FileSaveAs();
            }
            //if it is a backup file 
            else if(string.Equals(LD.CDbfile.TheAmwFileName.Substring(LD.CDbfile.TheAmwFileName.Length-3).Substring(0,2), "BK",StringComparison.OrdinalIgnoreCase))
            {
                Result = FileSaveAs();
            }
            else
            {
                bool Allowed = Module1b.AllowOverwriteTrailer("savefile_doit", LD.CDbfile.TheAmwFileName);
                if (Allowed)
                {
                    // The first argument 1 marks a plain save; FileSaveAs passes 6 for the same
                    // call.
                    Result = Write_amw_or_ami_wrap(1, true, false);
                }
                else
                {
                    Result = Module1b.ResultOkCancelError.BOC_ERROR;
                }
            }
            return Result;
        }
        /// <summary>
        /// The old name is recorded first so it can be restored when writing fails. A non-empty
        /// FileName skips the dialog and sets the name and project name directly. The file history,
        /// file listbox and output controls are refreshed after the write, whether or not it
        /// succeeded.
        /// </summary>
        public static Module1b.ResultOkCancelError FileSaveAs(string FileName = "")
        {
            string OldFilename;
            Module1b.ResultOkCancelError i;
            OldFilename = LD.CDbfile.TheAmwFileName;
            if (!String.IsNullOrEmpty(FileName))
            {
                LD.CDbfile.TheAmwFileName = FileName;
                Module1d.Make_project_name();
            }
            else
            {
                // use file save dialog
                if (Module1b.TheSaveFileDialog == null)
                {
                    Module1b.TheSaveFileDialog = new System.Windows.Forms.SaveFileDialog();
                }
                // Clears the shared dialog's name so an earlier choice is not offered again.
                Module1b.TheSaveFileDialog.FileName = "";
                if (Module1b.Do_fileinfo(Module1b.TheSaveFileDialog, "amw", ADRAW.Cmd.SaveFileAs))
                {
                    // A true result from Do_fileinfo ends Save As here, before anything is written
                    // and with TheAmwFileName untouched.
                    return Module1b.ResultOkCancelError.BOC_ERROR;
                }
            }
            i = Write_amw_or_ami_wrap(6, true, false);
            // Any result but BOC_OK restores the earlier file name, project name and previous-file
            // entry.
            if (i != Module1b.ResultOkCancelError.BOC_OK)
            {
                LD.CDbfile.TheAmwFileName = OldFilename;
                Module1d.Make_project_name();
                Module1c.SetPreviousFilename(LD.CDbfile.TheAmwFileName);
            }
            Wpf_Module2.Update_file_history_with_project_name();
            UpdateFileListbox();
            GRAPHOUT.InvalidateAllOutputControls();
            return i;
        }
        public static void UpdateFileListbox()
        {
            //
            // Do nothing if the current working folder is unchanged
            //
            ClassLibrary1.CPathDivide pd = new ClassLibrary1.CPathDivide(LD.CDbfile.TheAmwFileName);
            // A name with no directory part always rebuilds the list.
            if (!String.IsNullOrWhiteSpace(pd.Directory))
            {
                if (ClassLibrary1.CPDViewerPath.SetValue(pd.Directory))
                {
                    FillAmwFileList();
                }
            }
            else
            {
                FillAmwFileList();
            }
        }
        /// <summary>
        /// Rebuilds the listbox of .amw names, shown without folder, from the folder stored in
        /// CPDViewerPath. The watcher is created on first use with an *.amw filter. It is switched
        /// off while the list is rebuilt and switched back on only after the folder has been listed
        /// without an exception.
        /// </summary>
        public static void FillAmwFileList()
        {
            string Path;
            ClassLibrary1.CPathDivide pd = new ClassLibrary1.CPathDivide("");
            if (ADRAW.mf_wpf.TheFileSystemWatcher == null)
            {
                ADRAW.mf_wpf.TheFileSystemWatcher = new System.IO.FileSystemWatcher() { Filter = "*.amw" };
            }
            ADRAW.mf_wpf.TheFileSystemWatcher.EnableRaisingEvents = false;
            Path = ClassLibrary1.CPDViewerPath.GetValue();
            ADRAW.mf_wpf.ListboxAmwFiles.Items.Clear();
            try
            {
                // Directory.GetFiles also throws when the folder is missing or unreadable. The
                // catch then leaves the list cleared or partly filled, and the watcher stays
                // disabled.
                foreach (string fiPath in System.IO.Directory.GetFiles(Path, "*.amw"))
                {
                    // In data focus, include only the AMW files that use
                    //      the current data. Otherwise include all AMW files.

                    if (!(CConfig.ConfigZenrara.IsDataFocus) || IsAmwFileUsesTargetData(fiPath))
                    {
                        pd.ReInitialize(fiPath);
                        ADRAW.mf_wpf.ListboxAmwFiles.Items.Add(pd.NameOnly);
                    }
                }
                // The watcher is pointed at the folder only after a successful listing.
                ADRAW.mf_wpf.TheFileSystemWatcher.Path = Path;
                ADRAW.mf_wpf.TheFileSystemWatcher.EnableRaisingEvents = true;
            }
            catch (Exception)
            {
                // Possible that another program has it open in an exclusive transaction
            }
        }

        /// <summary>
        /// Scans the raw file text with CSearchableString instead of a full read. It finds the
        /// "!@!ng" line, whose next line is the dataset count, then handles each dataset in turn.
        /// It returns true as soon as a dataset's file path and table yield the current window
        /// title.
        /// </summary>
        private static bool IsAmwFileUsesTargetData(string pathToAmw)
        {
            //
            // Returns true if a dataset in the AMW file matches
            //      ADRAW.mf_wpf.Title. This is performance-critical because
            //      we examine every AMW in the path.
            //
            //  We don't cause any CConfig InitializeFromTransactionString
            //
            string filetext = ClassLibrary1.Su.ReadStringFromFile(pathToAmw);
            // CSearchableString is static, so this resets one shared cursor to the start of this
            // file's text.
            CSearchableString.Initialize(filetext, 0);
            //
            // Algorithm used to save time: We need to find all datasets
            //     in the AMW file. There typically are a few dozen datasets.
            //     We need the full filepath and full table for each.
            //     If any dataset matches the desired title, we are done.
            //     
            //     We perfom a search for "!@!dbname" instead of a full
            //     AmwReader.ReadFile. This avoids changing the CConfig.ConfigZenrara
            //     object.
            //
            //     We save lots of time by using the CSearchableString class, because
            //     it never copies the file's text.
            //
            CSearchableString.Find("!@!ng");
            string SngFromFile = CSearchableString.GetLine();
            // int.Parse throws FormatException when the line after the marker is not a whole
            // number.
            int nDatasets = int.Parse(SngFromFile);

            for (int index = 0; index < nDatasets; index++)
            {
                // We want only the first connection of each dataset

                CSearchableString.Find("!@!dbname");
                string theFilepathMaybeRelative = CSearchableString.GetLine();

                // Read all the persisted props into local vars
                string theDbType = "";
                string theConnectInfo = "";
                string theTableOrQueryName = "";
                string theGvarname = "";
                string strData;
                bool Done_maybe_connection = false;

                // Consumes lines in key/value pairs until a key is not one of the four connection
                // keys. Example: "!@!dbtype","3","!@!dbtable","T","!@!x","v" sets type 3 and table
                // T, then stops. The stopping pair has already been consumed, so the next Find
                // starts after it.
                while (!Done_maybe_connection)
                {
                    strData = CSearchableString.GetLine();
                    var PersistedProp = CSearchableString.GetLine();
                 
                    switch (strData)
                    {
                        case "!@!dbtype":
                            theDbType = PersistedProp;
                            break;
                        case "!@!dbconnect":
                            theConnectInfo = PersistedProp;
                            break;
                        case "!@!dbtable":
                            theTableOrQueryName = PersistedProp;
                            break;
                        case "!@!dbgvarname":
                            theGvarname = PersistedProp;
                            break;
                        default:
                            // We have reached a block that is not a connection
                            Done_maybe_connection = true;
                            break;
                    }
                }

                string titleOfCurrentDataFocus = ADRAW.mf_wpf.Title;
                // An exception from TitleFromFileAndTable counts as no match, and the scan moves
                // on to the next dataset.
                try
                {
                    if (titleOfCurrentDataFocus == DbFileRelated.TitleFromFileAndTable(theFilepathMaybeRelative,
                        theTableOrQueryName))
                    {
                        //
                        // We found one dataset that matches the wanted title
                        //
                        return true;
                    }
                }
                catch { }
            }
            return false;
        }

        /// <summary>
        /// Sets IsSelected on every element of ADRAW.Objects, then lets CheckAnyObjects update the
        /// state that depends on the selection.
        /// </summary>
        public static void Select_all_objects()
		{
			foreach (PDElement obj in ADRAW.Objects)
			{
				obj.IsSelected = true;
			}
            MODULE2.CheckAnyObjects();
		}
		/// <summary>
		/// Builds the attribute tables with 43 entries. Each array is one longer, so slots 1 to 43
		/// are filled by the Sat calls in order and slot 0 stays empty. The number of Sat calls
		/// must match n_attributes, or Sat runs past the arrays.
		/// </summary>
		public static void InitializeObjectAttributes()
		{
			ADRAW.n_attributes = 43;
			ADRAW.attrib_current = new string[checked(ADRAW.n_attributes + 1)];
			ADRAW.attrib_default = new string[checked(ADRAW.n_attributes + 1)];
			ADRAW.attrib_type = new int[checked(ADRAW.n_attributes + 1)];
			int i = 0;
			Sat(ref i, "o_type", "0", 4);
			Sat(ref i, "originx", "0", 5);
			Sat(ref i, "originy", "0", 5);
			Sat(ref i, "termx", "0", 5);
			Sat(ref i, "termy", "0", 5);
			Sat(ref i, "p_fontsize", "0", 4);
			Sat(ref i, "p_fontbold", "0", 3);
			Sat(ref i, "p_fontitalic", "0", 3);
			Sat(ref i, "pp_fontsize", "0", 4);
			Sat(ref i, "pp_fontbold", "0", 3);
			Sat(ref i, "pp_fontitalic", "0", 3);
			Sat(ref i, "pp_tilt", "0", 3);
			Sat(ref i, "penwidth", "0", 4);
			Sat(ref i, "obj1", "0", 4);
			Sat(ref i, "obj2", "0", 4);
			Sat(ref i, "phi", "0", 5);
			Sat(ref i, "curvature", "0", 5);
			Sat(ref i, "value1", "0", 2);
			Sat(ref i, "value2", "0", 2);
			Sat(ref i, "value_position", ".25", 5);
			Sat(ref i, "title_position", "0", 5);
			Sat(ref i, "label", "0", 1);
			Sat(ref i, "styles", "0", 1);
			Sat(ref i, "position1", "0", 5);
			Sat(ref i, "position2", "0", 5);
			Sat(ref i, "link", "0", 4);
			Sat(ref i, "allgroups", "0", 4);
			// Information.RGB packs red + 256·green + 65536·blue, so these colour defaults are
			// stored as decimal integer strings; RGB(0, 0, 255) below becomes "16711680".
			Sat(ref i, "fillcolor", Convert.ToString(Microsoft.VisualBasic.Information.RGB(25, 75, 75)), 6);
			Sat(ref i, "bordercolor", Convert.ToString(Microsoft.VisualBasic.Information.RGB(0, 0, 255)), 6);
			Sat(ref i, "textcolor", "0", 6);
			Sat(ref i, "parametercolor", "0", 6);
			Sat(ref i, "fillstyle", "1", 4);
			Sat(ref i, "longlabel", "0", 1);
			Sat(ref i, "invisiblepicture", "0", 3);
			Sat(ref i, "invisiblename", "0", 3);
			Sat(ref i, "invisibleparameters", "0", 3);
			Sat(ref i, "fillcolor2", Convert.ToString(Microsoft.VisualBasic.Information.RGB(60, 0, 180)), 6);
			Sat(ref i, "bordercolor2", "0", 6);
			Sat(ref i, "fillangle", "0", 5);
			Sat(ref i, "borderangle", "0", 5);
			Sat(ref i, "FillLinearOrRadial", "0", 4);
			Sat(ref i, "RandomSizeAndLocation", "0", 3);
			Sat(ref i, "custom", ADRAW.Delimiter1, 1);
		}
        /// <summary>
        /// In data focus the title comes from the dataset, and the file list is refilled only when
        /// the title changes, because FillAmwFileList filters by that title. Otherwise the title is
        /// "project : group : model".
        /// </summary>
        public static void Set_caption()
        {
            if (CConfig.ConfigZenrara.IsDataFocus)
            {
                string theTitle = DbFileRelated.TitleFromDbci();
                if (ADRAW.mf_wpf.Title != theTitle)
                {
                    ADRAW.mf_wpf.Title = theTitle;
                    FillAmwFileList();
                }
            }
            else
            {
                string ChooseModel = ADRAW.cmf.MFGroupList.Text + " : " + MformCode.ModelNameFromControls();
                ADRAW.mf_wpf.Title = ADRAW.short_project_name + " : " + ChooseModel;
            }
        }
		/// <summary>
		/// Any exception thrown by Focus is swallowed, so a control that cannot take focus is
		/// ignored.
		/// </summary>
		public static void Set_focus(Control X)
		{
			try
			{
				X.Focus();
			}
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// WPF counterpart of Set_focus, which also swallows exceptions from Focus.
        /// </summary>
        public static void Wpf_set_focus(System.Windows.Controls.Control X)
        {
            try
            {
                X.Focus();
            }
            catch (Exception)
            {
            }
        }
		public static void Set_value1(PDElement th, string v)
		{
			th.Value1Field = StripTypeFromValue(v);
		}
		public static void Set_value2(PDElement th, string v)
		{
			th.Value2Field = StripTypeFromValue(v);
		}
		/// <summary>
		/// Looks at the first character. With Delimiter1, the rest is parsed by NumericHelper.Val
		/// and reformatted by Strings.Format with an empty format. With Delimiter2, the rest is
		/// kept as text. Any other value is returned unchanged, and an empty value gives "".
		/// </summary>
		static string StripTypeFromValue(string SValue)
		{
			if (SValue.Length == 0)
			{
				return "";
			}
			string FirstChar = SValue.Substring(0, 1);
            string Result;
			if (string.Equals(FirstChar, ADRAW.Delimiter1, StringComparison.OrdinalIgnoreCase))
			{
				Result = Microsoft.VisualBasic.Strings.Format(NumericHelper.Val(SValue.Substring(1)), "");
			}
			else if (string.Equals(FirstChar, ADRAW.Delimiter2, StringComparison.OrdinalIgnoreCase))
			{
				Result = SValue.Substring(1);
			}
			else
			{
				Result = SValue;
			}
            return Result;
		}
		/// <summary>
		/// Creates the warnings form on demand, so clearing works before any warning exists.
		/// </summary>
		public static void ClearWarningsText()
		{
            if (ADRAW.Warnings == null)
            {
                ADRAW.Warnings = new Formclass_Warnings();
            }
            ADRAW.Warnings.Text1.Text = "";
        }
        /// <summary>
        /// Writes a group heading (two newlines, the In_group text, a newline) only when the
        /// current group differs from previous_group_warning. Repeated calls for the same group add
        /// nothing.
        /// </summary>
        public static void StartWarningsTextForOneGroup()
        {
            if (!(ADRAW.gCurrentGroup == ADRAW.previous_group_warning))
            {
                if (ADRAW.Warnings == null)
                {
                    ADRAW.Warnings = new Formclass_Warnings();
                }
                ADRAW.previous_group_warning = ADRAW.gCurrentGroup;
                ADRAW.Warnings.Text1.Text = ADRAW.Warnings.Text1.Text + ADRAW.nl + ADRAW.nl + Module1b.In_group() + ADRAW.nl;
            }
        }
        /// <summary>
        /// A form created here starts with empty text before s is appended; otherwise s is added to
        /// the end of whatever is already there.
        /// </summary>
        public static void AddToWarningsText(string s)
		{
			if (ADRAW.Warnings == null)
			{
                ADRAW.Warnings = new Formclass_Warnings();
                ADRAW.Warnings.Text1.Text = "";
			}
			ADRAW.Warnings.Text1.Text += s;
        }
		/// <summary>
		/// A snap_unit of zero or less turns snapping off; otherwise each axis snaps to a grid
		/// anchored at xcent, ycent.
		/// </summary>
		public static void Snap(ref double X, ref double Y)
		{
			if (ADRAW.snap_unit > 0.0)
			{
				MODULE1.Snap1(ref X, ADRAW.xcent);
				MODULE1.Snap1(ref Y, ADRAW.ycent);
			}
		}
        /// <summary>
        /// Rounds the offset from xc to the nearest multiple of snap_unit, working on its magnitude
        /// so that both sides of xc behave the same. Example with unit 0.5 and xc 10: 11.3 gives
        /// offset 1.3, then 2.6, rounded to 3, so X is 11.5. And 8.7 gives 8.5.
        /// </summary>
        public static void Snap1(ref double X, double xc)
		{
			double dd = X - xc;
			if (dd < 0.0)
			{
				dd = -dd;
				// Convert.ToInt32 rounds halves to even, so an offset of exactly 2.5 units snaps
				// to 2 units, not 3.
				dd = Convert.ToInt32(dd / ADRAW.snap_unit) * ADRAW.snap_unit;
				dd = -dd;
			}
			else
			{
				dd = Convert.ToInt32(dd / ADRAW.snap_unit) * ADRAW.snap_unit;
			}
			X = dd + xc;
        }
		/// <summary>
		/// Sorts olist[1..nlist] in place, ascending by where each arrow meets obj: Position1 if
		/// its Obj1 is obj, else Position2. Example with positions 0.6, 0.2, 0.4: k=1 swaps in 0.2;
		/// k=2 swaps 0.6 and 0.4, giving 0.2, 0.4, 0.6.
		/// </summary>
		public static void Sort_arrows_on_a_side(int obj, int[] olist, int nlist)
		{
			int k;
			for (k = 1; k < nlist; k = checked(k + 1))
			{
				int anchor_index = olist[k];
				PDElement anchor_object = ADRAW.qq[anchor_index];
				double anchor_value = anchor_object.Obj1 == obj ? anchor_object.Position1 : anchor_object.Position2;
				int j;
				for (j = checked(k + 1); j <= nlist; j = checked(j + 1))
				{
					int other_index = olist[j];
					PDElement other_object = ADRAW.qq[other_index];
					double other_value = other_object.Obj1 == obj ? other_object.Position1 : other_object.Position2;
					// After a swap, anchor_value follows the new value at olist[k], so later j
					// values are compared against the current minimum.
					if (anchor_value > other_value)
					{
						int temp_index = olist[k];
						olist[k] = olist[j];
						olist[j] = temp_index;
						temp_index = anchor_index;
						anchor_index = other_index;
						other_index = temp_index;
						double temp_value = anchor_value;
						anchor_value = other_value;
						other_value = temp_value;
					}
				}
			}
		}
		/// <summary>
		/// Stores the current group first. Unless groups are kept distinct, it then copies the
		/// layout in qq into every other group, each group keeping its own values. Finally, in
		/// path-diagram view, values flagged for all groups are copied from the starting group to
		/// the others.
		/// </summary>
		public static void Stow_current_group()
		{
			Stow_current_group1();
			if (ADRAW.InterfacePropertiesForm.DistinctCheck.CheckState == CheckState.Checked)
			{
				return;
			}
			// k keeps the starting group, because gCurrentGroup is used as the loop variable.
			int k = ADRAW.gCurrentGroup;
			ADRAW.gCurrentGroup = 1;
			for (;ADRAW.gCurrentGroup <= CPublicVariables.dbGraphics.ngroups; ADRAW.gCurrentGroup = checked(ADRAW.gCurrentGroup + 1))
			{
				if (!(ADRAW.gCurrentGroup == k))
				{
					int i = 1;
					for (;i <= ADRAW.NObjects; i = checked(i + 1))
					{
						PDElement ii = ADRAW.qq[i];
						// xTag is read as an index into group g's stored objects. A tag of 0, or
						// one beyond that group's object count, blanks the values.
						int j = ii.xTag;
						if (j > 0 && !(j > CPublicVariables.dbGraphics.ag[ADRAW.gCurrentGroup].NObjects))
						{
							ii.Value1 = ADRAW.ag_objects[ADRAW.gCurrentGroup][j].Value1;
							ii.Value2 = ADRAW.ag_objects[ADRAW.gCurrentGroup][j].Value2;
                            if (ii.o_type == Pd.PDElementType.o_type_title)
                            {
                                ii.NameOrCaption = ADRAW.ag_objects[ADRAW.gCurrentGroup][j].NameOrCaption;
                            }
                        }
						else
						{
							ii.Value1 = "";
							ii.Value2 = "";
						}
					}
					// Stores the qq layout, now carrying group g's values, as group g.
					Stow_current_group1();
				}
			}
			// At this point the loop has left gCurrentGroup one past the last group;
			// SetCurrentGroupFromListbox sets it again at the end.
			for (int i = 1; i <= ADRAW.NObjects; i = checked(i + 1))
			{
				PDElement ii2 = ADRAW.ag_objects[k][i];
				if (ii2.Value_Allgroups && ADRAW.mf_wpf.IsPathDiagramView())
				{
					for (int j = 1; j <= CPublicVariables.dbGraphics.ngroups; j = checked(j + 1))
					{
						if (!(j == ADRAW.gCurrentGroup))
						{
							ADRAW.ag_objects[j][i].Value1 = ii2.Value1;
							ADRAW.ag_objects[j][i].Value2 = ii2.Value2;
						}
					}
				}
			}
			Module1d.SetCurrentGroupFromListbox();
		}
		/// <summary>
		/// Replaces the current group's stored objects with new PDElements loaded from qq by
		/// OpEquals, with their UI references cleared, and updates the dirty flags. When a model is
		/// current, qq's Value1/Value2 are swapped for the stored ones first and put back
		/// afterwards. The group therefore keeps its earlier values, and value differences never
		/// reach Compare.
		/// </summary>
		public static void Stow_current_group1()
		{
			string[] P = null;
			string[] Q = null;
			if (ADRAW.gCurrentModel > 0)
			{
				P = new string[checked(ADRAW.NObjects + 1)];
				Q = new string[checked(ADRAW.NObjects + 1)];
				for (int i = 1; i <= ADRAW.NObjects; i = checked(i + 1))
				{
					PDElement ii = ADRAW.qq[i];
					P[i] = ii.Value1;
					Q[i] = ii.Value2;
					ii.Value1 = ADRAW.ag_objects[ADRAW.gCurrentGroup][i].Value1;
					ii.Value2 = ADRAW.ag_objects[ADRAW.gCurrentGroup][i].Value2;
				}
			}
			// A change in object count is marked dirty at level 3 without comparing individual
			// objects.
			if (!(CPublicVariables.dbGraphics.ag[ADRAW.gCurrentGroup].NObjects == ADRAW.NObjects))
			{
				Module1d.Make_dirty(3);
			}
			// Compares objects unless all three dirty flags are already at least 3. The loop stops
			// early once all three are exactly 3, since no further comparison can raise them.
			if (!(Dirty.dirty_flag_amw >= 3 && Dirty.dirty_flag_amo >= 3) || Dirty.dirty_flag_amp < 3)
			{
				for (int i = 1; i <= ADRAW.NObjects; i = checked(i + 1))
				{
					PDElement ii2 = ADRAW.ag_objects[ADRAW.gCurrentGroup][i];
					Module1d.Make_dirty(ii2.Compare(ADRAW.qq[i]));
					if (Dirty.dirty_flag_amw == 3 && Dirty.dirty_flag_amo == 3 && Dirty.dirty_flag_amp == 3)
					{
						break;
					}
				}
			}
			EmptyCollection(ADRAW.ag_objects[ADRAW.gCurrentGroup]);
			for (int i = 1; i <= ADRAW.NObjects; i = checked(i + 1))
			{
				PDElement ii3 = new PDElement();
				ii3.OpEquals(ADRAW.qq[i]);
				ii3.UIPicture = null;
				ii3.UINameOrLabel = null;
				ii3.UIParameters = null;
				ADRAW.ag_objects[ADRAW.gCurrentGroup].Add(ii3);
			}
			CPublicVariables.dbGraphics.ag[ADRAW.gCurrentGroup].NObjects = ADRAW.NObjects;
			if (ADRAW.gCurrentModel > 0)
			{
				for (int i = 1; i <= ADRAW.NObjects; i = checked(i + 1))
				{
					ADRAW.qq[i].Value1 = P[i];
					ADRAW.qq[i].Value2 = Q[i];
				}
			}
        }
		/// <summary>
		/// Removes item 1 Count times, which empties a 1-based collection; an empty collection is
		/// left as it is.
		/// </summary>
		public static void EmptyCollection(PDElementCollection C)
		{
			int j = C.Count;
			for (int i = 1; i <= j; i = checked(i + 1))
			{
				C.Remove(1);
			}
        }
        /// <summary>
        /// Prettifies obj. In smart mode, when obj is an ellipse that Classify_Objects marks as
        /// latent, it also prettifies every object recorded as that latent's unique term or
        /// indicator.
        /// </summary>
        public static void Super_mouseup_prettify(int obj)
		{
			Module1d.Mouseup_prettify(obj);
			if (ADRAW.be_smart)
			{
                if (ADRAW.qq[obj].o_type == Pd.PDElementType.o_type_ellipse)
				{
					Module1b.Classify_Objects(0);
					if (ADRAW.md[obj].latent != 0)
					{
						for (int i = 1; i <= ADRAW.NObjects; i = checked(i + 1))
						{
							if (ADRAW.md[i].unique_for_latent == obj || ADRAW.md[i].indicator_for_latent == obj)
							{
								Module1d.Mouseup_prettify(i);
							}
						}
					}
				}
			}
        }
		/// <summary>
		/// Starts the designated list with the highlighted object and sets super_selected in md on
		/// related objects according to the last command. For an indicator or a unique term, it
		/// also sets reflectx/reflecty. These are the matching objects' offsets divided by o's
		/// offset, so mirrored structures move together.
		/// </summary>
		public static void Super_select()
		{
			int o = ADRAW.highlighted_object;
			if (o == 0)
			{
				return;
			}
			// Classify_Objects refreshes md before the latent, indicator and unique links are
			// read.
			Module1b.Classify_Objects(0);
			ADRAW.n_designated = 1;
			ADRAW.designated_list[1] = o;
			if (ADRAW.md[o].latent != 0)
			{
				if (ADRAW.p_lastb == ADRAW.Cmd.Move || ADRAW.p_lastb == ADRAW.Cmd.Copy)
				{
					int i = 1;
					for (;i <= ADRAW.NObjects; i = checked(i + 1))
					{
						if (ADRAW.md[i].unique_for_latent == o)
						{
							ADRAW.md[i].super_selected = true;
						}
						else if (ADRAW.md[i].indicator_for_latent == o)
						{
							ADRAW.md[i].super_selected = true;
						}
					}
				}
				else if (ADRAW.p_lastb == ADRAW.Cmd.Shape)
				{
					int i = 1;
					for (;i <= ADRAW.NObjects; i = checked(i + 1))
					{
						if (ADRAW.md[i].latent > 0)
						{
							if (ADRAW.qq[i].IsSelected)
							{
								if (i != o)
								{
									ADRAW.md[i].super_selected = true;
								}
							}
						}
					}
				}
			}
			else if (ADRAW.md[o].indicator_for_latent > 0 && (ADRAW.p_lastb == ADRAW.Cmd.Move || ADRAW.p_lastb == ADRAW.Cmd.Shape))
			{
				// j is o's latent. p, q are the latent's extent, and x, y are o's offset from it.
				int j = ADRAW.md[o].indicator_for_latent;
				double p = ADRAW.qq[j].TermX - ADRAW.qq[j].OriginX;
				double q = ADRAW.qq[j].TermY - ADRAW.qq[j].OriginY;
				double x = ADRAW.qq[o].OriginX - ADRAW.qq[j].OriginX;
				double y = ADRAW.qq[o].OriginY - ADRAW.qq[j].OriginY;
				// f and g flag offsets below 0.001 on an axis. Those axes get a factor of 0, which
				// also keeps the divisions below from dividing by zero.
				bool f = Math.Abs(x) < 0.001;
				bool g = Math.Abs(y) < 0.001;
				if (f)
				{
					ADRAW.md[o].reflectx = 0.0;
				}
				if (g)
				{
					ADRAW.md[o].reflecty = 0.0;
				}
				int i = 1;
				for (;i <= ADRAW.NObjects; i = checked(i + 1))
				{
					if (ADRAW.md[i].latent != 0)
					{
						// Latents matching j within tolerance 0.001 have their indicators scaled.
						// Example: o lies 2 units right of j and an indicator lies 2 left of its
						// latent, so reflectx is −2 / 2 = −1.
						bool h = Module1d.Latent_variables_are_matched(false, i, j, p, q, 0.001);
						if (h)
						{
							int k = 1;
							for (;k <= ADRAW.NObjects; k = checked(k + 1))
							{
								if (ADRAW.md[k].indicator_for_latent == i)
								{
									if (k != o)
									{
										ADRAW.md[k].super_selected = true;
										if (f)
										{
											ADRAW.md[k].reflectx = 0.0;
										}
										else
										{
											ADRAW.md[k].reflectx = (ADRAW.qq[k].OriginX - ADRAW.qq[i].OriginX) / x;
										}
										if (g)
										{
											ADRAW.md[k].reflecty = 0.0;
										}
										else
										{
											ADRAW.md[k].reflecty = (ADRAW.qq[k].OriginY - ADRAW.qq[i].OriginY) / y;
										}
									}
								}
								else if (ADRAW.md[k].unique_for_latent == i)
								{
									ADRAW.md[k].super_selected = true;
									// A unique term takes the factors already stored for the
									// variable it is attached to.
									ADRAW.md[k].reflectx = ADRAW.md[ADRAW.md[k].unique_for_variable].reflectx;
									ADRAW.md[k].reflecty = ADRAW.md[ADRAW.md[k].unique_for_variable].reflecty;
								}
							}
						}
					}
				}
			}
			else if (ADRAW.md[o].unique_for_latent > 0 && ADRAW.p_lastb != ADRAW.Cmd.Copy)
			{
				// i is o's latent and j is the variable o is attached to. x, y are o's offset to
				// that variable and are used as the divisor for each matching unique term's own
				// offset.
				int i = ADRAW.md[o].unique_for_latent;
				double p = ADRAW.qq[i].TermX - ADRAW.qq[i].OriginX;
				double q = ADRAW.qq[i].TermY - ADRAW.qq[i].OriginY;
				int j = ADRAW.md[o].unique_for_variable;
				double x = ADRAW.qq[j].OriginX - ADRAW.qq[o].OriginX;
				double y = ADRAW.qq[j].OriginY - ADRAW.qq[o].OriginY;
				bool f = Math.Abs(x) < 0.001;
				bool g = Math.Abs(y) < 0.001;
				if (f)
				{
					ADRAW.md[o].reflectx = 0.0;
				}
				if (g)
				{
					ADRAW.md[o].reflecty = 0.0;
				}
				for (int k = 1; k <= ADRAW.NObjects; k = checked(k + 1))
				{
					if (ADRAW.md[k].latent != 0)
					{
						bool h = Module1d.Latent_variables_are_matched(false, k, i, p, q, 0.001);
						if (h)
						{
							int l = 1;
							for (;l <= ADRAW.NObjects; l = checked(l + 1))
							{
								if (ADRAW.md[l].unique_for_latent == k)
								{
									if (l != o)
									{
										ADRAW.md[l].super_selected = true;
									}
									// j is reused here for each unique term's own variable. An
									// axis where that term's offset is under 0.001 gets factor 0.
									// For o itself the factors come out as 1.
									j = ADRAW.md[l].unique_for_variable;
									if (Math.Abs(ADRAW.qq[j].OriginX - ADRAW.qq[l].OriginX) < 0.001)
									{
										ADRAW.md[l].reflectx = 0.0;
										if (g)
										{
											ADRAW.md[l].reflecty = 0.0;
										}
										else
										{
											ADRAW.md[l].reflecty = (ADRAW.qq[j].OriginY - ADRAW.qq[l].OriginY) / y;
										}
									}
									else if (Math.Abs(ADRAW.qq[j].OriginY - ADRAW.qq[l].OriginY) < 0.001)
									{
										if (f)
										{
											ADRAW.md[l].reflectx = 0.0;
										}
										else
										{
											ADRAW.md[l].reflectx = (ADRAW.qq[j].OriginX - ADRAW.qq[l].OriginX) / x;
										}
										ADRAW.md[l].reflecty = 0.0;
									}
									else
									{
										if (f)
										{
											ADRAW.md[l].reflectx = 0.0;
										}
										else
										{
											ADRAW.md[l].reflectx = (ADRAW.qq[j].OriginX - ADRAW.qq[l].OriginX) / x;
										}
										if (g)
										{
											ADRAW.md[l].reflecty = 0.0;
										}
										else
										{
											ADRAW.md[l].reflecty = (ADRAW.qq[j].OriginY - ADRAW.qq[l].OriginY) / y;
										}
									}
								}
							}
						}
					}
				}
			}
			// Moving or copying an object also carries the objects whose unique_for_variable
			// points at it.
			if (ADRAW.p_lastb == ADRAW.Cmd.Move || ADRAW.p_lastb == ADRAW.Cmd.Copy)
			{
				for (int i = 1; i <= ADRAW.NObjects; i = checked(i + 1))
				{
					if (ADRAW.md[i].unique_for_variable == o)
					{
						ADRAW.md[i].super_selected = true;
					}
				}
			}
		}
        /// <summary>
        /// Picks the designated objects. If any object is selected, the selected objects of the
        /// given types are used. If not, a highlighted object with a link brings in all objects of
        /// those types sharing the link. An unlinked highlight designates itself, and with nothing
        /// highlighted the list is empty. NObjects plus the count is then passed to Module1e.Need.
        /// </summary>
        public static void Survey(Pd.PDElementType Lo_type)
		{
            if (MODULE2.Some_objects_selected())
            {
                Survey_selected(Lo_type);
                Module1d.Make_select_smarter();
            }
            else if (ADRAW.highlighted_object > 0)
            {
                if (ADRAW.qq[ADRAW.highlighted_object].Link > 0)
                {
                    Survey_linked(Lo_type);
                    Module1d.Make_select_smarter();
                }
                else
                {
                    ADRAW.n_designated = 1;
                    ADRAW.designated_list[1] = ADRAW.highlighted_object;
                }
            }
            else
            {
                ADRAW.n_designated = 0;
            }

			Module1e.Need(0, checked(ADRAW.NObjects + ADRAW.n_designated));
		}
		/// <summary>
		/// With no highlight the list is empty; with Link 0 it holds only the highlighted object.
		/// Otherwise it holds every object whose type shares a bit with Lo_type and whose Link
		/// equals the highlight's.
		/// </summary>
		public static void Survey_linked(Pd.PDElementType Lo_type)
		{
			int o = ADRAW.highlighted_object;
			if (o == 0)
			{
				ADRAW.n_designated = 0;
				return;
			}
			int i = ADRAW.qq[o].Link;
			if (i == 0)
			{
				ADRAW.designated_list[1] = o;
				ADRAW.n_designated = 1;
				return;
			}
			ADRAW.n_designated = 0;
			for (int j = 1; j <= ADRAW.NObjects; j = checked(j + 1))
			{
                // Types are tested as bit flags, so a mask combining several types matches any of
                // them.
                if ((ADRAW.qq[j].o_type & Lo_type) != 0)
				{
					if (ADRAW.qq[j].Link == i)
					{
						ADRAW.n_designated = checked(ADRAW.n_designated + 1);
						ADRAW.designated_list[ADRAW.n_designated] = j;
					}
				}
			}
		}
		/// <summary>
		/// A highlighted object that is not selected is designated alone, even when other objects
		/// are selected.
		/// </summary>
		public static void Survey_selected(Pd.PDElementType Lo_type)
		{
			int o = ADRAW.highlighted_object;
			if (o == 0)
			{
				ADRAW.n_designated = 0;
				return;
			}
			if (!ADRAW.qq[o].IsSelected)
			{
				ADRAW.designated_list[1] = o;
				ADRAW.n_designated = 1;
				return;
			}
			ADRAW.n_designated = 0;
			for (int j = 1; j <= ADRAW.NObjects; j = checked(j + 1))
			{
                if ((ADRAW.qq[j].o_type & Lo_type) != 0)
				{
					if (ADRAW.qq[j].IsSelected)
					{
						ADRAW.n_designated = checked(ADRAW.n_designated + 1);
						ADRAW.designated_list[ADRAW.n_designated] = j;
					}
				}
			}
        }
		/// <summary>
		/// Returns true at the first character outside a–z, A–Z and codes 192–255, so "Abc1" fails
		/// at '1' and digits, spaces and underscores all fail. An empty string returns false.
		/// </summary>
		public static bool Symbol_check_fails(string S, string EMessage)
		{
			int L = S.Length;
			for (int i = 1; i <= L; i = checked(i + 1))
			{
				// Asc reads the first character of the substring starting at i − 1, so this is the
				// code of the i-th character.
				int KChar = Microsoft.VisualBasic.Strings.Asc(S.Substring(checked(i - 1)));
				if (KChar >= Microsoft.VisualBasic.Strings.Asc("a") && KChar <= Microsoft.VisualBasic.Strings.Asc("z"))
				{
				}
				else if (KChar >= Microsoft.VisualBasic.Strings.Asc("A") && KChar <= Microsoft.VisualBasic.Strings.Asc("Z"))
				{
				}
                else if (KChar >= 192 && KChar <= 255)
                {
                }
                else
				{
					return true;
				}
			}
			return false;
		}
		/// <summary>
		/// Only codes 37, 38 and 39 show a message, with %1 replaced by ptext; any other code shows
		/// nothing.
		/// </summary>
		public static void Symbol_errmessage(string ptext, int ecode)
		{
			switch (ecode)
			{
			case 37:
                    System.Windows.Forms.MessageBox.Show(ClassLibrary1.Rr.XrMacro("102_The string, \"%1\", is too long.", ptext));
				break;
			case 38:
                    System.Windows.Forms.MessageBox.Show(ClassLibrary1.Rr.XrMacro("100_\"%1\" is neither a valid symbol nor a valid number.", ptext));
				break;
			case 39:
                    System.Windows.Forms.MessageBox.Show(ClassLibrary1.Rr.XrMacro("101_The string, \"%1\", contains an invalid character.", ptext));
				break;
			}
        }
        /// <summary>
        /// The invariant culture always gives '.' as the decimal point, so 2.5 becomes "2.5" in
        /// every locale.
        /// </summary>
        public static string TrString(double X)
		{
			return X.ToString(System.Globalization.CultureInfo.InvariantCulture).Trim();
		}
        public static string TrInteger(int K)
        {
            return Convert.ToString(K.ToString()).Trim(' ');
        }
        /// <summary>
        /// Sizes below 1 become 3, so 0.5 gives 3 while 1 stays 1.
        /// </summary>
        public static float Ttfloor(float FontSize)
        {
            return FontSize < 1 ? 3 : FontSize;
        }
        /// <summary>
        /// Restores the snapshot in slot n_justsaved, then steps n_done and n_justsaved back and
        /// raises n_undone. With no undoable snapshot it only shows a message, which tells whether
        /// earlier undos used them up.
        /// </summary>
        public static void Undo_doit()
        {
            if (ADRAW.n_done == 0)
            {
                if (ADRAW.n_undone > 0)
                {
                    ClassLibrary1.Rr.XrWinformsMessageBox("103_Can't undo any further.");
                }
                else
                {
                    ClassLibrary1.Rr.XrWinformsMessageBox("104_There is nothing to undo.");
                }
                return;
            }

            // The first undo after edits saves the live drawing, then steps the counters back so
            // that snapshot is not itself undone. Example: n_done=3, n_justsaved=3; SaveDo gives
            // 4/4, the step back gives 3/3, slot 3 is restored, and the counters end at 2/2 with
            // n_undone 1. When n_done is already 5, SaveDo does not raise it, so the live snapshot
            // takes the oldest slot.
            if (ADRAW.n_undone == 0)
            {
                SaveDo();
                ADRAW.n_done = checked(ADRAW.n_done - 1);
                ADRAW.n_justsaved = checked(ADRAW.n_justsaved - 1);
                if (ADRAW.n_justsaved == 0)
                {
                    ADRAW.n_justsaved = 5;
                }
            }

            // The drawing is rebuilt from new elements: their UI references are zeroed and new UI
            // is built before they are added to Objects. UpdateQQ runs once all of them are in.
            ADRAW.NObjects = ADRAW.undo_data[ADRAW.n_justsaved].NObjects;
            Module1e.MakeFormerlyHOValid();
            MODULE2.ClearObjectsAndCanvas();
            int i = 1;
            for (;i <= ADRAW.NObjects; i = checked(i + 1))
            {
                PDElement pde = new PDElement();
                pde.OpEquals(ADRAW.Undo[ADRAW.n_justsaved][i]);
                pde.IsHighlighted = false;
                pde.ZeroTheVisualRepresentationReferences();
                pde.AddUI();
                pde.UpdateUI();
                MODULE1.ObjectsAdd(pde);
            }
            MPicturePD.UnHighlightHighlightedObject();
            Module1d.UpdateQQ();
            ADRAW.n_done = checked(ADRAW.n_done - 1);
            ADRAW.n_justsaved = checked(ADRAW.n_justsaved - 1);
            // Moving back from slot 1 wraps to slot 5.
            if (ADRAW.n_justsaved == 0)
            {
                ADRAW.n_justsaved = 5;
            }
            ADRAW.n_undone = checked(ADRAW.n_undone + 1);
            MODULE2.Enable_undo();
            MODULE2.Enable_redo();
            MODULE2.CheckAnyObjects();
            ADRAW.mf_wpf.CopyPathDiagramToAlternateView();
        }
		/// <summary>
		/// Swaps endpoint positions on obj between pairs of covariance arrows whose lines cross,
		/// and repeats whole passes until a pass swaps nothing. Scanning stops at the first item
		/// that is not a covariance. The end on obj is Position1 when Obj1 is obj, otherwise
		/// Position2. That end's coordinates are passed to Crossed_covar first.
		/// </summary>
		public static void Untangle_covar(int obj, int[] olist, int nlist)
		{
			double x1 = 0.0;
			double y1 = 0.0;
			double x2 = 0.0;
			double y2 = 0.0;
			double x3 = 0.0;
			double y3 = 0.0;
			double x4 = 0.0;
			double y4 = 0.0;
			bool b;
			do
			{
				b = false;
				for (int i = 1; i < nlist; i = checked(i + 1))
				{
					PDElement anchor = ADRAW.qq[olist[i]];
					if (!(anchor.o_type == Pd.PDElementType.o_type_covar))
					{
						break;
					}
					ADRAW.qq[anchor.Obj1].Vposition_to_coordinates(anchor.Position1, ref x1, ref y1);
					ADRAW.qq[anchor.Obj2].Vposition_to_coordinates(anchor.Position2, ref x2, ref y2);
					for (int j = checked(i + 1); j <= nlist; j = checked(j + 1))
					{
						PDElement other = ADRAW.qq[olist[j]];
						if (!(other.o_type == Pd.PDElementType.o_type_covar))
						{
							break;
						}
						ADRAW.qq[other.Obj1].Vposition_to_coordinates(other.Position1, ref x3, ref y3);
						ADRAW.qq[other.Obj2].Vposition_to_coordinates(other.Position2, ref x4, ref y4);
						if (obj == anchor.Obj1)
						{
							if (obj == other.Obj1)
							{
								if (Module1b.Crossed_covar(x1, y1, x2, y2, x3, y3, x4, y4))
								{
									double temp = anchor.Position1;
									anchor.Position1 = other.Position1;
									other.Position1 = temp;
									b = true;
								}
							}
							else
							{
								if (Module1b.Crossed_covar(x1, y1, x2, y2, x4, y4, x3, y3))
								{
									double temp = anchor.Position1;
									anchor.Position1 = other.Position2;
									other.Position2 = temp;
									b = true;
								}
							}
						}
						else
						{
							if (obj == other.Obj1)
							{
								if (Module1b.Crossed_covar(x2, y2, x1, y1, x3, y3, x4, y4))
								{
									double temp = anchor.Position2;
									anchor.Position2 = other.Position1;
									other.Position1 = temp;
									b = true;
								}
							}
							else
							{
								if (Module1b.Crossed_covar(x2, y2, x1, y1, x4, y4, x3, y3))
								{
									double temp = anchor.Position2;
									anchor.Position2 = other.Position2;
									other.Position2 = temp;
									b = true;
								}
							}
						}
					}
				}
			} while (b);
		}
		/// <summary>
		/// Path version of Untangle_covar. It makes a single pass with no repeat and swaps the ends
		/// on obj when Module1d.Intersect reports that two path lines cross. Scanning stops at the
		/// first item that is not a path.
		/// </summary>
		public static void Untangle_path(int obj, int[] olist, int nlist)
		{
			double x1 = 0.0;
			double y1 = 0.0;
			double x2 = 0.0;
			double y2 = 0.0;
			double x3 = 0.0;
			double y3 = 0.0;
			double x4 = 0.0;
			double y4 = 0.0;
			for (int i = 1; i < nlist; i = checked(i + 1))
			{
				PDElement anchor = ADRAW.qq[olist[i]];
				if (!(anchor.o_type == Pd.PDElementType.o_type_path))
				{
					break;
				}
				ADRAW.qq[anchor.Obj1].Vposition_to_coordinates(anchor.Position1, ref x1, ref y1);
				ADRAW.qq[anchor.Obj2].Vposition_to_coordinates(anchor.Position2, ref x2, ref y2);
				for (int j = checked(i + 1); j <= nlist; j = checked(j + 1))
				{
					PDElement other = ADRAW.qq[olist[j]];
					if (!(other.o_type == Pd.PDElementType.o_type_path))
					{
						break;
					}
					ADRAW.qq[other.Obj1].Vposition_to_coordinates(other.Position1, ref x3, ref y3);
					ADRAW.qq[other.Obj2].Vposition_to_coordinates(other.Position2, ref x4, ref y4);
					if (Module1d.Intersect(ref x1, ref y1, ref x2, ref y2, ref x3, ref y3, ref x4, ref y4))
					{
						if (obj == anchor.Obj1)
						{
							if (obj == other.Obj1)
							{
								double temp = anchor.Position1;
								anchor.Position1 = other.Position1;
								other.Position1 = temp;
							}
							else
							{
								double temp = anchor.Position1;
								anchor.Position1 = other.Position2;
								other.Position2 = temp;
							}
						}
						else
						{
							if (obj == other.Obj1)
							{
								double temp = anchor.Position2;
								anchor.Position2 = other.Position1;
								other.Position1 = temp;
							}
							else
							{
								double temp = anchor.Position2;
								anchor.Position2 = other.Position2;
								other.Position2 = temp;
							}
						}
					}
				}
			}
		}
		public static int Valuetype(string X)
		{
			return ClassLibrary1.Conversions.Classify_string(X, 1);
		}
		public static void Wait_off()
		{
		}
		public static void Wait_on()
		{
		}
		/// <summary>
		/// When a model is current, it keeps qq's Value1/Value2 across the write and puts them back
		/// afterwards. After a write it reselects the starting group in the listbox. A cancel or
		/// error from Write_amw is returned at once, before either step; otherwise the result is
		/// BOC_OK.
		/// </summary>
		public static Module1b.ResultOkCancelError Write_amw_or_ami_wrap(int save_or_saveas, bool amw, bool Template)
		{
			string[] P = null;
			string[] Q = null;
			int k = ADRAW.gCurrentGroup;
			if (ADRAW.gCurrentModel > 0)
			{
				P = new string[checked(ADRAW.NObjects + 1)];
				Q = new string[checked(ADRAW.NObjects + 1)];
				for (int i = 1; i <= ADRAW.NObjects; i = checked(i + 1))
				{
					P[i] = ADRAW.qq[i].Value1;
					Q[i] = ADRAW.qq[i].Value2;
				}
			}
			if (amw)
			{
				Module1b.ResultOkCancelError Result = Module1c.Write_amw( save_or_saveas, Template);
				if (Result == Module1b.ResultOkCancelError.BOC_CANCEL || Result == Module1b.ResultOkCancelError.BOC_ERROR)
				{
					return Result;
				}
			}
			else
			{
				string previous_filename = LD.CDbfile.TheAmwFileName;
                LD.CDbfile.TheAmwFileName = ADRAW.project_name + ".amj";
				LD.CDbfile.TheAmwFileName = previous_filename;
			}
            // Group numbers start at 1 and listbox indexes at 0, hence k − 1.
            ADRAW.cmf.MFGroupList.SetSelectedIndex(checked(k - 1),false);
			Module1d.SetCurrentGroupFromListbox();
			if (ADRAW.gCurrentModel > 0)
			{
				for (int i = 1; i <= ADRAW.NObjects; i = checked(i + 1))
				{
					ADRAW.qq[i].Value1 = P[i];
					ADRAW.qq[i].Value2 = Q[i];
				}
			}
            return Module1b.ResultOkCancelError.BOC_OK;
        }

        /// <summary>
        /// Compares item text case-insensitively and returns the 1-based position, so a match at
        /// index 2 gives 3; 0 means no match.
        /// </summary>
        private static int ItemNumberFromListbox(CMyListBox LB, string S)
        {
            int Nitems = LB.ItemsCount();
            for (int i = 0; i < Nitems; i = checked(i + 1))
            {
                if (string.Equals(LB.ItemString(i), S, StringComparison.OrdinalIgnoreCase))
                {
                    return checked(i + 1);
                }
            }
            return 0;
        }
        public static int GroupNumberFromName(string GroupName)
        {
            return ItemNumberFromListbox(ADRAW.cmf.MFGroupList, GroupName);
        }

        /// <summary>
        /// Tries the text for GroupNumber, then each next number, until no listbox item has that
        /// name. The checked increment throws at int.MaxValue.
        /// </summary>
        public static string GroupNumberTextUnique(int GroupNumber)
        {
            int AttemptedGroupNumber = GroupNumber;
            while (true)
            {
                var Result = ClassLibrary1.Su.GroupNumberTextNonUnique(AttemptedGroupNumber);
                if (GroupNumberFromName(Result) == 0)
                {
                    return Result;
                }
                AttemptedGroupNumber = checked(AttemptedGroupNumber + 1);
            }
        }
        public static void ObjectsAdd(PDElement pde)
        {
            ADRAW.Objects.Add(pde);
        }
        #region "SearchableString"
        /// <summary>
        /// A single static cursor over one string, so only one text can be scanned at a time.
        /// Initialize must run before GetLine or Find.
        /// </summary>
        static class CSearchableString
        {
            static string theString;
            static int currentIndex;
            internal static void Initialize(string theString, int currentIndex)
            {
                CSearchableString.theString = theString;
                CSearchableString.currentIndex = currentIndex;
            }
            internal static string GetLine()
            {
                // Returns the text from the cursor to the next Environment.NewLine and moves past
                // it. Example: "ab\r\ncd" from 0 returns "ab" with the cursor at 4. With no
                // newline left, IndexOf gives −1 and Substring throws ArgumentOutOfRangeException.
                int newIndex = theString.IndexOf(Environment.NewLine, currentIndex);
                string ReturnThis = theString.Substring(currentIndex, newIndex - currentIndex);
                currentIndex = newIndex + Environment.NewLine.Length;
                return ReturnThis;
            }

            internal static bool Find(string target)
            {
                // Moves past the next line that equals the target; returns true if there is none

                int indexOfLine = theString.IndexOf(target + Environment.NewLine, currentIndex);
                if (indexOfLine == - 1)
                {
                    // Not found
                    currentIndex = 0;
                    // A miss moves the cursor back to the start of the text.
                    return true;
                }
                else
                {
                    // We found the target
                    currentIndex = indexOfLine + target.Length + Environment.NewLine.Length;
                    return false;
                }
            }
        }
        #endregion
        #region "Generic"
        /// <summary>
        /// Wraps the WPF window's handle in a NativeWindow so it can serve as the owner for the
        /// WinForms Show(owner) overload, which keeps the form above that window.
        /// </summary>
        internal static void Show_wf_over_wpf(System.Windows.Window aWindow, System.Windows.Forms.Form aForm)
        {
            System.Windows.Forms.NativeWindow window = new System.Windows.Forms.NativeWindow();
            window.AssignHandle(new System.Windows.Interop.WindowInteropHelper(aWindow).Handle);
            // Make sure we are in hidden mode before calling .Show()
            aForm.Visible = false;
            aForm.Show(window);
        }
        /// <summary>
        /// Calls Pd.DoEvents first, then shows aForm owned by the WPF main window.
        /// </summary>
        internal static void Show_wf_over_mainform(System.Windows.Forms.Form aForm)
        {
            Pd.DoEvents();
            Show_wf_over_wpf(ADRAW.mf_wpf, aForm);
        }
        #endregion
    }
}
