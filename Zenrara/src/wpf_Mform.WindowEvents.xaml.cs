/*
 * Sets up the main window and handles its events. On load it translates menu headers and tooltips,
 * shows or hides controls based on development-machine and preview checks, and hooks the native
 * window procedure. It also registers a shutdown-block reason, runs the command-line commands and
 * selects the start tab. SetFileMenuNames builds one display name from the editor file path and
 * uses it for the file label and file menu items. File and plugin menu clicks are routed to save
 * prompts or form commands, and window size, position and state can be saved into fields and
 * restored later.
 */
namespace Zenrara
{
	using ActiproSoftware.Text;
	using ActiproSoftware.Text.Parsing;
	using Zenrara.Definitions;
	using Zenrara.Interface;
	using ClassLibrary1;
	using ColorAccess;
	using Infragistics.Shared;
	using Infragistics.Win.UltraWinToolbars;
	using Microsoft.Win32;
	using RDotNet;
	using RDotNet.Devices;
	using System;
	using System.Collections.Generic;
	using System.ComponentModel;
	using System.Diagnostics;
	using System.Diagnostics.Eventing;
	using System.Diagnostics.Eventing.Reader;
	using System.IO;
	using System.Threading;
	using System.Windows;
	using System.Windows.Controls;
	using System.Windows.Controls.Primitives;
	using System.Windows.Forms.Integration;
	using System.Windows.Interop;
	using System.Windows.Markup;
	using System.Windows.Media;
    using System.Windows.Threading;

	public partial class wpf_Mform : System.Windows.Window, System.Windows.Markup.IComponentConnector
	{
		/// <summary>
		/// Picks the display name from the editor file path: with ViewHasOwnDesk it is the full
		/// path, otherwise the name without extension, e.g. C:\data\model.R becomes model.
		/// </summary>
		internal void SetFileMenuNames()
		{
			this.menuItem4.IsChecked = CmdBank1.ViewHasOwnDesk;
			string useThisFilePath = CyveTia.FrmScript.GetUserFunctionEditorUseThisFilePath();
            string text = useThisFilePath;
			// A path equal to this encoded value counts as no file, so every empty-name branch
			// below applies.
			if (text == EncodedStrings.Get(3305))
			{
				useThisFilePath = "";
			}
			string fileNameWithoutExtension3 = Path.GetFileNameWithoutExtension(useThisFilePath);
			string fileNameWithoutExtension = fileNameWithoutExtension3;
			string strB = null;
			if (CmdBank1.ViewHasOwnDesk)
			{
				strB = useThisFilePath;
			}
			else
			{
				strB = fileNameWithoutExtension;
			}
			// The label uses a fixed message when there is no name, and the macro with the name
			// otherwise.
			if (string.IsNullOrEmpty(strB))
			{
				this.label1.Text = rr.xr(EncodedStrings.Get(82900));
			}
			else
			{
				string text4 = EncodedStrings.Get(97086);
				this.label1.Text = rr.xrMacro(text4, strB);
			}
			this.menuItem5.Header = rr.xr(EncodedStrings.Get(97125));
			this.menuItem6.Header = rr.xr(EncodedStrings.Get(97170));
			this.menuItem7.Header = rr.xr(EncodedStrings.Get(97235));
			this.menuItem9.Header = rr.xr(EncodedStrings.Get(97288));
			this.menuItem4.Header = rr.xr(EncodedStrings.Get(97385));
			// menuItem9, menuItem8 and menuItem4 all depend on the same empty test, so they are
			// enabled or visible together, or disabled or collapsed together.
			if (string.IsNullOrEmpty(strB))
			{
				this.menuItem9.IsEnabled = false;
			}
			else
			{
				this.menuItem9.IsEnabled = true;
			}
			if (!string.IsNullOrEmpty(strB))
			{
				// This header always uses the name without extension, even when the label shows
				// the full path.
				this.menuItem8.Header = rr.xrMacro(EncodedStrings.Get(97444), fileNameWithoutExtension);
				this.menuItem8.Visibility = Visibility.Visible;
			}
			else
			{
				this.menuItem8.Visibility = Visibility.Collapsed;
			}
			if (string.IsNullOrEmpty(strB))
			{
				this.menuItem4.IsEnabled = false;
			}
			else
			{
				this.menuItem4.IsEnabled = true;
			}
		}
		/// <summary>
		/// The CancelEventArgs is passed on, and its Cancel flag is the means by which the close
		/// can be stopped.
		/// </summary>
		private void wpf_Mform_Closing(object sender, CancelEventArgs e)
		{
			CmdBank1.MainCommands.OnClosingMform(e);
		}
		/// <summary>
		/// True when the OS major version is 6 or higher; the loader uses it for the trace message
		/// and to gate ShutdownBlockReasonCreate.
		/// </summary>
		private bool testSystem()
		{
			OperatingSystem oSVersion = Environment.OSVersion;
			System.Version version = oSVersion.Version;
			int major = version.Major;
			return major >= 6;
		}
		private void wpf_Mform_Loaded(object sender, RoutedEventArgs e)
		{
			WindowsFormsHost.EnableWindowsFormsInterop();
			HwndSource hwndSource;
			if (rr.UseToolTips())
			{
				string str = EncodedStrings.Get(97471);
				this.listControl1.ToolTip = rr.xr(str);
				this.listControl2.ToolTip = rr.xr(EncodedStrings.Get(97496));
				this.listControl3.ToolTip = rr.xr(EncodedStrings.Get(97521));
				this.listControl4.ToolTip = rr.xr(EncodedStrings.Get(97568));
				this.listControl5.ToolTip = rr.xr(EncodedStrings.Get(97619));
				this.tbtnScriptLogClear.ToolTip = rr.xr(EncodedStrings.Get(97684));
				this.tbtnShowScriptResult.ToolTip = rr.xr(EncodedStrings.Get(97795));
			}
			// Menu headers and toolbar tooltips are translated before anything else reads them;
			// both helpers take numeric text ids from the Tag of each item.
			this.filetmp2();
			this.ControlTiTmp();
			this.menu1.Header = rr.xr(EncodedStrings.Get(97864));
			this.tabTraceLog.Header = rr.xr(EncodedStrings.Get(97897));
			this.tabCommandPalette.Header = rr.xr(EncodedStrings.Get(97934));
			this.menuItem6.Visibility = Visibility.Collapsed;
			this.FrmOpenFile.Focus();
			if (!Su.OnDevelopmentMachine())
			{
				this.MenuItemL1.Visibility = Visibility.Collapsed;
				this.S121Button.Visibility = Visibility.Collapsed;
			}
			// The native handle exists only once the window is loaded, so the hook and the
			// shutdown-block reason are set up here.
			hwndSource = HwndSource.FromHwnd(new WindowInteropHelper(this).Handle);
			hwndSource.AddHook(new HwndSourceHook(this.WndProc));
			if (testSystem())
			{
				Trace.WriteLine(EncodedStrings.Get(97957));
			}
			else
			{
				Trace.WriteLine(EncodedStrings.Get(98034));
			}
			// Because of short-circuiting, the native call is skipped on older systems; a false
			// return from it only writes an untranslated trace line, and loading continues.
			if (testSystem() && !ShutdownBlockReasonCreate(hwndSource.Handle, this.NativeReasonText()))
			{
				string text = EncodedStrings.Get(98119);
				text = ClassLibrary1.rr.NoTranslate(text);
				Trace.WriteLine(text);
			}
			// Only the first entry of LeftControlDockNavigatorColor is used for the background.
			CmdBank1.Mform.LeftPaneControlDockingManager.Background = new SolidColorBrush(SystemZenrara.ZenraraColor(CmdBank1.LeftControlDockNavigatorColor[0]));
			CmdBank2.SetControlPathNavigatorVisible();
			if (ClassLibrary1.Technical.Preview())
			{
				this.chkBoxShowPathNavigator.Visibility = Visibility.Visible;
				this.menuItem13.Visibility = Visibility.Visible;
			}
			if (ClassLibrary1.Technical.EnableStan())
			{
				this.chkBoxStan.Visibility = Visibility.Visible;
			}
			else
			{
				this.chkBoxStan.Visibility = Visibility.Collapsed;
			}
			if (ClassLibrary1.Technical.Preview())
			{
				this.chkDockPath.Visibility = Visibility.Visible;
			}

            // Command-line commands run one at a time in their given order, after the controls
            // above are configured.
            for (int i = 0; i < CommandLineParser.Commands.Count; i++)
            {
                string text2 = CommandLineParser.Commands[i];
                CmdBank3.CmdLine2Cmd(text2);
            }
			
			this.ListEditEvent(this.listControl1);
			this.ListEditEvent(this.listControl2);
			this.ListEditEvent(this.listControl3);
			this.ListEditEvent(this.listControl4);
			this.ListEditEvent(this.listControl5);
			this.ListEditEvent(this.listControl6);

			// StartTab is compared with two encoded values; any other value leaves the default tab
			// selected.
			string startTab = this.StartTab;
			if (startTab == EncodedStrings.Get(98202))
			{
				this.listControl6.SelectedItem = this.tabTraceLog;
			}
			else if (startTab == EncodedStrings.Get(98225))
			{
				this.ShowCommandPalette();
			}

			RecentFiles.UpdateAllRecentMenuLists();
			this.SetScriptResultMenu();
			this.FinishLoading();
			this.timer2 = new System.Windows.Forms.Timer();
			this.timer2.Interval = 1000;
			this.timer2.Enabled = true;
		}
		private void ListEditEvent(System.Windows.Controls.Control C)
		{
			C.BorderBrush = SystemColors.ControlBrush;
		}
		private void SetScriptResultMenu()
		{
			// ProgramPath's result is joined directly to the file name, so it must end with a
			// separator. When the file is missing, these controls keep the visibility they already
			// have.
			string path = GetPaths.ProgramPath() + "ScriptResult.txt";
			bool flag = File.Exists(path);
			if (flag)
			{
				this.chkBoxZenraraScript.Visibility = Visibility.Visible;
				this.menuScriptResult.Visibility = Visibility.Visible;
				this.chkBoxZenraraScript.Height = 60.0;
			}
		}
		
        /// <summary>
        /// Walks two levels of the main menu and the top level of the plugin menu. Top-level main
        /// menu entries are hard-cast and must be MenuItem, while nested entries use as, so
        /// non-MenuItem children arrive as null and ToolTipSos ignores them.
        /// </summary>
        private void filetmp2()
		{
			foreach (object obj in this.mainMenu.Items)
			{
				MenuItem menuItem = (MenuItem)obj;
				this.ToolTipSos(menuItem);
				foreach (object obj2 in menuItem.Items)
				{
					MenuItem subItem = obj2 as MenuItem;
					this.ToolTipSos(subItem);
				}
			}
			foreach (object obj3 in this.MenuPlugins.Items)
			{
				MenuItem pluginItem = obj3 as MenuItem;
				this.ToolTipSos(pluginItem);
			}
		}
		
        private void ToolTipSos(MenuItem item)
		{
			
			if (rr.UseToolTips())
			{
				// Items without a Tag, or with neither a Command nor children, keep their header
				// and tooltip unchanged.
				bool flag = item != null && item.Tag != null && (item.Command != null || item.Items.Count > 0);
				if (flag)
				{
					bool flag2 = !string.IsNullOrEmpty(item.Tag.ToString());
					if (flag2)
					{
						// The Tag must hold an integer, since int.Parse throws otherwise. It is
						// the header text id, and the tooltip id is 41000 higher, e.g. Tag 120
						// gives header id 120 and tooltip id 41120.
						int num = int.Parse(item.Tag.ToString());
						string text = rr.TranslatedString((item.Header == null) ? null : Convert.ToString(item.Header), num);
						// Removing underscores means WPF shows no access-key marker in the header.
						text = Su.Replace_every_string(text, "_", "");
						item.Header = text;
						string text2 = rr.TranslatedString("", num + 41000);
						// An empty translation leaves the existing tooltip in place.
						if (!string.IsNullOrEmpty(text2))
						{
							item.ToolTip = text2;
						}
					}
				}
			}
			else if (item != null)
			{
				item.ToolTip = null;
			}
		}
		
        /// <summary>
        /// The foreach casts every toolbar item to ToggleButton, so any other item type throws
        /// InvalidCastException. It uses the same Tag plus 41000 tooltip id as ToolTipSos, but
        /// assigns the translation even when it is empty.
        /// </summary>
        private void ControlTiTmp()
		{
			foreach (ToolBar toolBar in this.toolBarTray1.ToolBars)
			{
				foreach (ToggleButton toggleButton in toolBar.Items)
				{
					if (rr.UseToolTips())
					{
						object tag = toggleButton.Tag;
						if (tag != null && !string.IsNullOrEmpty(toggleButton.Tag.ToString()))
						{
							int num = int.Parse(toggleButton.Tag.ToString());
							toggleButton.ToolTip = rr.TranslatedString("", num + 41000);
                        }
                    }
                    else
                    {
						toggleButton.ToolTip = null;
                    }
                }
            }
        }
        /// <summary>
        /// Message 26 sets GlobalRestartSession to 3 and lets the message continue. Message 17 sets
        /// the shutdown flag, traces lParam and wParam, and is marked handled with a zero result,
        /// so default processing is skipped. Message 22 is only traced.
        /// </summary>
        private IntPtr WndProc(IntPtr hwnd, int msg, IntPtr wParam, IntPtr lParam, ref bool handled)
		{
			bool flag = msg == 26;
			if (flag)
			{
				CmdBank1.Mform.GlobalRestartSession = 3;
			}
			else
			{
				bool flag2 = msg == 17;
				if (flag2)
				{
					CmdBank1.Mform.GlobalTaskBarIsShuttingDown = true;
					string text = EncodedStrings.Get(98303);
					int value = lParam.ToInt32();
					string text2 = value.ToString();
					string text3 = EncodedStrings.Get(98404);
					value = wParam.ToInt32();
					string str = text + text2 + text3 + value.ToString();
					Trace.WriteLine(str);
					handled = true;
					return IntPtr.Zero;
				}
				bool flag3 = msg == 22;
				if (flag3)
				{
					string str2 = EncodedStrings.Get(98425);
					int value = lParam.ToInt32();
					string text4 = value.ToString();
					string text5 = EncodedStrings.Get(98404);
					value = wParam.ToInt32();
					string str3 = str2 + text4 + text5 + value.ToString();
					Trace.WriteLine(str3);
				}
			}
			return IntPtr.Zero;
		}
		private void buttonSpare_Click(object sender, RoutedEventArgs e)
		{
			experimental experimental = new experimental();
			experimental.ShowDialog();
		}
		private void MenuPlugins_Click(object sender, RoutedEventArgs e)
		{
			// e.Source is the item actually clicked, because Click bubbles up from nested items;
			// items whose Tag is not a FormName_t are ignored.
			MenuItem menuItem = (MenuItem)e.Source;
			bool flag = menuItem.Tag is ZenraraFormNames.FormName_t;
			if (flag)
			{
				ZenraraFormNames.FormName_t winform = (ZenraraFormNames.FormName_t)menuItem.Tag;
				CmdBank3.CmdLine2Cmd(winform);
			}
		}
		private void MenuFile_Click(object sender, RoutedEventArgs e)
		{
			MenuItem menuItem = (MenuItem)e.Source;
			// Items with a bound Command are left to that command, and only command-less items
			// reach HandleMenu.
			bool flag = menuItem.Command == null;
			if (flag)
			{
				this.HandleMenu(menuItem);
			}
		}
		/// <summary>
		/// Saves the status of the previous file, then prompts with the item's Tag as the first
		/// argument. Any result except pdCancel removes the clicked item from menuFile; pdNoSave is
		/// only the starting value and is overwritten. Exceptions go to GEHandler rather than
		/// escaping the click.
		/// </summary>
		private void HandleMenu(MenuItem ControlMenu)
		{
			try
			{
				PD.pdSaveChangesReturnEnum pdSaveChangesReturnEnum = PD.pdSaveChangesReturnEnum.pdNoSave;
                FileStatusModule.SaveOpenFilesStatus(CmdBank1.Cmd.OldFile);
				pdSaveChangesReturnEnum = PerformFunctions.UserSavingPromptFromMacro((ControlMenu.Tag == null) ? null : Convert.ToString(ControlMenu.Tag), "Filename1", true, pd.PDSaveChangesEnum.pdPromptToSaveChanges);
				bool flag = pdSaveChangesReturnEnum != PD.pdSaveChangesReturnEnum.pdCancel;
				if (flag)
				{
					this.menuFile.Items.Remove(ControlMenu);
				}
			}
			catch (Exception exception)
			{
				GEHandlerModule.GEHandler(exception);
			}
		}
		/// <summary>
		/// Top is stored in MFormWindowLocation. RestoreMFormWindowCoordinates writes these fields
		/// back, so calling it before any save applies the fields' default values.
		/// </summary>
		public void SaveMFormWindowCoordinates()
		{
			this.MFormWindowState = CmdBank1.Mform.WindowState;
			this.MFormWindowWidth = CmdBank1.Mform.Width;
			this.MFormWindowHeight = CmdBank1.Mform.Height;
			this.MFormWindowLocationX = CmdBank1.Mform.Left;
			this.MFormWindowLocation = CmdBank1.Mform.Top;
		}
		public void RestoreMFormWindowCoordinates()
		{
			CmdBank1.Mform.WindowState = this.MFormWindowState;
			CmdBank1.Mform.Width = this.MFormWindowWidth;
			CmdBank1.Mform.Height = this.MFormWindowHeight;
			CmdBank1.Mform.Left = this.MFormWindowLocationX;
			CmdBank1.Mform.Top = this.MFormWindowLocation;
		}
		/// <summary>
		/// Each tick only delegates to time2Tmp.
		/// </summary>
		private void timer2_Tick(object sender, EventArgs e)
		{
			this.time2Tmp();
		}
	}
}
