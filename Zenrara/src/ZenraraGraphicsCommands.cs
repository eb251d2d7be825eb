/*
 * Defines the application's shared set of WPF routed UI commands. Each command has a display text
 * with an access-key underscore, and some also have a keyboard shortcut. Every command sits in a
 * private static readonly field that the static constructor fills once through one of two small
 * factory overloads, and a public get-only static property hands out that same instance. The CLR
 * runs the static constructor before the first access to any of these properties, so every caller
 * sees fully built commands and always gets the same object from a given property. That shared
 * reference is what lets menu items, key presses and command bindings elsewhere meet on one
 * command.
 */
using System;
using System.Windows.Controls;
using System.Windows.Shapes;
using System.Windows.Media.Effects;
using LibraryColorAccess;
using System.Xml.Serialization;
using System.Windows;
using System.Printing;
using System.Windows.Input;
using System.Windows.Documents;

namespace Zenrara
{
	/// <summary>
	/// All members are static, so the class acts as a registry. Creating an instance gives access
	/// to nothing extra, and nothing here changes after the static constructor finishes.
	/// </summary>
	public class ZenraraGraphicsCommands
	{
		/// <summary>
		/// Each command is a pair: a private static readonly field, which only the static
		/// constructor can assign, and a public property that returns it. To add a command, declare
		/// such a pair and assign the field in the static constructor. A field left unassigned
		/// stays null, and its property then returns null.
		/// </summary>
		private static readonly RoutedUICommand Cmd002_UnobservedProperty;
		/// <summary>
		/// The getter only returns the field, so repeated reads give the same instance. A
		/// CommandBinding matches its command by reference, so a fresh RoutedUICommand with the
		/// same text would not reach the handlers bound to this one.
		/// </summary>
		public static RoutedUICommand Cmd002_Unobserved { get { return Cmd002_UnobservedProperty; } }

		private static readonly RoutedUICommand Cmd003_ArrowProperty;
		public static RoutedUICommand Cmd003_Arrow { get { return Cmd003_ArrowProperty; } }

		private static readonly RoutedUICommand Cmd004_CovarProperty;
		public static RoutedUICommand Cmd004_Covar { get { return Cmd004_CovarProperty; } }

		private static readonly RoutedUICommand Cmd005_EraseProperty;
		public static RoutedUICommand Cmd005_Erase { get { return Cmd005_EraseProperty; } }

		private static readonly RoutedUICommand Cmd006_TitleProperty;
		public static RoutedUICommand Cmd006_Title { get { return Cmd006_TitleProperty; } }

		private static readonly RoutedUICommand Cmd007_ZenraraProperty;
		public static RoutedUICommand Cmd007_Zenrara { get { return Cmd007_ZenraraProperty; } }

		private static readonly RoutedUICommand Cmd008_ZoomProperty;
		public static RoutedUICommand Cmd008_Zoom { get { return Cmd008_ZoomProperty; } }

		private static readonly RoutedUICommand Cmd009_MoveProperty;
		public static RoutedUICommand Cmd009_Move { get { return Cmd009_MoveProperty; } }

		private static readonly RoutedUICommand Cmd010_CopyProperty;
		public static RoutedUICommand Cmd010_Copy { get { return Cmd010_CopyProperty; } }

		private static readonly RoutedUICommand Cmd014_SelectProperty;
		public static RoutedUICommand Cmd014_Select { get { return Cmd014_SelectProperty; } }

		private static readonly RoutedUICommand Cmd020_SpaceHProperty;
		public static RoutedUICommand Cmd020_SpaceH { get { return Cmd020_SpaceHProperty; } }

		private static readonly RoutedUICommand Cmd021_SpaceVProperty;
		public static RoutedUICommand Cmd021_SpaceV { get { return Cmd021_SpaceVProperty; } }

		private static readonly RoutedUICommand Cmd022_ToggleProperty;
		public static RoutedUICommand Cmd022_Toggle { get { return Cmd022_ToggleProperty; } }

		private static readonly RoutedUICommand Cmd023_MovePProperty;
		public static RoutedUICommand Cmd023_MoveP { get { return Cmd023_MovePProperty; } }

		private static readonly RoutedUICommand Cmd024_CShapeProperty;
		public static RoutedUICommand Cmd024_CShape { get { return Cmd024_CShapeProperty; } }

		private static readonly RoutedUICommand Cmd025_LoupeProperty;
		public static RoutedUICommand Cmd025_Loupe { get { return Cmd025_LoupeProperty; } }

		private static readonly RoutedUICommand Cmd030_ScrollProperty;
		public static RoutedUICommand Cmd030_Scroll { get { return Cmd030_ScrollProperty; } }

		private static readonly RoutedUICommand Cmd031_ZoomInProperty;
		public static RoutedUICommand Cmd031_ZoomIn { get { return Cmd031_ZoomInProperty; } }

		private static readonly RoutedUICommand Cmd032_ZoomOutProperty;
		public static RoutedUICommand Cmd032_ZoomOut { get { return Cmd032_ZoomOutProperty; } }

		private static readonly RoutedUICommand Cmd033_ZoomPageProperty;
		public static RoutedUICommand Cmd033_ZoomPage { get { return Cmd033_ZoomPageProperty; } }

		private static readonly RoutedUICommand Cmd037_PageFitProperty;
		public static RoutedUICommand Cmd037_PageFit { get { return Cmd037_PageFitProperty; } }

		private static readonly RoutedUICommand Cmd038_NewFileProperty;
		public static RoutedUICommand Cmd038_NewFile { get { return Cmd038_NewFileProperty; } }

		private static readonly RoutedUICommand Cmd039_OldFileProperty;
		public static RoutedUICommand Cmd039_OldFile { get { return Cmd039_OldFileProperty; } }

		private static readonly RoutedUICommand Cmd040_SaveFileProperty;
		public static RoutedUICommand Cmd040_SaveFile { get { return Cmd040_SaveFileProperty; } }

		private static readonly RoutedUICommand Cmd041_SaveFileAsProperty;
		public static RoutedUICommand Cmd041_SaveFileAs { get { return Cmd041_SaveFileAsProperty; } }

		private static readonly RoutedUICommand Cmd042_ViewOutProperty;
		public static RoutedUICommand Cmd042_ViewOut { get { return Cmd042_ViewOutProperty; } }

		private static readonly RoutedUICommand Cmd043_DataFileProperty;
		public static RoutedUICommand Cmd043_DataFile { get { return Cmd043_DataFileProperty; } }

		/// <summary>
		/// Like every command here, Print is just a routable object with text and a gesture. What
		/// printing does depends entirely on whichever CommandBinding handles it on the focus path.
		/// </summary>
		private static readonly RoutedUICommand Cmd044_PrintProperty;
		public static RoutedUICommand Cmd044_Print { get { return Cmd044_PrintProperty; } }

		private static readonly RoutedUICommand Cmd045_PSetupProperty;
		public static RoutedUICommand Cmd045_PSetup { get { return Cmd045_PSetupProperty; } }

		private static readonly RoutedUICommand Cmd046_ExitProperty;
		public static RoutedUICommand Cmd046_Exit { get { return Cmd046_ExitProperty; } }

		private static readonly RoutedUICommand Cmd051_UndoProperty;
		public static RoutedUICommand Cmd051_Undo { get { return Cmd051_UndoProperty; } }
        
		private static readonly RoutedUICommand Cmd052_RedoProperty;
		public static RoutedUICommand Cmd052_Redo { get { return Cmd052_RedoProperty; } }

		private static readonly RoutedUICommand Cmd053_ClipBProperty;
		public static RoutedUICommand Cmd053_ClipB { get { return Cmd053_ClipBProperty; } }

		private static readonly RoutedUICommand Cmd054_SquareProperty;
		public static RoutedUICommand Cmd054_Square { get { return Cmd054_SquareProperty; } }

		private static readonly RoutedUICommand Cmd055_GoldenProperty;
		public static RoutedUICommand Cmd055_Golden { get { return Cmd055_GoldenProperty; } }

		private static readonly RoutedUICommand Cmd056_ArrangeProperty;
		public static RoutedUICommand Cmd056_Arrange { get { return Cmd056_ArrangeProperty; } }

		private static readonly RoutedUICommand Cmd057_HelpProperty;
		public static RoutedUICommand Cmd057_Help { get { return Cmd057_HelpProperty; } }

		private static readonly RoutedUICommand Cmd058_AboutProperty;
		public static RoutedUICommand Cmd058_About { get { return Cmd058_AboutProperty; } }

		private static readonly RoutedUICommand Cmd059_WhatIsProperty;
		public static RoutedUICommand Cmd059_WhatIs { get { return Cmd059_WhatIsProperty; } }

		private static readonly RoutedUICommand Cmd060_FullScreenProperty;
		public static RoutedUICommand Cmd060_FullScreen { get { return Cmd060_FullScreenProperty; } }

		private static readonly RoutedUICommand Cmd066_PrettyProperty;
		public static RoutedUICommand Cmd066_Pretty { get { return Cmd066_PrettyProperty; } }

		private static readonly RoutedUICommand Cmd067_SelectAProperty;
		public static RoutedUICommand Cmd067_SelectA { get { return Cmd067_SelectAProperty; } }

		private static readonly RoutedUICommand Cmd068_DeselectProperty;
		public static RoutedUICommand Cmd068_Deselect { get { return Cmd068_DeselectProperty; } }

		private static readonly RoutedUICommand Cmd070_BackupProperty;
		public static RoutedUICommand Cmd070_Backup { get { return Cmd070_BackupProperty; } }

		private static readonly RoutedUICommand Cmd071_LabProperty;
		public static RoutedUICommand Cmd071_Lab { get { return Cmd071_LabProperty; } }

		private static readonly RoutedUICommand Cmd072_OutlineProperty;
		public static RoutedUICommand Cmd072_Outline { get { return Cmd072_OutlineProperty; } }

		private static readonly RoutedUICommand Cmd074_SmartProperty;
		public static RoutedUICommand Cmd074_Smart { get { return Cmd074_SmartProperty; } }

		private static readonly RoutedUICommand Cmd075_RotateProperty;
		public static RoutedUICommand Cmd075_Rotate { get { return Cmd075_RotateProperty; } }

		private static readonly RoutedUICommand Cmd076_ReflectProperty;
		public static RoutedUICommand Cmd076_Reflect { get { return Cmd076_ReflectProperty; } }

		private static readonly RoutedUICommand Cmd077_IndicatorProperty;
		public static RoutedUICommand Cmd077_Indicator { get { return Cmd077_IndicatorProperty; } }

		private static readonly RoutedUICommand Cmd078_UniqueProperty;
		public static RoutedUICommand Cmd078_Unique { get { return Cmd078_UniqueProperty; } }

		private static readonly RoutedUICommand Cmd079_DfProperty;
		public static RoutedUICommand Cmd079_Df { get { return Cmd079_DfProperty; } }

		private static readonly RoutedUICommand Cmd080_LinkProperty;
		public static RoutedUICommand Cmd080_Link { get { return Cmd080_LinkProperty; } }

		private static readonly RoutedUICommand Cmd083_RefreshProperty;
		public static RoutedUICommand Cmd083_Refresh { get { return Cmd083_RefreshProperty; } }

		private static readonly RoutedUICommand Cmd085_PropObjectProperty;
		public static RoutedUICommand Cmd085_PropObject { get { return Cmd085_PropObjectProperty; } }

		private static readonly RoutedUICommand Cmd086_PropDragProperty;
		public static RoutedUICommand Cmd086_PropDrag { get { return Cmd086_PropDragProperty; } }

		private static readonly RoutedUICommand Cmd087_PropInterfaceProperty;
		public static RoutedUICommand Cmd087_PropInterface { get { return Cmd087_PropInterfaceProperty; } }

		private static readonly RoutedUICommand Cmd088_PropAnalysisProperty;
		public static RoutedUICommand Cmd088_PropAnalysis { get { return Cmd088_PropAnalysisProperty; } }

		private static readonly RoutedUICommand Cmd089_ListModelVariablesProperty;
		public static RoutedUICommand Cmd089_ListModelVariables { get { return Cmd089_ListModelVariablesProperty; } }

		private static readonly RoutedUICommand Cmd090_ListDataVariablesProperty;
		public static RoutedUICommand Cmd090_ListDataVariables { get { return Cmd090_ListDataVariablesProperty; } }

		private static readonly RoutedUICommand Cmd091_ListParametersProperty;
		public static RoutedUICommand Cmd091_ListParameters { get { return Cmd091_ListParametersProperty; } }

		private static readonly RoutedUICommand Cmd092_MatrixProperty;
		public static RoutedUICommand Cmd092_Matrix { get { return Cmd092_MatrixProperty; } }

		private static readonly RoutedUICommand Cmd093_ManageModelsProperty;
		public static RoutedUICommand Cmd093_ManageModels { get { return Cmd093_ManageModelsProperty; } }

		private static readonly RoutedUICommand Cmd094_ManageGroupsProperty;
		public static RoutedUICommand Cmd094_ManageGroups { get { return Cmd094_ManageGroupsProperty; } }

		private static readonly RoutedUICommand Cmd095_NewWithTemplateProperty;
		public static RoutedUICommand Cmd095_NewWithTemplate { get { return Cmd095_NewWithTemplateProperty; } }

		private static readonly RoutedUICommand Cmd096_SaveTemplateProperty;
		public static RoutedUICommand Cmd096_SaveTemplate { get { return Cmd096_SaveTemplateProperty; } }

		private static readonly RoutedUICommand Cmd098_StopProperty;
		public static RoutedUICommand Cmd098_Stop { get { return Cmd098_StopProperty; } }

		private static readonly RoutedUICommand Cmd101_ObservedProperty;
		/// <summary>
		/// Observed is declared far from Unobserved, but the static constructor gives the two
		/// neighbouring drawing keys, F3 and F4.
		/// </summary>
		public static RoutedUICommand Cmd101_Observed { get { return Cmd101_ObservedProperty; } }

		private static readonly RoutedUICommand Cmd102_ListFontProperty;
		public static RoutedUICommand Cmd102_ListFont { get { return Cmd102_ListFontProperty; } }

		private static readonly RoutedUICommand Cmd103_OnTheWebProperty;
		public static RoutedUICommand Cmd103_OnTheWeb { get { return Cmd103_OnTheWebProperty; } }

		private static readonly RoutedUICommand Cmd104_FileManagerProperty;
		public static RoutedUICommand Cmd104_FileManager { get { return Cmd104_FileManagerProperty; } }

		private static readonly RoutedUICommand Cmd105_PluginsProperty;
		public static RoutedUICommand Cmd105_Plugins { get { return Cmd105_PluginsProperty; } }

		private static readonly RoutedUICommand Cmd106_BasicEditorProperty;
		public static RoutedUICommand Cmd106_BasicEditor { get { return Cmd106_BasicEditorProperty; } }

		private static readonly RoutedUICommand Cmd107_SpecificationSearchProperty;
		public static RoutedUICommand Cmd107_SpecificationSearch { get { return Cmd107_SpecificationSearchProperty; } }

		private static readonly RoutedUICommand Cmd108_MultipleGroupAnalysisProperty;
		public static RoutedUICommand Cmd108_MultipleGroupAnalysis { get { return Cmd108_MultipleGroupAnalysisProperty; } }

		private static readonly RoutedUICommand Cmd109_SeedManagerProperty;
		public static RoutedUICommand Cmd109_SeedManager { get { return Cmd109_SeedManagerProperty; } }

		private static readonly RoutedUICommand Cmd110_BayesianProperty;
		public static RoutedUICommand Cmd110_Bayesian { get { return Cmd110_BayesianProperty; } }

		private static readonly RoutedUICommand Cmd111_ImputationProperty;
		public static RoutedUICommand Cmd111_Imputation { get { return Cmd111_ImputationProperty; } }

		private static readonly RoutedUICommand Cmd112_DataRecodeProperty;
		public static RoutedUICommand Cmd112_DataRecode { get { return Cmd112_DataRecodeProperty; } }

		private static readonly RoutedUICommand Cmd113_PasteProperty;
		public static RoutedUICommand Cmd113_Paste { get { return Cmd113_PasteProperty; } }

		private static readonly RoutedUICommand Cmd114_WriteProgramProperty;
		public static RoutedUICommand Cmd114_WriteProgram { get { return Cmd114_WriteProgramProperty; } }

		private static readonly RoutedUICommand Cmd115_BrowsePathDiagramsProperty;
		public static RoutedUICommand Cmd115_BrowsePathDiagrams { get { return Cmd115_BrowsePathDiagramsProperty; } }

		private static readonly RoutedUICommand Cmd116_ViewApiLogProperty;
		public static RoutedUICommand Cmd116_ViewApiLog { get { return Cmd116_ViewApiLogProperty; } }

		private static readonly RoutedUICommand Cmd117_DSeparationProperty;
		public static RoutedUICommand Cmd117_DSeparation { get { return Cmd117_DSeparationProperty; } }

		private static readonly RoutedUICommand Cmd118_ExportDAGittyProperty;
		public static RoutedUICommand Cmd118_ExportDAGitty { get { return Cmd118_ExportDAGittyProperty; } }

		private static readonly RoutedUICommand Cmd119_ExportLavaanProperty;
		public static RoutedUICommand Cmd119_ExportLavaan { get { return Cmd119_ExportLavaanProperty; } }

		private static readonly RoutedUICommand Cmd120_ExportOpenMxProperty;
		public static RoutedUICommand Cmd120_ExportOpenMx { get { return Cmd120_ExportOpenMxProperty; } }

		private static readonly RoutedUICommand Cmd121_FileExplorerProperty;
		public static RoutedUICommand Cmd121_FileExplorer { get { return Cmd121_FileExplorerProperty; } }

		private static readonly RoutedUICommand Cmd122_ExportStanProperty;
		public static RoutedUICommand Cmd122_ExportStan { get { return Cmd122_ExportStanProperty; } }

		private static readonly RoutedUICommand Cmd123_VersionCommitProperty;
		public static RoutedUICommand Cmd123_VersionCommit { get { return Cmd123_VersionCommitProperty; } }

		private static readonly RoutedUICommand Cmd124_VersionsViewProperty;
		public static RoutedUICommand Cmd124_VersionsView { get { return Cmd124_VersionsViewProperty; } }

		/// <summary>
		/// The property names and the texts assigned in the static constructor are independent.
		/// Code refers to the name as it stands, while a menu item shows the text, so changing one
		/// leaves the other as it was.
		/// </summary>
		private static readonly RoutedUICommand Cmd125_SpareCommandProperty;
		public static RoutedUICommand Cmd125_SpareCommand { get { return Cmd125_SpareCommandProperty; } }

		private static readonly RoutedUICommand Cmd126_SpareCommand2Property;
		public static RoutedUICommand Cmd126_SpareCommand2 { get { return Cmd126_SpareCommand2Property; } }

		private static readonly RoutedUICommand Cmd127_SpareCommand3Property;
		public static RoutedUICommand Cmd127_SpareCommand3 { get { return Cmd127_SpareCommand3Property; } }

		private static readonly RoutedUICommand Cmd128_SpareCommand4Property;
		public static RoutedUICommand Cmd128_SpareCommand4 { get { return Cmd128_SpareCommand4Property; } }
		
		/// <summary>
		/// Builds a command whose Text is the caption and whose InputGestures holds the one given
		/// shortcut. When a key press matches that gesture, WPF looks for a CommandBinding for this
		/// command on the focused element or its ancestors. The shortcut therefore only acts where
		/// such a binding is in scope. Callers without a shortcut use the other overload instead of
		/// passing null.
		/// </summary>
		private static RoutedUICommand NewRoutedUICommand(string text, KeyGesture gesture)
		{
			RoutedUICommand command = new RoutedUICommand
			{ Text = text};
			// Exactly one gesture is added per command, so the shortcut a menu item shows beside
			// the caption is the same one that fires the command.
			command.InputGestures.Add(gesture);
			return command;
		}

		/// <summary>
		/// Same as the other overload but leaves InputGestures empty. The command is then reached
		/// only through a command source such as a menu item or button, or through an input binding
		/// declared elsewhere.
		/// </summary>
		private static RoutedUICommand NewRoutedUICommand(string text)
		{
			RoutedUICommand command = new RoutedUICommand
			{ Text = text };
			return command;
		}

		/// <summary>
		/// Runs once, before the first read of any property, and the CLR makes that single run
		/// thread-safe. No assignment reads another field, so their order can change freely.
		/// However, if any one line throws, the whole initializer fails, and every later access to
		/// the class throws TypeInitializationException. That matters for KeyGesture, whose
		/// constructor rejects some combinations, such as a plain letter key with no modifier.
		/// </summary>
		static ZenraraGraphicsCommands()
		{
			// The drawing tools take unmodified function keys: F4, F5 and F6 here, and F3 for Draw
			// Observed further down. KeyGesture accepts function keys alone, unlike letters.
			Cmd002_UnobservedProperty = NewRoutedUICommand("Draw _Unobserved", new KeyGesture(Key.F4));
			Cmd003_ArrowProperty = NewRoutedUICommand("Draw _Path", new KeyGesture(Key.F5));
			Cmd004_CovarProperty = NewRoutedUICommand("Draw _Covariance", new KeyGesture(Key.F6));
			// Delete is also accepted by KeyGesture without a modifier, like the function keys.
			Cmd005_EraseProperty = NewRoutedUICommand("_Erase", new KeyGesture(Key.Delete));
			Cmd006_TitleProperty = NewRoutedUICommand("_Figure Caption");
			// Ctrl+F9 starts estimation, while plain F9 is given to Zoom Page below. KeyGesture
			// compares modifiers exactly, so the Control key alone keeps these two apart. Dropping
			// it would give two commands the same key.
			Cmd007_ZenraraProperty = NewRoutedUICommand("_Calculate Estimates", new KeyGesture(Key.F9, ModifierKeys.Control));
			Cmd008_ZoomProperty = NewRoutedUICommand("_Zoom");
			// Ctrl+M here and Ctrl+Shift+M for the model variable list below are separate
			// gestures. Because modifiers must match exactly, Ctrl+Shift+M does not also fire
			// Move.
			Cmd009_MoveProperty = NewRoutedUICommand("_Move", new KeyGesture(Key.M, ModifierKeys.Control));
			Cmd010_CopyProperty = NewRoutedUICommand("Dupl_icate");
			// F2 for Select sits next to the F3 to F6 drawing keys, so the mode-switching tools
			// occupy one run of function keys.
			Cmd014_SelectProperty = NewRoutedUICommand("_Select", new KeyGesture(Key.F2));
			Cmd020_SpaceHProperty = NewRoutedUICommand("Space _Horizontally");
			Cmd021_SpaceVProperty = NewRoutedUICommand("Space _Vertically");
			Cmd022_ToggleProperty = NewRoutedUICommand("_Toggle Observed/Unobserved");
			Cmd023_MovePProperty = NewRoutedUICommand("M_ove Parameter");
			Cmd024_CShapeProperty = NewRoutedUICommand("Shape of O_bject");
			// Plain F12 opens the loupe, and Ctrl+F12 is used by another command at the end of
			// this constructor.
			Cmd025_LoupeProperty = NewRoutedUICommand("_Loupe", new KeyGesture(Key.F12));
			Cmd030_ScrollProperty = NewRoutedUICommand("_Scroll");
			// F7, F8 and F9 step through the zoom commands. F8 and F9 are reused with Alt and
			// Control by other commands, told apart only by the modifier.
			Cmd031_ZoomInProperty = NewRoutedUICommand("Zoom I_n", new KeyGesture(Key.F7));
			Cmd032_ZoomOutProperty = NewRoutedUICommand("Zoom Ou_t", new KeyGesture(Key.F8));
			Cmd033_ZoomPageProperty = NewRoutedUICommand("Zoom Pa_ge", new KeyGesture(Key.F9));
			// Ctrl+F fits the page, so this shortcut is not available for a find command while
			// this binding is in scope.
			Cmd037_PageFitProperty = NewRoutedUICommand("_Fit to Page", new KeyGesture(Key.F, ModifierKeys.Control));
			Cmd038_NewFileProperty = NewRoutedUICommand("_New");
			// Open has no gesture; Ctrl+O is given to Object Properties further down.
			Cmd039_OldFileProperty = NewRoutedUICommand("_Open...");
			Cmd040_SaveFileProperty = NewRoutedUICommand("_Save", new KeyGesture(Key.S, ModifierKeys.Control));
			Cmd041_SaveFileAsProperty = NewRoutedUICommand("Save _As...");
			Cmd042_ViewOutProperty = NewRoutedUICommand("Te_xt Output", new KeyGesture(Key.F10));
			Cmd043_DataFileProperty = NewRoutedUICommand("_Data Files...", new KeyGesture(Key.D, ModifierKeys.Control));
			Cmd044_PrintProperty = NewRoutedUICommand("_Print...", new KeyGesture(Key.P, ModifierKeys.Control));
			Cmd045_PSetupProperty = NewRoutedUICommand("");
			Cmd046_ExitProperty = NewRoutedUICommand("E_xit");
			// Undo, Redo and, below, Copy and Paste use the usual Windows shortcuts. They are this
			// class's own objects, though, not ApplicationCommands.Undo, Redo, Copy or Paste, so
			// bindings written for those built-in commands do not handle them.
			Cmd051_UndoProperty = NewRoutedUICommand("U_ndo", new KeyGesture(Key.Z, ModifierKeys.Control));
			Cmd052_RedoProperty = NewRoutedUICommand("_Redo", new KeyGesture(Key.Y, ModifierKeys.Control));
			Cmd053_ClipBProperty = NewRoutedUICommand("Cop_y (to clipboard)", new KeyGesture(Key.C, ModifierKeys.Control));
			Cmd054_SquareProperty = NewRoutedUICommand("S_quare");
			Cmd055_GoldenProperty = NewRoutedUICommand("_Golden");
			Cmd056_ArrangeProperty = NewRoutedUICommand("_Customize...");
			Cmd057_HelpProperty = NewRoutedUICommand("_Contents");
			Cmd058_AboutProperty = NewRoutedUICommand("_About Zenrara");
			Cmd059_WhatIsProperty = NewRoutedUICommand("");
			// F11 is the last of the unmodified function keys used here, after F2 to F10 and
			// before F12.
			Cmd060_FullScreenProperty = NewRoutedUICommand("_Full Screen", new KeyGesture(Key.F11));
			// Ctrl+H gives Touch Up a shortcut, whereas the other layout commands around it
			// (Square, Golden, Outline, Smart, Rotate, Reflect) have none.
			Cmd066_PrettyProperty = NewRoutedUICommand("Touch _Up", new KeyGesture(Key.H, ModifierKeys.Control));
			Cmd067_SelectAProperty = NewRoutedUICommand("Select _All");
			Cmd068_DeselectProperty = NewRoutedUICommand("_Deselect All");
			Cmd070_BackupProperty = NewRoutedUICommand("Retrieve _Backup...");
			Cmd071_LabProperty = NewRoutedUICommand("Modeling _Lab...");
			Cmd072_OutlineProperty = NewRoutedUICommand("Outli_ne");
			Cmd074_SmartProperty = NewRoutedUICommand("_Smart");
			Cmd075_RotateProperty = NewRoutedUICommand("Rota_te");
			Cmd076_ReflectProperty = NewRoutedUICommand("Refle_ct");
			Cmd077_IndicatorProperty = NewRoutedUICommand("Draw _Indicator Variable");
			Cmd078_UniqueProperty = NewRoutedUICommand("Draw Uni_que Variable");
			Cmd079_DfProperty = NewRoutedUICommand("_Degrees of Freedom...");
			Cmd080_LinkProperty = NewRoutedUICommand("_Link");
			Cmd083_RefreshProperty = NewRoutedUICommand("_Redraw Diagram");
			// The four property dialogs take Ctrl+O, Ctrl+G, Ctrl+E and Ctrl+R. Ctrl+O here means
			// object properties, not opening a file.
			Cmd085_PropObjectProperty = NewRoutedUICommand("_Object Properties...", new KeyGesture(Key.O, ModifierKeys.Control));
			Cmd086_PropDragProperty = NewRoutedUICommand("Dra_g Properties...", new KeyGesture(Key.G, ModifierKeys.Control));
			Cmd087_PropInterfaceProperty = NewRoutedUICommand("_Interface Properties...", new KeyGesture(Key.E, ModifierKeys.Control));
			Cmd088_PropAnalysisProperty = NewRoutedUICommand("_Analysis Properties...", new KeyGesture(Key.R, ModifierKeys.Control));
			// These four commands carry the first two-modifier gestures. ModifierKeys is a flags
			// enum, so Control | Shift needs both keys held. Each of the four shares its letter
			// (M, D, P, R) with a plain Control gesture set above for Move, Data Files, Print and
			// Analysis Properties.
			Cmd089_ListModelVariablesProperty = NewRoutedUICommand("_Variables in Model...", new KeyGesture(Key.M, ModifierKeys.Control | ModifierKeys.Shift));
			Cmd090_ListDataVariablesProperty = NewRoutedUICommand("Variables in _Dataset...", new KeyGesture(Key.D, ModifierKeys.Control | ModifierKeys.Shift));
			Cmd091_ListParametersProperty = NewRoutedUICommand("_Parameters...", new KeyGesture(Key.P, ModifierKeys.Control | ModifierKeys.Shift));
			// Ctrl+Shift+R switches views, while Ctrl+R above opens analysis properties; only
			// Shift separates them.
			Cmd092_MatrixProperty = NewRoutedUICommand("_Switch to Other View", new KeyGesture(Key.R, ModifierKeys.Control | ModifierKeys.Shift));
			Cmd093_ManageModelsProperty = NewRoutedUICommand("M_anage Models...");
			Cmd094_ManageGroupsProperty = NewRoutedUICommand("Manage _Groups...");
			Cmd095_NewWithTemplateProperty = NewRoutedUICommand("New _with Template...");
			Cmd096_SaveTemplateProperty = NewRoutedUICommand("Save As _Template...");
			Cmd098_StopProperty = NewRoutedUICommand("_Stop Calculating Estimates");
			// F3 completes the run of drawing keys F3 to F6 begun at the top of this constructor.
			Cmd101_ObservedProperty = NewRoutedUICommand("Draw _Observed", new KeyGesture(Key.F3));
			Cmd102_ListFontProperty = NewRoutedUICommand("List _Font...");
			Cmd103_OnTheWebProperty = NewRoutedUICommand("Zenrara on the W_eb");
			Cmd104_FileManagerProperty = NewRoutedUICommand("File _Manager...");
			// Alt+F8 shares F8 with Zoom Out, told apart only by the Alt modifier. This is the
			// only gesture in the class that uses Alt.
			Cmd105_PluginsProperty = NewRoutedUICommand("_Plugins...", new KeyGesture(Key.F8, ModifierKeys.Alt));
			Cmd106_BasicEditorProperty = NewRoutedUICommand("Program _Editor");
			Cmd107_SpecificationSearchProperty = NewRoutedUICommand("S_pecification Search...");
			Cmd108_MultipleGroupAnalysisProperty = NewRoutedUICommand("_Multiple-Group Analysis...");
			Cmd109_SeedManagerProperty = NewRoutedUICommand("S_eed Manager...");
			// Ctrl+B is given to Bayesian estimation, so it is not available here for formatting
			// text such as bold.
			Cmd110_BayesianProperty = NewRoutedUICommand("_Bayesian Estimation...", new KeyGesture(Key.B, ModifierKeys.Control));
			Cmd111_ImputationProperty = NewRoutedUICommand("Data _Imputation...");
			Cmd112_DataRecodeProperty = NewRoutedUICommand("_Data Recode...");
			// Paste pairs with the Copy command above, which uses Ctrl+C. Both are separate from
			// the clipboard commands built into WPF.
			Cmd113_PasteProperty = NewRoutedUICommand("_Paste", new KeyGesture(Key.V, ModifierKeys.Control));
			Cmd114_WriteProgramProperty = NewRoutedUICommand("_Write a Program...");
			Cmd115_BrowsePathDiagramsProperty = NewRoutedUICommand("B_rowse Path Diagrams...");
			// Ctrl+L opens the scripting log. Like every shortcut here, it only acts where a
			// binding for the command is on the focus path.
			Cmd116_ViewApiLogProperty = NewRoutedUICommand("Scripting _Log", new KeyGesture(Key.L, ModifierKeys.Control));
			Cmd117_DSeparationProperty = NewRoutedUICommand("D-Sepa_ration Preview");
			// These export captions name outside tools and formats. None has a gesture, so they
			// are reached only through command sources such as menu items.
			Cmd118_ExportDAGittyProperty = NewRoutedUICommand("_DAGitty");
            Cmd119_ExportLavaanProperty = NewRoutedUICommand("_lavaan");
			Cmd120_ExportOpenMxProperty = NewRoutedUICommand("_OpenMx");
			Cmd121_FileExplorerProperty = NewRoutedUICommand("_File Explorer");
			Cmd122_ExportStanProperty = NewRoutedUICommand("_Stan");
            // Unlike every other caption in the class, this text has no underscore, so it gets no
            // access key when shown as a menu header.
            Cmd123_VersionCommitProperty = NewRoutedUICommand("Take a snapshot");
            // Ctrl+J opens version history, while the snapshot command above has no shortcut of
            // its own.
            Cmd124_VersionsViewProperty = NewRoutedUICommand("Version _History", new KeyGesture(Key.J, ModifierKeys.Control));
			// The properties named SpareCommand to SpareCommand4 carry captions of their own, and
			// two of them have shortcuts. Those captions, not the property names, are what a menu
			// shows.
			Cmd125_SpareCommandProperty = NewRoutedUICommand("_RStan");
			// Ctrl+U runs the default app; this is the only shortcut among the commands in this
			// last group other than Ctrl+F12 below.
			Cmd126_SpareCommand2Property = NewRoutedUICommand("R_un Default App", new KeyGesture(Key.U, ModifierKeys.Control));
            // Ctrl+F12 shares F12 with the loupe command above, separated only by the Control
            // modifier.
            Cmd127_SpareCommand3Property = NewRoutedUICommand("_Data", new KeyGesture(Key.F12, ModifierKeys.Control));
			// The final command has a caption but no gesture, so like the other one-argument
			// commands it is reached only through a command source or a binding declared
			// elsewhere.
			Cmd128_SpareCommand4Property = NewRoutedUICommand("Spare _4");
        }
	}
}
