/*
 * Lets the user pick, create, edit or clear the identification-code file used by the status bar,
 * and keeps a list box of such files in step with a file system watcher. It also controls the
 * switch between the drawing and syntax tabs. The context-menu handlers lead into
 * CreateNewEstimand and PutChangeAttentionFile, which store the in-use path and refresh the status
 * text. Watcher events are posted to the UI dispatcher, where the add and remove helpers update
 * the list. Tab switching parses the script first and uses the shared lastActivate field to know
 * which tab is being left.
 */
using System;
using System.Windows.Input;
using System.Windows;
using System.Windows.Media.Animation;
using System.IO;
using System.Collections.Generic;
using System.Windows.Controls;
using ActiproSoftware.Windows.Controls.Docking;
using ActiproSoftware.Text.Implementation;
using Microsoft.VisualBasic;

namespace Zenrara
{
	public partial class wpf_Mform : Window
	{
		/// <summary>
		/// ヘルプボタンを表示する。ヘルプのファイルがないときは何もしないと表記する
		/// </summary>
		private bool ToolBarTray_MouseUp(TextBlock snd)
		{
			// Help opens only when the pointer is still over the block and its Tag holds non-empty
			// text; that text is passed as a file name or context ID, and the helper's result is
			// returned so the caller knows whether help opened.
			if (snd != null && snd.IsMouseOver)
			{
				if (snd.Tag != null && !string.IsNullOrEmpty(snd.Tag.ToString()))
				{
					string s = snd.Tag.ToString();
					return ClassLibrary1.HelpHelper.ShowByFileNameOrContextID(s);
				}
			}
			return false;
		}
		/// <summary>
		/// Same check for the whole tray; returns false when no help text is attached.
		/// </summary>
		private bool ToolBarTray_MouseUp(ToolBarTray snd)
		{
			if (snd != null && snd.IsMouseOver)
			{
				if (snd.Tag != null && !string.IsNullOrEmpty(snd.Tag.ToString()))
				{
					return ClassLibrary1.HelpHelper.ShowByFileNameOrContextID(snd.Tag.ToString());
				}
			}
			return false;
		}
		/// <summary>
		/// スクリプト記述欄にフォーカスがあるかどうか
		/// </summary>
		/// <returns></returns>
		internal bool TextBoxSyntaxFocused()
		{
			// Focus is read from the indicator image's opacity: only exactly 1 counts as focused,
			// so any partial value counts as unfocused.
			return MainWindow.mform.imageSyntaxFocus.Opacity == 1;
		}
		private void ContextMenuStatusCreateNewEstimand_Click(object sender, RoutedEventArgs e)
		{
			CreateNewEstimand(CyveTia.FrmScript.BuiltInIdentificationCode);
		}
		private void ContextMenuStatusDisplayFullPath_Click(object sender, RoutedEventArgs e)
		{
			// Toggles between full path and short name, then redraws the status text so the change
			// shows at once.
			MainWindow.FullPath = !MainWindow.FullPath;
			SetTextOfStatusBarItemEstimand();
		}
		private void ContextMenuStatusEdit_Click(object sender, RoutedEventArgs e)
		{
			CreateNewEstimand(CyveTia.FrmScript.GetUserFunctionEditorUseThisFilePath());
		}
		private void ContextMenuStatusEditSomeEstimand_Click(object sender, RoutedEventArgs e)
		{
			// An empty result means the dialog was cancelled or failed, so no editor opens.
			string fn = GetSomeEstimandFilePath();
			if (!string.IsNullOrEmpty(fn))
			{
				CreateNewEstimand(fn);
			}
		}
		/// <summary>
		/// 「新しい識別式を作る」ボタンから、または、すでに識別式が選ばれている状態で「編集する」を
		/// クリックして、エディターフォームを開くメインメソッド
		/// </summary>
		/// <param name="d">しないかもしれないファイル名</param>
		private void CreateNewEstimand(string d)
		{
			// Leaves before any drawer is closed or dialog shown when code editing is not allowed.
			if (!CyveTia.CustomCode.IsCodeEditingAllowed(true))
			{
				return;
			}

			MainModule.CloseModelDrawer();
			// For the built-in code or no file at all, with more than one group in common mode,
			// the user must answer Yes to go on.
			if (d == CyveTia.FrmScript.BuiltInIdentificationCode || string.IsNullOrEmpty(d))
			{
				if (pd.GetNGroups() > 1 && MainWindow.IsCommon)
				{
					if (ClassLibrary1.Su.WinformsMessageBox(ClassLibrary1.rr.xrMacro("Built_in_Identification_Code_no_longer_applies", Path.GetFileName(d)), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.None) == System.Windows.Forms.DialogResult.No)
					{
						return;
					}
				}
			}
			else if (IsCommonBareFileInMultipleGroups(d))
			{
				// A named common bare file is refused; IsCommonBareFileInMultipleGroups has
				// already shown the message.
				return;
			}

			try
			{
				CyveTia.EditorForBootstrapEstimands f = null;
				CyveTia.FrmScript.NameLists n = MainModule.GetVariableParameterAndGroupNamesHelper();
				// The name lists are filled before the missing-data check and the editor, since
				// both receive them.
				n.ParameterNames = MainModule.Get_ParameterNames_For_Script();
				n.GroupNames = MainModule.Get_GroupNames_For_Script();
				// Stops without opening the editor when DetectTotallyMissingData returns true.
				bool dtmd = MainModule.DetectTotallyMissingData(n);
				if (dtmd)
				{
					return;
				}
				CyveTia.FrmScript.CheckIfInstanceAlreadyExists();
				f = new CyveTia.EditorForBootstrapEstimands(d, n);
				this.PopulateVariablesCombo(f.theForm, n.ParameterNames);
				// Modal, so the code below runs only after the editor closes; the dialog result is
				// not used.
				System.Windows.Forms.DialogResult du = f.theForm.ShowDialog();
			}
			catch (Exception ex)
			{
				// Any failure while preparing or showing the editor is reported in a system-modal
				// box, and the in-use file is left unchanged.
				var tmpVar = Interaction.MsgBox(ex.Message, MsgBoxStyle.SystemModal, "ApplyHelp");
				return;
			}
			// If the editor's last file path now differs from the in-use path, that file becomes
			// the in-use file and the status bar is refreshed.
			string x0 = CyveTia.FrmScript.GetUserFunctionEditorFilePath();
			string Y0 = CyveTia.FrmScript.GetUserFunctionEditorUseThisFilePath();
			if (x0 != Y0)
			{
				MainWindow.mform.PutChangeAttentionFile(CyveTia.FrmScript.GetUserFunctionEditorFilePath());
			}
		}
		private void PopulateVariablesCombo(CyveTia.FrmScript f, List<string> _ParameterNames)
		{
			List<List<string>> VariableNames = new List<List<string>>();
			// Builds one sorted name list per group, for groups 1 to NGroups, so the list at
			// position 0 belongs to group 1.
			for (int igroup = 1; igroup <= pd.NGroups; ++igroup)
			{
				List<string> names = new List<string>();
				pd.GroupSelect(igroup);
				foreach (PDElement w in pd.PDElements)
				{
					if (w.IsVariable())
					{
						// The quote token in each name is turned into a double-quote character
						// before AddName receives the name.
						MainModule.AddName(ClassLibrary1.Su.Replace_every_string(w.NameOrCaption, StringsHelper.Quote, "\""), names);
					}
				}
				names.Sort();
				VariableNames.Add(names);
			}
			// Sorts the caller's parameter list in place before it fills the editor's combo.
			_ParameterNames.Sort();
			f.PopulateParameterCombo(_ParameterNames);
			f.PopulateVariablesCombo(VariableNames);
		}
		private void ContextMenuStatusDoNotUse_Click(object sender, RoutedEventArgs e)
		{
			// An empty path clears the in-use file.
			PutChangeAttentionFile("");

		}
		internal void PutChangeAttentionFile(string _pathToNnote)
		{

			// The setter runs only when the path changes, but the status text is refreshed either
			// way.
			if (_pathToNnote != CyveTia.FrmScript.GetUserFunctionEditorUseThisFilePath())
			{
				// 新規作成したときと「使用しない」にしたとき
				CyveTia.FrmScript.SetUserFunctionEditorUseThisFilePath(_pathToNnote);
			}
			SetTextOfStatusBarItemEstimand();
		}

		private void ContextMenuStatusSelectEstimand_Click(object sender, RoutedEventArgs e)
		{
			MainModule.CloseModelDrawer();
			// Does nothing while Get_CodeClipping returns true.
			if (MainModule.Get_CodeClipping())
			{
				return;
			}
			string fn = GetSomeEstimandFilePath();
			if (!string.IsNullOrEmpty(fn))
			{
				// Applies the same group check as CreateNewEstimand, so a refused file never
				// becomes the in-use file.
				if (IsCommonBareFileInMultipleGroups(fn))
				{
					return;
				}
				PutChangeAttentionFile(fn);
			}
		}
		/// <summary>
		/// 使用する識別式ファイルをダイアログで選ばせ、そのパスを返す
		/// </summary>
		/// <returns></returns>
		private string GetSomeEstimandFilePath()
		{
			try
			{
				var ofd = new System.Windows.Forms.OpenFileDialog();
				ofd.Title = (ClassLibrary1.rr.xr("Identification_code_file_to_use"));
				ofd.Filter = CyveTia.FrmScript.FileTypeFilter(true);
				// The dialog starts in the folder of the in-use file, or else of the editor's last
				// file; if neither is set, the dialog keeps its default folder.
				string startFolder = CyveTia.FrmScript.GetUserFunctionEditorUseThisFilePath();
				if (string.IsNullOrEmpty(startFolder))
				{
					startFolder = CyveTia.FrmScript.GetUserFunctionEditorFilePath();
				}
				if (!string.IsNullOrEmpty(startFolder))
				{
					try
					{
						ofd.InitialDirectory = DirectoryName(startFolder);
					}
					catch (Exception ex)
					{
					}
				}
				if (ofd.ShowDialog() == System.Windows.Forms.DialogResult.OK)
				{
					return ofd.FileName;
				}
				return "";
			}
			catch (Exception ex)
			{
				// Errors go to the general handler and an empty string is returned, which callers
				// treat like a cancel.
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
				return "";
			}
		}
		string DirectoryName(string filename)
		{
			try
			{
				// A bare name such as "a.txt" has no folder part, so GetDirectoryName gives an
				// empty string and the current working directory is used instead; any exception
				// yields "".
				string drct = Path.GetDirectoryName(filename);
				if (string.IsNullOrEmpty(drct))
				{
					drct = Directory.GetCurrentDirectory();
				}
				return drct;
			}
			catch (Exception ex)
			{
				return "";
			}
		}

		/// <summary>
		/// ステータスバーのテキストブロック入力および＋をクリックしたとき表示される
		/// コンテキストメニューで複数の設定ができるという表示
		/// </summary>
		private void StatusBarItem1_KeyUp(object sender, KeyEventArgs e)
		{
			// Enter opens the same context menu as a left click, so the menu can be reached from
			// the keyboard.
			if (e.Key == Key.Return)
			{
				ContextMenuStatusEstimand.IsOpen = true;
			}
		}
		/// <summary>
		/// ステータスバーのテキストブロック入力および＋をクリックしたとき表示される
		/// コンテキストメニューで複数の設定ができるという表示
		/// </summary>
		private void StatusBarItem1_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
		{
			ContextMenuStatusEstimand.IsOpen = true;
		}

		/// <summary>
		/// 図を描く画面と構文の画面の切り替え
		/// </summary>
		private void TabControlView_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{

			// Ignores changes while case selection is unavailable, and changes raised by the
			// nested tab controls, which arrive with a different OriginalSource.
			if (MainWindow.AvailableCaseSelection == false)
			{
				return;
			}
			if (e.OriginalSource != this.tabControlView)
			{
				return;
			}
			// This event fires for the container TabControl and for the
			// child tabControlViewPathDiagram and tabControlViewAnalysisProperties.
			// This property is checked before any SelectionChanged code is run.

			Console.WriteLine("TabControlView_SelectionChanged");


			// lastActivate holds the tab shown before this change. When leaving the syntax tab
			// with its view focused, a successful parse accepts the switch and returns, while a
			// failed parse calls ResetView and falls through to the per-tab steps below. When the
			// view is not focused, the user is warned and sent back to the syntax tab.
			if (object.ReferenceEquals(lastActivate, this.tabSyntax))
			{
				if (SyntaxEditorForScript.ViewFocused())
				{
					bool parseCheck = SyntaxEditorForScriptModule.ParseScript();
					if (parseCheck)
					{
						MainModule.CloseModelDrawer();
						lastActivate = (TabItem)this.tabControlView.SelectedItem;
						MainModule.CurrentSelectedTabPage();
						return;
					}
					pd.ResetView();
				}
				else
				{
					if (this.tabControlView.SelectedItem != this.tabSyntax)
					{
						var x = Interaction.MsgBox(ClassLibrary1.rr.xr("A_syntax_error_has_occurred_in_model_specification_. _Go_back_to_the_specification_or_disregard?"), MsgBoxStyle.SystemModal);
						this.tabControlView.SelectedItem = this.tabSyntax;
					}
					return;
				}
			}
			else
			{
				// When coming from another tab, any target except the drawing tab is refused while
				// the parse-errors box has text, and the drawing tab is selected instead.
				if (this.tabControlView.SelectedItem != this.tabDrawing)
				{
					if (!string.IsNullOrEmpty(CodeEditor.GetTextOfParseErrorsBox(false)))
					{
						this.tabControlView.SelectedItem = this.tabDrawing;
						return;
					}
				}
				if (SyntaxEditorForScriptModule.ParseScript())
				{
					MainModule.CloseModelDrawer();
					lastActivate = (TabItem)this.tabControlView.SelectedItem;
					MainModule.CurrentSelectedTabPage();
					return;
				}
			}


			// Reached only after a parse has failed; the new tab is recorded before the per-tab
			// work.
			lastActivate = (TabItem)this.tabControlView.SelectedItem;
			if (this.tabControlView.SelectedItem == this.tabDrawing)
			{
				// Elements is read from 1 to ElementCount, and only elements flagged
				// RandomSizeAndLocation get a new size and location.
				for (int i = 1; i <= MainWindow.ElementCount; i++)
				{
					if (MainWindow.Elements[i].RandomSizeAndLocation)
					{
						pd.WhenRun_PDElement_SizeAndLocation(MainWindow.Elements[i]);
					}
				}
				// syCheck is true when the script fails to parse; in that case UndoToHere and
				// UndoResume bracket Reposition and the caption step.
				bool syCheck = !SyntaxEditorForScriptModule.ParseScript();
				if (syCheck)
				{
					pd.UndoToHere();
				}
				pd.Reposition();
				pd.MakeDisplayCaptionsProtectedForBlank();
				if (syCheck)
				{
					pd.UndoResume();
				}
				// mCloseStyle records the active view: the plain query-unload constant for the
				// drawing tab, and the same constant with "SE" appended for the syntax tab.
				mCloseStyle = Constants.vbQueryUnload;
			}
			else if (this.tabControlView.SelectedItem == this.tabSyntax)
			{
				if (MainWindow.mgCollection != null)
				{
					MainWindow.mgCollection.HideAll();
				}
				AfterSwitchToSyntaxView();
				mCloseStyle = Constants.vbQueryUnload + "SE";
			}
			MainModule.AfterTabChanged();
		}
		private System.Windows.Visibility CollapsedIf(bool t)
		{
			if (t)
			{
				return System.Windows.Visibility.Visible;
			}
			return System.Windows.Visibility.Collapsed;
		}
		private System.Windows.Visibility VisibleIf(bool t)
		{
			if (t)
			{
				return System.Windows.Visibility.Collapsed;
			}
			return System.Windows.Visibility.Visible;
		}
		internal void SwitchToDrawTab_IfGraphical()
		{
			// On the syntax tab the drawing tab is always selected; otherwise the decision is left
			// to SwitchToDrawTabIfShowingAnyIntermediateOutputPage.
			if (this.tabControlView.SelectedItem == this.tabSyntax)
			{
				// 解析モデルの構文に記入しそれを今実行しようとしているとき
				SwitchToDrawTab();
			}
			else
			{
				SwitchToDrawTabIfShowingAnyIntermediateOutputPage();
			}
		}
		/// <summary>
		/// 構文を実行する前などに途中でタブを描画に切り替えたいときに使われる
		/// </summary>
		internal void SwitchToDrawTab()
		{
			this.tabControlView.SelectedItem = this.tabDrawing;
		}
		internal void AfterSwitchToSyntaxView()
		{
			// The refresh runs only when IsSyntaxView returns true.
			if (IsSyntaxView())
			{
				RefreshSyntaxView();
			}
		}
		/// <param name="_fpath"></param>
		/// <returns></returns>
		private bool IsCommonBareFileInMultipleGroups(string _fpath)
		{
			// Returns true, after telling the user, only when the lowercased extension equals the
			// built-in code string followed by the lowercased common extension and there is more
			// than one group in common mode.
			if (Path.GetExtension(_fpath).ToLower() == CyveTia.FrmScript.BuiltInIdentificationCode + ZenraraSeedManager.CommonEstimandFilenameExtension().ToLower())
			{
				if (pd.GetNGroups() > 1 && MainWindow.IsCommon)
				{
					string str = ClassLibrary1.rr.xrMacro("Built_in_Identification_Code_no_longer_applies_to_the_file_ø.", Path.GetFileName(_fpath));
					ClassLibrary1.Su.WinformsStandardMessageBox(str);
					return true;
				}
			}
			return false;
		}

		private void AddOneEstimandInCheckList(string _fpath)
		{
			// Only files with EstimandFileExtension are listed. The name is added without its
			// extension, and only if no case-insensitive match exists, so a repeated create event
			// adds nothing.
			if (Path.GetExtension(_fpath).ToLower() != EstimandFileExtension)
			{
				return;
			}
			if (File.Exists(_fpath))
			{
				string name = Path.GetFileNameWithoutExtension(_fpath);
				if (!IsFileUnsaved(ListBoxEstimands.Items, name))
				{
					ListBoxEstimands.Items.Add(name);
					ListBoxEstimands.Items.Refresh();
				}
			}
		}

		private void RemoveOneEstimandInCheckList(string _fpath)
		{
			if (Path.GetExtension(_fpath).ToLower() != EstimandFileExtension)
			{
				return;
			}
			// The entry is removed only if the file is really gone, so a file that was deleted and
			// then recreated keeps its entry.
			if (!File.Exists(_fpath))
			{
				ListBoxEstimands.Items.Remove(Path.GetFileNameWithoutExtension(_fpath));
			}
		}

		/// <summary>
		/// 監視しているフォルダにファイルが作られたとき、チェックリストにそのファイル名を入れる
		/// </summary>
		private void TheFileSystemWatcher_Created(Object sender, System.IO.FileSystemEventArgs e)
		{

			try
			{
				// FileSystemWatcher raises its events on a worker thread, so the list update is
				// posted to the UI dispatcher instead of running here.
				this.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal, new DelegateSubOneStringArgument(AddOneEstimandInCheckList), e.FullPath);
			}
			catch (Exception ex)
			{
			}
		}

		/// <summary>
		/// ファイルの削除を感知したときチェックリストからそのファイル名を消し込みに行く
		/// </summary>
		private void TheFileSystemWatcher_Deleted(Object sender, System.IO.FileSystemEventArgs e)
		{
			try
			{
				this.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal, new DelegateSubOneStringArgument(RemoveOneEstimandInCheckList), e.FullPath);
			}
			catch (Exception ex)
			{
			}
		}
		private void TheFileSystemWatcher_Renamed(Object sender, System.IO.RenamedEventArgs e)
		{
			try
			{
				// A rename is handled as removing the old path and then adding the new one; both
				// are posted at the same priority, so they run in that order.
				var dop = this.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal, new DelegateSubOneStringArgument(RemoveOneEstimandInCheckList), e.OldFullPath);
				this.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal, new DelegateSubOneStringArgument(AddOneEstimandInCheckList), e.FullPath);
			}
			catch (Exception ex)
			{
			}
		}

		/// <summary>
		/// リストに同じ名前（大文字小文字を区別しない）がすでにあるかどうか
		/// </summary>
		/// <param name="cbox"></param>
		/// <param name="targt"></param>
		/// <returns></returns>
		private bool IsFileUnsaved(ItemCollection cbox, string targt)
		{
			// Compares lowercased strings, so "Model" matches "model"; every item must be a
			// string, or the foreach cast throws.
			string tLowerCase = targt.ToLower();
			foreach (string f in cbox)
			{

				string element = f.ToLower();
				if (element == tLowerCase)
				{
					// すでに登録してあったなら
					return true;
				}
			}
			return false;
		}
		private void wpf_Mform_Closed(object sender, EventArgs e)
		{
			// 設定パラメータの記録
			MainWindow.SettingsSaveParameter.SaveCurrentPersonalParameterData();
			// Settings are saved first; the graphics object is then disposed and set to null, so
			// later checks see that it is gone.
			if (CPublicVariables.dbGraphics != null)
			{
				CPublicVariables.dbGraphics.Dispose();
				CPublicVariables.dbGraphics = null;
			}
		}

		private void ModelListBase_GotKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
		{
			((ListBox)sender).BorderBrush = yellow;
		}

		private void ModelListBase_LostKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
		{
			((ListBox)sender).BorderBrush = gray;
		}

		private void TabControlView_GotKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
		{
			this.tabControlView.BorderBrush = yellow;
		}

		private void TabControlView_LostKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
		{
			// On losing focus, the border takes the intermediate output page's background colour.
			this.tabControlView.BorderBrush = this.tabPageIntermediateOutput.Background;
		}
		/// <summary>
		/// エラー一覧がダブルクリックされたとき
		/// </summary>
		private void OnErrorListViewDoubleClick(object sender, MouseButtonEventArgs e)
		{
			ListBox listView = (ListBox)sender;
			// Only rows that hold a parse error move the caret; it goes to the error's start
			// position, and the editor takes focus so typing resumes there.
			ActiproSoftware.Text.Parsing.IParseError rw = listView.SelectedItem as ActiproSoftware.Text.Parsing.IParseError;
			if (rw is object)
			{
				// Go to and focus the error position
				this.syntaxEditor.ActiveView.Selection.StartPosition = rw.PositionRange.StartPosition;
				this.syntaxEditor.Focus();
			}
		}

		private void TabSyntax_MouseUp(object sender, MouseButtonEventArgs e)
		{
			// Clicking the syntax tab sends keyboard focus straight into the editor.
			this.syntaxEditor.Focus();
		}
	}
}
