/*
 * Handles the main window's lifecycle: first-time setup on Loaded, a refresh on each activation,
 * and a closing request passed on to ADRAW.mf. It also builds the canvas context menu from the
 * type of the highlighted diagram object, and keeps the status bar's estimand text and menu in
 * step with the user-function file path. A native message hook only sets flags: settings-changed
 * and shutdown-attempted. A one-second WinForms timer started at load acts on those flags later
 * and also checks the licence. Printing and preview go through one XPS scratch file and must run
 * in order: PrintPreviewBegin, then PrintCanvas1 one or more times, then PrintEnd.
 */
using SyleLia;
using CyveTia;
using LibraryColorAccess;
using Microsoft.VisualBasic;
using System;
using System.Diagnostics;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;

namespace Zenrara
{
	public partial class Wpf_Mform : Window
	{

		/// <summary>
		/// Every Control in the menu is collapsed first, separators included, so each opening
		/// starts from an empty menu and only the items chosen below become visible; menu entries
		/// that are not Controls are left untouched.
		/// </summary>
		private void Canvas1_ContextMenuOpening(object sender, ContextMenuEventArgs e)
		{
			foreach (object theItem in TheContextMenu.Items)
			{
				Control theControl = theItem as Control;
				if (theControl != null)
				{
					theControl.Visibility = Visibility.Collapsed;
				}
			}

			// The cast throws if the event source is not a UIElement. GetPde may return null, and
			// then nothing is highlighted here; the menu below is chosen from
			// ADRAW.highlighted_object, where 0 is treated as no object.
			UIElement theElement = (UIElement)e.Source;

			PDElement pde = DrawingCanvas.GetPde(theElement);
			if (pde != null)
				pde.IsHighlighted = true;

			// No highlighted object gives the canvas-wide commands: observed and unobserved
			// variable, title, loupe, scroll and the zoom commands.
			if (ADRAW.highlighted_object == 0)
			{
				ContextMenu_Cmd101_Observed.Visibility = Visibility.Visible;
				ContextMenu_cmd002_Unobserved.Visibility = Visibility.Visible;
				ContextMenu_Cmd006_Title.Visibility = Visibility.Visible;
				ContextMenu_Cmd025_Loupe.Visibility = Visibility.Visible;
				ContextMenu_Cmd030_Scroll.Visibility = Visibility.Visible;
				ContextMenu_Cmd008_Zoom.Visibility = Visibility.Visible;
				ContextMenu_Cmd031_ZoomIn.Visibility = Visibility.Visible;
				ContextMenu_Cmd032_ZoomOut.Visibility = Visibility.Visible;
				ContextMenu_Cmd033_ZoomPage.Visibility = Visibility.Visible;
				SeparatorAfterTitle.Visibility = Visibility.Visible;
			}
			else
			{
				// Covar is enabled only when the object is an exogenous variable. The flag is set
				// for every object type, but the item is made visible only for rectangles and
				// ellipses.
				ADRAW.ObjectPropertiesObject = ADRAW.highlighted_object;
				ContextMenu_Cmd004_Covar.IsEnabled = ADRAW.qq[ADRAW.highlighted_object].IsExogenousVariable();
				switch (ADRAW.qq[ADRAW.highlighted_object].o_type)
				{
					// Rectangles get the full variable set plus DataRecode, and use
					// SeparatorAfterDataRecode where ellipses use SeparatorAfterPropObject.
					case Pd.PDElementType.o_type_rect: // click on variable
						ContextMenu_Cmd085_PropObject.Visibility = Visibility.Visible;
						ContextMenu_Cmd112_DataRecode.Visibility = Visibility.Visible;
						ContextMenu_Cmd003_Arrow.Visibility = Visibility.Visible;
						ContextMenu_Cmd004_Covar.Visibility = Visibility.Visible;
						ContextMenu_Cmd005_Erase.Visibility = Visibility.Visible;
						ContextMenu_Cmd009_Move.Visibility = Visibility.Visible;
						ContextMenu_Cmd010_Copy.Visibility = Visibility.Visible;
						ContextMenu_Cmd023_MoveP.Visibility = Visibility.Visible;
						ContextMenu_Cmd024_CShape.Visibility = Visibility.Visible;
						ContextMenu_Cmd066_Pretty.Visibility = Visibility.Visible;
						ContextMenu_Cmd022_Toggle.Visibility = Visibility.Visible;
						SeparatorAfterDataRecode.Visibility = Visibility.Visible;
						SeparatorAfterCovar.Visibility = Visibility.Visible;
						break;
					case Pd.PDElementType.o_type_ellipse:
						// Latent ellipses add Toggle, Rotate and Reflect to the set that other
						// ellipses get.
						if (MODULE2.Is_latent_variable(ADRAW.highlighted_object))
						{
							ContextMenu_Cmd085_PropObject.Visibility = Visibility.Visible;
							ContextMenu_Cmd003_Arrow.Visibility = Visibility.Visible;
							ContextMenu_Cmd004_Covar.Visibility = Visibility.Visible;
							ContextMenu_Cmd005_Erase.Visibility = Visibility.Visible;
							ContextMenu_Cmd009_Move.Visibility = Visibility.Visible;
							ContextMenu_Cmd010_Copy.Visibility = Visibility.Visible;
							ContextMenu_Cmd023_MoveP.Visibility = Visibility.Visible;
							ContextMenu_Cmd024_CShape.Visibility = Visibility.Visible;
							ContextMenu_Cmd066_Pretty.Visibility = Visibility.Visible;
							ContextMenu_Cmd022_Toggle.Visibility = Visibility.Visible;
							ContextMenu_Cmd075_Rotate.Visibility = Visibility.Visible;
							ContextMenu_Cmd076_Reflect.Visibility = Visibility.Visible;
							SeparatorAfterPropObject.Visibility = Visibility.Visible;
							SeparatorAfterCovar.Visibility = Visibility.Visible;
						}
						else
						{
							ContextMenu_Cmd085_PropObject.Visibility = Visibility.Visible;
							ContextMenu_Cmd003_Arrow.Visibility = Visibility.Visible;
							ContextMenu_Cmd004_Covar.Visibility = Visibility.Visible;
							ContextMenu_Cmd005_Erase.Visibility = Visibility.Visible;
							ContextMenu_Cmd009_Move.Visibility = Visibility.Visible;
							ContextMenu_Cmd010_Copy.Visibility = Visibility.Visible;
							ContextMenu_Cmd023_MoveP.Visibility = Visibility.Visible;
							ContextMenu_Cmd024_CShape.Visibility = Visibility.Visible;
							ContextMenu_Cmd066_Pretty.Visibility = Visibility.Visible;
							SeparatorAfterPropObject.Visibility = Visibility.Visible;
							SeparatorAfterCovar.Visibility = Visibility.Visible;
						}
						break;
					// Paths get no Copy and no change-shape command; covariances below differ only
					// by adding CShape.
					case Pd.PDElementType.o_type_path: // path
						ContextMenu_Cmd085_PropObject.Visibility = Visibility.Visible;
						ContextMenu_Cmd005_Erase.Visibility = Visibility.Visible;
						ContextMenu_Cmd009_Move.Visibility = Visibility.Visible;
						ContextMenu_Cmd023_MoveP.Visibility = Visibility.Visible;
						SeparatorAfterPropObject.Visibility = Visibility.Visible;
						break;
					case Pd.PDElementType.o_type_covar: // covariance
						ContextMenu_Cmd085_PropObject.Visibility = Visibility.Visible;
						ContextMenu_Cmd005_Erase.Visibility = Visibility.Visible;
						ContextMenu_Cmd009_Move.Visibility = Visibility.Visible;
						ContextMenu_Cmd023_MoveP.Visibility = Visibility.Visible;
						ContextMenu_Cmd024_CShape.Visibility = Visibility.Visible;
						SeparatorAfterPropObject.Visibility = Visibility.Visible;
						break;
					// Titles allow Copy but not MoveP. Any object type not listed in this switch
					// ends with every menu item collapsed.
					case Pd.PDElementType.o_type_title: // title
						ContextMenu_Cmd085_PropObject.Visibility = Visibility.Visible;
						ContextMenu_Cmd005_Erase.Visibility = Visibility.Visible;
						ContextMenu_Cmd009_Move.Visibility = Visibility.Visible;
						ContextMenu_Cmd010_Copy.Visibility = Visibility.Visible;
						SeparatorAfterPropObject.Visibility = Visibility.Visible;
						break;
				}
			}
		}


		/// <summary>
		/// Runs on every activation. The column headers are set only on the first pass, guarded by
		/// Wpf_Mform_BeenHere, while the focus thickness and status bar are refreshed every time.
		/// </summary>
		private void Wpf_Mform_Activated(object sender, EventArgs e)
		{

			if ( ! Wpf_Mform_BeenHere)
			{
				Wpf_Mform_BeenHere = true;

				ColumnLine.Header = ClassLibrary1.Rr.Xr("11877_Line");
				ColumnChar.Header = " ";
								// N.B. Don't translate this
				ColumnDescription.Header = ClassLibrary1.Rr.Xr("11876_Description");
			}

			ADRAW.IsMformFullyLoaded = true;
			UpdateFocusRectangleThickness();

			UpdateStatusBar();

			try
			{
				// The imputation window is raised only if it exists and is not closed; the Bayes
				// window only needs to exist. Any exception is shown only on a development machine
				// and is otherwise dropped.
				if (NSImputation.DataImputationModule1.gMainForm != null)
				{
					if ( ! NSImputation.DataImputationModule1.gMainForm.IsClosed())
					{
						NSImputation.DataImputationModule1.gMainForm.BringToFront();
					}
				}
				if (NSBayes.Module1.gMainForm != null)
				{
					NSBayes.Module1.gMainForm.BringToFront();
				}
			}
			catch (Exception ex)
			{
				if (ClassLibrary1.Su.OnDevelopmentMachine())
				{
					ClassLibrary1.Su.WinformsErrorMessageBox("Error in wpf_Mform_Activated");
				}
			}
		}


		/// <summary>
		/// One thickness value from CFocusRectangle goes to the same six controls whose borders
		/// HideFocus recolours at load.
		/// </summary>
		internal void UpdateFocusRectangleThickness()
		{
			Thickness aThickness_1 = new Thickness(ClassLibrary1.CFocusRectangle.GetFocusRectangleThickness());

			GroupListBase.BorderThickness = aThickness_1;
			ModelListBase.BorderThickness = aThickness_1;
			StyleListBase.BorderThickness = aThickness_1;
			wpfListBoxRemark.BorderThickness = aThickness_1;
			ListboxAmwFiles.BorderThickness = aThickness_1;
			TabControlView.BorderThickness = aThickness_1;
		}


		/// <summary>
		/// Shows either the full path or the bare file name of the user-function file, depending on
		/// ADRAW.global_StatusBarShowFullPath. The same emptiness test decides the status text,
		/// whether DoNotUse and DisplayFullPath are enabled, and whether EditThis is shown. For
		/// example, a path ending in "Est.vb" gives aFilename "Est".
		/// </summary>
		internal void UpdateStatusBar()
		{
			ContextMenuStatusDisplayFullPath.IsChecked = ADRAW.global_StatusBarShowFullPath;
			string aPath = FrmScript.GetUserFunctionEditorUseThisFilePath();
			// Path.GetFileNameWithoutExtension(".") already yields "", but with full path on, "."
			// itself would be displayed; clearing it here makes both modes report no estimand.
			if (aPath == ".")
			{
				aPath = "";
			}
			string aFilename = Path.GetFileNameWithoutExtension(aPath);
			string whatToDisplay = ADRAW.global_StatusBarShowFullPath ? aPath : aFilename;
			if (string.IsNullOrEmpty(whatToDisplay))
			{
				TextBlockUseThisFile.Text = ClassLibrary1.Rr.Xr("11336_Not estimating any user-defined estimand.");
			// Not estimating any user-defined estimand.
			}
			else
			{
				string aS = ClassLibrary1.Rr.XrMacro("11337_Estimating %1", whatToDisplay);
			// Estimating %1.
				TextBlockUseThisFile.Text = aS;
			}
			// The menu headers are re-translated on every call, so any change to the translation
			// strings appears at the next refresh.
			ContextMenuStatusSelectEstimand.Header = ClassLibrary1.Rr.Xr("11363_Select estimands");
			// Select estimands
			ContextMenuStatusEditSomeEstimand.Header = ClassLibrary1.Rr.Xr("11340_Select an estimand to edit");
			// Select an estimand to edit
			ContextMenuStatusCreateNewEstimand.Header = ClassLibrary1.Rr.Xr("11364_Define new estimands");
			// Define new estimands
			ContextMenuStatusDoNotUse.Header = ClassLibrary1.Rr.Xr("11359_Do not estimate any user-defined estimands");
			// Do not estimate any user-defined estimands
			ContextMenuStatusDisplayFullPath.Header = ClassLibrary1.Rr.Xr("11358_Show the full file path");
			// Show the full file path


			if (string.IsNullOrEmpty(whatToDisplay))
			{
				ContextMenuStatusDoNotUse.IsEnabled = false;
			}
			else
			{
				ContextMenuStatusDoNotUse.IsEnabled = true;
			}
			// The Edit header always uses the short file name, even when the status bar shows the
			// full path.
			if ( ! string.IsNullOrEmpty(whatToDisplay))
			{
				ContextMenuStatusEditThis.Header = ClassLibrary1.Rr.XrMacro("11339_Edit %1", aFilename);
			// Edit %1.
				ContextMenuStatusEditThis.Visibility = Visibility.Visible;
			}
			else
			{
				ContextMenuStatusEditThis.Visibility = Visibility.Collapsed;
			}
			if (string.IsNullOrEmpty(whatToDisplay))
			{
				ContextMenuStatusDisplayFullPath.IsEnabled = false;
			}
			else
			{
				ContextMenuStatusDisplayFullPath.IsEnabled = true;
			}
		}

		private void Wpf_Mform_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// The CancelEventArgs is passed on, so that handler can set e.Cancel to keep the
			// window open.
			ADRAW.mf.Formclass_mf_Closing(e);
		}

		private bool UsingVistaShutdownProtocol()
		{
			// Major version 6 or above counts as Vista or later. This decides whether a shutdown
			// block reason is registered at load and whether the timer shows a message box
			// instead.
			return Environment.OSVersion.Version.Major >= 6;
		}

		/// <summary>
		/// Load-time setup. The hook, block reason and timer are created here rather than in the
		/// constructor because HwndSource.FromHwnd needs the native window handle, which exists
		/// once the window is loaded.
		/// </summary>
		private void Wpf_Mform_Loaded(object sender, RoutedEventArgs e)
		{

			// Lets Windows Forms windows opened from this WPF application receive keyboard input
			// correctly.
			System.Windows.Forms.Integration.WindowsFormsHost.EnableWindowsFormsInterop();

			// The native remark module (UnmanagedProject) is not part of this build; without it
			// there is nothing to hand the callback to.
			try
			{
				RemarkCallbackInitialize(ZenraraEngine.NewShowTextInDefaultViewer);
			}
			catch (DllNotFoundException)
			{
			}

			if (ClassLibrary1.Rr.UseToolTips())
			{
				GroupListBase.ToolTip = ClassLibrary1.Rr.Xr("23401_Groups");
			// Groups
				ModelListBase.ToolTip = ClassLibrary1.Rr.Xr("23402_Models");
			// Models
				StyleListBase.ToolTip = ClassLibrary1.Rr.Xr("23403_Parameter Formats");
			// Parameter Formats
				wpfListBoxRemark.ToolTip = ClassLibrary1.Rr.Xr("23409_Computation summary");
			// Computation summary
				ListboxAmwFiles.ToolTip = ClassLibrary1.Rr.Xr("23412_Files in current directory");
			// Files in current directory
				ButtonInput.ToolTip = ClassLibrary1.Rr.Xr("23414_View the input path diagram (model specification)");
			// View the input path diagram (model specification)
				ButtonOutput.ToolTip = ClassLibrary1.Rr.Xr("23415_View the output path diagram");
			// View the output path diagram
			}
			TranslateMenus();
			TranslateToolButtonTooltips();
			MenuExportTo.Header = ClassLibrary1.Rr.Xr("12135_E_xport to");
			// E_xport to
			TabPathDiagram.Header = ClassLibrary1.Rr.Xr("11103_Path diagram");
			// "Path diagram"
			TabSyntax.Header = ClassLibrary1.Rr.Xr("3832_Syntax");
			// "Syntax"

			ContextMenuStatusEditSomeEstimand.Visibility = Visibility.Collapsed;

			// Gives the diagram's scroll viewer initial keyboard focus.
			MyScrollViewer.Focus();

			// The diagnostics and spare buttons stay visible only on a development machine.
			if ( ! ClassLibrary1.Su.OnDevelopmentMachine())
			{
				buttonDiagnostics.Visibility = Visibility.Collapsed;
				buttonSpare.Visibility = Visibility.Collapsed;
			}

			System.Windows.Interop.HwndSource source;
			source = System.Windows.Interop.HwndSource.FromHwnd(new System.Windows.Interop.WindowInteropHelper(this).Handle);
			// From here on, every native message for this window passes through WndProc before WPF
			// handles it.
			source.AddHook(WndProc);


			if (UsingVistaShutdownProtocol())
			{
				Trace.WriteLine("The Windows version is Vista or later.");
			}
			else
			{
				Trace.WriteLine("The Windows version is earlier than Vista.");
			}

			if (UsingVistaShutdownProtocol())
			{
				// The reason text is the same one MessagePleaseClose provides to the pre-Vista
				// message box; a failure is only traced.
				if ( ! ShutdownBlockReasonCreate(source.Handle, MessagePleaseClose()))
				{
					Trace.WriteLine(ClassLibrary1.Rr.NoTranslate("!!!!!!! ShutdownBlockReasonCreate FAILED."));
				}
			}


			// The canvas background comes from the first entry of ADRAW.jcolors.
			ADRAW.mf_wpf.Canvas1.Background = new System.Windows.Media.SolidColorBrush(Module1_wpf.WindowsMediaColorFromString(ADRAW.jcolors[0]));

			MiscOpt.MainWindowControlsShowOrHide();

			if (ClassLibrary1.Technical.Preview())
			{
				MenuItemLavaan.Visibility = Visibility.Visible;
				MenuItemOpenMx.Visibility = Visibility.Visible;
			}

			if (ClassLibrary1.Technical.EnableStan())
			{
				MenuItemStan.Visibility = Visibility.Visible;
			}
			else
			{
				MenuItemStan.Visibility = Visibility.Collapsed;
			}

			// The spare menu items appear only when a plugin named "Experimental" exists and has a
			// non-empty description.
			if (CPlugins.IsPluginExists("Experimental") && CPlugins.GetDescription("Experimental") != "")
			{
				MenuItemSpare2.Visibility = Visibility.Visible;
				MenuItemSpare3.Visibility = Visibility.Visible;
			}
			else
			{
				MenuItemSpare2.Visibility = Visibility.Collapsed;
				MenuItemSpare3.Visibility = Visibility.Collapsed;
			}
			if (ClassLibrary1.Technical.Preview())
			{
				MenuItemApiLog.Visibility = Visibility.Visible;
			}

			// Startup plugins run in the order given on the command line; an empty list gives
			// loopTo = -1, so none run.
			var loopTo = CommandLineParser.PluginsToRunAtStartup.Count - 1;
			for (int i = 0; i <= loopTo; i++)
			{
				ModuleMacros.RunPlugin(CommandLineParser.PluginsToRunAtStartup[i]);
			}


			HideFocus(GroupListBase);
			HideFocus(ModelListBase);
			HideFocus(StyleListBase);
			HideFocus(wpfListBoxRemark);
			HideFocus(ListboxAmwFiles);
			HideFocus(TabControlView);

			// Any InitialView value other than the two handled here leaves the tab selection as
			// the XAML set it.
			switch (InitialView)
			{
				case INITIALVIEW_PATHDIAGRAM:
					TabControlView.SelectedItem = TabPathDiagram;
					break;
				case INITIALVIEW_SYNTAX:
					SwitchToSyntaxView();
					break;
			}
			MODULE2.CheckAnyObjects();
			EnableInteractiveTextInput();
			SyntaxOnLoad();
			// 1000 ms interval, enabled at once; Timer2_Tick forwards each tick to OldTimerTick.
			// The settings countdown and the licence check are timed in these ticks.
			Timer2 = new System.Windows.Forms.Timer()
			{
				Interval = 1000,
				Enabled = true
			};
		}


		/// <summary>
		/// Setting the border to the system control colour makes the border blend with the
		/// background.
		/// </summary>
		private void HideFocus(Control c)
		{
			c.BorderBrush = System.Windows.SystemColors.ControlBrush;
		}
		private void EnableInteractiveTextInput()
		{
			// The interactive text pane and its splitter appear, 60 units high, only if a file
			// with this fixed name exists in the program folder.
			if (System.IO.File.Exists(ClassLibrary1.GetPaths.ProgramPath() + "31qmlu22mcgo7el0spnv2actma5w7yk6"))
			{
				InteractiveText.Visibility = Visibility.Visible;
				InteractiveSplitter.Visibility = Visibility.Visible;
				InteractiveText.Height = 60;
			}
		}

		/// <summary>
		/// Visits the main menu to two levels and the context menu to one level; deeper items are
		/// not translated. Every top-level main menu entry must be a MenuItem, since the foreach
		/// casts it, while the nested entries go through "as" and reach TranslateAMenuItem as null
		/// when they are not MenuItems.
		/// </summary>
		private void TranslateMenus()
		{

			foreach (MenuItem menuItem in TheMainMenu.Items)
			{
				TranslateAMenuItem(menuItem);
				foreach (object subMenuItem in menuItem.Items)
				{
					MenuItem theSubmenuItem = subMenuItem as MenuItem;
					TranslateAMenuItem(theSubmenuItem);
				}
			}
			foreach (object theItem in TheContextMenu.Items)
			{
				MenuItem theContextMenuItem = theItem as MenuItem;
				TranslateAMenuItem(theContextMenuItem);
			}

		}

		/// <summary>
		/// Headers and tooltips are translated only while tooltips are in use; otherwise just the
		/// tooltip is cleared and the header stays as it is. Only items with a numeric Tag and
		/// either a Command or children are translated, and a non-numeric Tag makes int.Parse
		/// throw.
		/// </summary>
		private void TranslateAMenuItem(MenuItem aMenuItem)
		{
			if (ClassLibrary1.Rr.UseToolTips())
			{
				if (aMenuItem != null)
				{
					if (aMenuItem.Tag != null)
					{
						if (aMenuItem.Command != null || aMenuItem.Items.Count > 0)
						{
							if ( ! string.IsNullOrEmpty(aMenuItem.Tag.ToString()))
							{
								int aNum = int.Parse(aMenuItem.Tag.ToString());
								string aTr = ClassLibrary1.Rr.TranslatedString(aMenuItem.Header == null ? null : Convert.ToString(aMenuItem.Header), aNum);

								// WPF marks access keys with "_" rather than "&", so translated
								// headers are converted.
								aTr = ClassLibrary1.Su.Replace_every_string(aTr, "&", "_");

								aMenuItem.Header = aTr;

								// Tooltip ids are the Tag number plus 41000: Tag "12" reads string
								// 41012. The tooltip is left unchanged when that string is empty.
								string aS = ClassLibrary1.Rr.TranslatedString("", aNum + 41000);
								if ( ! string.IsNullOrEmpty(aS))
								{
									aMenuItem.ToolTip = aS;
								}
							}
						}
					}
				}
			}
			else
			{
				if (aMenuItem != null)
				{
					aMenuItem.ToolTip = null;
				}
			}
		}
		/// <summary>
		/// Every item in each toolbar must be a ToggleButton, because the foreach casts it. Unlike
		/// menu items, the tooltip is set even when the translated string is empty.
		/// </summary>
		private void TranslateToolButtonTooltips()
		{
			foreach (ToolBar aToolBar in ToolBarTray1.ToolBars)
			{
				foreach (ToggleButton aButton in aToolBar.Items)
				{
					if (ClassLibrary1.Rr.UseToolTips())
					{
						if (aButton.Tag != null)
						{
					// Tag is used as command enum
							if ( ! string.IsNullOrEmpty(aButton.Tag.ToString()))
							{
								int aNum = int.Parse(aButton.Tag.ToString());
								string aTr = ClassLibrary1.Rr.TranslatedString("", aNum + 41000);
								aButton.ToolTip = aTr;
							}
						}
					}
					else
					{
						aButton.ToolTip = null;
					}
				}
			}
		}

		/// <summary>
		/// The hook only records events: real work happens later in OldTimerTick, outside native
		/// message processing.
		/// </summary>
		private IntPtr WndProc(IntPtr hwnd, int msg, IntPtr wParam, IntPtr lParam, ref bool handled)
		{
			if (msg == 26) // WM_SETTINGCHANGE
			{
				// A count of 3 makes OldTimerTick react on its third tick, counting down 3 to 2,
				// 1, 0. With the 1000 ms timer that is about three seconds after the last settings
				// message, and further messages reset the countdown.
				ADRAW.mf_wpf.gWpfSettingsChangeCounter = 3;
			}
			else if (msg == 17) // WM_QUERYENDSESSION
			{
				ADRAW.mf_wpf.wpfSystemShutdownWasAttempted = true;
				Trace.WriteLine("from Function WndProc WM_QUERYENDSESSION wParam = " + wParam.ToInt32().ToString() + " LParam = " + lParam.ToInt32().ToString());
				// The message is marked handled with a zero result, which for this message tells
				// Windows the application is not ready to end the session. The flag makes the next
				// timer tick react.
				handled = true;
				return IntPtr.Zero;
			}
			else
			{
				if (msg == 22) // WM_ENDSESSION
				{
					Trace.WriteLine("from Function WndProc WM_ENDSESSION wParam = " + wParam.ToInt32().ToString() + " LParam = " + lParam.ToInt32().ToString());
				}

				// handled stays false for these messages, so WPF goes on processing them itself.
				return new IntPtr(1);
			}
			return IntPtr.Zero;
		}

		private void ButtonSpare_Click(object sender, RoutedEventArgs e)
		{
		}


		/// <summary>
		/// Plugin menu items carry their AvailablePlugin in Tag; items without one do nothing.
		/// </summary>
		private void MenuPlugins_Click(object sender, RoutedEventArgs e)
		{
			MenuItem theMenuItem = (MenuItem)e.Source;
			CPlugins.AvailablePlugin thePlugin = theMenuItem.Tag as CPlugins.AvailablePlugin;
			if (thePlugin != null)
			{
				ModuleMacros.RunPlugin(thePlugin);
			}
		}


		private void MenuFile_Click(object sender, RoutedEventArgs e)
		{
			MenuItem theMenuItem = (MenuItem)e.Source;
			// Items with no Command are treated as file-history entries whose Tag holds the file
			// path.
			if (theMenuItem.Command == null)
			{
			// must be a history file item data filename is in theItem.Tag
				UseFileHistoryItem(theMenuItem);
			}
		}

		private void UseFileHistoryItem(MenuItem theMenuItem)
		{
			try
			{
				Module1b.ResultOkCancelError aResult = Module1b.ResultOkCancelError.BOC_OK;
				TBox1Form.PopAllOtherButtons(ADRAW.Cmd.OldFile);

				// Opens the .amw file and prompts to save pending changes first. Any result other
				// than BOC_OK removes the entry from the File menu; exceptions go to GEHandler.
				aResult = Module1e.Oldfile_NewfileIfError(theMenuItem.Tag == null ? null : Convert.ToString(theMenuItem.Tag), "amw", true, Pd.PDSaveChangesEnum.pdPromptToSaveChanges);
				if (aResult != Module1b.ResultOkCancelError.BOC_OK)
				{
					MenuFile.Items.Remove(theMenuItem);
				}
			}
			catch (Exception ex)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}


		/// <summary>
		/// Snapshot of state, size and position that RestoreMFormWindowCoordinates writes back. On
		/// restore, WindowState is set before the size and position.
		/// </summary>
		public void SaveMFormWindowCoordinates()
		{
			m_old_MFormWindowState = ADRAW.mf_wpf.WindowState;
			m_old_MFormWidth = ADRAW.mf_wpf.Width;
			m_old_MFormHeight = ADRAW.mf_wpf.Height;
			m_old_MFormLeft = ADRAW.mf_wpf.Left;
			m_old_MFormTop = ADRAW.mf_wpf.Top;
		}

		public void RestoreMFormWindowCoordinates()
		{
			ADRAW.mf_wpf.WindowState = m_old_MFormWindowState;
			ADRAW.mf_wpf.Width = m_old_MFormWidth;
			ADRAW.mf_wpf.Height = m_old_MFormHeight;
			ADRAW.mf_wpf.Left = m_old_MFormLeft;
			ADRAW.mf_wpf.Top = m_old_MFormTop;
		}
		private void Timer2_Tick(object sender, EventArgs e)
		{
			OldTimerTick();
		}

		private void OldTimerTick()
		{
			// A tick that arrives while the previous one is still running, for example while the
			// modal message box is open, returns at once. The finally block always clears the
			// flag, even after an exception.
			if (OldTimerTick_Busy)
			{
				return;
			}

			try
			{
				OldTimerTick_Busy = true;

				if (wpfSystemShutdownWasAttempted)
				{
					// From Vista on, the shutdown block reason registered at load already carries
					// the message, so the box is shown only on earlier versions. The flag is
					// cleared in both cases.
					if ( ! UsingVistaShutdownProtocol())
				// Before Vista, we did this so that we wouldn't need to worry about shutting down plotting.
					{
						_ = Interaction.MsgBox(MessagePleaseClose(), MsgBoxStyle.SystemModal, "Zenrara");
					}
					wpfSystemShutdownWasAttempted = false;
				}

				// Counts down the value set by WndProc; the settings refresh runs only on the tick
				// that reaches exactly 0.
				if (gWpfSettingsChangeCounter > 0)
				{
					gWpfSettingsChangeCounter -= 1;
					if (gWpfSettingsChangeCounter == 0)
					{
						ModSettingChangeDetect.SettingsWereChanged();
						ModSettingChangeDetect.CheckForNewInconsistency();
						ADRAW.AnalysisPropertiesForm.FixupDecimalPoints();
					}
				}

				// While the licence check fails, Close is called on every tick, but the message is
				// shown only once.
				if (CSpSecurity.LicenseIsGood(new OnDevelopmentMessages()) == false)
				{
					if (OldTimerTick_InvalidLicenseMessageShown == false)
					{
						OldTimerTick_InvalidLicenseMessageShown = true;
						CSpSecurity.ShowMessage();
					}
					Close();
				}
			}
			catch (Exception ex)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
			finally
			{
				OldTimerTick_Busy = false;
			}
		}




		private string MessagePleaseClose()
		{
			return ClassLibrary1.Rr.Xr("11714_Please close Zenrara before logging off or shutting Windows down.");
		// Please close Zenrara before logging off or shutting Windows down.
		}

		/// <summary>
		/// Starts a batch over a fresh scratch XPS file. PrintCanvas1 then adds pages through
		/// vToXpsD, and PrintEnd closes the batch and reads the file back. Always returns true.
		/// </summary>
		public bool PrintPreviewBegin()
		{
			File.Delete(XpsDocumentScratchFile);
			theXpsDocument = new System.Windows.Xps.Packaging.XpsDocument(XpsDocumentScratchFile, System.IO.FileAccess.ReadWrite);
			var XpsDocumentWriter = System.Windows.Xps.Packaging.XpsDocument.CreateXpsDocumentWriter(theXpsDocument);
			vToXpsD = (System.Windows.Xps.VisualsToXpsDocument)XpsDocumentWriter.CreateVisualsCollator();
			vToXpsD.BeginBatchWrite();
			return true;
		}

		public void PrintEnd(bool preview, Brush oldBrush)
		{

			// The batch must be ended and the document closed before the scratch file is reopened
			// below for reading.
			vToXpsD.EndBatchWrite();
			theXpsDocument.Close();
		// Restore diagram background to what it was before preview or print.
			RestoreCanvasBackground(oldBrush);

			if (preview == false)
			{
				// The dialog is created once and kept, but the queue, orientation and paper size
				// are reset on every print from the interface properties.
				if (thePrintDialog == null)
				{
					thePrintDialog = new System.Windows.Controls.PrintDialog();
				}

				string aPaperSize = "";
				bool LandscapeFlag = false;

				ADRAW.InterfacePropertiesForm.GetPaperSizeName(ref aPaperSize, ref LandscapeFlag);

				thePrintDialog.PrintQueue = System.Printing.LocalPrintServer.GetDefaultPrintQueue();
				if (LandscapeFlag == true)
				{
					thePrintDialog.PrintTicket.PageOrientation = System.Printing.PageOrientation.Landscape;
				}
				else
				{
					thePrintDialog.PrintTicket.PageOrientation = System.Printing.PageOrientation.Portrait;
				}
				// Paper names other than these five leave the ticket's current media size
				// unchanged.
				switch (aPaperSize)
				{
					case "A4":
						{
							thePrintDialog.PrintTicket.PageMediaSize = new System.Printing.PageMediaSize(System.Printing.PageMediaSizeName.ISOA4);
							break;
						}

					case "A5":
						{
							thePrintDialog.PrintTicket.PageMediaSize = new System.Printing.PageMediaSize(System.Printing.PageMediaSizeName.ISOA5);
							break;
						}

					case "A6":
						{
							thePrintDialog.PrintTicket.PageMediaSize = new System.Printing.PageMediaSize(System.Printing.PageMediaSizeName.ISOA6);
							break;
						}

					case "Letter":
						{
							thePrintDialog.PrintTicket.PageMediaSize = new System.Printing.PageMediaSize(System.Printing.PageMediaSizeName.NorthAmericaLetter);
							break;
						}

					case "Legal":
						{
							thePrintDialog.PrintTicket.PageMediaSize = new System.Printing.PageMediaSize(System.Printing.PageMediaSizeName.NorthAmericaLegal);
							break;
						}
				}
				if (thePrintDialog.ShowDialog() == true)
				{
					// The scratch file is reopened read-only, and its page sequence is sent to the
					// chosen queue with the dialog's ticket.
					var theXpsDocument2 = new System.Windows.Xps.Packaging.XpsDocument(XpsDocumentScratchFile, System.IO.FileAccess.Read);
					var XpsDocumentWriter = System.Printing.PrintQueue.CreateXpsDocumentWriter(thePrintDialog.PrintQueue);
					try
					{
						XpsDocumentWriter.Write(theXpsDocument2.GetFixedDocumentSequence(), thePrintDialog.PrintTicket);
						theXpsDocument2.Close();
					}
					catch (Exception ex)
					{
					}
				}
			}
			else
			{
				// Previewing
				var theXpsDocument3 = new System.Windows.Xps.Packaging.XpsDocument(XpsDocumentScratchFile, System.IO.FileAccess.Read);
				// The preview shows at most three pages side by side and is modal; the document is
				// closed only after the viewer closes.
				FixedDocumentSequence aFixedDocumentSequence = theXpsDocument3.GetFixedDocumentSequence();
				var theWindowDocViewer = new WindowDocViewer();
				theWindowDocViewer.docViewer.Document = aFixedDocumentSequence;
				theWindowDocViewer.docViewer.MaxPagesAcross = 3;
				theWindowDocViewer.docViewer.FitToMaxPagesAcross();
				theWindowDocViewer.ShowDialog();
				theXpsDocument3.Close();
			}
		}

		private void RestoreCanvasBackground(Brush oldBrush)
		{
			Canvas1.Background = oldBrush;
		}
		/// <summary>
		/// Adds the current Canvas1 visual to the open batch as a page. Returns 0 on success and 1
		/// on cancellation or any other error.
		/// </summary>
		public int PrintCanvas1(bool preview)
		{
			try
			{
				vToXpsD.Write(Canvas1);
			}
			catch (System.Printing.PrintingCanceledException)
			{
				return 1;
			}
			catch (Exception ex)
			{
				return 1;
			}
			return 0;
		}

		private void MyScrollViewer_ScrollChanged(object sender, ScrollChangedEventArgs e)
		{
			// Recomputes scroll-related state after every scroll, extent or viewport change.
			MODULE2.EnableDisableScroll();
		}


		private void Canvas1_PreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
		{

			// A double click is handled in the tunnelling preview event, so marking it handled
			// stops the canvas's own mouse-down handling.
			if (e.ClickCount == 2)
			{
				PDElement thePde = CHitTester.GetElementUnderMouse(e.GetPosition(Canvas1));
				if (thePde != null)
				{
					// For these tool and element pairs, e.Handled stays false, so the double click
					// reaches the active tool's normal handling.
					if (thePde.o_type == Pd.PDElementType.o_type_ellipse && ADRAW.p_lastb == ADRAW.Cmd.Indicator)
					{
						// allow this, which will result in editing fixed value
					}
					else if (thePde.IsLatentVariable() && ADRAW.p_lastb == ADRAW.Cmd.Rotate)
					{
						// handle 'rotate'
					}
					else if (thePde.IsLatentVariable() && ADRAW.p_lastb == ADRAW.Cmd.Reflect)
					{
						// handle 'reflect'
					}
					else if (thePde.IsVariable() && ADRAW.p_lastb == ADRAW.Cmd.Unique)
					{
						// handle 'unique'
					}
					else if (thePde.IsVariable() && ADRAW.p_lastb == ADRAW.Cmd.Toggle)
					{
						// handle 'toggle'
					}
					else if (thePde.IsVariable() && ADRAW.p_lastb == ADRAW.Cmd.Pretty)
					{
						// handle 'pretty'
					}
					else
					{
						// Otherwise, if the properties command is available, the element is
						// highlighted and the properties button is pressed in.
						if (IsCommandEnabled(ADRAW.Cmd.PropObject))
						{
							thePde.Highlighted = true;
							TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.PropObject);
							e.Handled = true;
						}
					}
				}
			}
		}

		/// <summary>
		/// With no selection the list box itself gets focus; otherwise the selected item's
		/// container does. A container that has not been generated is null, and the resulting
		/// exception is only traced.
		/// </summary>
		private void SetFocusToListbox(ListBox LB)
		{
			try
			{
				if (LB.SelectedIndex == -1)
				{
					LB.Focus();
				}
				else
				{
					((ListBoxItem)LB.ItemContainerGenerator.ContainerFromIndex(LB.SelectedIndex)).Focus();
				}
			}
			catch (Exception ex)
			{
				Trace.WriteLine("Error in SetFocusToListbox");
			}
		}
	}
}
