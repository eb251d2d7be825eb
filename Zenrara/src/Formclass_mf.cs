/*
 * Hosts the main diagram window's start-up, activation, keyboard handling, plug-in folder watching
 * and shutdown logic, while most shared state lives in static members of ADRAW, MODULE2 and
 * similar modules. The constructor builds the form and hands further setup to ADRAW.cmf. DoLoad
 * checks the licence, sets up an empty one-group drawing, opens the previous file or a new one,
 * and finally marks the form as loaded. DoActivated refreshes fonts, layout and undo/redo state on
 * activation. Closing can be vetoed by several checks before Formclass_mf_Closed unlocks the amw
 * file and writes settings back.
 */
using CyveTia;
using LD;
using LibraryColorAccess;
using System;
using System.IO;
using System.Windows;
using System.Windows.Forms;





namespace Zenrara
{
	internal class Formclass_mf : Form
	{
		/// <summary>
		/// Guard that makes SubscribeToEvents a one-time operation; once true, later calls return
		/// at once.
		/// </summary>
		private bool EventsSubscribed = false;
		public bool allowGrabFocus = true;

		private System.ComponentModel.IContainer components;


		public Formclass_mf()
			: base()
		{
			//This call is required by the Windows Form Designer.
			InitializeComponent();

			// Runs only after InitializeComponent has set the form's properties and wired its key
			// and help handlers.
			ADRAW.cmf.MoreInitialization();
			SubscribeToEvents();

		}

		/// <summary>
		/// Key code from the most recent KeyDown; KeyPress reads it to decide whether to swallow
		/// the typed character.
		/// </summary>
		private System.Windows.Forms.Keys prKeyCode;
		/// <summary>
		/// Set by DoLoad when opening the start-up file returns nonzero; when true, closing skips
		/// querying other forms and the script editor cleanup.
		/// </summary>
		public bool ErrorDuringLoad;

		//Form overrides dispose to clean up the component list.
        protected override void Dispose(bool Disposing)
			{
				if (Disposing) {
					// InitializeComponent does not create components, so it is only disposed when
					// something has assigned it.
					if ((components != null)) {
						components.Dispose();
					}
				}
				base.Dispose(Disposing);
			}

        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
			{
				System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Formclass_mf));
				SuspendLayout();
				//
				//Formclass_mf
				//
				AutoScaleBaseSize = new System.Drawing.Size(6, 16);
                BackColor = System.Drawing.SystemColors.Control;
				ClientSize = new System.Drawing.Size(988, 606);
				Cursor = System.Windows.Forms.Cursors.Default;
				Font = new System.Drawing.Font("Arial", 8.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
				ForeColor = System.Drawing.Color.Black;
				HelpButton = true;
				Icon =(System.Drawing.Icon) resources.GetObject("$this.Icon");
				KeyPreview = true;
				Location = new System.Drawing.Point(39, -59);
				Name = "formclass_mf";
				RightToLeft = System.Windows.Forms.RightToLeft.No;
				StartPosition = System.Windows.Forms.FormStartPosition.Manual;
				Tag = "/3410";
				Text = "Diagram";
                ResumeLayout(false);
                DoubleClick += Formclass_mf_DoubleClick;
                KeyDown += Formclass_mf_KeyDown;
                KeyUp += Formclass_mf_KeyUp;
                KeyPress += Formclass_mf_KeyPress;
                HelpRequested += Formclass_mf_HelpRequested;
			}

        private System.IO.FileSystemWatcher _PluginsWatcher = null;
        /// <summary>
        /// The setter detaches all four handlers from the previous watcher before attaching them to
        /// the new one, so swapping watchers leaves no old watcher raising events here and no
        /// handler attached twice; assigning null only detaches. Synchronized makes the setter lock
        /// on the form instance.
        /// </summary>
        internal System.IO.FileSystemWatcher PluginsWatcher
			{
				[System.Diagnostics.DebuggerNonUserCode]
				get { return _PluginsWatcher; }
				[System.Diagnostics.DebuggerNonUserCode]
				[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
				set
				{
					if (_PluginsWatcher != null) {
						_PluginsWatcher.Changed -= PluginsWatcher_Changed;
						_PluginsWatcher.Created -= PluginsWatcher_Created;
						_PluginsWatcher.Deleted -= PluginsWatcher_Deleted;
						_PluginsWatcher.Renamed -= PluginsWatcher_Renamed;
					}
					_PluginsWatcher = value;
					if (value != null) {
						_PluginsWatcher.Changed += PluginsWatcher_Changed;
						_PluginsWatcher.Created += PluginsWatcher_Created;
						_PluginsWatcher.Deleted += PluginsWatcher_Deleted;
						_PluginsWatcher.Renamed += PluginsWatcher_Renamed;
					}
				}
			}







		private void ToolBarInit()
		{

			MakeTooltips();

		}



        /// <summary>
        /// Only flips the guard flag; repeated calls return at once.
        /// </summary>
        void SubscribeToEvents()
        {
            if (EventsSubscribed)
                return;
            EventsSubscribed = true;
        }

        internal void DoActivated()
		{
			Module1b.SetFocusToSafePlace();
			MODULE2.EnableDisablePaste();
			try {
				// The configured font goes to the WPF file list first and then to every other
				// list, before layout and undo/redo state are refreshed.
				CConfig.ConfigZenrara.Afont.CopyToWpfControl(ADRAW.mf_wpf.ListboxAmwFiles);
				ADRAW.cmf.Wpf_CopyFontToAllLists();


				Module1b.RestoreSplitterLayout();
				MODULE2.CheckAnyObjects();
				MODULE2.Enable_undo();
				MODULE2.Enable_redo();

				// When saved settings disagree, the form is unloaded and the return skips the help
				// monitor; the finally block still closes the splash.
				if (ModSettingChangeDetect.SettingsInconsistent()) {
					MODULE2.FixupUnload(this);
					return;
				}


				if (ClassLibrary1.CConfig.Config.ShowResourceIDs) {
					// The help monitor is created once and reused on later activations.
					if (ADRAW.frmHelpMonitor == null) {
						ADRAW.frmHelpMonitor = new ClassLibrary1.Formclass_frmHelpMonitor();
					}
					ADRAW.frmHelpMonitor.Show(this);
				}

			} catch (System.Exception ex) {
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			} finally {
				// Runs on success, early return or exception, so the splash is closed on every
				// activation path.
				ADRAW.splash.Close();
			}

		}

		private void Formclass_mf_DoubleClick(System.Object eventSender, System.EventArgs eventArgs)
		{

			try {
				if (ADRAW.running_lab) {
					return;
				}

				// A double-click acts only in Select mode with a highlighted object (index above
				// 0), and is ignored while a lab run is active.
				if (ADRAW.p_lastb == ADRAW.Cmd.Select_c) {
					if (ADRAW.highlighted_object > 0) {
						MformCode.Select_cluster(ADRAW.highlighted_object);
					}
				}

			} catch (System.Exception ex) {
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}

		}

		private void Formclass_mf_KeyDown(System.Object eventSender, System.Windows.Forms.KeyEventArgs eventArgs)
		{
			try {
				// Plain F1 is kept away from MFKeyDown so KeyUp can treat it as a help request;
				// Shift+F1 and all other keys are forwarded. The key code is recorded either way.
				if (eventArgs.KeyCode == Keys.F1 && eventArgs.Modifiers == Keys.None) {
				} else {
					ADRAW.cmf.MFKeyDown(eventArgs.KeyCode, eventArgs.Modifiers);
				}
				prKeyCode = eventArgs.KeyCode;
			} catch (System.Exception ex) {
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}



		private bool UltraToolbarShowWhatsThis()
		{
			// Always false, so F1 on KeyUp always falls through to the context-help handler.
			return false;

		}

		private void Formclass_mf_KeyUp(System.Object eventSender, System.Windows.Forms.KeyEventArgs eventArgs)
		{
			try {
				// KeyData includes modifiers, so this matches F1 alone or Shift+F1 but not, say,
				// Ctrl+F1.
				if (eventArgs.KeyData == (Keys.F1 | Keys.Shift) || eventArgs.KeyData == Keys.F1) {
					if (UltraToolbarShowWhatsThis()) {
						eventArgs.Handled = true;
					} else {
						ClassLibrary1.HelpHelper.KeyUpHelpGEHandler(this, "ag-mf-", eventArgs);
					}

				}
			} catch (System.Exception ex) {
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}
		// written this way because Visual Basic is converted.
		private void Formclass_mf_KeyPress(System.Object eventSender, System.Windows.Forms.KeyPressEventArgs eventArgs)
		{
			// A NUL character, or any character while prKeyCode is still None (as before the first
			// KeyDown), ends as 0 and is marked handled, so it is not typed; other characters pass
			// through.
			int KeyAscii= Microsoft.VisualBasic.Strings.Asc(eventArgs.KeyChar);
			if (prKeyCode == Keys.None) {
				KeyAscii = 0;
			}

			if (KeyAscii == 0) {
				eventArgs.Handled = true;
			}
			return;
		}



		//Form_Load 
		internal void DoLoad()
		{
			try {
				int i = 0;
				// Nothing on the command line (model, data, plug-ins) is acted on without a licence: the
				// main window has not been shown yet, so the refusal ends the program here.
				if (LibraryColorAccess.CSpSecurity.LicenseIsGood(new OnDevelopmentMessages()) == false) {
					CSpSecurity.ShowMessage();
					Environment.Exit(0);
				}
				MODULE2.gContextHelper = new ClassLibrary1.CContextHelper();
				MODULE2.gContextHelper.SetParentWindow(Handle.ToInt32(), this);
				MODULE2.gContextHelper.GetContextIDs("ZenraraReference");
				System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
				CPrinter.SetSafeFace("Arial");
				ADRAW.mf_wpf.wpfListBoxRemark.AllowDrop = true;
				ADRAW.mf_wpf.ListboxAmwFiles.AllowDrop = true;
				ADRAW.cmf.MFmodelList.AllowDrop = true;
				ADRAW.cmf.MFGroupList.AllowDrop = true;
				ADRAW.cmf.MFstyleList.AllowDrop = true;

				ADRAW.be_smart = false;

				// Start-up directory with a trailing separator, captured before any file is
				// opened.
				ADRAW.original_curdir = ClassLibrary1.Su.Append_separator(System.IO.Directory.GetCurrentDirectory());

				XRegistry.RegistrySaveGetAll(false);

				// Pfile is cleared before Persist.Init runs.
				CConfig.ConfigZenrara.Pfile = "";
				Persist.Init();

				MODULE2.InitializeFormatConstants();
				MformCode.InitStylelist();
				TBox1Form.Button_setup();

				//Initialize form-level variables that are on every drawing

				if (i > 0) {
					Microsoft.VisualBasic.FileSystem.FileClose(i);
				}

				if (ADRAW.InterfacePropertiesForm == null) {
					ADRAW.InterfacePropertiesForm = new Formclass_InterfacePropertiesForm();
				}


				System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

				ADRAW.global_phi = .7853975;

				ADRAW.global_curvature = 0.25;


				ADRAW.highlighted_object = 0;


				// The drawing starts with no objects but room for two; md, tobjects,
				// designated_list and PreMoveState are all sized maxobjects + 1 = 3, giving
				// indices 0 to 2.
				ADRAW.NObjects = 0;
				ADRAW.maxobjects = 2;
				ADRAW.maxgroups = 1;


				// Group 1 is the current and only group; DbNeed(1) and the ag[ngroups] accesses
				// below rely on ngroups being 1 here.
				CPublicVariables.dbGraphics.ngroups = 1;

				ADRAW.gCurrentGroup = 1;
				CPublicVariables.dbGraphics.DbNeed(1);

				ADRAW.ag_objects.Add(new PDElementCollection());
				ADRAW.md = new ADRAW.Mdescription[ADRAW.maxobjects + 1];
				ADRAW.tobjects = new PDElement[ADRAW.maxobjects + 1];
				Module1e.CreateTobjectsAsNeeded();
				ADRAW.designated_list = new int[ADRAW.maxobjects + 1];
				ADRAW.PreMoveState = new ADRAW.PreMoveState_type[ADRAW.maxobjects + 1];
				CPublicVariables.dbGraphics.ag[CPublicVariables.dbGraphics.ngroups].NObjects = 0;
				CPublicVariables.dbGraphics.DbClearDbciAndDataDimensions(CPublicVariables.dbGraphics.ag[CPublicVariables.dbGraphics.ngroups]);

				DRAW1.Portland(false);

				Dirty.InitializeDirtyFlags();

				ADRAW.global_show_variable_names = true;
				ADRAW.global_show_parameter_names = true;
				ADRAW.global_show_arrow_heads = true;

				ClassLibrary1.Su.ClearAppDataOneTime();

				if (!ClassLibrary1.Su.OnDevelopmentMachine()) {
					Module1b.RestoreDefaultToolBar();
				}

				Wpf_Module2.GetFileHistory();

				// The watcher is created once; SynchronizingObject = this marshals its events onto
				// the form's UI thread, and an empty Filter watches every file in the plug-ins
				// folder. Events only start once EnableRaisingEvents is set below.
				if (PluginsWatcher == null) {
					PluginsWatcher = new System.IO.FileSystemWatcher();
					PluginsWatcher.SynchronizingObject = this;
					PluginsWatcher.Filter = "";
					PluginsWatcher.Path = ClassLibrary1.GetPaths.Plugins();
				}

				PluginsWatcher.EnableRaisingEvents = true;

				ADRAW.cmf.OpenMacrosDialogWithoutShowing();
				ModuleMacros.InitializeMacroCollection();

				// If plug-ins can't be used, code editing is turned off as well.
				if (CustomCode.TestCanDoPlugins())
				{
					CyveTia.CustomCode.MsgBoxIfDebugging("Can do plugins");
				}
				else
				{
					CyveTia.CustomCode.MsgBoxIfDebugging("Can't do plugins");
					CyveTia.CustomCode.DisallowCodeEditing();
				}

				ToolBarInit();

				if (ADRAW.AnalysisPropertiesForm == null) {
					ADRAW.AnalysisPropertiesForm = new Formclass_AnalysisPropertiesForm();
				}
				if (ADRAW.ObjectPropertiesForm == null) {
					ADRAW.ObjectPropertiesForm = new Formclass_ObjectPropertiesForm();
				}

				if (CustomCode.IsCodeEditingAllowed(false))
				{
					try
					{
					}
					catch (Exception unknownCaught)
					{

						System.Windows.Forms.MessageBox.Show("an exception");
						CustomCode.DisallowCodeEditing();
					}
				}
				// A new project is set up before the command line is parsed, and valueModel from
				// that parse is used further down.
				Module1e.New_project();

				CommandLineParser.Parse();

				// 129 slots, indices 0 to 128; the loop fills every slot with an empty string so
				// commands without a cursor name read as "" rather than null, then the named
				// commands get their cursor names.
				ADRAW.pbut_curse = new string[129];



				{
					int i_pbutcurse = 0;
					while (i_pbutcurse <= 128) {
						ADRAW.pbut_curse[i_pbutcurse] = "";
						i_pbutcurse = i_pbutcurse + 1;
					}
					ADRAW.curse_orig = "";

					ADRAW.curse_quest = "quest";
					ADRAW.curse_circle = "circle";
					ADRAW.curse_square = "square";

					ADRAW.curse_rectangle = "rect";
					ADRAW.curse_ellipse = "ellipse";

					ADRAW.pbut_curse[(int)ADRAW.Cmd.Rectangle_c] = ADRAW.curse_rectangle;
					ADRAW.pbut_curse[(int)ADRAW.Cmd.Ellipse_c] = ADRAW.curse_ellipse;

					ADRAW.pbut_curse[(int)ADRAW.Cmd.Path_c] = "path";
					ADRAW.pbut_curse[(int)ADRAW.Cmd.Covar_c] = "covar";
					ADRAW.pbut_curse[(int)ADRAW.Cmd.Erase_c] = "erase";
					ADRAW.pbut_curse[(int)ADRAW.Cmd.Actionbutton_c] = "title";
					ADRAW.pbut_curse[(int)ADRAW.Cmd.Extra_c] = "";
					ADRAW.pbut_curse[(int)ADRAW.Cmd.Magnify_c] = "magnify";


					ADRAW.pbut_curse[(int)ADRAW.Cmd.Truck_c] = "truck";
					ADRAW.pbut_curse[(int)ADRAW.Cmd.Copy_c] = "copy";
					ADRAW.pbut_curse[(int)ADRAW.Cmd.Scroll_c] = "scroll";
					ADRAW.pbut_curse[(int)ADRAW.Cmd.Shape_c] = "shape";
					ADRAW.pbut_curse[(int)ADRAW.Cmd.Movepoints_c] = "movep";
					ADRAW.pbut_curse[(int)ADRAW.Cmd.Hand_c] = "hand";
					ADRAW.pbut_curse[(int)ADRAW.Cmd.Magicwand_c] = "wand";
					ADRAW.pbut_curse[(int)ADRAW.Cmd.Rotate_c] = "rotate";
					ADRAW.pbut_curse[(int)ADRAW.Cmd.Reflect_c] = "reflect";
					ADRAW.pbut_curse[(int)ADRAW.Cmd.Declarelatent_c] = "latent";
					ADRAW.pbut_curse[(int)ADRAW.Cmd.Declareunique_c] = "unique";
					ADRAW.pbut_curse[(int)ADRAW.Cmd.Select_c] = "toggle";
				}

				// Normal, Maximized and Minimized all size and center the window the same way; any
				// other value leaves its position untouched.
				switch (ADRAW.prof_wdi_status) {
					case System.Windows.WindowState.Normal:
						{
							RememberScreenPosition();
							break;
						}
					case System.Windows.WindowState.Maximized:
						{
							RememberScreenPosition();
							break;
						}
					case System.Windows.WindowState.Minimized:
						{
							RememberScreenPosition();
							break;
						}
				}
				// The suppressor is disposed as soon as Globe.Initialize returns or throws.
				using (ResponseSuppressor recodeBlockSuppressor = new ResponseSuppressor())
				{
					Globe.Initialize();
				}

				Globe.CleanControlsInit(true);
				bool keepfileopen = true;

				// With no previous file a new drawing comes from the normal template; otherwise
				// the previous amw file is passed to Oldfile_NewfileIfError. A nonzero result from
				// either marks ErrorDuringLoad.
				if (string.IsNullOrEmpty(ADRAW.previous_filename)) {
					keepfileopen = Module1e.NewWithNormalTemplate() != 0;
				} else {
					keepfileopen = Module1e.Oldfile_NewfileIfError(ADRAW.previous_filename, "amw") != 0;
				}

				MODULE1.FillAmwFileList();
				if (keepfileopen) {
					this.ErrorDuringLoad = true;
				}

				// When no amw file ended up open and the command line named a model path that does
				// not exist yet, the drawing is saved under that path; an existing path is left
				// alone here.
				if (string.IsNullOrWhiteSpace(CDbfile.TheAmwFileName)) {
					if (!string.IsNullOrEmpty(CommandLineParser.valueModel)) {
						if (ClassLibrary1.Su.File_exists(CommandLineParser.valueModel)) {
						} else {
							MODULE1.FileSaveAs(CommandLineParser.valueModel);
						}
					}
				}
				System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

				// The loaded flags are set only after the start-up file and undo state exist, with
				// FormIsLoaded set last.
				ADRAW.mform_loaded = true;
				MODULE2.Enable_button(ADRAW.Cmd.Stop_c, false);
				Module1d.Init_undo();
				LocalizeControlsOnMF();
				if (ADRAW.ManageGroupsForm == null) {
					ADRAW.ManageGroupsForm = new Formclass_ManageGroupsForm();
				}
				if (ADRAW.ManageModelsForm == null) {
					ADRAW.ManageModelsForm = new Formclass_ManageModelsForm();
				}





				ClassLibrary1.CMFormLoadedInfo.FormIsLoaded = true;


			} catch (System.Exception ex) {
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}




		}

		/// <summary>
		/// Width and height come from the stored profile, clamped to at least 300 by 200; a stored
		/// 0 by 0 becomes 300 by 200 before centering.
		/// </summary>
		private void RememberScreenPosition()
		{
			ADRAW.mf_wpf.Left = 0;
			ADRAW.mf_wpf.Top = 0;
			ADRAW.mf_wpf.Width = ADRAW.prof_wdi_width;
			ADRAW.mf_wpf.Height = ADRAW.prof_wdi_height;
			ADRAW.mf_wpf.Width = Math.Max(ADRAW.mf_wpf.Width, 300);
			ADRAW.mf_wpf.Height = Math.Max(ADRAW.mf_wpf.Height, 200);
			CenterWindow();
		}

		private void CenterWindow()
		{
			// Example: on a 1920-wide screen a 988-wide window gets Left = 960 - 494 = 466.
			ADRAW.mf_wpf.Left = SystemParameters.PrimaryScreenWidth / 2 - ADRAW.mf_wpf.Width / 2;
			ADRAW.mf_wpf.Top = SystemParameters.PrimaryScreenHeight / 2 - ADRAW.mf_wpf.Height / 2;
		}

		private void LocalizeControlsOnMF()
		{
			ClassLibrary1.Rr.LocalizeControls(this);
		}

		private void Formclass_mf_HelpRequested(System.Object sender, System.Windows.Forms.HelpEventArgs hlpevent)
		{
			System.Windows.Forms.Control ctl = ((System.Windows.Forms.Control) sender);

		}

		#region FileSystemEvents

		/// <summary>
		/// Changes and creations rescan the plug-ins, then select the plug-in at the affected path.
		/// </summary>
		private void PluginsWatcher_Changed(System.Object sender, System.IO.FileSystemEventArgs e)
		{
			CPlugins.LookForchanges(e);
			CPlugins.SelectAvailablePluginByFileName(e.FullPath);

		}

		private void PluginsWatcher_Created(System.Object sender, System.IO.FileSystemEventArgs e)
		{
			CPlugins.LookForchanges(e);
			CPlugins.SelectAvailablePluginByFileName(e.FullPath);
		}

		private void PluginsWatcher_Deleted(System.Object sender, System.IO.FileSystemEventArgs e)
		{
			// A deleted file can't be selected, so only the rescan runs.
			CPlugins.LookForchanges(e);
		}

		private void PluginsWatcher_Renamed(System.Object sender, System.IO.RenamedEventArgs e)
		{
			CPlugins.LookForchanges(e);
			// e.FullPath is the path under the new name.
			CPlugins.SelectAvailablePluginByFileName(e.FullPath);
		}

		#endregion

		public void SetupMacroCategory()
		{

		}

		internal void Formclass_mf_Closing(System.ComponentModel.CancelEventArgs eventArgs)
		{
			if (ADRAW.mf_wpf.wpfSystemShutdownWasAttempted) {
				System.Diagnostics.Trace.WriteLine("Zenrara Graphics window is closing.");
			}

			try {

                // Closing is refused until the form has fully loaded.
                if (!ADRAW.IsMformFullyLoaded)
                {
					eventArgs.Cancel = true;
					return;
				}

				// Cancel is copied to a local because a property can't be passed by ref; any
				// QueryUnload handler can veto the close.
				bool cancel1 = eventArgs.Cancel;
				Pd.RaiseQueryUnload(ref cancel1);
				eventArgs.Cancel = cancel1;
				if (eventArgs.Cancel) {
					return;
				}

				// A disabled WPF window refuses to close.
				if (!ADRAW.mf_wpf.IsEnabled)
                {
					eventArgs.Cancel = true;
					return;
				}
				eventArgs.Cancel = false;

				// After a start-up file error the form closes without asking the other forms or
				// closing the script editor.
				if (this.ErrorDuringLoad) {
					eventArgs.Cancel = false;
					return;
				}
				Module1e.CloseDataViewFormIfOpen();
				bool cancel2 = eventArgs.Cancel;
				Globe.VariousForms_QueryUnload(ref cancel2);
				eventArgs.Cancel = cancel2;

				if (!eventArgs.Cancel) {
					// The script editor is closed and both references cleared only when nothing
					// cancelled and code editing is allowed.
					if (ScriptTest.TheScriptEditor != null) {
						if (CustomCode.IsCodeEditingAllowed(false))
						{
							if (ScriptTest.TheScriptEditor.TheForm != null) {
								ScriptTest.TheScriptEditor.TheForm.PrepareToClose();
								ScriptTest.TheScriptEditor.TheForm.Close();
								ScriptTest.TheScriptEditor.TheForm = null;
								ScriptTest.TheScriptEditor = null;
							}
						}
					}
				}

			} catch (System.Exception ex) {
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}

		}



        public void SimulateToolClick(string sToolName)
		{

		}

		public void MakeTooltips()
		{

		}

		public void ShowZenraraGraphicsHelp()
		{
			ClassLibrary1.Su.ShowHelpByFileName("index.html");
		}

		internal void Formclass_mf_Closed()
		{
			try {
				// Security shutdown and the amw unlock run before the settings are written.
				LibraryColorAccess.CSpSecurity.Shutdown();
				LD.CDbfile.UnlockAmw();

				if ((ClassLibrary1.LogWriter.frmLogging != null)) {
					ClassLibrary1.LogWriter.frmLogging.Close();
					ClassLibrary1.LogWriter.frmLogging = null;
				}

				// The settings go back to the configuration file that DoLoad read them from (the
				// Stan export reads its CmdStan folder there too).
				Persist.SaveAll();
				XRegistry.RegistrySaveGetAll(true);
				CConfig.WriteConfiguration();

			} catch (System.Exception ex) {
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			} finally {
				// Hides the output viewer whether or not saving succeeded.
				if (MODULE2.xOutputViewer != null) MODULE2.xOutputViewer.Hide();

			}
		}
    }
}
