/*
 * Builds the main window entirely in code and wires every menu item and toolbar button to a routed
 * command. LayoutCommand maps a command name to one RoutedCommand instance. That instance is taken
 * from a property of ZenraraGraphicsCommands when one exists, and is otherwise created once and
 * cached in a static dictionary shared by all Wpf_Mform instances. BindCommand attaches the
 * window's handlers to that instance, while CommandItem, CommandMenu and CommandToggle create
 * controls that carry the same instance, so each control's enabled state follows the bound
 * CanExecute handler. InitializeComponent binds the commands, then assembles the menus, status
 * bar, toolbars, side panel, the diagram and syntax tabs and the loupe into a DockPanel.
 */
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Shapes;

namespace Zenrara
{
    public partial class Wpf_Mform : System.Windows.Window
    {
        /// <summary>
        /// Docked at the top of the root DockPanel, above ToolBarTray1, and holds ten top-level
        /// menus.
        /// </summary>
        internal Menu TheMainMenu;
        internal MenuItem MenuFile;
        internal MenuItem MenuItemFileExplorer;
        internal MenuItem MenuItemSpare2;
        /// <summary>
        /// Bound to Cmd116_ViewApiLog but created collapsed, so it stays hidden until other code
        /// changes its visibility.
        /// </summary>
        internal MenuItem MenuItemApiLog;
        internal MenuItem MenuItemVersionsView;
        internal MenuItem MenuItemSpare3;
        /// <summary>
        /// Created with an empty header, so its caption must be set elsewhere before the menu shows
        /// any text.
        /// </summary>
        internal MenuItem MenuExportTo;
        internal MenuItem MenuItemLavaan;
        internal MenuItem MenuItemOpenMx;
        internal MenuItem MenuItemStan;
        /// <summary>
        /// Has no command, header or handler here and starts collapsed, unlike its siblings in
        /// MenuExportTo.
        /// </summary>
        internal MenuItem MenuItemRStan;
        internal MenuItem MenuItemSpare4;
        internal MenuItem MenuVersionHistory;
        internal MenuItem MenuItemVersionCommit;
        internal MenuItem MenuPlugins;

        internal StatusBar StatusBar1;
        internal StatusBarItem StatusBarItem1;
        /// <summary>
        /// Its six items are created with no header, command or click handler in this method.
        /// </summary>
        internal ContextMenu ContextMenuStatusBar;
        internal MenuItem ContextMenuStatusEditThis;
        internal MenuItem ContextMenuStatusSelectEstimand;
        internal MenuItem ContextMenuStatusEditSomeEstimand;
        internal MenuItem ContextMenuStatusCreateNewEstimand;
        internal MenuItem ContextMenuStatusDoNotUse;
        internal MenuItem ContextMenuStatusDisplayFullPath;
        /// <summary>
        /// Is the content of StatusBarItem1, the only item in StatusBar1.
        /// </summary>
        internal TextBlock TextBlockUseThisFile;

        internal ToolBarTray ToolBarTray1;
        internal ToolBar ToolBar0;
        /// <summary>
        /// The toggle buttons below are created by CommandToggle, so clicking one runs the same
        /// command as the menu item of that name.
        /// </summary>
        internal ToggleButton Cmd101_Observed_Button;
        internal ToggleButton Cmd085_PropObject_Button;
        internal ToolBar ToolBar1;
        internal ToggleButton Cmd086_PropDrag_Button;
        internal ToolBar ToolBar2;
        internal ToggleButton Cmd074_Smart_Button;
        internal ToggleButton Cmd025_Loupe_Button;
        internal ToolBar ToolBar3;
        internal ToggleButton Cmd054_Square_Button;
        internal ToggleButton Cmd055_Golden_Button;
        internal ToggleButton Cmd060_FullScreen_Button;
        internal ToggleButton Cmd072_Outline_Button;

        /// <summary>
        /// Column 0 is auto-sized for StackPanelIO; column 1 takes the rest and holds both
        /// TabControlView and LoupeCanvas.
        /// </summary>
        internal Grid InnerGrid;
        internal StackPanel StackPanelIO;
        internal ToggleButton ButtonInput;
        internal ToggleButton ButtonOutput;
        /// <summary>
        /// Set as the Content of ButtonOutput; ButtonInput gets no content in this method.
        /// </summary>
        internal Image ButtonOutputImage;
        internal Button buttonDiagnostics;
        internal Button buttonSpare;
        /// <summary>
        /// These list boxes are stacked below the buttons in StackPanelIO, in the order the fields
        /// are declared.
        /// </summary>
        internal ListBox GroupListBase;
        internal ListBox ModelListBase;
        internal ListBox StyleListBase;
        internal ListBox wpfListBoxRemark;
        internal ListBox ListboxAmwFiles;

        internal TabControl TabControlView;
        internal TabItem TabPathDiagram;
        /// <summary>
        /// Nesting runs ScrollViewer, OuterViewBox, InnerViewBox, MyGrid, Canvas1.
        /// </summary>
        internal ScrollViewer MyScrollViewer;
        internal Viewbox OuterViewBox;
        internal Viewbox InnerViewBox;
        internal Grid MyGrid;
        internal DrawingCanvas Canvas1;

        /// <summary>
        /// Attached to Canvas1. Its items are separate MenuItem objects from those in the main
        /// menu, but they share the same commands, so they are enabled and disabled together.
        /// </summary>
        internal ContextMenu TheContextMenu;
        internal MenuItem ContextMenu_Cmd085_PropObject;
        internal Separator SeparatorAfterPropObject;
        internal MenuItem ContextMenu_Cmd112_DataRecode;
        internal Separator SeparatorAfterDataRecode;
        internal MenuItem ContextMenu_Cmd101_Observed;
        internal MenuItem ContextMenu_cmd002_Unobserved;
        internal MenuItem ContextMenu_Cmd003_Arrow;
        internal MenuItem ContextMenu_Cmd004_Covar;
        internal Separator SeparatorAfterCovar;
        internal MenuItem ContextMenu_Cmd005_Erase;
        internal MenuItem ContextMenu_Cmd009_Move;
        internal MenuItem ContextMenu_Cmd010_Copy;
        internal MenuItem ContextMenu_Cmd023_MoveP;
        internal MenuItem ContextMenu_Cmd024_CShape;
        internal MenuItem ContextMenu_Cmd066_Pretty;
        internal MenuItem ContextMenu_Cmd022_Toggle;
        internal MenuItem ContextMenu_Cmd075_Rotate;
        internal MenuItem ContextMenu_Cmd076_Reflect;
        internal MenuItem ContextMenu_Cmd006_Title;
        internal Separator SeparatorAfterTitle;
        internal MenuItem ContextMenu_Cmd025_Loupe;
        internal MenuItem ContextMenu_Cmd030_Scroll;
        internal MenuItem ContextMenu_Cmd008_Zoom;
        internal MenuItem ContextMenu_Cmd031_ZoomIn;
        internal MenuItem ContextMenu_Cmd032_ZoomOut;
        internal MenuItem ContextMenu_Cmd033_ZoomPage;

        internal TabItem TabSyntax;
        /// <summary>
        /// Row 2 of the syntax grid, auto height, holding astOutputGridSplitter;
        /// GridSyntaxRowParseTree is row 3, star-sized, holding astOutputEditor.
        /// </summary>
        internal RowDefinition GridSyntaxRowSplitter;
        internal RowDefinition GridSyntaxRowParseTree;
        internal SyntaxEditor editor;
        /// <summary>
        /// Row 1 of the syntax grid, with line, character and description columns; double-clicking
        /// an entry calls OnErrorListViewDoubleClick.
        /// </summary>
        internal ListView errorListView;
        internal GridViewColumn ColumnLine;
        internal GridViewColumn ColumnChar;
        internal GridViewColumn ColumnDescription;
        internal GridSplitter astOutputGridSplitter;
        internal SyntaxEditor astOutputEditor;
        /// <summary>
        /// Sits in row 4, with InteractiveText below it in row 5, both auto height.
        /// </summary>
        internal GridSplitter InteractiveSplitter;
        internal TextBox InteractiveText;

        /// <summary>
        /// Added to InnerGrid after TabControlView in the same column, so when visible it is drawn
        /// on top of the tabs.
        /// </summary>
        internal Canvas LoupeCanvas;
        internal Ellipse LoupeEllipse;

        /// <summary>
        /// Every RoutedCommand for this window, keyed by name. Bindings, menu items and toggle
        /// buttons must share one instance for WPF routing to link them, so all of them obtain
        /// commands through LayoutCommand.
        /// </summary>
        private static readonly Dictionary<string, RoutedCommand> LayoutCommands = new Dictionary<string, RoutedCommand>();

        /// <summary>
        /// Returns the one command for a name, creating and caching it on first request. A second
        /// call with the same name returns the cached instance, so a binding made before or after a
        /// menu item still matches. The dictionary is static and unlocked, so calls are expected on
        /// the UI thread.
        /// </summary>
        private static RoutedCommand LayoutCommand(string name)
        {
            RoutedCommand command;
            // On a cache miss the command is resolved once and stored; every later call takes the
            // cached branch.
            if (!LayoutCommands.TryGetValue(name, out command))
            {
                // The shared command of ZenraraGraphicsCommands carries the caption and the keys.
                command = (RoutedCommand)typeof(ZenraraGraphicsCommands).GetProperty(name)?.GetValue(null) ?? new RoutedCommand(name, typeof(Wpf_Mform));
                // Cannot collide with an existing key, because this line runs only after
                // TryGetValue failed.
                LayoutCommands.Add(name, command);
            }
            return command;
        }

        /// <summary>
        /// Adds the Executed and CanExecute handlers for the named command to this window's
        /// CommandBindings. Controls inside the window that carry the same command then route to
        /// these handlers and are enabled or disabled by the CanExecute result.
        /// </summary>
        private void BindCommand(string name, ExecutedRoutedEventHandler executed, CanExecuteRoutedEventHandler canExecute)
        {
            // Going through LayoutCommand makes the binding use the very instance that the
            // controls carry.
            CommandBinding binding = new CommandBinding(LayoutCommand(name));
            binding.Executed += executed;
            binding.CanExecute += canExecute;
            CommandBindings.Add(binding);
        }

        /// <summary>
        /// Builds a menu item whose enabled state and click action come entirely from the bound
        /// command. Other properties are left at their defaults.
        /// </summary>
        private static MenuItem CommandItem(string name)
        {
            // The tag is the command number, which TranslateMenus looks the caption up by.
            RoutedCommand command = LayoutCommand(name);
            // For "Cmd085_PropObject", Substring(3, 3) gives "085" and the tag becomes "85", with
            // leading zeros dropped. A name with non-digits in those places throws
            // FormatException. Header is null when the command is the plain RoutedCommand
            // fallback, because only a RoutedUICommand has Text.
            return new MenuItem { Command = command, Header = (command as RoutedUICommand)?.Text, Tag = int.Parse(name.Substring(3, 3)).ToString() };
        }

        /// <summary>A menu of commands by name; "-" is a separator.</summary>
        private static MenuItem CommandMenu(string header, params object[] items)
        {
            MenuItem menu = new MenuItem { Header = header };
            foreach (object item in items)
            {
                // A string becomes a separator or a command item, and any other object, such as a
                // prebuilt MenuItem, is added unchanged. For example, CommandMenu("_Plugins",
                // "Cmd105_Plugins", "-") yields one command item followed by a separator.
                menu.Items.Add(item is string name ? (name == "-" ? (object)new Separator() : CommandItem(name)) : item);
            }
            return menu;
        }

        /// <summary>
        /// Toggle button counterpart of CommandItem. A command name with no BindCommand entry has
        /// no handler, so the control stays disabled.
        /// </summary>
        private static ToggleButton CommandToggle(string name)
        {
            // The picture's file name (tb_cmdNN_name.png) tells ButtonMapper which command the
            // button is.
            var picture = new Image { Source = new System.Windows.Media.Imaging.BitmapImage(new System.Uri("pack://application:,,,/Resources/tb_" + name.ToLowerInvariant() + ".png")), Width = 16, Height = 16 };
            // For "Cmd054_Square" the image is tb_cmd054_square.png and the tooltip is "Square". A
            // name with no underscore gets IndexOf of -1, so the whole name becomes the tooltip.
            return new ToggleButton { Command = LayoutCommand(name), Content = picture, ToolTip = name.Substring(name.IndexOf('_') + 1) };
        }

        /// <summary>
        /// Builds the whole window in code. The commands are bound first so that every control
        /// created afterwards finds its binding. In the DockPanel the docked children must be added
        /// before InnerGrid, because the last child fills the remaining space.
        /// </summary>
        private void InitializeComponent()
        {
            Loaded += Window_Loaded;

            BindCommand("Cmd002_Unobserved", Cmd002_Unobserved, Cmd002_Unobserved_CanExecute);
            BindCommand("Cmd003_Arrow", Cmd003_Arrow, Cmd003_Arrow_CanExecute);
            BindCommand("Cmd004_Covar", Cmd004_Covar, Cmd004_Covar_CanExecute);
            BindCommand("Cmd005_Erase", Cmd005_Erase, Cmd005_Erase_CanExecute);
            BindCommand("Cmd006_Title", Cmd006_Title, Cmd006_Title_CanExecute);
            BindCommand("Cmd007_Zenrara", Cmd007_Zenrara, Cmd007_Zenrara_CanExecute);
            BindCommand("Cmd008_Zoom", Cmd008_Zoom, Cmd008_Zoom_CanExecute);
            BindCommand("Cmd009_Move", Cmd009_Move, Cmd009_Move_CanExecute);
            BindCommand("Cmd010_Copy", Cmd010_Copy, Cmd010_Copy_CanExecute);
            BindCommand("Cmd014_Select", Cmd014_Select, Cmd014_Select_CanExecute);
            BindCommand("Cmd020_SpaceH", Cmd020_SpaceH, Cmd020_SpaceH_CanExecute);
            BindCommand("Cmd021_SpaceV", Cmd021_SpaceV, Cmd021_SpaceV_CanExecute);
            BindCommand("Cmd022_Toggle", Cmd022_Toggle, Cmd022_Toggle_CanExecute);
            BindCommand("Cmd023_MoveP", Cmd023_MoveP, Cmd023_MoveP_CanExecute);
            BindCommand("Cmd024_CShape", Cmd024_CShape, Cmd024_CShape_CanExecute);
            BindCommand("Cmd025_Loupe", Cmd025_Loupe, Cmd025_Loupe_CanExecute);
            BindCommand("Cmd030_Scroll", Cmd030_Scroll, Cmd030_Scroll_CanExecute);
            BindCommand("Cmd031_ZoomIn", Cmd031_ZoomIn, Cmd031_ZoomIn_CanExecute);
            BindCommand("Cmd032_ZoomOut", Cmd032_ZoomOut, Cmd032_ZoomOut_CanExecute);
            BindCommand("Cmd033_ZoomPage", Cmd033_ZoomPage, Cmd033_ZoomPage_CanExecute);
            BindCommand("Cmd037_PageFit", Cmd037_PageFit, Cmd037_PageFit_CanExecute);
            BindCommand("Cmd038_NewFile", Cmd038_NewFile, Cmd038_NewFile_CanExecute);
            BindCommand("Cmd039_OldFile", Cmd039_OldFile, Cmd039_OldFile_CanExecute);
            BindCommand("Cmd040_SaveFile", Cmd040_SaveFile, Cmd040_SaveFile_CanExecute);
            BindCommand("Cmd041_SaveFileAs", Cmd041_SaveFileAs, Cmd041_SaveFileAs_CanExecute);
            BindCommand("Cmd042_ViewOut", Cmd042_ViewOut, Cmd042_ViewOut_CanExecute);
            BindCommand("Cmd043_DataFile", Cmd043_DataFile, Cmd043_DataFile_CanExecute);
            BindCommand("Cmd044_Print", Cmd044_Print, Cmd044_Print_CanExecute);
            BindCommand("Cmd045_PSetup", Cmd045_PSetup, Cmd045_PSetup_CanExecute);
            BindCommand("Cmd046_Exit", Cmd046_Exit, Cmd046_Exit_CanExecute);
            BindCommand("Cmd051_Undo", Cmd051_Undo, Cmd051_Undo_CanExecute);
            BindCommand("Cmd052_Redo", Cmd052_Redo, Cmd052_Redo_CanExecute);
            BindCommand("Cmd053_ClipB", Cmd053_ClipB, Cmd053_ClipB_CanExecute);
            BindCommand("Cmd054_Square", Cmd054_Square, Cmd054_Square_CanExecute);
            BindCommand("Cmd055_Golden", Cmd055_Golden, Cmd055_Golden_CanExecute);
            BindCommand("Cmd056_Arrange", Cmd056_Arrange, Cmd056_Arrange_CanExecute);
            BindCommand("Cmd057_Help", Cmd057_Help, Cmd057_Help_CanExecute);
            BindCommand("Cmd058_About", Cmd058_About, Cmd058_About_CanExecute);
            BindCommand("Cmd059_WhatIs", Cmd059_WhatIs, Cmd059_WhatIs_CanExecute);
            BindCommand("Cmd060_FullScreen", Cmd060_FullScreen, Cmd060_FullScreen_CanExecute);
            BindCommand("Cmd066_Pretty", Cmd066_Pretty, Cmd066_Pretty_CanExecute);
            BindCommand("Cmd067_SelectA", Cmd067_SelectA, Cmd067_SelectA_CanExecute);
            BindCommand("Cmd068_Deselect", Cmd068_Deselect, Cmd068_Deselect_CanExecute);
            BindCommand("Cmd070_Backup", Cmd070_Backup, Cmd070_Backup_CanExecute);
            BindCommand("Cmd071_Lab", Cmd071_Lab, Cmd071_Lab_CanExecute);
            BindCommand("Cmd072_Outline", Cmd072_Outline, Cmd072_Outline_CanExecute);
            BindCommand("Cmd074_Smart", Cmd074_Smart, Cmd074_Smart_CanExecute);
            BindCommand("Cmd075_Rotate", Cmd075_Rotate, Cmd075_Rotate_CanExecute);
            BindCommand("Cmd076_Reflect", Cmd076_Reflect, Cmd076_Reflect_CanExecute);
            BindCommand("Cmd077_Indicator", Cmd077_Indicator, Cmd077_Indicator_CanExecute);
            BindCommand("Cmd078_Unique", Cmd078_Unique, Cmd078_Unique_CanExecute);
            BindCommand("Cmd079_Df", Cmd079_Df, Cmd079_Df_CanExecute);
            BindCommand("Cmd080_Link", Cmd080_Link, Cmd080_Link_CanExecute);
            BindCommand("Cmd083_Refresh", Cmd083_Refresh, Cmd083_Refresh_CanExecute);
            BindCommand("Cmd085_PropObject", Cmd085_PropObject, Cmd085_PropObject_CanExecute);
            BindCommand("Cmd086_PropDrag", Cmd086_PropDrag, Cmd086_PropDrag_CanExecute);
            BindCommand("Cmd087_PropInterface", Cmd087_PropInterface, Cmd087_PropInterface_CanExecute);
            BindCommand("Cmd088_PropAnalysis", Cmd088_PropAnalysis, Cmd088_PropAnalysis_CanExecute);
            BindCommand("Cmd089_ListModelVariables", Cmd089_ListModelVariables, Cmd089_ListModelVariables_CanExecute);
            BindCommand("Cmd090_ListDataVariables", Cmd090_ListDataVariables, Cmd090_ListDataVariables_CanExecute);
            BindCommand("Cmd091_ListParameters", Cmd091_ListParameters, Cmd091_ListParameters_CanExecute);
            BindCommand("Cmd092_Matrix", Cmd092_Matrix, Cmd092_Matrix_CanExecute);
            BindCommand("Cmd093_ManageModels", Cmd093_ManageModels, Cmd093_ManageModels_CanExecute);
            BindCommand("Cmd094_ManageGroups", Cmd094_ManageGroups, Cmd094_ManageGroups_CanExecute);
            BindCommand("Cmd095_NewWithTemplate", Cmd095_NewWithTemplate, Cmd095_NewWithTemplate_CanExecute);
            BindCommand("Cmd096_SaveTemplate", Cmd096_SaveTemplate, Cmd096_SaveTemplate_CanExecute);
            BindCommand("Cmd098_Stop", Cmd098_Stop, Cmd098_Stop_CanExecute);
            BindCommand("Cmd101_Observed", Cmd101_Observed, Cmd101_Observed_CanExecute);
            BindCommand("Cmd102_ListFont", Cmd102_ListFont, Cmd102_ListFont_CanExecute);
            BindCommand("Cmd103_OnTheWeb", Cmd103_OnTheWeb, Cmd103_OnTheWeb_CanExecute);
            BindCommand("Cmd104_FileManager", Cmd104_FileManager, Cmd104_FileManager_CanExecute);
            BindCommand("Cmd105_Plugins", Cmd105_Plugins, Cmd105_Plugins_CanExecute);
            BindCommand("Cmd106_BasicEditor", Cmd106_BasicEditor, Cmd106_BasicEditor_CanExecute);
            BindCommand("Cmd107_SpecificationSearch", Cmd107_SpecificationSearch, Cmd107_SpecificationSearch_CanExecute);
            BindCommand("Cmd108_MultipleGroupAnalysis", Cmd108_MultipleGroupAnalysis, Cmd108_MultipleGroupAnalysis_CanExecute);
            BindCommand("Cmd109_SeedManager", Cmd109_SeedManager, Cmd109_SeedManager_CanExecute);
            BindCommand("Cmd110_Bayesian", Cmd110_Bayesian, Cmd110_Bayesian_CanExecute);
            BindCommand("Cmd111_Imputation", Cmd111_Imputation, Cmd111_Imputation_CanExecute);
            BindCommand("Cmd112_DataRecode", Cmd112_DataRecode, Cmd112_DataRecode_CanExecute);
            BindCommand("Cmd113_Paste", Cmd113_Paste, Cmd113_Paste_CanExecute);
            BindCommand("Cmd114_WriteProgram", Cmd114_WriteProgram, Cmd114_WriteProgram_CanExecute);
            BindCommand("Cmd115_BrowsePathDiagrams", Cmd115_BrowsePathDiagrams, Cmd115_BrowsePathDiagrams_CanExecute);
            BindCommand("Cmd116_ViewApiLog", Cmd116_ViewApiLog, Cmd116_ViewApiLog_CanExecute);
            BindCommand("Cmd117_DSeparation", Cmd117_DSeparation, Cmd117_DSeparation_CanExecute);
            BindCommand("Cmd118_ExportDAGitty", Cmd118_ExportDAGitty, Cmd118_ExportDAGitty_CanExecute);
            BindCommand("Cmd119_ExportLavaan", Cmd119_ExportLavaan, Cmd119_ExportLavaan_CanExecute);
            BindCommand("Cmd120_ExportOpenMx", Cmd120_ExportOpenMx, Cmd120_ExportOpenMx_CanExecute);
            BindCommand("Cmd121_FileExplorer", Cmd121_FileExplorer, Cmd121_FileExplorer_CanExecute);
            BindCommand("Cmd122_ExportStan", Cmd122_ExportStan, Cmd122_ExportStan_CanExecute);
            BindCommand("Cmd123_VersionCommit", Cmd123_VersionCommit, Cmd123_VersionCommit_CanExecute);
            BindCommand("Cmd124_VersionsView", Cmd124_VersionsView, Cmd124_VersionsView_CanExecute);
            BindCommand("Cmd125_SpareCommand", Cmd125_SpareCommand, Cmd125_SpareCommand_CanExecute);
            BindCommand("Cmd126_SpareCommand2", Cmd126_SpareCommand2, Cmd126_SpareCommand2_CanExecute);
            BindCommand("Cmd127_SpareCommand3", Cmd127_SpareCommand3, Cmd127_SpareCommand3_CanExecute);
            BindCommand("Cmd128_SpareCommand4", Cmd128_SpareCommand4, Cmd128_SpareCommand4_CanExecute);

            // main menu
            TheMainMenu = new Menu();
            MenuItemFileExplorer = CommandItem("Cmd121_FileExplorer");
            MenuItemSpare2 = CommandItem("Cmd126_SpareCommand2");
            MenuItemApiLog = CommandItem("Cmd116_ViewApiLog");
            MenuItemApiLog.Visibility = Visibility.Collapsed;
            MenuItemVersionsView = CommandItem("Cmd124_VersionsView");
            MenuItemSpare3 = CommandItem("Cmd127_SpareCommand3");
            // The file history goes in above the last two items (Wpf_Module2).
            MenuFile = CommandMenu(ClassLibrary1.Rr.NoTranslate("_File"), "Cmd038_NewFile", "Cmd095_NewWithTemplate", "Cmd039_OldFile",
                "Cmd070_Backup", "Cmd040_SaveFile", "Cmd041_SaveFileAs", "Cmd096_SaveTemplate", "-", "Cmd043_DataFile", "-",
                "Cmd044_Print", "-", "Cmd115_BrowsePathDiagrams", "Cmd104_FileManager", MenuItemFileExplorer, MenuItemSpare2,
                MenuItemApiLog, MenuItemVersionsView, MenuItemSpare3, "-", "Cmd046_Exit");
            MenuFile.AddHandler(AccessKeyManager.AccessKeyPressedEvent, new AccessKeyPressedEventHandler(AccessKeyPressed));

            MenuItem menuEdit = CommandMenu(ClassLibrary1.Rr.NoTranslate("_Edit"), "Cmd051_Undo", "Cmd052_Redo", "Cmd053_ClipB", "Cmd113_Paste", "-",
                "Cmd014_Select", "Cmd067_SelectA", "Cmd068_Deselect", "-", "Cmd080_Link", "Cmd009_Move", "Cmd010_Copy", "Cmd005_Erase",
                "Cmd023_MoveP", "Cmd076_Reflect", "Cmd075_Rotate", "Cmd024_CShape", "Cmd020_SpaceH", "Cmd021_SpaceV", "-",
                "Cmd086_PropDrag", "Cmd066_Pretty", "Cmd037_PageFit");
            MenuItem menuView = CommandMenu(ClassLibrary1.Rr.NoTranslate("_View"), "Cmd087_PropInterface", "Cmd088_PropAnalysis",
                "Cmd085_PropObject", "Cmd089_ListModelVariables", "Cmd090_ListDataVariables", "Cmd091_ListParameters",
                "Cmd092_Matrix", "Cmd042_ViewOut", "-", "Cmd060_FullScreen", "Cmd008_Zoom", "Cmd031_ZoomIn", "Cmd032_ZoomOut",
                "Cmd033_ZoomPage", "Cmd030_Scroll", "Cmd025_Loupe", "Cmd083_Refresh");
            MenuItem menuDiagram = CommandMenu(ClassLibrary1.Rr.NoTranslate("_Diagram"), "Cmd101_Observed", "Cmd002_Unobserved",
                "Cmd003_Arrow", "Cmd004_Covar", "Cmd006_Title", "Cmd077_Indicator", "Cmd078_Unique", "Cmd022_Toggle");
            MenuItem menuAnalyze = CommandMenu(ClassLibrary1.Rr.NoTranslate("_Analyze"), "Cmd007_Zenrara", "Cmd098_Stop", "-",
                "Cmd094_ManageGroups", "Cmd093_ManageModels", "Cmd071_Lab", "Cmd079_Df", "-", "Cmd107_SpecificationSearch",
                "Cmd108_MultipleGroupAnalysis", "Cmd110_Bayesian", "Cmd111_Imputation", "Cmd117_DSeparation");
            // Data simulation has no command number: its item starts it directly.
            MenuItem menuItemDataSimulation = new MenuItem { Header = ClassLibrary1.Rr.NoTranslate("Data Si_mulation...") };
            menuItemDataSimulation.Click += (sender, e) => NSSimulation.ModDataSimulate.DataSimulateMain();
            MenuItem menuTools = CommandMenu(ClassLibrary1.Rr.NoTranslate("_Tools"), "Cmd102_ListFont", "Cmd074_Smart", "Cmd072_Outline",
                "Cmd054_Square", "Cmd055_Golden", "-", "Cmd109_SeedManager", "Cmd112_DataRecode", menuItemDataSimulation,
                "Cmd114_WriteProgram", "Cmd106_BasicEditor", "Cmd056_Arrange");

            // Shown with the Preview line of technical.txt (Wpf_Mform_Loaded), as the file log is.
            MenuItemLavaan = CommandItem("Cmd119_ExportLavaan");
            MenuItemLavaan.Visibility = Visibility.Collapsed;
            MenuItemOpenMx = CommandItem("Cmd120_ExportOpenMx");
            MenuItemOpenMx.Visibility = Visibility.Collapsed;
            MenuItemStan = CommandItem("Cmd122_ExportStan");
            MenuItemRStan = new MenuItem { Visibility = Visibility.Collapsed };
            MenuItemSpare4 = CommandItem("Cmd128_SpareCommand4");
            MenuExportTo = CommandMenu("", MenuItemLavaan, MenuItemOpenMx, MenuItemStan, MenuItemRStan, MenuItemSpare4, "Cmd118_ExportDAGitty");

            MenuItemVersionCommit = CommandItem("Cmd123_VersionCommit");
            MenuVersionHistory = CommandMenu(ClassLibrary1.Rr.NoTranslate("Version _History"), MenuItemVersionCommit);

            // CPlugins lists the plug-ins below these fixed items.
            MenuPlugins = CommandMenu(ClassLibrary1.Rr.NoTranslate("_Plugins"), "Cmd105_Plugins", "-");
            MenuItem menuHelp = CommandMenu(ClassLibrary1.Rr.NoTranslate("_Help"), "Cmd057_Help", "Cmd103_OnTheWeb", "Cmd058_About");

            TheMainMenu.Items.Add(MenuFile);
            TheMainMenu.Items.Add(menuEdit);
            TheMainMenu.Items.Add(menuView);
            TheMainMenu.Items.Add(menuDiagram);
            TheMainMenu.Items.Add(menuAnalyze);
            TheMainMenu.Items.Add(menuTools);
            TheMainMenu.Items.Add(MenuExportTo);
            TheMainMenu.Items.Add(MenuVersionHistory);
            TheMainMenu.Items.Add(MenuPlugins);
            TheMainMenu.Items.Add(menuHelp);

            // status bar
            StatusBar1 = new StatusBar();
            StatusBarItem1 = new StatusBarItem();
            ContextMenuStatusBar = new ContextMenu();
            ContextMenuStatusEditThis = new MenuItem();
            ContextMenuStatusSelectEstimand = new MenuItem();
            ContextMenuStatusEditSomeEstimand = new MenuItem();
            ContextMenuStatusCreateNewEstimand = new MenuItem();
            ContextMenuStatusDoNotUse = new MenuItem();
            ContextMenuStatusDisplayFullPath = new MenuItem();
            ContextMenuStatusBar.Items.Add(ContextMenuStatusEditThis);
            ContextMenuStatusBar.Items.Add(ContextMenuStatusSelectEstimand);
            ContextMenuStatusBar.Items.Add(ContextMenuStatusEditSomeEstimand);
            ContextMenuStatusBar.Items.Add(ContextMenuStatusCreateNewEstimand);
            ContextMenuStatusBar.Items.Add(ContextMenuStatusDoNotUse);
            ContextMenuStatusBar.Items.Add(ContextMenuStatusDisplayFullPath);
            TextBlockUseThisFile = new TextBlock();
            StatusBarItem1.ContextMenu = ContextMenuStatusBar;
            StatusBarItem1.Content = TextBlockUseThisFile;
            StatusBar1.Items.Add(StatusBarItem1);

            // toolbars
            ToolBarTray1 = new ToolBarTray();
            ToolBar0 = new ToolBar();
            Cmd101_Observed_Button = CommandToggle("Cmd101_Observed");
            Cmd085_PropObject_Button = CommandToggle("Cmd085_PropObject");
            ToolBar0.Items.Add(Cmd101_Observed_Button);
            ToolBar0.Items.Add(Cmd085_PropObject_Button);
            ToolBar1 = new ToolBar();
            Cmd086_PropDrag_Button = CommandToggle("Cmd086_PropDrag");
            ToolBar1.Items.Add(Cmd086_PropDrag_Button);
            ToolBar2 = new ToolBar();
            Cmd074_Smart_Button = CommandToggle("Cmd074_Smart");
            Cmd025_Loupe_Button = CommandToggle("Cmd025_Loupe");
            ToolBar2.Items.Add(Cmd074_Smart_Button);
            ToolBar2.Items.Add(Cmd025_Loupe_Button);
            ToolBar3 = new ToolBar();
            Cmd054_Square_Button = CommandToggle("Cmd054_Square");
            Cmd055_Golden_Button = CommandToggle("Cmd055_Golden");
            Cmd060_FullScreen_Button = CommandToggle("Cmd060_FullScreen");
            Cmd072_Outline_Button = CommandToggle("Cmd072_Outline");
            ToolBar3.Items.Add(Cmd054_Square_Button);
            ToolBar3.Items.Add(Cmd055_Golden_Button);
            ToolBar3.Items.Add(Cmd060_FullScreen_Button);
            ToolBar3.Items.Add(Cmd072_Outline_Button);
            ToolBarTray1.ToolBars.Add(ToolBar0);
            ToolBarTray1.ToolBars.Add(ToolBar1);
            ToolBarTray1.ToolBars.Add(ToolBar2);
            ToolBarTray1.ToolBars.Add(ToolBar3);

            // left panel
            InnerGrid = new Grid();
            InnerGrid.ColumnDefinitions.Add(new ColumnDefinition { Width = GridLength.Auto });
            InnerGrid.ColumnDefinitions.Add(new ColumnDefinition());
            StackPanelIO = new StackPanel();
            ButtonInput = new ToggleButton();
            ButtonOutput = new ToggleButton();
            ButtonOutputImage = new Image();
            ButtonOutput.Content = ButtonOutputImage;
            buttonDiagnostics = new Button();
            buttonSpare = new Button();
            buttonSpare.Click += buttonSpare_Click_1;
            GroupListBase = new ListBox();
            ModelListBase = new ListBox();
            StyleListBase = new ListBox();
            wpfListBoxRemark = new ListBox();
            ListboxAmwFiles = new ListBox();
            StackPanelIO.Children.Add(ButtonInput);
            StackPanelIO.Children.Add(ButtonOutput);
            StackPanelIO.Children.Add(buttonDiagnostics);
            StackPanelIO.Children.Add(buttonSpare);
            StackPanelIO.Children.Add(GroupListBase);
            StackPanelIO.Children.Add(ModelListBase);
            StackPanelIO.Children.Add(StyleListBase);
            StackPanelIO.Children.Add(wpfListBoxRemark);
            StackPanelIO.Children.Add(ListboxAmwFiles);
            Grid.SetColumn(StackPanelIO, 0);
            InnerGrid.Children.Add(StackPanelIO);

            // path diagram tab
            TabControlView = new TabControl();
            TabPathDiagram = new TabItem();
            MyScrollViewer = new ScrollViewer();
            OuterViewBox = new Viewbox();
            InnerViewBox = new Viewbox();
            MyGrid = new Grid();
            Canvas1 = new DrawingCanvas();

            TheContextMenu = new ContextMenu();
            ContextMenu_Cmd085_PropObject = CommandItem("Cmd085_PropObject");
            SeparatorAfterPropObject = new Separator();
            ContextMenu_Cmd112_DataRecode = CommandItem("Cmd112_DataRecode");
            SeparatorAfterDataRecode = new Separator();
            ContextMenu_Cmd101_Observed = CommandItem("Cmd101_Observed");
            ContextMenu_cmd002_Unobserved = CommandItem("Cmd002_Unobserved");
            ContextMenu_Cmd003_Arrow = CommandItem("Cmd003_Arrow");
            ContextMenu_Cmd004_Covar = CommandItem("Cmd004_Covar");
            SeparatorAfterCovar = new Separator();
            ContextMenu_Cmd005_Erase = CommandItem("Cmd005_Erase");
            ContextMenu_Cmd009_Move = CommandItem("Cmd009_Move");
            ContextMenu_Cmd010_Copy = CommandItem("Cmd010_Copy");
            ContextMenu_Cmd023_MoveP = CommandItem("Cmd023_MoveP");
            ContextMenu_Cmd024_CShape = CommandItem("Cmd024_CShape");
            ContextMenu_Cmd066_Pretty = CommandItem("Cmd066_Pretty");
            ContextMenu_Cmd022_Toggle = CommandItem("Cmd022_Toggle");
            ContextMenu_Cmd075_Rotate = CommandItem("Cmd075_Rotate");
            ContextMenu_Cmd076_Reflect = CommandItem("Cmd076_Reflect");
            ContextMenu_Cmd006_Title = CommandItem("Cmd006_Title");
            SeparatorAfterTitle = new Separator();
            ContextMenu_Cmd025_Loupe = CommandItem("Cmd025_Loupe");
            ContextMenu_Cmd030_Scroll = CommandItem("Cmd030_Scroll");
            ContextMenu_Cmd008_Zoom = CommandItem("Cmd008_Zoom");
            ContextMenu_Cmd031_ZoomIn = CommandItem("Cmd031_ZoomIn");
            ContextMenu_Cmd032_ZoomOut = CommandItem("Cmd032_ZoomOut");
            ContextMenu_Cmd033_ZoomPage = CommandItem("Cmd033_ZoomPage");
            TheContextMenu.Items.Add(ContextMenu_Cmd085_PropObject);
            TheContextMenu.Items.Add(SeparatorAfterPropObject);
            TheContextMenu.Items.Add(ContextMenu_Cmd112_DataRecode);
            TheContextMenu.Items.Add(SeparatorAfterDataRecode);
            TheContextMenu.Items.Add(ContextMenu_Cmd101_Observed);
            TheContextMenu.Items.Add(ContextMenu_cmd002_Unobserved);
            TheContextMenu.Items.Add(ContextMenu_Cmd003_Arrow);
            TheContextMenu.Items.Add(ContextMenu_Cmd004_Covar);
            TheContextMenu.Items.Add(SeparatorAfterCovar);
            TheContextMenu.Items.Add(ContextMenu_Cmd005_Erase);
            TheContextMenu.Items.Add(ContextMenu_Cmd009_Move);
            TheContextMenu.Items.Add(ContextMenu_Cmd010_Copy);
            TheContextMenu.Items.Add(ContextMenu_Cmd023_MoveP);
            TheContextMenu.Items.Add(ContextMenu_Cmd024_CShape);
            TheContextMenu.Items.Add(ContextMenu_Cmd066_Pretty);
            TheContextMenu.Items.Add(ContextMenu_Cmd022_Toggle);
            TheContextMenu.Items.Add(ContextMenu_Cmd075_Rotate);
            TheContextMenu.Items.Add(ContextMenu_Cmd076_Reflect);
            TheContextMenu.Items.Add(ContextMenu_Cmd006_Title);
            TheContextMenu.Items.Add(SeparatorAfterTitle);
            TheContextMenu.Items.Add(ContextMenu_Cmd025_Loupe);
            TheContextMenu.Items.Add(ContextMenu_Cmd030_Scroll);
            TheContextMenu.Items.Add(ContextMenu_Cmd008_Zoom);
            TheContextMenu.Items.Add(ContextMenu_Cmd031_ZoomIn);
            TheContextMenu.Items.Add(ContextMenu_Cmd032_ZoomOut);
            TheContextMenu.Items.Add(ContextMenu_Cmd033_ZoomPage);
            Canvas1.ContextMenu = TheContextMenu;

            MyGrid.Children.Add(Canvas1);
            InnerViewBox.Child = MyGrid;
            OuterViewBox.Child = InnerViewBox;
            MyScrollViewer.Content = OuterViewBox;
            TabPathDiagram.Content = MyScrollViewer;

            // syntax tab
            TabSyntax = new TabItem();
            Grid syntaxGrid = new Grid();
            GridSyntaxRowSplitter = new RowDefinition { Height = GridLength.Auto };
            GridSyntaxRowParseTree = new RowDefinition();
            syntaxGrid.RowDefinitions.Add(new RowDefinition());
            syntaxGrid.RowDefinitions.Add(new RowDefinition { Height = GridLength.Auto });
            syntaxGrid.RowDefinitions.Add(GridSyntaxRowSplitter);
            syntaxGrid.RowDefinitions.Add(GridSyntaxRowParseTree);
            syntaxGrid.RowDefinitions.Add(new RowDefinition { Height = GridLength.Auto });
            syntaxGrid.RowDefinitions.Add(new RowDefinition { Height = GridLength.Auto });

            editor = new SyntaxEditor();
            editor.DocumentParseDataChanged += OnEditorDocumentParseDataChanged;
            editor.UserInterfaceUpdate += Editor_UserInterfaceUpdate;
            Grid.SetRow(editor, 0);
            syntaxGrid.Children.Add(editor);

            errorListView = new ListView();
            errorListView.MouseDoubleClick += OnErrorListViewDoubleClick;
            GridView errorGridView = new GridView();
            ColumnLine = new GridViewColumn();
            ColumnChar = new GridViewColumn();
            ColumnDescription = new GridViewColumn();
            errorGridView.Columns.Add(ColumnLine);
            errorGridView.Columns.Add(ColumnChar);
            errorGridView.Columns.Add(ColumnDescription);
            errorListView.View = errorGridView;
            Grid.SetRow(errorListView, 1);
            syntaxGrid.Children.Add(errorListView);

            astOutputGridSplitter = new GridSplitter { HorizontalAlignment = HorizontalAlignment.Stretch };
            Grid.SetRow(astOutputGridSplitter, 2);
            syntaxGrid.Children.Add(astOutputGridSplitter);

            astOutputEditor = new SyntaxEditor();
            Grid.SetRow(astOutputEditor, 3);
            syntaxGrid.Children.Add(astOutputEditor);

            InteractiveSplitter = new GridSplitter { HorizontalAlignment = HorizontalAlignment.Stretch };
            Grid.SetRow(InteractiveSplitter, 4);
            syntaxGrid.Children.Add(InteractiveSplitter);

            InteractiveText = new TextBox();
            Grid.SetRow(InteractiveText, 5);
            syntaxGrid.Children.Add(InteractiveText);

            TabSyntax.Content = syntaxGrid;

            TabControlView.Items.Add(TabPathDiagram);
            TabControlView.Items.Add(TabSyntax);
            Grid.SetColumn(TabControlView, 1);
            InnerGrid.Children.Add(TabControlView);

            // loupe
            // The loupe shows only while the magnifier tool is on. Its brush paints the outer
            // viewbox; ZoomChanged0 and the mouse handler move the brush's window in pixels.
            LoupeCanvas = new Canvas { Visibility = Visibility.Collapsed };
            LoupeEllipse = new Ellipse
            {
                Width = 200,
                Height = 200,
                Stroke = System.Windows.Media.Brushes.Black,
                Fill = new System.Windows.Media.VisualBrush { ViewboxUnits = System.Windows.Media.BrushMappingMode.Absolute }
            };
            LoupeCanvas.Children.Add(LoupeEllipse);
            Grid.SetColumn(LoupeCanvas, 1);
            InnerGrid.Children.Add(LoupeCanvas);

            DockPanel root = new DockPanel();
            DockPanel.SetDock(TheMainMenu, Dock.Top);
            DockPanel.SetDock(ToolBarTray1, Dock.Top);
            DockPanel.SetDock(StatusBar1, Dock.Bottom);
            root.Children.Add(TheMainMenu);
            root.Children.Add(ToolBarTray1);
            root.Children.Add(StatusBar1);
            root.Children.Add(InnerGrid);
            Content = root;
        }
    }
}
