/*
 * Provides prefix completion for the InteractiveText box over a fixed command list, alongside the
 * window's field set and constructor. KeyUp finds the word before the caret, filters allCommands
 * by case-insensitive prefix and inserts the rest of the first match as selected text.
 * PreviewKeyDown then cycles the selected suggestion with Up and Down, swallows Tab so KeyUp can
 * accept it, and lets Backspace or Left discard it. The two handlers share commandString,
 * displayCommands and selectedIndex, and a pending suggestion is recognised only by a non-empty
 * selection.
 */
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.CompletionItems;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.Win32;
using Zenrara;
using ClassLibrary1;
using Infragistics.Win.UltraWinToolbars;
using MathNet.Numerics.Distributions;
using MathNet.Numerics.LinearAlgebra;
using RDotNet;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using System.Printing;
using System.Runtime;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;
using System.Security.Cryptography;
using System.Security.Permissions;
using System.Timers;
using System.Windows;
using System.Windows.Automation.Peers;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Shapes;
using System.Windows.Xps;
using System.Windows.Xps.Packaging;
using C1.Win.C1FlexGrid;
namespace Zenrara
{
	public partial class wpf_Mform : Window, global::System.Windows.Markup.IComponentConnector
	{
		/// <summary>
		/// Completion candidates, each a one-character string built from a character code in the
		/// constructor.
		/// </summary>
		private List<string> allCommands;

		/// <summary>
		/// Deferred LINQ query that reads the commandString field each time it is enumerated, so
		/// every Count or ElementAtOrDefault call filters again against the current word. It stays
		/// null until the first lookup.
		/// </summary>
		private IEnumerable<string> displayCommands;

		/// <summary>
		/// Index into displayCommands of the suggestion now shown. It is set to -1 when a lookup
		/// finds nothing, and Up and Down leave it alone while there are no matches.
		/// </summary>
		private int selectedIndex;

		/// <summary>
		/// Word being completed. Its length is where each suggestion's inserted remainder begins.
		/// </summary>
		private string commandString;

		private bool gridSelectionChanged;

		private bool editingDisabled;

		internal List<SyntaxEditorItem> syntaxEditorArr;

		private bool FormFullyLoaded_I;

		private PanelState[] IsMaximizedArray;

		private LayoutPosition layOut;

		private int nextSubfigNumber;

		private bool drawingJustFinished;

		internal const string SyntaxThemes = "SyntaxThemes";

		[AccessedThroughProperty("timer2")]
		private global::System.Windows.Forms.Timer _timer2;

		internal int helpCount;

		internal bool menuClick;

		internal Canvas DisplayCanvas;

		[AccessedThroughProperty("TheFileSystemWatcher")]
		private FileSystemWatcher _TheFileSystemWatcher;

		internal const string pathdiagram = "pathdiagram";

		internal const string syntax = "syntax";

		internal string greenLib;

		private const bool verbose = false;

		private bool isActive;

		private bool resultShown;

		private TabItem currResultTab;

		private bool codeShown;

		private WindowState wdowState;

		private double height1;

		private double width1;

		private double lastHeight;

		private double lastWidth;

		private PrintDialog printDialog1;

		private XpsDocument xpsDoc;

		private VisualsToXpsDocument visDoc;

		private string tempFolder;

		private const string PRESSAGN = "ag-mf-";

		private SolidColorBrush activeBrush;

		private SolidColorBrush inactiveBrush;

		internal Menu MainMenu;

		internal MenuItem File;

		internal MenuItem Login;

		internal MenuItem LoadFile;

		internal MenuItem Print;

		internal MenuItem ExportDiagram;

		internal MenuItem Exit;

		internal MenuItem MenuDisplay;

		internal MenuItem ResultsBar;

		internal MenuItem ImageDisplayMenuItem;

		internal StatusBar StatusText;

		internal StatusBarItem StatusText1;

		internal ContextMenu cntxExampleStuff;

		internal MenuItem mnuOpenExampleOne;

		internal MenuItem mnuOpenExampleTwo;

		internal MenuItem mnuOpenExampleThree;

		internal MenuItem mnuOpenExampleFour;

		internal MenuItem mnuOpenExampleFive;

		internal MenuItem mnuOpenExampleSix;

		internal TextBlock FilenameBox;

		internal ToolBarTray barTray;

		internal ToolBar SaveBar;

		internal ToggleButton LoadSession;

		internal ToggleButton OpenProject;

		internal ToolBar GenerationBar;

		internal ToggleButton Generate;

		internal ToolBar RunBar;

		internal ToggleButton Run;

		internal ToggleButton ViewP;

		internal ToolBar GraphBar;

		internal ToggleButton Graph;

		internal ToggleButton Display;

		internal ToggleButton Draw;

		internal ToggleButton ImageEdit;

		internal Grid mainGrid;

		internal StackPanel imageButtons;

		internal ToggleButton ImageOpen;

		internal ToggleButton ImageSave;

		internal Image CopyButton;

		internal Button cmdCopy;

		internal Button cmdPaste;

		internal ListBox FormulaListBox;

		internal ListBox ParameterList1;

		internal ListBox ParameterList2;

		internal ListBox ParameterList3;

		internal ListBox EquationList;

		internal TabControl bottomTab;

		internal TabItem resultsTab;

		internal ScrollViewer ResultsScroller;

		internal Viewbox ZoomBox;

		internal Viewbox ZoomBoxInverse;

		internal Grid ImageGrid;

		internal DrawingCanvas DiagramCanvas;

		internal ContextMenu dummyMenu;

		internal MenuItem UI;

		internal Separator Separator3;

		internal MenuItem InsertShape;

		internal Separator Separator4;

		internal MenuItem NewFreehand;

		internal MenuItem NewItem2;

		internal MenuItem NewItem3;

		internal MenuItem NewItem4;

		internal Separator Separator5;

		internal MenuItem Output;

		internal MenuItem TablePDF;

		internal MenuItem TableRTF;

		internal MenuItem TableHTML;

		internal MenuItem TableTab;

		internal MenuItem OutputItem6;

		internal MenuItem OutputItem7;

		internal MenuItem OutputItem8;

		internal MenuItem OutputItem9;

		internal MenuItem OutputItem10;

		internal Separator Separator6;

		internal MenuItem OutSettings;

		internal MenuItem RTFSet;

		internal MenuItem PDFSet;

		internal MenuItem SettingsItem4;

		internal MenuItem SettingsItem5;

		internal MenuItem SettingsItem6;

		internal TabItem codeTab;

		internal RowDefinition SyntaxEditorRow;

		internal RowDefinition ErrorListViewRow;

		internal SyntaxEditor SyntaxEditor1;

		internal ListView ErrorListView;

		internal GridViewColumn Title;

		internal GridViewColumn Line;

		internal GridViewColumn From;

		internal GridSplitter ImageSplitter;

		internal SyntaxEditor HTMLDiagEditor;

		internal GridSplitter splitter2;

		internal TextBox InteractiveText;

		internal Canvas ImageCanvas;

		internal Ellipse CopyIcon;

		private bool _contentLoaded;

		/// <summary>
		/// Windows API that records a reason string for the window to show when shutdown is
		/// blocked. The explicit LPWStr marshalling overrides CharSet.Ansi, so the string is passed
		/// as UTF-16, and ExactSpelling stops the lookup of an A or W suffixed name.
		/// </summary>
		[DllImport("user32.dll", EntryPoint = "ShutdownBlockReasonCreate", CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
		[return: MarshalAs(UnmanagedType.Bool)]
		public static extern bool ShutdownBlockReasonCreate(IntPtr hWnd, [MarshalAs(UnmanagedType.LPWStr)] string reason);

		public wpf_Mform()
		{
			allCommands = new List<string>
			{
				Conversions.ToString(Strings.ChrW(226)), Conversions.ToString(Strings.ChrW(229)), Conversions.ToString(Strings.ChrW(231)), Conversions.ToString(Strings.ChrW(243)), Conversions.ToString(Strings.ChrW(246))
			};
			gridSelectionChanged = false;
			editingDisabled = true;
			syntaxEditorArr = new List<SyntaxEditorItem>();
			FormFullyLoaded_I = false;
			IsMaximizedArray = null;
			layOut = LayoutPosition.Top_Mid;
			nextSubfigNumber = -1;
			drawingJustFinished = false;
			menuClick = false;
			_TheFileSystemWatcher = null;
			greenLib = "";
			currResultTab = null;
			codeShown = false;
			printDialog1 = null;
			// Temporary files share this prefix inside the ZenraraTemp folder.
			tempFolder = ClassLibrary1.GetPaths.ZenraraTemp() + "ag-mf-";
			activeBrush = SystemColors.ControlDarkDarkBrush;
			inactiveBrush = SystemColors.ControlBrush;
			// InitializeComponent loads the XAML and fills the named element fields, so CopyIcon,
			// ZoomBox, EquationList and DiagramCanvas can only be used after this call.
			InitializeComponent();
			// The cast throws if CopyIcon's fill in the XAML is not a VisualBrush. Pointing the
			// brush at ZoomBox makes the icon paint a live copy of that content.
			VisualBrush visualBrush = (VisualBrush)CopyIcon.Fill;
			visualBrush.Visual = ZoomBox;
			DisplayCanvas = DiagramCanvas;
			// An empty property name sorts the list items by their own values, ascending.
			EquationList.Items.SortDescriptions.Add(new System.ComponentModel.SortDescription("", System.ComponentModel.ListSortDirection.Ascending));
			SetupForm();
		}

		/// <summary>
		/// Runs after the key has changed the text. With no selection it offers a new suggestion.
		/// With a suggestion selected, only Tab acts, by accepting it.
		/// </summary>
		private void InteractiveText_KeyUp(object sender, System.Windows.Input.KeyEventArgs e)
		{

			Key key = e.Key;
			// Left and Delete get no new suggestion, so moving back or deleting does not
			// immediately re-insert completion text.
			if (key == Key.Left || key == Key.Delete)
			{
			}
			else if (InteractiveText.SelectionLength == 0)
			{
				// The word starts after the later of the last space and the last comma before the
				// caret. For "x, ab", the space at 2 gives 3 and the comma at 1 gives 2, so count
				// is 3 and commandString is "ab". With neither character, LastIndexOf returns -1
				// and the whole prefix is used.
				string text = InteractiveText.Text.Substring(0, InteractiveText.SelectionStart);
				int count = 0;
				if (checked(text.LastIndexOf(" ") + 1) > count)
				{
					count = checked(text.LastIndexOf(" ") + 1);
				}

				if (checked(text.LastIndexOf(",") + 1) > count)
				{
					count = checked(text.LastIndexOf(",") + 1);
				}

				commandString = text.Substring(count);
				if (commandString.Length != 0)
				{
					// Exact matches are excluded, so a fully typed command never gets an empty
					// remainder inserted.
					displayCommands = from s in allCommands
									  where s.StartsWith(commandString, StringComparison.OrdinalIgnoreCase) && s != commandString
									  select s;
					if (displayCommands.Count() > 0)
					{
						selectedIndex = 0;
						// Inserting only the part past commandString leaves the typed text intact.
						// The inserted remainder stays selected, so the next typed character
						// overwrites it.
						InteractiveText.SelectedText = displayCommands.ElementAtOrDefault(selectedIndex).Substring(commandString.Length);
					}
					else
					{
						selectedIndex = -1;
					}
				}
			}
			else
			{
				Key key2 = e.Key;
				if (key2 == Key.Tab)
				{
					// Moving the caret to the end of the selection keeps the suggestion and clears
					// the selection. At the end of the text a space is added, and the caret is
					// moved past it so typing can continue with the next word.
					InteractiveText.SelectionStart = checked(InteractiveText.SelectionStart + InteractiveText.SelectionLength);
					if (InteractiveText.SelectionStart == InteractiveText.Text.Length)
					{
						InteractiveText.SelectedText = " ";
						TextBox interactiveText = InteractiveText;
						int selectionStart = interactiveText.SelectionStart;
						interactiveText.SelectionStart = checked(selectionStart + 1);
					}
				}
			}
		}

		/// <summary>
		/// Runs before the TextBox processes the key, so marking it handled here stops the default
		/// action.
		/// </summary>
		private void InteractiveText_PreviewKeyDown(object sender, System.Windows.Input.KeyEventArgs e)
		{
			// Handling Tab keeps focus in the box and keeps a tab character out of the text. KeyUp
			// still receives Tab and accepts the suggestion there.
			if (e.Key == Key.Tab)
			{
				e.Handled = true;
				return;
			}
			Key key = e.Key;
			if (key == Key.Down)
			{
				// With no pending suggestion and the caret at the start of its line, Up and Down
				// are swallowed and the caret does not move between lines.
				if (noSelectionOrCursorAtBeginning())
				{
					e.Handled = true;
					return;
				}
				// Replacing the selected text swaps one suggestion's remainder for the next one's.
				// The bound stops at the last match, and Up's check stops at index 0.
				if (displayCommands != null && displayCommands.Count() > 0 && selectedIndex < checked(displayCommands.Count() - 1))
				{
					selectedIndex = checked(selectedIndex + 1);
					InteractiveText.SelectedText = displayCommands.ElementAtOrDefault(selectedIndex).Substring(commandString.Length);
				}
				e.Handled = true;
				return;
			}
			if (e.Key == Key.Up)
			{
				if (noSelectionOrCursorAtBeginning())
				{
					e.Handled = true;
					return;
				}
				if (displayCommands != null && displayCommands.Count() > 0 && selectedIndex > 0)
				{
					selectedIndex = checked(selectedIndex - 1);
					InteractiveText.SelectedText = displayCommands.ElementAtOrDefault(selectedIndex).Substring(commandString.Length);
				}
				e.Handled = true;
			}
			// The suggestion is cleared but the key is not handled, so the Backspace then also
			// deletes the character before the caret. With "ab" typed and a suggestion selected,
			// the text becomes "a".
			if (e.Key == Key.Back)
			{
				if (InteractiveText.SelectedText != "")
				{
					InteractiveText.SelectedText = "";
				}
				return;
			}
			// Left discards the suggestion before the caret moves, and KeyUp ignores Left, so no
			// new one appears.
			if (e.Key == Key.Left && InteractiveText.SelectedText != "")
			{
				InteractiveText.SelectedText = "";
			}
		}

		/// <summary>
		/// Returns true only when nothing is selected and the caret sits on the first character of
		/// its line. The line index of the caret is mapped back to that line's first character
		/// index and compared with SelectionStart.
		/// </summary>
		private bool noSelectionOrCursorAtBeginning()
		{
			if (InteractiveText.SelectionLength == 0 && checked(InteractiveText.GetCharacterIndexFromLineIndex(InteractiveText.GetLineIndexFromCharacterIndex(InteractiveText.SelectionStart))) == InteractiveText.SelectionStart)
			{
				return true;
			}
			return false;
		}
	}
}
