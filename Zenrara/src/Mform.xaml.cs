/*
 * Key handling, help lookup, user-defined estimand selection and editing, view-tab switching, and
 * upkeep of the .amw file list for the main window all live here, each wired to controls declared
 * in the XAML half of the partial class. F1 walks the menus, toolbars and a fixed list of controls
 * under the mouse and shows help from the first non-empty Tag it finds. The estimand commands
 * share the editor's "use this" file path with the status bar, which is refreshed after every
 * change to it. Tab changes are checked against the previously selected tab so that syntax errors
 * or bad names keep the user where they are. File-system watcher events are marshalled to the
 * dispatcher before the list box is touched.
 */
namespace Zenrara
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Runtime.CompilerServices;
	using System.Windows;
	using System.Windows.Controls;
	using System.Windows.Input;
	using System.Windows.Threading;

	using ActiproSoftware.Text.Parsing;
	using ActiproSoftware.Windows.Controls.SyntaxEditor;

	using RDotNet;
	using Form = System.Windows.Forms.Form;
	public partial class Wpf_Mform : Window
	{
		/// <summary>
		/// Modifiers must equal Control exactly, so Ctrl+Shift+1 matches none of the shortcuts
		/// below. Keyboard.IsKeyDown reads the top-row digit keys, not the numeric keypad.
		/// </summary>
		private void Wpf_Mform_KeyDown(object sender, System.Windows.Input.KeyEventArgs e)
		{
			if (Keyboard.Modifiers == ModifierKeys.Control)
			{
				if (Keyboard.IsKeyDown(Key.D1))
				{
					SetFocusToListbox(GroupListBase);
					e.Handled = true;
					return;
				}
				else if (Keyboard.IsKeyDown(Key.D2))
				{
					SetFocusToListbox(ModelListBase);
					e.Handled = true;
					return;
				}
				else if (Keyboard.IsKeyDown(Key.D3))
				{
					SetFocusToListbox(StyleListBase);
					e.Handled = true;
					return;
				}
				else if (Keyboard.IsKeyDown(Key.D4))
				{
					SetFocusToListbox(wpfListBoxRemark);
					e.Handled = true;
					return;
				}
				else if (Keyboard.IsKeyDown(Key.D5))
				{
					SetFocusToListbox(ListboxAmwFiles);
					e.Handled = true;
					return;
				}
				else if (Keyboard.IsKeyDown(Key.D6))
				{
					// The tab control takes focus first, and the editor takes it only when the
					// syntax tab is the selected one.
					TabControlView.Focus();
					if (IsSyntaxView())
					{
						editor.Focus();
					}
					e.Handled = true;
					return;
				}
				else if (Keyboard.IsKeyDown(Key.D7))
				{
					Cmd101_Observed_Button.Focus();
					e.Handled = true;
					return;
				}
				else if (Keyboard.IsKeyDown(Key.F10))
				{
					// Depending on whether ButtonInput is checked, either the output handler or
					// the input handler is called twice in a row. Nothing happens while
					// ButtonOutput is disabled, but the key is still marked handled.
					if (ButtonOutput.IsEnabled)
					{
						if (ButtonInput.IsChecked.GetValueOrDefault())
						{
							ButtonOutputClickSub();
							ButtonOutputClickSub();
						}
						else
						{
							ButtonInputClickSub();
							ButtonInputClickSub();
						}
					}
					e.Handled = true;
					return;
				}
			}

			// F1 looks for help in a fixed order: top-level menus and two levels of their
			// submenus, then toolbar buttons, then the listed controls. The first item under the
			// mouse whose Tag is non-empty wins. If nothing matches, the default help page is
			// shown.
			if (e.Key == Key.F1)
			{
				if (Keyboard.Modifiers == ModifierKeys.Shift)
				{
					ClassLibrary1.Su.ShowHelpByFileName("294.html");
					return;
				}

				foreach (MenuItem o in TheMainMenu.Items)
				{
					foreach(var q in o.Items)
					{
						var p = q as MenuItem;
						if (p != null && p.IsMouseOver)
						{
							// Plugin menu items carry a plugin object in their Tag rather than a
							// context ID, so they all share one help page.
							if (p.Tag is CPlugins.AvailablePlugin)
							{
								ClassLibrary1.Su.ShowHelpByFileName("execute-a-plugin.html");
								return;
							}
							if (p.Items.Count == 0)
							{
								if (!string.IsNullOrEmpty(p.Tag.ToString()))
								{
									MODULE2.gContextHelper.ShowByContextID(p.Tag.ToString());
									return;
								}
							}
							else
							{
								// When a submenu is open, a hovered child item takes precedence
								// over its hovered parent. The parent's Tag is used only if no
								// child matched.
								foreach(var t in p.Items)
								{
									MenuItem s = t as MenuItem;
									if(s != null && s.IsMouseOver)
									{
										if(s.Items.Count == 0)
										{
											if(s.Tag != null)
											{
												if(!string.IsNullOrEmpty(s.Tag.ToString()))
												{
													MODULE2.gContextHelper.ShowByContextID(s.Tag.ToString());
													return;
												}
											}
										}
									}
								}
								if (p != null && p.IsMouseOver)
								{
									if (p.Tag != null)
									{
										if (!string.IsNullOrEmpty(p.Tag.ToString()))
										{
											MODULE2.gContextHelper.ShowByContextID(p.Tag.ToString());
											return;
										}
									}
								}
							}
						}
					}
					if (o != null && o.IsMouseOver)
					{
						if (o.Tag != null)
						{
							if (!string.IsNullOrEmpty(o.Tag.ToString()))
							{
								MODULE2.gContextHelper.ShowByContextID(o.Tag.ToString());
								return;
							}
						}
					}
				}

				foreach (ToolBar victim in ToolBarTray1.ToolBars)
				{
					victim.Focus();
					foreach (System.Windows.Controls.Primitives.ButtonBase childo in victim.Items)
					{
						System.Windows.Controls.Primitives.ToggleButton childButton = (System.Windows.Controls.Primitives.ToggleButton)childo;
						if (childButton.IsMouseOver)
						{
							if (!string.IsNullOrEmpty(childButton.Tag.ToString()))
							{
								MODULE2.gContextHelper.ShowByContextID(childButton.Tag.ToString());
								return;
							}
						}
					}
				}

				// Each call returns true only when the control is under the mouse and the help
				// lookup reports success, so a failed lookup falls through to the next control.
				if (ShowHelpIfPresent(GroupListBase)) return;
				if (ShowHelpIfPresent(ModelListBase)) return;
				if (ShowHelpIfPresent(StyleListBase)) return;
				if (ShowHelpIfPresent(wpfListBoxRemark)) return;
				if (ShowHelpIfPresent(ListboxAmwFiles)) return;
				if (ShowHelpIfPresent(ButtonInput)) return;
				if (ShowHelpIfPresent(ButtonOutput)) return;
				if (ShowHelpIfPresent(ToolBarTray1)) return;
				if (ShowHelpIfPresent(StatusBar1)) return;
				if (ShowHelpIfPresent(TabPathDiagram)) return;
				if (ShowHelpIfPresent(editor)) return;
				if (ShowHelpIfPresent(errorListView)) return;
				if (ShowHelpIfPresent(TabSyntax)) return;
				ClassLibrary1.Su.ShowHelpByFileName("294.html");
			}
		}


		/// <summary>
		/// The three overloads apply the same test to Control, TextBlock and ToolBarTray, none of
		/// which share a common type that exposes Tag and IsMouseOver here. Each returns false
		/// unless the element is under the mouse with a non-empty Tag.
		/// </summary>
		private bool ShowHelpIfPresent(Control c)
		{
			if (c != null)
			{
				if (c.IsMouseOver)
				{ 
					if (c.Tag != null)
					{
						if(!string.IsNullOrEmpty(c.Tag.ToString())) 
						{ 
							return ClassLibrary1.HelpHelper.ShowByFileNameOrContextID(c.Tag.ToString());
						}
					}
				}
			}
			return false;
		}
		private bool ShowHelpIfPresent(TextBlock c)
		{
			if (c != null && c.IsMouseOver)
			{
				if (c.Tag != null)
				{
					if (!string.IsNullOrEmpty(c.Tag.ToString()))
					{
						return ClassLibrary1.HelpHelper.ShowByFileNameOrContextID(c.Tag.ToString());
					}
				}
			}
			return false;
		}

		private bool ShowHelpIfPresent(ToolBarTray c)
		{
			if (c != null && c.IsMouseOver)
			{
				if (c.Tag != null)
				{
					if (!string.IsNullOrEmpty(c.Tag.ToString()))
					{
						return ClassLibrary1.HelpHelper.ShowByFileNameOrContextID(c.Tag.ToString());
					}
				}
			}
			return false;
		}
		internal bool ButtonOutputAppearsEnabled()
		{
			// Compares the opacity of the output button's image, not its IsEnabled flag. Any
			// opacity other than exactly 1.0 counts as not enabled.
			return ADRAW.mf_wpf.ButtonOutputImage.Opacity == 1.0;
		}
		private void ContextMenuStatusCreateNewEstimand_Click(object sender, RoutedEventArgs e)
		{
			// "." is the marker EditOrCreateEstimand treats as "create a new estimand", the same
			// as an empty path.
			EditOrCreateEstimand(".");
		}
		private void ContextMenuStatusDisplayFullPath_Click(object sender, RoutedEventArgs e)
		{
			ADRAW.global_StatusBarShowFullPath = !ADRAW.global_StatusBarShowFullPath;
			UpdateStatusBar();
		}
		private void ContextMenuStatusEdit_Click(object sender, RoutedEventArgs e)
		{
			EditOrCreateEstimand(CyveTia.FrmScript.GetUserFunctionEditorUseThisFilePath());
		}
		private void ContextMenuStatusEditSomeEstimand_Click(object sender, RoutedEventArgs e)
		{
			string estimandFilePath = GetExistingEstimandFileName();
			if (!string.IsNullOrEmpty(estimandFilePath))
			{
				EditOrCreateEstimand(estimandFilePath);
			}
		}
		/// <summary>
		/// Returns true (after showing a message) when the caller must stop. The extension test is
		/// case-insensitive, so "a.simpleestimand" matches ".SimpleEstimand". The check applies
		/// only when Pd.GetNGroups() exceeds 1 and ADRAW.default_allow_distinct is set.
		/// </summary>
		private bool IsSimpleEstimandWithDistinctPathDiagrams(string estimandFilePath)
		{
			bool ret = false;
			if (Path.GetExtension(estimandFilePath).ToLower() == ("." + "SimpleEstimand").ToLower())
			{
				if (Pd.GetNGroups() > 1)
				{
					if (ADRAW.default_allow_distinct)
					{
						ClassLibrary1.Su.WinformsStandardMessageBox(ClassLibrary1.Rr.XrMacro("11396_Your model allows each group to have a different path diagram. For this reason, you cannot estimate the simple user-defined estimand in the file %1.", Path.GetFileName(estimandFilePath)));
						ret = true;
					}
				}
			}
			return ret;
		}
		/// <summary>
		/// For a new estimand under the same multi-group, distinct-diagram conditions, the user is
		/// asked whether to go on with a non-simple one, and No aborts. For an existing file, a
		/// simple estimand is refused outright. Any exception while building or showing the editor
		/// shows its message and skips the status bar update below.
		/// </summary>
		private void EditOrCreateEstimand(string theFilePath)
		{
			if (CyveTia.CustomCode.IsCodeEditingAllowed(true))
			{
				MODULE2.DisplayInput();
				if (theFilePath == "." || string.IsNullOrEmpty(theFilePath))
				{
					if (Pd.GetNGroups() > 1)
					{
						if (ADRAW.default_allow_distinct)
						{
							if (ClassLibrary1.Su.WinformsMessageBox(ClassLibrary1.Rr.XrMacro("11397_Your model allows each group to have a different path diagram. For this reason, you cannot create a simple user-defined estimand. Would you like to create a non-simple user-defined estimand using the CUserValue class?", Path.GetFileName(theFilePath)), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.None) == System.Windows.Forms.DialogResult.No)
							{
								return;
							}
						}
					}
				}
				else
				{
					if (IsSimpleEstimandWithDistinctPathDiagrams(theFilePath))
					{
						return;
					}
				}

				try
				{
                    CyveTia.EditorForBootstrapEstimands theFormScript = null;

                    CyveTia.FrmScript.NameLists myLists = MODULE2.GetVariableLists();
                    myLists.ParameterNames = MODULE2.GetParameterNameList();
                    myLists.GroupNames = MODULE2.GetGroupNameList();

                    // Stops silently here. Presumably NameListsContainInvalidSymbols reports the
                    // problem itself, since nothing is shown at this point.
                    if (MODULE2.NameListsContainInvalidSymbols(myLists))
                    {
                        return;
                    }

                    // Called before the constructor so that the check runs ahead of creating a new
                    // editor instance.
                    CyveTia.FrmScript.CheckIfInstanceAlreadyExists();
                    theFormScript = new CyveTia.EditorForBootstrapEstimands(theFilePath, myLists);

                    PopulateFrmScriptCombos(theFormScript.TheForm, myLists.ParameterNames);
                    ((Form)theFormScript.TheForm).ShowDialog();


                }
                catch (Exception exc)
                {
                    Microsoft.VisualBasic.Interaction.MsgBox(exc.Message, Microsoft.VisualBasic.MsgBoxStyle.SystemModal, "Zenrara");
                    return;
                }
                // After the modal editor closes, if the file it last worked on differs from the
                // file currently in use, the editor's file becomes the one in use and the status
                // bar shows it.
                if (CyveTia.FrmScript.GetUserFunctionEditorFilePath() != CyveTia.FrmScript.GetUserFunctionEditorUseThisFilePath())
                {
                    ADRAW.mf_wpf.SetUserFunctionFilePathAndUpdateStatusBar(CyveTia.FrmScript.GetUserFunctionEditorFilePath());
                }
			}

		}

		/// <summary>
		/// Builds one sorted list of variable names per group, indexed from group 1 to Pd.NGroups.
		/// Pd.GroupSelect(j) is called for each group in turn, so the last group stays selected
		/// afterwards. parameterNames is sorted in place, which also reorders the caller's list.
		/// </summary>
		private void PopulateFrmScriptCombos(CyveTia.FrmScript formScript, List<string> parameterNames)
		{
			List<List<string>> groupList = new List<List<string>>();
			for (int j = 1; j <= Pd.NGroups; j++)
			{
				List<string> l = new List<string>();
				Pd.GroupSelect(j);
				foreach (PDElement e in Pd.PDElements)
				{
					if (e.IsVariable())
					{
						// Line breaks in a caption become underscores, so "Line1\r\nLine2" appears
						// in the combo as "Line1_Line2".
						string v = ClassLibrary1.Su.Replace_every_string(e.NameOrCaption,"\r\n","_");
						MODULE2.AddToStringList(v, l);
					}
				}
				l.Sort();
				groupList.Add(l);
			}

			parameterNames.Sort();

			formScript.PopulateParameterCombo(parameterNames);
			formScript.PopulateVariablesCombo(groupList);
			return;
		}

		private void ContextMenuStatusDoNotUse_Click(object sender, RoutedEventArgs e)
		{
			// An empty path clears the estimand in use. The status bar is refreshed either way.
			SetUserFunctionFilePathAndUpdateStatusBar("");
		}
		internal void SetUserFunctionFilePathAndUpdateStatusBar(string newFilePath)
		{
			// The stored path is written only when it changes, but the status bar is refreshed on
			// every call.
			if (newFilePath != CyveTia.FrmScript.GetUserFunctionEditorUseThisFilePath())
			{
				CyveTia.FrmScript.SetUserFunctionEditorUseThisFilePath(newFilePath);
			}
			UpdateStatusBar();
		}
		private void ContextMenuStatusSelectEstimand_Click(object sender, RoutedEventArgs e)
		{
			// The input view is shown before the identifier check, so the check and any resulting
			// message apply to the input model.
			MODULE2.DisplayInput();
			if (MODULE2.NameListsContainInvalidIdentifiers())
			{
				return;
			}
			string estimandFilePath = GetExistingEstimandFileName();
			if (!string.IsNullOrEmpty(estimandFilePath))
			{
				if(IsSimpleEstimandWithDistinctPathDiagrams(estimandFilePath))
				{
					return;
				}
				SetUserFunctionFilePathAndUpdateStatusBar(estimandFilePath);
			}
		}
		/// <summary>
		/// Returns the chosen file, or "" on cancel or on any exception (after the global handler
		/// has reported it). Callers treat "" as "do nothing".
		/// </summary>
		private string GetExistingEstimandFileName()
		{
			try
			{
				System.Windows.Forms.OpenFileDialog ODialog = new System.Windows.Forms.OpenFileDialog();

				ODialog.Title = ClassLibrary1.Rr.Xr("11308_Open an existing user-defined estimand");
				{
					ODialog.Filter = CyveTia.FrmScript.FileTypeFilter(true);
				}
                // The dialog starts in the folder of the estimand in use, falling back to the last
                // file the editor used. A failure to resolve that folder is ignored and the dialog
                // opens in its default location.
                string fileNameToTry = CyveTia.FrmScript.GetUserFunctionEditorUseThisFilePath();
				if(string.IsNullOrEmpty(fileNameToTry))
				{
                    fileNameToTry = CyveTia.FrmScript.GetUserFunctionEditorFilePath();
				}
				if (!string.IsNullOrEmpty(fileNameToTry))
				{
					try
					{
                        ODialog.InitialDirectory = MyGetDirectoryName(fileNameToTry);
                    }
					catch (Exception)
					{
					}
				}

				if (ODialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
				{
                    return ODialog.FileName;
                }
                else
                {
                    return "";
                }
			}
			catch (System.Exception exc)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(exc);
                return "";
			}
		}
		/// <summary>
		/// A bare file name such as "e.SimpleEstimand" has no directory part, so GetDirectoryName
		/// returns "" and the current directory is used instead. A root such as "C:\" yields null
		/// and gets the same fallback. An invalid path returns "".
		/// </summary>
		private string MyGetDirectoryName(string path)
		{
			try
			{
				string ret = Path.GetDirectoryName(path);
				if (string.IsNullOrEmpty(ret))
				{
					ret = Directory.GetCurrentDirectory();
				}
                return ret;
            }
			catch (Exception)
			{
				return "";
			}
        }
		private void StatusBarItem1_KeyUp(object sender, KeyEventArgs e)
		{
			if (e.Key == Key.Enter)
			{
				// Enter on the status bar item opens the same context menu that a left click
				// opens.
				ContextMenuStatusBar.IsOpen = true;
			}
		}

		private void StatusBarItem1_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
		{
			ContextMenuStatusBar.IsOpen = true;

		}


		/// <summary>
		/// Decisions here depend on TabControlView_SelectionChanged_PreviousTabItem, the tab being
		/// left. SelectionChanged is a routed event, so changes bubbling up from list boxes or
		/// combos inside the tabs are ignored by the OriginalSource test. Nothing runs until the
		/// form reports that it is fully loaded.
		/// </summary>
		private void TabControlView_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			if (!ADRAW.IsMformFullyLoaded) 
			{ 
				return; 
			}
			if (e.OriginalSource != this.TabControlView)
			{
				return;
			}
			System.Console.WriteLine("-----------------------Selection changed");
			if (TabControlView_SelectionChanged_PreviousTabItem == TabSyntax)
			{
				if(CParsedSyntax.RecheckIsSyntaxOK())
				{
					// While the output diagram is showing, the input is displayed and the new tab
					// is recorded before switching back to output. The tab switch then completes
					// without the path-diagram or syntax steps below.
					if (GRAPHOUT.ShowingOutputPD())
					{
						MODULE2.DisplayInput();
						TabControlView_SelectionChanged_PreviousTabItem = (TabItem)TabControlView.SelectedItem;
						MODULE2.DisplayOutput();
						return;
					}
					Pd.DoBeforeRunningPlugin();
				}
				else
				{
					if(TabControlView.SelectedItem != TabSyntax)
					{
						Microsoft.VisualBasic.Interaction.MsgBox(ClassLibrary1.Rr.Xr("11611_Please fix syntax errors before switching to another view of the model."), Microsoft.VisualBasic.MsgBoxStyle.SystemModal, null);
						// Setting SelectedItem raises this handler again. On that pass both the
						// previous and the selected tab are the syntax tab, so no second message
						// appears and the handler returns here.
						TabControlView.SelectedItem = TabSyntax;
					}
					return;
				}
			}
			else
			{
				if(TabControlView.SelectedItem != TabPathDiagram)
				{
					// A non-empty result from Missing_or_duplicate_names forces the selection back
					// to the path diagram. As with the syntax case, the re-entrant call then finds
					// the path diagram selected and skips this test.
					if (!String.IsNullOrEmpty(Module1d.Missing_or_duplicate_names(false)))
					{
						TabControlView.SelectedItem = TabPathDiagram;
						return;
					}
				}
				if (GRAPHOUT.ShowingOutputPD())
				{
					MODULE2.DisplayInput();
					TabControlView_SelectionChanged_PreviousTabItem = (TabItem)TabControlView.SelectedItem;
					MODULE2.DisplayOutput();
					return;
				}
			}
			TabControlView_SelectionChanged_PreviousTabItem = (TabItem)TabControlView.SelectedItem;
			if (TabControlView.SelectedItem == TabPathDiagram)
			{
				// ADRAW.Objects is indexed from 1 to ADRAW.NObjects. Only objects flagged
				// RandomSizeAndLocation are passed on before repositioning.
				for (int j = 1; j <= ADRAW.NObjects; j++)
				{
					if (ADRAW.Objects[j].RandomSizeAndLocation)
					{
						Pd.AddToVariablesDrawninWithRandomCoordinatesByPlugin(ADRAW.Objects[j]);
					}
				}

                // When the input diagram is showing, the repositioning is bracketed by UndoToHere
                // and UndoResume. When the output diagram is showing, no undo bracket is set.
                bool z = !GRAPHOUT.ShowingOutputPD();
				if (z)
				{
					Pd.UndoToHere();
				}
				Pd.Reposition();
				Pd.DoAfterRunningPlugin();
				MODULE2.Unhighlight_all();
				if (z)
				{
					Pd.UndoResume();
				}
				InitialView = INITIALVIEW_PATHDIAGRAM;
			}
			else if (TabControlView.SelectedItem == TabSyntax)
			{
				if (ADRAW.ObjectPropertiesForm != null)
				{
					ADRAW.ObjectPropertiesForm.MakeInvisible();
				}
				// The syntax tab is already selected at this point, so the IsSyntaxView test
				// inside this call passes and the diagram is copied.
				CopyPathDiagramToAlternateView();
				InitialView = INITIALVIEW_SYNTAX;
			}
			else
			{
			}
			MODULE2.CheckAnyObjects();
		}
		private Visibility VisibleForOutput(bool showingOutput)
		{
			if (showingOutput)
			{
				return Visibility.Visible;
			}
			else
			{
				return Visibility.Collapsed;
			}
		}
		private Visibility VisibleForInput(bool showingOutput)
		{
			if (showingOutput)
			{
				return Visibility.Collapsed;
			}
			else
			{
				return Visibility.Visible;
			}
		}
		/// <summary>
		/// Any tab other than the syntax tab counts as "not syntax", so the toggle goes to syntax
		/// from every other tab.
		/// </summary>
		internal void SwitchToOtherView()
		{
			if(TabControlView.SelectedItem == TabSyntax)
			{
				SwitchToPathDiagramView();
			}
			else
			{
				SwitchToSyntaxView();
			}
		}
		internal void SwitchToPathDiagramView()
		{
			TabControlView.SelectedItem = TabPathDiagram;
		}
		internal void CopyPathDiagramToAlternateView()
		{
			if (IsSyntaxView())
			{
				CopyPathDiagramToSyntax();
			}
		}
		/// <summary>
		/// Only .amw files (extension compared case-insensitively) that still exist are listed, by
		/// name without extension. A name already present in any letter case is not added twice.
		/// </summary>
		private void WatcherAddFileToListbox(string path)
		{
			if (System.IO.Path.GetExtension(path).ToLower() != ".amw")
			{
				return;
			}
			if (System.IO.File.Exists(path))
			{
				string name = System.IO.Path.GetFileNameWithoutExtension(path);
				if (!CaseInsensitiveContains(ListboxAmwFiles.Items, name))
				{
					ListboxAmwFiles.Items.Add(name);
					ListboxAmwFiles.Items.Refresh();
				}
			}
		}
		private void WatcherRemoveFileFromListbox(string path)
		{
			if (System.IO.Path.GetExtension(path).ToLower() != ".amw")
			{
				return;
			}
			// A file that still exists is kept, so a Deleted event for a file that has since been
			// recreated leaves its entry in place. Items.Remove compares strings by equality, so
			// this match is case-sensitive, unlike the add path.
			if (System.IO.File.Exists(path))
			{
				return;
			}
			ListboxAmwFiles.Items.Remove(System.IO.Path.GetFileNameWithoutExtension(path));
		}


		/// <summary>
		/// Watcher events arrive off the UI thread, so list updates are queued on the window's
		/// dispatcher. Failures to queue are ignored.
		/// </summary>
		private void TheFileSystemWatcher_Created(object sender, FileSystemEventArgs e)
		{
			try
			{
				this.Dispatcher.BeginInvoke(DispatcherPriority.Normal, new DelegateSubOneStringArgument(WatcherAddFileToListbox), e.FullPath);
			}
			catch (Exception)
			{
			}
		}
		private void TheFileSystemWatcher_Deleted(object sender, FileSystemEventArgs e)
		{
			try
			{
				this.Dispatcher.BeginInvoke(DispatcherPriority.Normal, new DelegateSubOneStringArgument(WatcherRemoveFileFromListbox), e.FullPath);
			}
			catch (Exception)
			{
			}
		}
		private void TheFileSystemWatcher_Renamed(object sender, RenamedEventArgs e)
		{
			try
			{
				// Both updates are queued at the same priority, so the old name is removed before
				// the new one is added.
				this.Dispatcher.BeginInvoke(DispatcherPriority.Normal, new DelegateSubOneStringArgument(WatcherRemoveFileFromListbox), e.OldFullPath);
				this.Dispatcher.BeginInvoke(DispatcherPriority.Normal, new DelegateSubOneStringArgument(WatcherAddFileToListbox), e.FullPath);
			}
			catch (Exception)
			{
			}

		}
		/// <summary>
		/// Assumes every item in the collection is a string, because the foreach casts each item to
		/// string.
		/// </summary>
		private bool CaseInsensitiveContains(ItemCollection theItemCollection, string stringToSearchFor)
		{
			string forLowerCase = stringToSearchFor.ToLower();
			foreach (string s in theItemCollection)
			{
				if (s.ToLower() == forLowerCase)
				{
					return true;
				}
			}
			return false;
		}
		private void Wpf_Mform_Closed(object sender, EventArgs e)
		{
			ADRAW.mf.Formclass_mf_Closed();
			if (CPublicVariables.dbGraphics != null)
			{
				CPublicVariables.dbGraphics.Dispose();
				// The field is cleared after disposal so later null checks on it do not reach the
				// disposed object.
				CPublicVariables.dbGraphics = null;
			}
		}


		#region HighlightBorderColor
		private void ModelListBase_GotKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
		{

			((ListBox)sender).BorderBrush = BrushFocused;
		}

		private void ModelListBase_LostKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
		{
			((ListBox)sender).BorderBrush = BrushUnfocused;
		}
		private void TabControlView_GotKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
		{
			TabControlView.BorderBrush = BrushFocused;
		}

		private void TabControlView_LostKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
		{
			// On losing focus the border takes the scroll viewer's background, so it blends in
			// rather than using BrushUnfocused as the list boxes do.
			TabControlView.BorderBrush = MyScrollViewer.Background;
		}
		#endregion

		void OnErrorListViewDoubleClick(object sender, MouseButtonEventArgs e)
		{
			ListBox listView = (ListBox)sender;
			// Only items that implement IParseError move the caret. Double-clicking elsewhere in
			// the list does nothing.
			IParseError error = listView.SelectedItem as IParseError;
			if (error != null)
			{
				editor.ActiveView.Selection.StartPosition = error.PositionRange.StartPosition;
				editor.Focus();
			}
		}

		private void TabSyntax_MouseUp(object sender, MouseButtonEventArgs e)
		{
			editor.Focus();
		}
		public bool IsPathDiagramView()
		{
			return TabPathDiagram.IsSelected;
		}
		public bool IsSyntaxView()
		{
			return TabSyntax.IsSelected;
		}
		internal void SwitchToSyntaxView()
		{
			TabControlView.SelectedItem = TabSyntax;
			// Forces a layout pass so the editor in the newly selected tab is measured and
			// arranged before it is asked to take focus.
			this.UpdateLayout();
			editor.Focus();
		}

		private void TabSyntax_GotFocus(object sender, RoutedEventArgs e)
		{
			MODULE2.EnableBasedOnDataScalingUse();
		}

		private void buttonSpare_Click_1(object sender, RoutedEventArgs e)
		{
			// The click only writes a log line and changes nothing else.
			ClassLibrary1.LogWriter.WriteLog("In buttonSpareClick1");
		}
	}
}
