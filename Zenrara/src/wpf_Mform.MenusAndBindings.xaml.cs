/*
 * Builds the main window's whole interface in code and wires its command handlers.
 * InitializeComponent first hooks Window_Loaded and registers each Executed/CanExecute handler
 * pair through AddCommandBinding. It then assembles a DockPanel holding the menu, status bar,
 * toolbars and a four-column main grid. The main grid holds a side panel, a tab control with the
 * diagram and script editor, a second editor with an output box, and an overlay drawn over
 * everything. All controls are created and nested here and then exposed through the internal
 * fields.
 */
using System.Collections.Concurrent;
using System.IO;
using System.Printing;
using System.Resources;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Shapes;
using System.Windows.Threading;
using System.Windows.Media.TextFormatting;
using System.Security;
using System.Security.Permissions;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Implementation;
using ActiproSoftware.Text.Parsing;
using ActiproSoftware.Windows;
using ActiproSoftware.Windows.Controls;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Commands;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Adornments;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation;
using Zenrara.XmlPersist;

namespace Zenrara
{
  public partial class wpf_Mform : Window
  {
    #region Fields (1) 

    private static string self_url_to_edit = "";
    SeedManager smgr = null;

    #endregion Fields 

    #region Layout

    /// <summary>
    /// Besides menuItem1 to menuItem9, the menu holds an unnamed item that handles
    /// AccessKeyPressed, added right after menuItem1, so menuItem2 onward sit one index later in
    /// Items.
    /// </summary>
    internal System.Windows.Controls.Menu mainMenu;
    internal MenuItem menuItem1;
    internal MenuItem menuItem2;
    internal MenuItem menuItem3;
    internal MenuItem menuItem4;
    internal MenuItem menuItem5;
    internal MenuItem menuItem6;
    internal MenuItem menuItem7;
    internal MenuItem menuItem8;
    internal MenuItem menuItem9;

    /// <summary>
    /// statusText is the content of statusBarItem, and the six-item statusContextMenu belongs to
    /// that item, not to the whole bar.
    /// </summary>
    internal StatusBar statusBar;
    internal StatusBarItem statusBarItem;
    internal ContextMenu statusContextMenu;
    internal MenuItem statusMenuItem1;
    internal MenuItem statusMenuItem2;
    internal MenuItem statusMenuItem3;
    internal MenuItem statusMenuItem4;
    internal MenuItem statusMenuItem5;
    internal MenuItem statusMenuItem6;
    internal TextBlock statusText;

    /// <summary>
    /// The tray holds four toolbars with two, one, two and four toggle buttons.
    /// </summary>
    internal ToolBarTray toolBarTray;
    internal ToolBar toolBar1;
    internal ToggleButton toggleButton1;
    internal ToggleButton toggleButton2;
    internal ToolBar toolBar2;
    internal ToggleButton toggleButton3;
    internal ToolBar toolBar3;
    internal ToggleButton toggleButton4;
    internal ToggleButton toggleButton5;
    internal ToolBar toolBar4;
    internal ToggleButton toggleButton6;
    internal ToggleButton toggleButton7;
    internal ToggleButton toggleButton8;
    internal ToggleButton toggleButton9;

    /// <summary>
    /// Columns are: auto-sized side panel, star-sized tab control, auto-sized splitter column,
    /// star-sized right grid; the two star columns split the leftover width equally.
    /// </summary>
    internal Grid mainGrid;
    internal StackPanel sidePanel;
    internal ToggleButton sideToggleButton1;
    internal ToggleButton sideToggleButton2;
    internal System.Windows.Controls.Image sideImage;
    internal Button sideButton1;
    internal Button sideButton2;
    internal ListBox listBox1;
    internal ListBox listBox2;
    internal ListBox listBox3;
    internal ListBox listBox4;
    internal ListBox listBox5;

    /// <summary>
    /// The canvas nests as ScrollViewer, outer Viewbox, inner Viewbox, canvasGrid, drawingCanvas;
    /// scroll bars appear only when content overflows.
    /// </summary>
    internal TabControl tabControl;
    internal TabItem diagramTab;
    internal ScrollViewer diagramScrollViewer;
    internal Viewbox outerViewbox;
    internal Viewbox innerViewbox;
    internal Grid canvasGrid;
    internal DrawingCanvas drawingCanvas;
    internal ContextMenu canvasContextMenu;
    internal MenuItem canvasMenuItem1;
    internal Separator canvasSeparator1;
    internal MenuItem canvasMenuItem2;
    internal Separator canvasSeparator2;
    internal MenuItem canvasMenuItem3;
    internal MenuItem canvasMenuItem4;
    internal MenuItem canvasMenuItem5;
    internal MenuItem canvasMenuItem6;
    internal Separator canvasSeparator3;
    internal MenuItem canvasMenuItem7;
    internal MenuItem canvasMenuItem8;
    internal MenuItem canvasMenuItem9;
    internal MenuItem canvasMenuItem10;
    internal MenuItem canvasMenuItem11;
    internal MenuItem canvasMenuItem12;
    internal MenuItem canvasMenuItem13;
    internal MenuItem canvasMenuItem14;
    internal MenuItem canvasMenuItem15;
    internal MenuItem canvasMenuItem16;
    internal Separator canvasSeparator4;
    internal MenuItem canvasMenuItem17;
    internal MenuItem canvasMenuItem18;
    internal MenuItem canvasMenuItem19;
    internal MenuItem canvasMenuItem20;
    internal MenuItem canvasMenuItem21;
    internal MenuItem canvasMenuItem22;

    /// <summary>
    /// The editor takes the star row, and the error list sits in an auto row below it, sized to its
    /// own content.
    /// </summary>
    internal TabItem editorTab;
    internal RowDefinition editorRow;
    internal RowDefinition errorRow;
    internal SyntaxEditor editor;
    internal ListView errorListView;
    internal GridViewColumn errorColumn1;
    internal GridViewColumn errorColumn2;
    internal GridViewColumn errorColumn3;
    internal GridSplitter mainSplitter;
    internal SyntaxEditor secondEditor;
    internal GridSplitter secondSplitter;
    internal TextBox outputTextBox;
    /// <summary>
    /// The overlay spans all four columns and is added last, so it draws on top; with hit testing
    /// off, clicks pass through to the controls beneath.
    /// </summary>
    internal Canvas overlayCanvas;
    internal Ellipse overlayEllipse;

    #endregion Layout

    /// <summary>
    /// Dock order matters: the menu docks top, the status bar bottom, then the toolbar tray top
    /// under the menu, and mainGrid, added last, fills what remains.
    /// </summary>
    private void InitializeComponent()
    {
      Loaded += Window_Loaded;

      AddCommandBinding(Cmd002_Unobserved, Cmd002_Unobserved_CanExecute);
      AddCommandBinding(Cmd003_Arrow, Cmd003_Arrow_CanExecute);
      AddCommandBinding(Cmd004_Covar, Cmd004_Covar_CanExecute);
      AddCommandBinding(Cmd005_Erase, Cmd005_Erase_CanExecute);
      AddCommandBinding(Cmd006_Title, Cmd006_Title_CanExecute);
      AddCommandBinding(Cmd007_Zenrara, Cmd007_Zenrara_CanExecute);
      AddCommandBinding(Cmd008_Zoom, Cmd008_Zoom_CanExecute);
      AddCommandBinding(Cmd009_Move, Cmd009_Move_CanExecute);
      AddCommandBinding(Cmd010_Copy, Cmd010_Copy_CanExecute);
      AddCommandBinding(Cmd014_Select, Cmd014_Select_CanExecute);
      AddCommandBinding(Cmd020_SpaceH, Cmd020_SpaceH_CanExecute);
      AddCommandBinding(Cmd021_SpaceV, Cmd021_SpaceV_CanExecute);
      AddCommandBinding(Cmd022_Toggle, Cmd022_Toggle_CanExecute);
      AddCommandBinding(Cmd023_MoveP, Cmd023_MoveP_CanExecute);
      AddCommandBinding(Cmd024_CShape, Cmd024_CShape_CanExecute);
      AddCommandBinding(Cmd025_Loupe, Cmd025_Loupe_CanExecute);
      AddCommandBinding(Cmd030_Scroll, Cmd030_Scroll_CanExecute);
      AddCommandBinding(Cmd031_ZoomIn, Cmd031_ZoomIn_CanExecute);
      AddCommandBinding(Cmd032_ZoomOut, Cmd032_ZoomOut_CanExecute);
      AddCommandBinding(Cmd033_ZoomPage, Cmd033_ZoomPage_CanExecute);
      AddCommandBinding(Cmd037_PageFit, Cmd037_PageFit_CanExecute);
      AddCommandBinding(Cmd038_NewFile, Cmd038_NewFile_CanExecute);
      AddCommandBinding(Cmd039_OldFile, Cmd039_OldFile_CanExecute);
      AddCommandBinding(Cmd040_SaveFile, Cmd040_SaveFile_CanExecute);
      AddCommandBinding(Cmd041_SaveFileAs, Cmd041_SaveFileAs_CanExecute);
      AddCommandBinding(Cmd042_ViewOut, Cmd042_ViewOut_CanExecute);
      AddCommandBinding(Cmd043_DataFile, Cmd043_DataFile_CanExecute);
      AddCommandBinding(Cmd044_Print, Cmd044_Print_CanExecute);
      AddCommandBinding(Cmd045_PSetup, Cmd045_PSetup_CanExecute);
      AddCommandBinding(Cmd046_Exit, Cmd046_Exit_CanExecute);
      AddCommandBinding(Cmd051_Undo, Cmd051_Undo_CanExecute);
      AddCommandBinding(Cmd052_Redo, Cmd052_Redo_CanExecute);
      AddCommandBinding(Cmd053_ClipB, Cmd053_ClipB_CanExecute);
      AddCommandBinding(Cmd054_Square, Cmd054_Square_CanExecute);
      AddCommandBinding(Cmd055_Golden, Cmd055_Golden_CanExecute);
      AddCommandBinding(Cmd056_Arrange, Cmd056_Arrange_CanExecute);
      AddCommandBinding(Cmd057_Help, Cmd057_Help_CanExecute);
      AddCommandBinding(Cmd058_About, Cmd058_About_CanExecute);
      AddCommandBinding(Cmd059_WhatIs, Cmd059_WhatIs_CanExecute);
      AddCommandBinding(Cmd060_FullScreen, Cmd060_FullScreen_CanExecute);
      AddCommandBinding(Cmd066_Pretty, Cmd066_Pretty_CanExecute);
      AddCommandBinding(Cmd067_SelectA, Cmd067_SelectA_CanExecute);
      AddCommandBinding(Cmd068_Deselect, Cmd068_Deselect_CanExecute);
      AddCommandBinding(Cmd070_Backup, Cmd070_Backup_CanExecute);
      AddCommandBinding(Cmd071_Lab, Cmd071_Lab_CanExecute);
      AddCommandBinding(Cmd072_Outline, Cmd072_Outline_CanExecute);
      AddCommandBinding(Cmd074_Smart, Cmd074_Smart_CanExecute);
      AddCommandBinding(Cmd075_Rotate, Cmd075_Rotate_CanExecute);
      AddCommandBinding(Cmd076_Reflect, Cmd076_Reflect_CanExecute);
      AddCommandBinding(Cmd077_Indicator, Cmd077_Indicator_CanExecute);
      AddCommandBinding(Cmd078_Unique, Cmd078_Unique_CanExecute);
      AddCommandBinding(Cmd079_Df, Cmd079_Df_CanExecute);
      AddCommandBinding(Cmd080_Link, Cmd080_Link_CanExecute);
      AddCommandBinding(Cmd083_Refresh, Cmd083_Refresh_CanExecute);
      AddCommandBinding(Cmd085_PropObject, Cmd085_PropObject_CanExecute);
      AddCommandBinding(Cmd086_PropDrag, Cmd086_PropDrag_CanExecute);
      AddCommandBinding(Cmd087_PropInterface, Cmd087_PropInterface_CanExecute);
      AddCommandBinding(Cmd088_PropAnalysis, Cmd088_PropAnalysis_CanExecute);
      AddCommandBinding(Cmd089_ListModelVariables, Cmd089_ListModelVariables_CanExecute);
      AddCommandBinding(Cmd090_ListDataVariables, Cmd090_ListDataVariables_CanExecute);
      AddCommandBinding(Cmd091_ListParameters, Cmd091_ListParameters_CanExecute);
      AddCommandBinding(Cmd092_Matrix, Cmd092_Matrix_CanExecute);
      AddCommandBinding(Cmd093_ManageModels, Cmd093_ManageModels_CanExecute);
      AddCommandBinding(Cmd094_ManageGroups, Cmd094_ManageGroups_CanExecute);
      AddCommandBinding(Cmd095_NewWithTemplate, Cmd095_NewWithTemplate_CanExecute);
      AddCommandBinding(Cmd096_SaveTemplate, Cmd096_SaveTemplate_CanExecute);
      AddCommandBinding(Cmd098_Stop, Cmd098_Stop_CanExecute);
      AddCommandBinding(Cmd101_Observed, Cmd101_Observed_CanExecute);
      AddCommandBinding(Cmd102_ListFont, Cmd102_ListFont_CanExecute);
      AddCommandBinding(Cmd103_OnTheWeb, Cmd103_OnTheWeb_CanExecute);
      AddCommandBinding(Cmd104_FileManager, Cmd104_FileManager_CanExecute);
      AddCommandBinding(Cmd105_Plugins, Cmd105_Plugins_CanExecute);
      AddCommandBinding(Cmd106_BasicEditor, Cmd106_BasicEditor_CanExecute);
      AddCommandBinding(Cmd107_SpecificationSearch, Cmd107_SpecificationSearch_CanExecute);
      AddCommandBinding(Cmd108_MultipleGroupAnalysis, Cmd108_MultipleGroupAnalysis_CanExecute);
      AddCommandBinding(Cmd109_SeedManager, Cmd109_SeedManager_CanExecute);
      AddCommandBinding(Cmd110_Bayesian, Cmd110_Bayesian_CanExecute);
      AddCommandBinding(Cmd111_Imputation, Cmd111_Imputation_CanExecute);
      AddCommandBinding(Cmd112_DataRecode, Cmd112_DataRecode_CanExecute);
      AddCommandBinding(Cmd113_Paste, Cmd113_Paste_CanExecute);
      AddCommandBinding(Cmd114_WriteProgram, Cmd114_WriteProgram_CanExecute);
      AddCommandBinding(Cmd115_BrowsePathDiagrams, Cmd115_BrowsePathDiagrams_CanExecute);
      AddCommandBinding(Cmd116_ViewApiLog, Cmd116_ViewApiLog_CanExecute);
      AddCommandBinding(Cmd117_DSeparation, Cmd117_DSeparation_CanExecute);
      AddCommandBinding(Cmd118_ExportDAGitty, Cmd118_ExportDAGitty_CanExecute);
      AddCommandBinding(Cmd119_ExportLavaan, Cmd119_ExportLavaan_CanExecute);
      AddCommandBinding(Cmd120_ExportOpenMx, Cmd120_ExportOpenMx_CanExecute);
      AddCommandBinding(Cmd121_FileExplorer, Cmd121_FileExplorer_CanExecute);
      AddCommandBinding(Cmd122_ExportStan, Cmd122_ExportStan_CanExecute);
      AddCommandBinding(Cmd123_SpareCommand, Cmd123_SpareCommand_CanExecute);

      DockPanel rootPanel = new DockPanel();

      // Main menu
      mainMenu = new System.Windows.Controls.Menu();
      DockPanel.SetDock(mainMenu, Dock.Top);
      menuItem1 = new MenuItem();
      mainMenu.Items.Add(menuItem1);
      MenuItem accessKeyMenuItem = new MenuItem();
      accessKeyMenuItem.AddHandler(AccessKeyManager.AccessKeyPressedEvent, new AccessKeyPressedEventHandler(AccessKeyPressed));
      mainMenu.Items.Add(accessKeyMenuItem);
      menuItem2 = new MenuItem();
      menuItem3 = new MenuItem();
      menuItem4 = new MenuItem();
      menuItem5 = new MenuItem();
      menuItem6 = new MenuItem();
      menuItem7 = new MenuItem();
      menuItem8 = new MenuItem();
      menuItem9 = new MenuItem();
      mainMenu.Items.Add(menuItem2);
      mainMenu.Items.Add(menuItem3);
      mainMenu.Items.Add(menuItem4);
      mainMenu.Items.Add(menuItem5);
      mainMenu.Items.Add(menuItem6);
      mainMenu.Items.Add(menuItem7);
      mainMenu.Items.Add(menuItem8);
      mainMenu.Items.Add(menuItem9);
      rootPanel.Children.Add(mainMenu);

      // Status bar
      statusBar = new StatusBar();
      DockPanel.SetDock(statusBar, Dock.Bottom);
      statusBarItem = new StatusBarItem();
      statusContextMenu = new ContextMenu();
      statusMenuItem1 = new MenuItem();
      statusMenuItem2 = new MenuItem();
      statusMenuItem3 = new MenuItem();
      statusMenuItem4 = new MenuItem();
      statusMenuItem5 = new MenuItem();
      statusMenuItem6 = new MenuItem();
      statusContextMenu.Items.Add(statusMenuItem1);
      statusContextMenu.Items.Add(statusMenuItem2);
      statusContextMenu.Items.Add(statusMenuItem3);
      statusContextMenu.Items.Add(statusMenuItem4);
      statusContextMenu.Items.Add(statusMenuItem5);
      statusContextMenu.Items.Add(statusMenuItem6);
      statusBarItem.ContextMenu = statusContextMenu;
      statusText = new TextBlock();
      statusBarItem.Content = statusText;
      statusBar.Items.Add(statusBarItem);
      rootPanel.Children.Add(statusBar);

      // Tool bars
      toolBarTray = new ToolBarTray();
      DockPanel.SetDock(toolBarTray, Dock.Top);
      toolBar1 = new ToolBar();
      toggleButton1 = new ToggleButton();
      toggleButton2 = new ToggleButton();
      toolBar1.Items.Add(toggleButton1);
      toolBar1.Items.Add(toggleButton2);
      toolBarTray.ToolBars.Add(toolBar1);
      toolBar2 = new ToolBar();
      toggleButton3 = new ToggleButton();
      toolBar2.Items.Add(toggleButton3);
      toolBarTray.ToolBars.Add(toolBar2);
      toolBar3 = new ToolBar();
      toggleButton4 = new ToggleButton();
      toggleButton5 = new ToggleButton();
      toolBar3.Items.Add(toggleButton4);
      toolBar3.Items.Add(toggleButton5);
      toolBarTray.ToolBars.Add(toolBar3);
      toolBar4 = new ToolBar();
      toggleButton6 = new ToggleButton();
      toggleButton7 = new ToggleButton();
      toggleButton8 = new ToggleButton();
      toggleButton9 = new ToggleButton();
      toolBar4.Items.Add(toggleButton6);
      toolBar4.Items.Add(toggleButton7);
      toolBar4.Items.Add(toggleButton8);
      toolBar4.Items.Add(toggleButton9);
      toolBarTray.ToolBars.Add(toolBar4);
      rootPanel.Children.Add(toolBarTray);

      // Main area
      mainGrid = new Grid();
      mainGrid.ColumnDefinitions.Add(new ColumnDefinition { Width = GridLength.Auto });
      mainGrid.ColumnDefinitions.Add(new ColumnDefinition { Width = new GridLength(1, GridUnitType.Star) });
      mainGrid.ColumnDefinitions.Add(new ColumnDefinition { Width = GridLength.Auto });
      mainGrid.ColumnDefinitions.Add(new ColumnDefinition { Width = new GridLength(1, GridUnitType.Star) });

      sidePanel = new StackPanel();
      sideToggleButton1 = new ToggleButton();
      sideToggleButton2 = new ToggleButton();
      sideImage = new System.Windows.Controls.Image();
      sideButton1 = new Button();
      sideButton2 = new Button();
      listBox1 = new ListBox();
      listBox2 = new ListBox();
      listBox3 = new ListBox();
      listBox4 = new ListBox();
      listBox5 = new ListBox();
      sidePanel.Children.Add(sideToggleButton1);
      sidePanel.Children.Add(sideToggleButton2);
      sidePanel.Children.Add(sideImage);
      sidePanel.Children.Add(sideButton1);
      sidePanel.Children.Add(sideButton2);
      sidePanel.Children.Add(listBox1);
      sidePanel.Children.Add(listBox2);
      sidePanel.Children.Add(listBox3);
      sidePanel.Children.Add(listBox4);
      sidePanel.Children.Add(listBox5);
      Grid.SetColumn(sidePanel, 0);
      mainGrid.Children.Add(sidePanel);

      tabControl = new TabControl();
      Grid.SetColumn(tabControl, 1);

      // Path diagram tab
      diagramTab = new TabItem();
      diagramScrollViewer = new ScrollViewer();
      diagramScrollViewer.HorizontalScrollBarVisibility = ScrollBarVisibility.Auto;
      diagramScrollViewer.VerticalScrollBarVisibility = ScrollBarVisibility.Auto;
      outerViewbox = new Viewbox();
      innerViewbox = new Viewbox();
      canvasGrid = new Grid();
      drawingCanvas = new DrawingCanvas();

      canvasContextMenu = new ContextMenu();
      canvasMenuItem1 = new MenuItem();
      canvasSeparator1 = new Separator();
      canvasMenuItem2 = new MenuItem();
      canvasSeparator2 = new Separator();
      canvasMenuItem3 = new MenuItem();
      canvasMenuItem4 = new MenuItem();
      canvasMenuItem5 = new MenuItem();
      canvasMenuItem6 = new MenuItem();
      canvasSeparator3 = new Separator();
      canvasMenuItem7 = new MenuItem();
      canvasMenuItem8 = new MenuItem();
      canvasMenuItem9 = new MenuItem();
      canvasMenuItem10 = new MenuItem();
      canvasMenuItem11 = new MenuItem();
      canvasMenuItem12 = new MenuItem();
      canvasMenuItem13 = new MenuItem();
      canvasMenuItem14 = new MenuItem();
      canvasMenuItem15 = new MenuItem();
      canvasMenuItem16 = new MenuItem();
      canvasSeparator4 = new Separator();
      canvasMenuItem17 = new MenuItem();
      canvasMenuItem18 = new MenuItem();
      canvasMenuItem19 = new MenuItem();
      canvasMenuItem20 = new MenuItem();
      canvasMenuItem21 = new MenuItem();
      canvasMenuItem22 = new MenuItem();
      canvasContextMenu.Items.Add(canvasMenuItem1);
      canvasContextMenu.Items.Add(canvasSeparator1);
      canvasContextMenu.Items.Add(canvasMenuItem2);
      canvasContextMenu.Items.Add(canvasSeparator2);
      canvasContextMenu.Items.Add(canvasMenuItem3);
      canvasContextMenu.Items.Add(canvasMenuItem4);
      canvasContextMenu.Items.Add(canvasMenuItem5);
      canvasContextMenu.Items.Add(canvasMenuItem6);
      canvasContextMenu.Items.Add(canvasSeparator3);
      canvasContextMenu.Items.Add(canvasMenuItem7);
      canvasContextMenu.Items.Add(canvasMenuItem8);
      canvasContextMenu.Items.Add(canvasMenuItem9);
      canvasContextMenu.Items.Add(canvasMenuItem10);
      canvasContextMenu.Items.Add(canvasMenuItem11);
      canvasContextMenu.Items.Add(canvasMenuItem12);
      canvasContextMenu.Items.Add(canvasMenuItem13);
      canvasContextMenu.Items.Add(canvasMenuItem14);
      canvasContextMenu.Items.Add(canvasMenuItem15);
      canvasContextMenu.Items.Add(canvasMenuItem16);
      canvasContextMenu.Items.Add(canvasSeparator4);
      canvasContextMenu.Items.Add(canvasMenuItem17);
      canvasContextMenu.Items.Add(canvasMenuItem18);
      canvasContextMenu.Items.Add(canvasMenuItem19);
      canvasContextMenu.Items.Add(canvasMenuItem20);
      canvasContextMenu.Items.Add(canvasMenuItem21);
      canvasContextMenu.Items.Add(canvasMenuItem22);
      drawingCanvas.ContextMenu = canvasContextMenu;

      canvasGrid.Children.Add(drawingCanvas);
      innerViewbox.Child = canvasGrid;
      outerViewbox.Child = innerViewbox;
      diagramScrollViewer.Content = outerViewbox;
      diagramTab.Content = diagramScrollViewer;
      tabControl.Items.Add(diagramTab);

      // Script editor tab
      editorTab = new TabItem();
      Grid editorGrid = new Grid();
      editorRow = new RowDefinition { Height = new GridLength(1, GridUnitType.Star) };
      errorRow = new RowDefinition { Height = GridLength.Auto };
      editorGrid.RowDefinitions.Add(editorRow);
      editorGrid.RowDefinitions.Add(errorRow);

      editor = new SyntaxEditor();
      editor.DocumentParseDataChanged += OnEditorDocumentParseDataChanged;
      editor.UserInterfaceUpdate += editor_UserInterfaceUpdate;
      Grid.SetRow(editor, 0);
      editorGrid.Children.Add(editor);

      errorListView = new ListView();
      errorListView.MouseDoubleClick += OnErrorListViewDoubleClick;
      GridView errorGridView = new GridView();
      errorColumn1 = new GridViewColumn();
      errorColumn2 = new GridViewColumn();
      errorColumn3 = new GridViewColumn();
      errorGridView.Columns.Add(errorColumn1);
      errorGridView.Columns.Add(errorColumn2);
      errorGridView.Columns.Add(errorColumn3);
      errorListView.View = errorGridView;
      Grid.SetRow(errorListView, 1);
      editorGrid.Children.Add(errorListView);

      editorTab.Content = editorGrid;
      tabControl.Items.Add(editorTab);
      mainGrid.Children.Add(tabControl);

      mainSplitter = new GridSplitter();
      mainSplitter.Width = 5;
      mainSplitter.HorizontalAlignment = HorizontalAlignment.Center;
      mainSplitter.VerticalAlignment = VerticalAlignment.Stretch;
      Grid.SetColumn(mainSplitter, 2);
      mainGrid.Children.Add(mainSplitter);

      Grid rightGrid = new Grid();
      rightGrid.RowDefinitions.Add(new RowDefinition { Height = new GridLength(1, GridUnitType.Star) });
      rightGrid.RowDefinitions.Add(new RowDefinition { Height = GridLength.Auto });
      rightGrid.RowDefinitions.Add(new RowDefinition { Height = new GridLength(1, GridUnitType.Star) });
      secondEditor = new SyntaxEditor();
      Grid.SetRow(secondEditor, 0);
      rightGrid.Children.Add(secondEditor);
      secondSplitter = new GridSplitter();
      secondSplitter.Height = 5;
      secondSplitter.HorizontalAlignment = HorizontalAlignment.Stretch;
      secondSplitter.VerticalAlignment = VerticalAlignment.Center;
      Grid.SetRow(secondSplitter, 1);
      rightGrid.Children.Add(secondSplitter);
      outputTextBox = new TextBox();
      Grid.SetRow(outputTextBox, 2);
      rightGrid.Children.Add(outputTextBox);
      Grid.SetColumn(rightGrid, 3);
      mainGrid.Children.Add(rightGrid);

      overlayCanvas = new Canvas();
      overlayCanvas.IsHitTestVisible = false;
      overlayEllipse = new Ellipse();
      overlayCanvas.Children.Add(overlayEllipse);
      Grid.SetColumnSpan(overlayCanvas, 4);
      mainGrid.Children.Add(overlayCanvas);

      rootPanel.Children.Add(mainGrid);
      Content = rootPanel;
    }

    private void AddCommandBinding(ExecutedRoutedEventHandler executed, CanExecuteRoutedEventHandler canExecute)
    {
      // The command is named after the handler method, so passing Cmd046_Exit yields a command
      // named "Cmd046_Exit" owned by wpf_Mform.
      RoutedCommand command = new RoutedCommand(executed.Method.Name, typeof(wpf_Mform));
      CommandBinding binding = new CommandBinding(command);
      binding.Executed += executed;
      binding.CanExecute += canExecute;
      // Adding to the window's CommandBindings lets the routed command reach these handlers from
      // any element inside the window.
      CommandBindings.Add(binding);
    }
  }
}
