/*
 * Builds the form's grid, toolbar and dock areas, wiring their handlers.
 */
namespace Zenrara.NSSpecSearch
{
	public partial class frmSpecSearch : System.Windows.Forms.Form, ClassLibrary1.Rr.IZenraraForm
	{
		#region Code

		/// <summary>
		/// Layout stays suspended until every control is configured.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmSpecSearch));

			Infragistics.Win.UltraWinToolbars.UltraToolbar _UTBar1_Toolbar = new Infragistics.Win.UltraWinToolbars.UltraToolbar("Datenbank für Beschaffungsvorgaben (Spezifikationen)");
			Infragistics.Win.UltraWinToolbars.StateButtonTool Undo1_Tool = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Undo1_Tool", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool Subscript1_Tool = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Subscript1_Tool", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool FieldChooserToggle = new Infragistics.Win.UltraWinToolbars.StateButtonTool("FieldChooserToggle", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool Colors1_Tool = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Colors1_Tool", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool Italic1_Tool = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Italic1_Tool", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool Underline1_Tool = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Underline1_Tool", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool Bold1_Tool = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Bold1_Tool", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool Paste1_Tool = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Paste1_Tool", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool SaveDocumentButton = new Infragistics.Win.UltraWinToolbars.StateButtonTool("SaveDocumentButton", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool AlignCenter1_Tool = new Infragistics.Win.UltraWinToolbars.StateButtonTool("AlignCenter1_Tool", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool Strikeout1_Tool = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Strikeout1_Tool", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool Font1_Tool = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Font1_Tool", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool OpenDocumentButton = new Infragistics.Win.UltraWinToolbars.StateButtonTool("OpenDocumentButton", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool Copy1_Tool = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Copy1_Tool", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool Print1_Tool = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Print1_Tool", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool RichText1_Tool = new Infragistics.Win.UltraWinToolbars.StateButtonTool("RichText1_Tool", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool Superscript1_Tool = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Superscript1_Tool", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool ReloadRefreshBtn = new Infragistics.Win.UltraWinToolbars.StateButtonTool("ReloadRefreshBtn", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool FieldChooserToggle_Other = new Infragistics.Win.UltraWinToolbars.StateButtonTool("FieldChooserToggle", "");
			Infragistics.Win.Appearance appearance62 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance63 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool ExportRTFButton_Other = new Infragistics.Win.UltraWinToolbars.StateButtonTool("ExportRTFButton", "");
			Infragistics.Win.Appearance appearance76 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance77 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool Colors1_Tool_Other = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Colors1_Tool", "");
			Infragistics.Win.Appearance appearance50 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance51 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool ReloadRefreshBtn_Other = new Infragistics.Win.UltraWinToolbars.StateButtonTool("ReloadRefreshBtn", "");
			Infragistics.Win.Appearance appearance80 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance81 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool Superscript1_Tool_Other = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Superscript1_Tool", "");
			Infragistics.Win.Appearance appearance58 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance59 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool Bold1_Tool_Other = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Bold1_Tool", "");
			Infragistics.Win.Appearance appearance42 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance43 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool Paste1_Tool_Other = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Paste1_Tool", "");
			Infragistics.Win.Appearance appearance46 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance47 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool Cut1_Tool_Other = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Cut1_Tool", "");
			Infragistics.Win.Appearance appearance40 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance41 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool Italic1_Tool_Other = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Italic1_Tool", "");
			Infragistics.Win.Appearance appearance48 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance49 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool Underline1_Tool_Other = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Underline1_Tool", "");
			Infragistics.Win.Appearance appearance56 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance57 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool SaveDocumentButton_Other = new Infragistics.Win.UltraWinToolbars.StateButtonTool("SaveDocumentButton", "");
			Infragistics.Win.Appearance appearance8 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance9 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool Font1_Tool_Other = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Font1_Tool", "");
			Infragistics.Win.Appearance appearance93 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance94 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool OpenDocumentButton_Other = new Infragistics.Win.UltraWinToolbars.StateButtonTool("OpenDocumentButton", "");
			Infragistics.Win.Appearance appearance16 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance17 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool Print1_Tool_Other = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Print1_Tool", "");
			Infragistics.Win.Appearance appearance26 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance27 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool Redo1_Tool_Other = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Redo1_Tool", "");
			Infragistics.Win.Appearance appearance66 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance67 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool Undo1_Tool_Other = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Undo1_Tool", "");
			Infragistics.Win.Appearance appearance38 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance39 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool Align1_Tool_Other = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Align1_Tool", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool Strikeout1_Tool_Other = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Strikeout1_Tool", "");
			Infragistics.Win.Appearance appearance64 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance65 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool AlignCenter1_Tool_Other = new Infragistics.Win.UltraWinToolbars.StateButtonTool("AlignCenter1_Tool", "");
			Infragistics.Win.Appearance appearance22 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance23 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool Subscript1_Tool_Other = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Subscript1_Tool", "");
			Infragistics.Win.Appearance appearance60 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance61 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool Copy1_Tool_Other = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Copy1_Tool", "");
			Infragistics.Win.Appearance appearance24 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance25 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.PopupMenuTool NewPopupMenu = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("NewPopupMenu");
			Infragistics.Win.UltraWinToolbars.ButtonTool SecondPopupButton = new Infragistics.Win.UltraWinToolbars.ButtonTool("SecondPopupButton");
			Infragistics.Win.UltraWinToolbars.ButtonTool SecondPopupButton1 = new Infragistics.Win.UltraWinToolbars.ButtonTool("SecondPopupButton1");
			Infragistics.Win.UltraWinToolbars.ButtonTool SecondPopupButton_Other = new Infragistics.Win.UltraWinToolbars.ButtonTool("SecondPopupButton");
			Infragistics.Win.UltraWinToolbars.ButtonTool SecondPopupButton1_Other = new Infragistics.Win.UltraWinToolbars.ButtonTool("SecondPopupButton1");
			Infragistics.Win.UltraWinToolbars.StateButtonTool RichText1_Tool_Other = new Infragistics.Win.UltraWinToolbars.StateButtonTool("RichText1_Tool", "");
			Infragistics.Win.Appearance appearance18 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance19 = new Infragistics.Win.Appearance();
			this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.pnlGrid = new System.Windows.Forms.Panel();
			this.Grid1 = new C1.Win.C1FlexGrid.C1FlexGrid();
			this.Picture1 = new System.Windows.Forms.PictureBox();
			this.UBar1 = new Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(this.components);
			this.dockAreaLeft = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
			this.dockAreaRight = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
			this.dockAreaTop = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
			this.dockAreaBottom = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
			this.dlgColor = new System.Windows.Forms.ColorDialog();
			this.dlgFont = new System.Windows.Forms.FontDialog();
			this.pnlGrid.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)this.Grid1).BeginInit();
			((System.ComponentModel.ISupportInitialize)this.Picture1).BeginInit();
			((System.ComponentModel.ISupportInitialize)this.UBar1).BeginInit();
			this.SuspendLayout();
			//
			//pnlGrid
			//
			this.pnlGrid.BackColor = System.Drawing.SystemColors.Window;
			this.pnlGrid.Controls.Add(this.Grid1);
			this.pnlGrid.Controls.Add(this.Picture1);
			this.pnlGrid.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlGrid.Location = new System.Drawing.Point(0, 53);
			this.pnlGrid.Name = "pnlGrid";
			this.pnlGrid.Size = new System.Drawing.Size(639, 389);
			this.pnlGrid.TabIndex = 2;
			//
			//Grid1
			//
			this.Grid1.ColumnInfo = "10,0,0,0,0,0,Columns:0{Width:60;}\t1{Width:80;}\t2{Width:20;Style:\"TextAlign:Center;Co" + "ntrol:CheckBox;\";}\t3{Width:40;}\t4{Width:74;}\t5{Width:150;Style:\"TextAlign:RightCenter" + ";\";}\t6{Width:20;Style:\"TextAlign:CenterCenter;ImageAndText:True;\";}\t7{Width:44;Style:" + "\"TextAlign:RightCenter;\";}\t8{Width:44;Style:\"TextAlign:CenterCenter;ImageAndText:True;" + "\";}\t9{Width:52;Style:\";\";}";
			this.Grid1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.Grid1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8f);
			this.Grid1.Location = new System.Drawing.Point(0, 0);
			this.Grid1.Name = "Grid1";
			this.Grid1.Rows.DefaultSize = 19;
			this.Grid1.Size = new System.Drawing.Size(639, 389);
			this.Grid1.StyleInfo = resources.GetString("Grid1.StyleInfo");
			this.Grid1.TabIndex = 6;
			this.Grid1.BeforeSort += new C1.Win.C1FlexGrid.SortColEventHandler(this.Grid1_BeforeSort);
			this.Grid1.DoubleClick += new System.EventHandler(this.Grid1_DoubleClick);
			this.Grid1.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.Grid1_KeyPress);
			this.Grid1.MouseMove += new System.Windows.Forms.MouseEventHandler(this.Grid1_MouseMove);
			this.Grid1.MouseUp += new System.Windows.Forms.MouseEventHandler(this.Grid1_MouseUp);
			//
			//Picture1
			//
			this.Picture1.Anchor = System.Windows.Forms.AnchorStyles.None;
			this.Picture1.BackColor = System.Drawing.Color.FromArgb(255, 255, 192);
			this.Picture1.Cursor = System.Windows.Forms.Cursors.Default;
			this.Picture1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.Picture1.ForeColor = System.Drawing.SystemColors.ControlText;
			this.Picture1.Location = new System.Drawing.Point(290, 177);
			this.Picture1.Name = "Picture1";
			this.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.Picture1.Size = new System.Drawing.Size(56, 34);
			this.Picture1.TabIndex = 5;
			this.Picture1.TabStop = false;
			this.Picture1.Tag = "2";
			this.Picture1.Visible = false;
			//
			//UBar1
			//
			this.UBar1.DesignerFlags = 1;
			this.UBar1.DockWithinContainer = this;
			this.UBar1.DockWithinContainerBaseType = typeof(System.Windows.Forms.Form);
			this.UBar1.ImageTransparentColor = System.Drawing.Color.Silver;
			this.UBar1.ShowFullMenusDelay = 500;
			this.UBar1.ShowShortcutsInToolTips = true;
			this.UBar1.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.OfficeXP;
			_UTBar1_Toolbar.DockedColumn = 0;
			_UTBar1_Toolbar.DockedRow = 0;
			_UTBar1_Toolbar.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
				Undo1_Tool,
				Subscript1_Tool,
				FieldChooserToggle,
				Colors1_Tool,
				Italic1_Tool,
				Underline1_Tool,
				Bold1_Tool,
				Paste1_Tool,
				SaveDocumentButton,
				AlignCenter1_Tool,
				Strikeout1_Tool,
				Font1_Tool,
				OpenDocumentButton,
				Copy1_Tool,
				Print1_Tool,
				RichText1_Tool,
				Superscript1_Tool,
				ReloadRefreshBtn});
			_UTBar1_Toolbar.Text = "Datenbank für Beschaffungsvorgaben (Spezifikationen)";
			this.UBar1.Toolbars.AddRange(new Infragistics.Win.UltraWinToolbars.UltraToolbar[] {
				_UTBar1_Toolbar});
			appearance62.Image = resources.GetObject("appearance62.Image");
			FieldChooserToggle_Other.SharedPropsInternal.AppearancesLarge.Appearance = appearance62;
			appearance63.Image = resources.GetObject("appearance63.Image");
			FieldChooserToggle_Other.SharedPropsInternal.AppearancesSmall.Appearance = appearance63;
			FieldChooserToggle_Other.SharedPropsInternal.Caption = "Toggle Field Chooser";
			FieldChooserToggle_Other.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.F5;
			appearance76.Image = resources.GetObject("appearance76.Image");
			ExportRTFButton_Other.SharedPropsInternal.AppearancesLarge.Appearance = appearance76;
			appearance77.Image = resources.GetObject("appearance77.Image");
			ExportRTFButton_Other.SharedPropsInternal.AppearancesSmall.Appearance = appearance77;
			ExportRTFButton_Other.SharedPropsInternal.Caption = "Export RTF";
			appearance50.Image = resources.GetObject("appearance50.Image");
			Colors1_Tool_Other.SharedPropsInternal.AppearancesLarge.Appearance = appearance50;
			appearance51.Image = resources.GetObject("appearance51.Image");
			Colors1_Tool_Other.SharedPropsInternal.AppearancesSmall.Appearance = appearance51;
			Colors1_Tool_Other.SharedPropsInternal.Caption = "Colors...";
			appearance80.Image = resources.GetObject("appearance80.Image");
			ReloadRefreshBtn_Other.SharedPropsInternal.AppearancesLarge.Appearance = appearance80;
			appearance81.Image = resources.GetObject("appearance81.Image");
			ReloadRefreshBtn_Other.SharedPropsInternal.AppearancesSmall.Appearance = appearance81;
			ReloadRefreshBtn_Other.SharedPropsInternal.Caption = "Reload Refresh";
			appearance58.Image = resources.GetObject("appearance58.Image");
			Superscript1_Tool_Other.SharedPropsInternal.AppearancesLarge.Appearance = appearance58;
			appearance59.Image = resources.GetObject("appearance59.Image");
			Superscript1_Tool_Other.SharedPropsInternal.AppearancesSmall.Appearance = appearance59;
			Superscript1_Tool_Other.SharedPropsInternal.Caption = "Toggle Superscript";
			appearance42.Image = resources.GetObject("appearance42.Image");
			Bold1_Tool_Other.SharedPropsInternal.AppearancesLarge.Appearance = appearance42;
			appearance43.Image = resources.GetObject("appearance43.Image");
			Bold1_Tool_Other.SharedPropsInternal.AppearancesSmall.Appearance = appearance43;
			Bold1_Tool_Other.SharedPropsInternal.Caption = "Toggle Bold";
			Bold1_Tool_Other.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.F7;
			appearance46.Image = resources.GetObject("appearance46.Image");
			Paste1_Tool_Other.SharedPropsInternal.AppearancesLarge.Appearance = appearance46;
			appearance47.Image = resources.GetObject("appearance47.Image");
			Paste1_Tool_Other.SharedPropsInternal.AppearancesSmall.Appearance = appearance47;
			Paste1_Tool_Other.SharedPropsInternal.Caption = "Paste";
			Paste1_Tool_Other.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.F8;
			appearance40.Image = resources.GetObject("appearance40.Image");
			Cut1_Tool_Other.SharedPropsInternal.AppearancesLarge.Appearance = appearance40;
			appearance41.Image = resources.GetObject("appearance41.Image");
			Cut1_Tool_Other.SharedPropsInternal.AppearancesSmall.Appearance = appearance41;
			Cut1_Tool_Other.SharedPropsInternal.Caption = "Cut";
			appearance48.Image = resources.GetObject("appearance48.Image");
			Italic1_Tool_Other.SharedPropsInternal.AppearancesLarge.Appearance = appearance48;
			appearance49.Image = resources.GetObject("appearance49.Image");
			Italic1_Tool_Other.SharedPropsInternal.AppearancesSmall.Appearance = appearance49;
			Italic1_Tool_Other.SharedPropsInternal.Caption = "Toggle Italic";
			appearance56.Image = resources.GetObject("appearance56.Image");
			Underline1_Tool_Other.SharedPropsInternal.AppearancesLarge.Appearance = appearance56;
			appearance57.Image = resources.GetObject("appearance57.Image");
			Underline1_Tool_Other.SharedPropsInternal.AppearancesSmall.Appearance = appearance57;
			Underline1_Tool_Other.SharedPropsInternal.Caption = "Toggle Underline";
			appearance8.Image = resources.GetObject("appearance8.Image");
			SaveDocumentButton_Other.SharedPropsInternal.AppearancesLarge.Appearance = appearance8;
			appearance9.Image = resources.GetObject("appearance9.Image");
			SaveDocumentButton_Other.SharedPropsInternal.AppearancesSmall.Appearance = appearance9;
			SaveDocumentButton_Other.SharedPropsInternal.Caption = "Save";
			SaveDocumentButton_Other.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlS;
			appearance93.Image = resources.GetObject("appearance93.Image");
			Font1_Tool_Other.SharedPropsInternal.AppearancesLarge.Appearance = appearance93;
			appearance94.Image = resources.GetObject("appearance94.Image");
			Font1_Tool_Other.SharedPropsInternal.AppearancesSmall.Appearance = appearance94;
			Font1_Tool_Other.SharedPropsInternal.Caption = "Font...";
			appearance16.Image = resources.GetObject("appearance16.Image");
			OpenDocumentButton_Other.SharedPropsInternal.AppearancesLarge.Appearance = appearance16;
			appearance17.Image = resources.GetObject("appearance17.Image");
			OpenDocumentButton_Other.SharedPropsInternal.AppearancesSmall.Appearance = appearance17;
			OpenDocumentButton_Other.SharedPropsInternal.Caption = "Open...";
			OpenDocumentButton_Other.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlO;
			appearance26.Image = resources.GetObject("appearance26.Image");
			Print1_Tool_Other.SharedPropsInternal.AppearancesLarge.Appearance = appearance26;
			appearance27.Image = resources.GetObject("appearance27.Image");
			Print1_Tool_Other.SharedPropsInternal.AppearancesSmall.Appearance = appearance27;
			Print1_Tool_Other.SharedPropsInternal.Caption = "Print...";
			Print1_Tool_Other.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlP;
			appearance66.Image = resources.GetObject("appearance66.Image");
			Redo1_Tool_Other.SharedPropsInternal.AppearancesLarge.Appearance = appearance66;
			appearance67.Image = resources.GetObject("appearance67.Image");
			Redo1_Tool_Other.SharedPropsInternal.AppearancesSmall.Appearance = appearance67;
			Redo1_Tool_Other.SharedPropsInternal.Caption = "Redo";
			appearance38.Image = resources.GetObject("appearance38.Image");
			Undo1_Tool_Other.SharedPropsInternal.AppearancesLarge.Appearance = appearance38;
			appearance39.Image = resources.GetObject("appearance39.Image");
			Undo1_Tool_Other.SharedPropsInternal.AppearancesSmall.Appearance = appearance39;
			Undo1_Tool_Other.SharedPropsInternal.Caption = "Undo";
			Align1_Tool_Other.SharedPropsInternal.Caption = "Align Text";
			appearance64.Image = resources.GetObject("appearance64.Image");
			Strikeout1_Tool_Other.SharedPropsInternal.AppearancesLarge.Appearance = appearance64;
			appearance65.Image = resources.GetObject("appearance65.Image");
			Strikeout1_Tool_Other.SharedPropsInternal.AppearancesSmall.Appearance = appearance65;
			Strikeout1_Tool_Other.SharedPropsInternal.Caption = "Text Strikeout";
			appearance22.Image = resources.GetObject("appearance22.Image");
			AlignCenter1_Tool_Other.SharedPropsInternal.AppearancesLarge.Appearance = appearance22;
			appearance23.Image = resources.GetObject("appearance23.Image");
			AlignCenter1_Tool_Other.SharedPropsInternal.AppearancesSmall.Appearance = appearance23;
			AlignCenter1_Tool_Other.SharedPropsInternal.Caption = "Align Center";
			AlignCenter1_Tool_Other.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlL;
			appearance60.Image = resources.GetObject("appearance60.Image");
			Subscript1_Tool_Other.SharedPropsInternal.AppearancesLarge.Appearance = appearance60;
			appearance61.Image = resources.GetObject("appearance61.Image");
			Subscript1_Tool_Other.SharedPropsInternal.AppearancesSmall.Appearance = appearance61;
			Subscript1_Tool_Other.SharedPropsInternal.Caption = "Toggle Subscript";
			appearance24.Image = resources.GetObject("appearance24.Image");
			Copy1_Tool_Other.SharedPropsInternal.AppearancesLarge.Appearance = appearance24;
			appearance25.Image = resources.GetObject("appearance25.Image");
			Copy1_Tool_Other.SharedPropsInternal.AppearancesSmall.Appearance = appearance25;
			Copy1_Tool_Other.SharedPropsInternal.Caption = "Copy";
			Copy1_Tool_Other.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlC;
			NewPopupMenu.SharedPropsInternal.Caption = "NewPopupMenu";
			NewPopupMenu.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
				SecondPopupButton,
				SecondPopupButton1});
			SecondPopupButton_Other.SharedPropsInternal.Caption = "SecondPopupButton";
			SecondPopupButton1_Other.SharedPropsInternal.Caption = "SecondPopupButton1";
			appearance18.Image = resources.GetObject("appearance18.Image");
			RichText1_Tool_Other.SharedPropsInternal.AppearancesLarge.Appearance = appearance18;
			appearance19.Image = resources.GetObject("appearance19.Image");
			RichText1_Tool_Other.SharedPropsInternal.AppearancesSmall.Appearance = appearance19;
			RichText1_Tool_Other.SharedPropsInternal.Caption = "Toggle Rich Text edit";
			this.UBar1.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
				FieldChooserToggle_Other,
				ExportRTFButton_Other,
				Colors1_Tool_Other,
				ReloadRefreshBtn_Other,
				Superscript1_Tool_Other,
				Bold1_Tool_Other,
				Paste1_Tool_Other,
				Cut1_Tool_Other,
				Italic1_Tool_Other,
				Underline1_Tool_Other,
				SaveDocumentButton_Other,
				Font1_Tool_Other,
				OpenDocumentButton_Other,
				Print1_Tool_Other,
				Redo1_Tool_Other,
				Undo1_Tool_Other,
				Align1_Tool_Other,
				Strikeout1_Tool_Other,
				AlignCenter1_Tool_Other,
				Subscript1_Tool_Other,
				Copy1_Tool_Other,
				NewPopupMenu,
				SecondPopupButton_Other,
				SecondPopupButton1_Other,
				RichText1_Tool_Other});
			this.UBar1.ToolClick += new Infragistics.Win.UltraWinToolbars.ToolClickEventHandler(this.UBar1_ToolClick);
			//
			//dockAreaLeft
			//
			this.dockAreaLeft.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			this.dockAreaLeft.BackColor = System.Drawing.Color.FromArgb(158, 190, 245);
			this.dockAreaLeft.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left;
			this.dockAreaLeft.ForeColor = System.Drawing.SystemColors.ControlText;
			this.dockAreaLeft.Location = new System.Drawing.Point(0, 53);
			this.dockAreaLeft.Name = "dockAreaLeft";
			this.dockAreaLeft.Size = new System.Drawing.Size(0, 389);
			this.dockAreaLeft.ToolbarsManager = this.UBar1;
			//
			//dockAreaRight
			//
			this.dockAreaRight.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			this.dockAreaRight.BackColor = System.Drawing.Color.FromArgb(158, 190, 245);
			this.dockAreaRight.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right;
			this.dockAreaRight.ForeColor = System.Drawing.SystemColors.ControlText;
			this.dockAreaRight.Location = new System.Drawing.Point(639, 53);
			this.dockAreaRight.Name = "dockAreaRight";
			this.dockAreaRight.Size = new System.Drawing.Size(0, 389);
			this.dockAreaRight.ToolbarsManager = this.UBar1;
			//
			//dockAreaTop
			//
			this.dockAreaTop.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			this.dockAreaTop.BackColor = System.Drawing.Color.FromArgb(158, 190, 245);
			this.dockAreaTop.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top;
			this.dockAreaTop.ForeColor = System.Drawing.SystemColors.ControlText;
			this.dockAreaTop.Location = new System.Drawing.Point(0, 0);
			this.dockAreaTop.Name = "dockAreaTop";
			this.dockAreaTop.Size = new System.Drawing.Size(639, 53);
			this.dockAreaTop.ToolbarsManager = this.UBar1;
			//
			//dockAreaBottom
			//
			this.dockAreaBottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			this.dockAreaBottom.BackColor = System.Drawing.Color.FromArgb(158, 190, 245);
			this.dockAreaBottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom;
			this.dockAreaBottom.ForeColor = System.Drawing.SystemColors.ControlText;
			this.dockAreaBottom.Location = new System.Drawing.Point(0, 442);
			this.dockAreaBottom.Name = "dockAreaBottom";
			this.dockAreaBottom.Size = new System.Drawing.Size(639, 0);
			this.dockAreaBottom.ToolbarsManager = this.UBar1;
			//
			//frmSpecSearch
			//
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.BackColor = System.Drawing.SystemColors.Control;
			this.ClientSize = new System.Drawing.Size(639, 442);
			this.Controls.Add(this.pnlGrid);
			this.Controls.Add(this.dockAreaLeft);
			this.Controls.Add(this.dockAreaRight);
			this.Controls.Add(this.dockAreaBottom);
			this.Controls.Add(this.dockAreaTop);
			this.Cursor = System.Windows.Forms.Cursors.Default;
			this.Font = new System.Drawing.Font("Microsoft Sans Serif", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.KeyPreview = true;
			this.Location = new System.Drawing.Point(3, 22);
			this.Name = "frmSpecSearch";
			this.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Tag = "1,0";
			this.Text = "Datenbank für Beschaffungsvorgaben (Spezifikationen)";
			this.Activated += new System.EventHandler(this.frmSpecSearch_Activated);
			this.Closing += new System.ComponentModel.CancelEventHandler(this.frmSpecSearch_Closing);
			this.Closed += new System.EventHandler(this.frmSpecSearch_Closed);
			this.Deactivate += new System.EventHandler(this.frmSpecSearch_Deactivate);
			this.Load += new System.EventHandler(this.frmSpecSearch_Load);
			this.KeyUp += new System.Windows.Forms.KeyEventHandler(this.frmSpecSearch_KeyUp);
			this.pnlGrid.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)this.Grid1).EndInit();
			((System.ComponentModel.ISupportInitialize)this.Picture1).EndInit();
			((System.ComponentModel.ISupportInitialize)this.UBar1).EndInit();
			this.ResumeLayout(false);
		}
		#endregion
	}
}
