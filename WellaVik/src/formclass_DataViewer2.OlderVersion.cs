/*
 * Shows the tables of a data file in a grid, with a side list for files that hold more than one
 * table. A file arrives through File > Open, a single-file drop on the form, list or grid, or a
 * preset name read at Load, and every route ends in SetDatabase. SetDatabase turns the file
 * extension into a format string and stores it in ConnectString, then branches on it. R and SPSS
 * data fill the grid in virtual mode, where cells are fetched on demand. Text files are copied in
 * cell by cell, while dBase and Excel files go through an OleDb connection. Window size, fonts and
 * background colors are restored from Module1.reg at Load and written back when they change or the
 * form closes.
 */
using System;
using System.Data;
using System.Data.OleDb;
using System.Drawing;
using System.IO;
using System.Text;
using System.Windows.Forms;
using ClassLibrary1;
using LibraryColorAccess;
using RDotNet;

namespace WellaVik
{
	public class formclass_DataViewer2 : Form
	{
		private System.ComponentModel.IContainer components;
		public System.Windows.Forms.ToolTip ToolTip1;
		public System.Windows.Forms.ToolStripMenuItem mnuFileOpen;
		public System.Windows.Forms.ToolStripMenuItem mnuFile;
		public System.Windows.Forms.ToolStripMenuItem mnuListFont;
		public System.Windows.Forms.ToolStripMenuItem mnuListBackground;
		public System.Windows.Forms.ToolStripMenuItem mnuGridFont;
		public System.Windows.Forms.ToolStripMenuItem mnuGridBackground;
		public System.Windows.Forms.ToolStripMenuItem mnuFormat;
		public System.Windows.Forms.ToolStripMenuItem mnuHelpContents;
		public System.Windows.Forms.ToolStripMenuItem mnuAbout;
		public System.Windows.Forms.ToolStripMenuItem mnuHelpMain;
		public System.Windows.Forms.MenuStrip MainMenu1;
		public System.Windows.Forms.ListBox List1;
		public System.Windows.Forms.ColorDialog CommonDialog1Color;
		internal System.Windows.Forms.OpenFileDialog OpenFileDialog1;
		internal System.Windows.Forms.SplitContainer SplitContainer1;
		internal System.Windows.Forms.DataGridView DataGridView1;
		
		/// <summary>
		/// These fields hold the OleDb state for dBase and Excel files. The connection stays open
		/// so List1_SelectedIndexChanged and ShowTable can query it later, and the next SetDatabase
		/// call closes it.
		/// </summary>
		internal string data1_DatabaseName;
		internal string data1_ConnectionString;
		internal System.Data.OleDb.OleDbConnection data1_theConnection;
		internal string data1_strSQL;
		/// <summary>
		/// Format string for the last file, as returned by ConstructConnect. CellValueNeeded,
		/// List1_SelectedIndexChanged and ReportReadFailure branch on it, so it must be set before
		/// the grid or list is filled.
		/// </summary>
		private string ConnectString = "";
		/// <summary>
		/// Name of the R variable that evaluated R expressions are assigned to in the R session.
		/// </summary>
		private const string ZenraraDummyObject = "ZENRARA.DUMMY.OBJECT";
		private const string HelpPrefix = "dv-dv-";
		
		/// <summary>
		/// R data frame behind the virtual grid for Rds and RData files. CellValueNeeded reads it,
		/// and it is replaced on each load.
		/// </summary>
		private DataFrame theDataFrame = null;
		
		/// <summary>
		/// Set by PresetFileAndTable before the form loads. Form1_Load opens this file and table,
		/// then clears both fields.
		/// </summary>
		string PresetFileName = "";
		string PresetTableName = "";
		
		[System.Diagnostics.DebuggerNonUserCode()]
		public formclass_DataViewer2() : base()
		{
			//This call is required by the Windows Form Designer.
			InitializeComponent();
			// Runs after InitializeComponent because it uses List1 and SplitContainer1, which are
			// created there.
			MoreInitialization();
		}
		//Form overrides dispose to clean up the component list.
		[System.Diagnostics.DebuggerNonUserCode()]
		protected override void Dispose(bool Disposing)
		{
			if (Disposing) {
				if ((components != null)) {
					components.Dispose();
				}
			}
			base.Dispose(Disposing);
		}


		
		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.
		//Do not modify it using the code editor.
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(formclass_DataViewer2));
			this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.List1 = new System.Windows.Forms.ListBox();
			this.MainMenu1 = new System.Windows.Forms.MenuStrip();
			this.mnuFile = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuFileOpen = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuFormat = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuListFont = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuListBackground = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuGridFont = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuGridBackground = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuHelpMain = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuHelpContents = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuAbout = new System.Windows.Forms.ToolStripMenuItem();
			this.CommonDialog1Color = new System.Windows.Forms.ColorDialog();
			this.OpenFileDialog1 = new System.Windows.Forms.OpenFileDialog();
			this.SplitContainer1 = new System.Windows.Forms.SplitContainer();
			this.DataGridView1 = new System.Windows.Forms.DataGridView();
			this.MainMenu1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.SplitContainer1)).BeginInit();
			this.SplitContainer1.Panel1.SuspendLayout();
			this.SplitContainer1.Panel2.SuspendLayout();
			this.SplitContainer1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.DataGridView1)).BeginInit();
			this.SuspendLayout();
			//
			//List1
			//
			this.List1.BackColor = System.Drawing.SystemColors.Window;
			this.List1.Cursor = System.Windows.Forms.Cursors.Default;
			this.List1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.List1.Font = new System.Drawing.Font("Arial", 8.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.List1.ForeColor = System.Drawing.SystemColors.WindowText;
			this.List1.IntegralHeight = false;
			this.List1.ItemHeight = 24;
			this.List1.Location = new System.Drawing.Point(0, 0);
			this.List1.Name = "List1";
			this.List1.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.List1.Size = new System.Drawing.Size(224, 467);
			this.List1.TabIndex = 1;
			this.List1.Tag = "//4202/";
			this.ToolTip1.SetToolTip(this.List1, "Data tables");
			//
			//MainMenu1
			//
			this.MainMenu1.ImageScalingSize = new System.Drawing.Size(32, 32);
			this.MainMenu1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
				this.mnuFile,
				this.mnuFormat,
				this.mnuHelpMain
			});
			this.MainMenu1.Location = new System.Drawing.Point(0, 0);
			this.MainMenu1.Name = "MainMenu1";
			this.MainMenu1.Size = new System.Drawing.Size(747, 40);
			this.MainMenu1.TabIndex = 3;
			//
			//mnuFile
			//
			this.mnuFile.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] { this.mnuFileOpen });
			this.mnuFile.Name = "mnuFile";
			this.mnuFile.Size = new System.Drawing.Size(64, 36);
			this.mnuFile.Tag = "/4200/3917/";
			this.mnuFile.Text = "&File";
			//
			//mnuFileOpen
			//
			this.mnuFileOpen.Name = "mnuFileOpen";
			this.mnuFileOpen.ShortcutKeys = (System.Windows.Forms.Keys)(System.Windows.Forms.Keys.O | System.Windows.Forms.Keys.Control);
			this.mnuFileOpen.Size = new System.Drawing.Size(275, 38);
			this.mnuFileOpen.Tag = "/4200/4204/";
			this.mnuFileOpen.Text = "&Open...";
			//
			//mnuFormat
			//
			this.mnuFormat.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
				this.mnuListFont,
				this.mnuListBackground,
				this.mnuGridFont,
				this.mnuGridBackground
			});
			this.mnuFormat.Name = "mnuFormat";
			this.mnuFormat.Size = new System.Drawing.Size(102, 36);
			this.mnuFormat.Tag = "/4200/3926/";
			this.mnuFormat.Text = "F&ormat";
			//
			//mnuListFont
			//
			this.mnuListFont.Name = "mnuListFont";
			this.mnuListFont.Size = new System.Drawing.Size(308, 38);
			this.mnuListFont.Tag = "/4200/4313/";
			this.mnuListFont.Text = "&List Font...";
			//
			//mnuListBackground
			//
			this.mnuListBackground.Name = "mnuListBackground";
			this.mnuListBackground.Size = new System.Drawing.Size(308, 38);
			this.mnuListBackground.Tag = "/4200/4315/";
			this.mnuListBackground.Text = "L&ist Background...";
			//
			//mnuGridFont
			//
			this.mnuGridFont.Name = "mnuGridFont";
			this.mnuGridFont.Size = new System.Drawing.Size(308, 38);
			this.mnuGridFont.Tag = "/4200/4314/";
			this.mnuGridFont.Text = "&Grid Font...";
			//
			//mnuGridBackground
			//
			this.mnuGridBackground.Name = "mnuGridBackground";
			this.mnuGridBackground.Size = new System.Drawing.Size(308, 38);
			this.mnuGridBackground.Tag = "/4200/4316/";
			this.mnuGridBackground.Text = "G&rid Background...";
			//
			//mnuHelpMain
			//
			this.mnuHelpMain.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
				this.mnuHelpContents,
				this.mnuAbout
			});
			this.mnuHelpMain.Name = "mnuHelpMain";
			this.mnuHelpMain.Size = new System.Drawing.Size(77, 36);
			this.mnuHelpMain.Tag = "/4200/3924/";
			this.mnuHelpMain.Text = "&Help";
			//
			//mnuHelpContents
			//
			this.mnuHelpContents.Name = "mnuHelpContents";
			this.mnuHelpContents.Size = new System.Drawing.Size(211, 38);
			this.mnuHelpContents.Tag = "/4200/4306/";
			this.mnuHelpContents.Text = "&Contents";
			//
			//mnuAbout
			//
			this.mnuAbout.Name = "mnuAbout";
			this.mnuAbout.Size = new System.Drawing.Size(211, 38);
			this.mnuAbout.Tag = "/4200/4307/";
			this.mnuAbout.Text = "&About";
			//
			//OpenFileDialog1
			//
			this.OpenFileDialog1.FileName = "OpenFileDialog1";
			//
			//SplitContainer1
			//
			this.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.SplitContainer1.Location = new System.Drawing.Point(0, 40);
			this.SplitContainer1.Name = "SplitContainer1";
			//
			//SplitContainer1.Panel1
			//
			this.SplitContainer1.Panel1.Controls.Add(this.List1);
			//
			//SplitContainer1.Panel2
			//
			this.SplitContainer1.Panel2.Controls.Add(this.DataGridView1);
			this.SplitContainer1.Size = new System.Drawing.Size(747, 467);
			this.SplitContainer1.SplitterDistance = 224;
			this.SplitContainer1.TabIndex = 4;
			//
			//DataGridView1
			//
			this.DataGridView1.BackgroundColor = System.Drawing.SystemColors.ControlLight;
			this.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.DataGridView1.Location = new System.Drawing.Point(0, 0);
			this.DataGridView1.Name = "DataGridView1";
			this.DataGridView1.RowTemplate.Height = 24;
			this.DataGridView1.Size = new System.Drawing.Size(519, 467);
			this.DataGridView1.TabIndex = 0;
			this.DataGridView1.Tag = "//4201/";
			//
			//formclass_DataViewer2
			//
			this.AutoScaleDimensions = new System.Drawing.SizeF(12.0f, 24.0f);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.BackColor = System.Drawing.SystemColors.Control;
			this.ClientSize = new System.Drawing.Size(747, 507);
			this.Controls.Add(this.SplitContainer1);
			this.Controls.Add(this.MainMenu1);
			this.Cursor = System.Windows.Forms.Cursors.Default;
			this.Font = new System.Drawing.Font("Arial", 8.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.KeyPreview = true;
			this.Location = new System.Drawing.Point(168, 165);
			this.Name = "formclass_DataViewer2";
			this.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Tag = "/4200//";
			this.Text = "View Data";
			this.MainMenu1.ResumeLayout(false);
			this.MainMenu1.PerformLayout();
			this.SplitContainer1.Panel1.ResumeLayout(false);
			this.SplitContainer1.Panel2.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.SplitContainer1)).EndInit();
			this.SplitContainer1.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.DataGridView1)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
			this.DragDrop += new System.Windows.Forms.DragEventHandler(this.formclass_DataViewer2_DragDrop);
			this.DragOver += new System.Windows.Forms.DragEventHandler(this.formclass_DataViewer2_DragOver);
			this.Load += new System.EventHandler(this.Form1_Load);
			this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.Form1_FormClosed);
			this.DataGridView1.DragDrop += new System.Windows.Forms.DragEventHandler(this.DataGridView1_DragDrop);
			this.DataGridView1.CellValueNeeded += new System.Windows.Forms.DataGridViewCellValueEventHandler(this.DataGridView1_CellValueNeeded);
			this.DataGridView1.DragOver += new System.Windows.Forms.DragEventHandler(this.DataGridView1_DragOver);
			this.List1.SelectedIndexChanged += new System.EventHandler(this.List1_SelectedIndexChanged);
			this.List1.DragDrop += new System.Windows.Forms.DragEventHandler(this.List1_DragDrop);
			this.List1.DragOver += new System.Windows.Forms.DragEventHandler(this.List1_DragOver);
			this.mnuGridBackground.Click += new System.EventHandler(this.mnuGridBackground_Click);
			this.mnuListBackground.Click += new System.EventHandler(this.mnuListBackground_Click);
			this.mnuFileOpen.Click += new System.EventHandler(this.mnuFileOpen_Click);
			this.mnuGridFont.Click += new System.EventHandler(this.mnuGridFont_Click);
			this.mnuHelpContents.Click += new System.EventHandler(this.mnuHelpContents_Click);
			this.mnuListFont.Click += new System.EventHandler(this.mnuListFont_Click);
			this.mnuAbout.Click += new System.EventHandler(this.mnuAbout_Click);
			this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.formclass_DataViewer2_KeyDown);
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.formclass_DataViewer2_FormClosing);
		}		

		private void MoreInitialization()
		{
			// The form starts with the list panel collapsed. Only the RData and Excel branches of
			// SetDatabase show it.
			HideListbox();
		}
		
		private void ShowListbox()
		{
			// Only uncollapses the left panel and leaves its items as they are.
			SplitContainer1.Panel1Collapsed = false;
		}
		
		private void HideListbox()
		{
			// Clearing the items as well means a later selection cannot name a table of the
			// previous file.
			List1.Items.Clear();
			SplitContainer1.Panel1Collapsed = true;
		}
		
		private void formclass_DataViewer2_DragDrop(System.Object sender, System.Windows.Forms.DragEventArgs e)
		{
			try { TryToDrop(e); } catch (Exception ex) { GEHandlerModule.GEHandler(ex); }
		}
		
		private void formclass_DataViewer2_DragOver(System.Object sender, System.Windows.Forms.DragEventArgs e)
		{
			try
			{
				// GenericDragOver takes the effect as a ref int, so the value is cast there and
				// back. It ignores the incoming value.
				int EffectParam = (int) (e.Effect);
				GenericDragOver(DraggedFileName(e.Data), ref EffectParam);
				e.Effect = (DragDropEffects) EffectParam;
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}

		private void Form1_Load(System.Object eventSender, System.EventArgs eventArgs)
		{
			try
			{
				this.KeyPreview = true;
			}
			catch (Exception e)
			{
				YHandler.PushReport(this.Name, "Form_Load(1)", e);
			}
			try
			{
				// Each size value falls back to the current size. The empty catch keeps the
				// designer size if the stored setting cannot be converted.
				this.Height = Convert.ToInt32(Module1.reg.GetSettingD("DataViewer", "Height", this.Height));
			}
			catch
			{
			}
			try
			{
				this.Width = Convert.ToInt32(Module1.reg.GetSettingD("DataViewer", "Width", this.Width));
			}
			catch
			{
			}
			try
			{
				
				// Keeps a caption set before Load. If the caption is anything other than the
				// designer default "View Data", LocalizeControls must not overwrite it.
				string FormText = this.Text;
				rr.LocalizeControls(this);
				if(!string.Equals(FormText, "View Data", StringComparison.OrdinalIgnoreCase))
				{
					this.Text = FormText;
				}
				
				// Runs after LocalizeControls so the menu ends up with rr.xr texts. The keys carry
				// a numeric prefix before the default text.
				LocalizeMenu();
				Lib_FontDialog.GetFontSettingsFromRegistry(this.DataGridView1, "DataViewer\\Grid", Module1.reg);
				Lib_FontDialog.GetFontSettingsFromRegistry(this.List1, "DataViewer\\List", Module1.reg);
				// The grid color is stored as an ARGB integer and defaults to the Window color. It
				// is applied to DefaultCellStyle, not BackgroundColor, the same way
				// ControlBackgroundColor applies it.
				DataGridView1.DefaultCellStyle.BackColor = System.Drawing.Color.FromArgb(Convert.ToInt32(Module1.reg.GetSettingD("DataViewer\\Grid", "BackColor", SystemColors.Window.ToArgb())));
				DataGridView1.AllowDrop = true;
				DataGridView1.AllowUserToDeleteRows = false;
				DataGridView1.AllowUserToAddRows = false;
				DataGridView1.RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
				DataGridView1.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None;
				DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None;
				DataGridView1.ReadOnly = true;
				// DoubleBuffered is a non-public property of DataGridView, so it can only be
				// switched on through reflection. Double buffering reduces flicker while
				// scrolling.
				System.Reflection.PropertyInfo dgvPropertyInfo = typeof(System.Windows.Forms.DataGridView).GetProperty("DoubleBuffered", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
				dgvPropertyInfo.SetValue(DataGridView1, true, null);
				// The list color is read back as a string through GetSetting_Renamed and then
				// converted. The grid color is read through GetSettingD instead.
				List1.BackColor = System.Drawing.Color.FromArgb(Convert.ToInt32(Module1.reg.GetSetting_Renamed("DataViewer\\List", "BackColor", List1.BackColor.ToArgb().ToString())));
				List1.AllowDrop = true;
				// Replaces the designer's 224-pixel splitter position.
				SplitContainer1.SplitterDistance = 150;
				
				// Module1.ContextHelper is shared, and each viewer that loads replaces it with one
				// bound to its own window handle.
				Module1.ContextHelper = new CContextHelper();
				Module1.ContextHelper.SetParentWindow(Handle.ToInt32(), this);
				Module1.ContextHelper.GetContextIDs("ZenraraReference");
				
				this.AllowDrop = true;
				// Runs before the preset file below is opened.
				DbfileModuleCommonDataViewer.DbfileInitializeConstants();
				
				// SetDatabase returns true on its early-exit paths, such as an invalid name, R not
				// found or a load that is not a data frame; in that case the form closes. It
				// returns false on success and after a read failure it has already reported. The
				// preset fields are cleared afterwards so a later Load does not reopen the file.
				if (!string.IsNullOrEmpty(PresetFileName))
				{
					if (SetDatabase(PresetFileName, PresetTableName))
					{
						Close();
					}
					PresetFileName = "";
					PresetTableName = "";
				}
			}
			catch (Exception e)
			{
				YHandler.PushReport(this.Name, "Form_Load(2)", e);
			}
		}
		
		private void LocalizeMenu()
		{
			mnuFile.Text = ClassLibrary1.rr.xr("3917_&File");
			mnuFileOpen.Text = ClassLibrary1.rr.xr("4204_&Open...");
			mnuFormat.Text = ClassLibrary1.rr.xr("3926_F&ormat");
			mnuListFont.Text = ClassLibrary1.rr.xr("4313_&List Font...");
			mnuListBackground.Text = ClassLibrary1.rr.xr("4315_L&ist Background...");
			mnuGridFont.Text = ClassLibrary1.rr.xr("4314_&Grid Font...");
			mnuGridBackground.Text = ClassLibrary1.rr.xr("4316_G&rid Background...");
			mnuHelpMain.Text = ClassLibrary1.rr.xr("3109_&Help");
			mnuHelpContents.Text = ClassLibrary1.rr.xr("4306_&Contents");
			mnuAbout.Text = ClassLibrary1.rr.xr("4307_&About");
		}

		/// <summary>
		/// Opens a data file.  If no file name is given, asks for one first.
		/// </summary>
		public void OpenFile(string filename)
		{
			// With no name given, the user is asked for a file. The dialog uses the "dbFormat"
			// setting, which defaults to "SPSS". If no name comes back, nothing is opened, and the
			// result of SetDatabase is ignored here.
			string theFormat = null;
			if (string.IsNullOrEmpty(filename))
			{
				theFormat = Module4.GetSet("dbFormat", "SPSS");
				filename = DbfileModuleCommonDataViewer.GetDataFileNameDataViewer(OpenFileDialog1, theFormat);
			}
			if (!string.IsNullOrEmpty(filename))
			{
				SetDatabase(filename, "");
			}
		}
		
		private void Form1_FormClosed(System.Object eventSender, System.Windows.Forms.FormClosedEventArgs eventArgs)
		{
			try
			{
				// Pairs with the size restore in Form1_Load.
				Module1.reg.SaveSettingD("DataViewer", "Height", this.Height);
				Module1.reg.SaveSettingD("DataViewer", "Width", this.Width);
			}
			catch (Exception e)
			{
				YHandler.PushReport(this.Name, "Form_Unload", e);
			}
		}

		private void DataGridView1_DragDrop(System.Object sender, System.Windows.Forms.DragEventArgs e)
		{
			try { TryToDrop(e); } catch (Exception ex) { GEHandlerModule.GEHandler(ex); }
		}
		
		/// <summary>
		/// DraggedFileName returns "" unless exactly one file was dropped, so multi-file drops are
		/// refused with the None effect.
		/// </summary>
		public void TryToDrop(System.Windows.Forms.DragEventArgs e)
		{
			string draggedFileName = DraggedFileName(e.Data);
			if (!string.IsNullOrEmpty(draggedFileName))
			{
				SetDatabase(draggedFileName, "");
				e.Effect = DragDropEffects.Copy;
			}
			else
			{
				e.Effect = DragDropEffects.None;
			}
		}

		/// <summary>
		/// Loads fileName into the grid according to the format derived from its extension. The
		/// return value tells the caller whether to give up: false means the file was shown, or a
		/// read error was reported that should leave the form open.
		/// </summary>
		public bool SetDatabase(string fileName, string GivenTableName)
		{
			CHourGlass hg = new CHourGlass();
			try
			{
				// The old data is removed first so the grid is empty even if the new load fails.
				DataGridView1.DataSource = null;
				DataGridView1.Columns.Clear();
			}
			catch (Exception ex)
			{
				return ReportReadFailure(fileName, ex.Message);
			}
			try
			{
				// Errors while closing the previous connection are ignored so they cannot block
				// the new load.
				if (data1_theConnection != null)
				{
					if (data1_theConnection.State != System.Data.ConnectionState.Closed)
					{
						data1_theConnection.Close();
					}
				}
			}
			catch
			{
			}
			CPathDivide PathDivide = null;
			try
			{
				if (string.IsNullOrEmpty(fileName))
				{
					return ReportInvalidFileName(fileName);
				}
				// A name shorter than four characters, such as "a.d", makes Substring throw. That
				// is caught below and reported as a read failure. Only .dbf paths are converted to
				// their short path form.
				if (string.Equals(fileName.Substring(fileName.Length - 4), ".dbf", StringComparison.OrdinalIgnoreCase))
				{
					fileName = Lib_ShortPathName.ShortPathName(fileName);
				}
				PathDivide = new CPathDivide(fileName);
			}
			catch (Exception ex)
			{
				return ReportReadFailure(fileName, ex.Message);
			}
			try
			{
				// ConstructConnect throws for an extension it does not support, and that is
				// reported as an invalid file name. VirtualMode is reset here so only the branches
				// that set it again use virtual mode.
				ConnectString = DbfileModuleCommonDataViewer.ConstructConnect(PathDivide.Extension);
				DataGridView1.VirtualMode = false;
			}
			catch
			{
				return ReportInvalidFileName(fileName);
			}
			try
			{
				// RData path: detach the last attached environment, attach the file, and list its
				// objects with ls(2) at search position 2. Only objects whose first class is
				// "data.frame" are added to the list. Because ConnectString is already "RData",
				// selecting an item calls ShowRDataFrame.
				if (string.Equals(ConnectString, "RData", StringComparison.OrdinalIgnoreCase))
				{
					DataGridView1.VirtualMode = true;
					ShowListbox();
					REngine re = RReader.GetREngine(false, fileName);
					if (re == null)
					{
						MessageBox.Show(RReader.GetErrorMessageRNotFound(fileName));
						// If no R engine is available, a message is shown and true is returned so
						// a preset caller closes the form.
						return true;
					}
					// R is given the path with forward slashes, and QuoteRString escapes it inside
					// an R string literal.
					string fileNameR = fileName.Replace("\\", "/");
					re.Evaluate("detach()");
					SymbolicExpression dummysymbol = re.Evaluate("attach(" + QuoteRString(fileNameR) + ")");
					CharacterVector vector = re.Evaluate(ZenraraDummyObject + " <- ls(2)").AsCharacter();
					List1.Items.Clear();
					for (int i = 0; i <= vector.Length - 1; i++)
					{
						CharacterVector classes = re.Evaluate(ZenraraDummyObject + " <- class(get(" + QuoteRString(vector[i]) + "))").AsCharacter();
						string firstClass = classes[0];
						if (string.Equals(firstClass, "data.frame", StringComparison.OrdinalIgnoreCase))
						{
							List1.Items.Add(vector[i]);
						}
					}

					// The given table is matched exactly first, then ignoring case. A message
					// appears only if a non-empty name matched nothing.
					for (int i = 0; i <= List1.Items.Count - 1; i++)
					{
						if (GivenTableName.Equals(List1.Items[i]))
						{
							List1.SelectedIndex = i;
							break;
						}
					}

					if (List1.SelectedIndex == -1)
					{
						// do a case insensitive
						for (int i = 0; i <= List1.Items.Count - 1; i++)
						{
							if (string.Equals(GivenTableName, Convert.ToString(List1.Items[i]), StringComparison.OrdinalIgnoreCase))
							{
								List1.SelectedIndex = i;
								break;
							}
						}
					}

					if (List1.SelectedIndex == -1)
					{
						// did not find, show a message unless nothing was given
						if (!string.IsNullOrEmpty(GivenTableName))
						{
							MessageBox.Show(rr.xrMacro2("265_There is no table called %1 in the file, %2.", GivenTableName, fileName));
						}
					}
					// A file with exactly one data frame has it selected even when no table name
					// was given.
					if (List1.Items.Count == 1)
					{
						List1.SelectedIndex = 0;
					}
					
				}

				else if (string.Equals(ConnectString, "Rds", StringComparison.OrdinalIgnoreCase))
				{
					// Rds path: an Rds file holds a single object, read with readRDS. The list
					// panel is hidden only once the object is confirmed to be a data frame.
					DataGridView1.VirtualMode = true;
					
					// only one symbol possible
					REngine re = RReader.GetREngine(false, fileName);
					if (re == null)
					{
						MessageBox.Show(RReader.GetErrorMessageRNotFound(fileName));
						return true;
					}
					
					string fileNameR = fileName.Replace("\\", "/");
					string cmd2 = "readRDS(" + QuoteRString(fileNameR) + ")";
					cmd2 = ZenraraDummyObject + " <- " + cmd2;
					SymbolicExpression exp = re.Evaluate(cmd2);
					if (!exp.IsDataFrame())
					{
						RReader.ErrorMessageNotDataFrame(System.IO.Path.GetFileName(fileName));
						return true;
					}
					theDataFrame = exp.AsDataFrame();
					HideListbox();
					DataFrameToGrid();
				}
				else if (string.Equals(ConnectString, "Text", StringComparison.OrdinalIgnoreCase))
				{
					// Text files are not shown in virtual mode; their cells are filled directly.
					HideListbox();
					TextDataFileToGrid(fileName);
				}
				else if (string.Equals(ConnectString, "SPSS", StringComparison.OrdinalIgnoreCase))
				{
					// Virtual mode is switched on before StatisticsToGrid sizes the grid. If
					// StatisticsToGrid returns an error text, virtual mode is switched off again
					// and the text is shown.
					DataGridView1.VirtualMode = true;
					HideListbox();
					string rtnErr = StatisticsToGrid(fileName);
					if (!string.IsNullOrEmpty(rtnErr))
					{
						DataGridView1.VirtualMode = false;
						MessageBox.Show(rtnErr);
						return true;
					}
				}
				else if (string.Equals(ConnectString, "dBase IV", StringComparison.OrdinalIgnoreCase))
				{
					HideListbox();
					// For dBase, the directory is the database and the table name is NameOnly +
					// "#" + Extension, which ShowTable queries.
					data1_DatabaseName = PathDivide.Directory;
					data1_ConnectionString = Su.MakeAdoConnectionString(ConnectString, data1_DatabaseName, fileName);
					data1_theConnection = new OleDbConnection(data1_ConnectionString);
					data1_theConnection.Open();
					ShowTable(PathDivide.NameOnly + "#" + PathDivide.Extension);
					if (string.Equals(ConnectString, "Text", StringComparison.OrdinalIgnoreCase))
					{
						FixUpTheColumnHeaders(fileName);
					}
					SetRowHeaders();
				}
				else if (string.Equals(ConnectString, "Excel 8.0", StringComparison.OrdinalIgnoreCase) || string.Equals(ConnectString, "Excel 2007", StringComparison.OrdinalIgnoreCase) || string.Equals(ConnectString, "", StringComparison.OrdinalIgnoreCase))
				{
					// For Excel, and for an empty format string, the whole file is the database.
					// The table list and the given table name go to Module1.DisplayListOfTables,
					// and the list panel is shown.
					data1_DatabaseName = fileName;
					data1_ConnectionString = Su.MakeAdoConnectionString(ConnectString, data1_DatabaseName, fileName);
					data1_theConnection = new OleDbConnection(data1_ConnectionString);
					data1_theConnection.Open();
					Module1.DisplayListOfTables(this, data1_theConnection, GivenTableName);
					ShowListbox();
				}
				
				// The caption becomes the file name only on success.
				this.Text = PathDivide.NameOnly + "." + PathDivide.Extension;
				return false;
			}
			catch (Exception ex)
			{
				return ReportReadFailure(fileName, ex.Message);
			}
		}

		/// <summary>
		/// If the format needs the Access 2007 engine and it is not installed, an install hint is
		/// shown and true is returned. Otherwise the message and the error detail are shown and
		/// false is returned. The check reads the ConnectString value current at the time of the
		/// failure.
		/// </summary>
		private bool ReportReadFailure(string fileName, string errorMessage)
		{
			if (Su.IsAccess2007Required(ConnectString) && !Su.IsAccess2007Installed())
			{
				Su.ShowMessageYouMayNeedToInstall(rr.xrMacro("261_It was not possible to read the file, %1.\r\n", fileName));
				return true;
			}
			ReportError(rr.xrMacro("261_It was not possible to read the file, %1.\r\n", fileName), errorMessage);
			return false;
		}

		/// <summary>
		/// No message is shown for an empty name, but true is always returned.
		/// </summary>
		private bool ReportInvalidFileName(string fileName)
		{
			if (!string.IsNullOrEmpty(fileName))
			{
				MessageBox.Show(rr.xrMacro("262_'%1' is not a valid data file name.", fileName), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
			}
			return true;
		}

		private static string QuoteRString(string value)
		{
			// Backslashes are doubled before quotes are escaped, so the backslash added for a
			// quote is not doubled again. For example, O'Brien becomes 'O\'Brien'.
			return "'" + value.Replace("\\", "\\\\").Replace("'", "\\'") + "'";
		}

		private static string QuoteSqlName(string name)
		{
			// Brackets the name for OleDb SQL and doubles any closing bracket. For example,
			// Sheet1$ becomes [Sheet1$] and a]b becomes [a]]b].
			return "[" + name.Replace("]", "]]") + "]";
		}
		
		/// <summary>
		/// Sizes the virtual grid to the data frame and sets column names and alignment. Cell
		/// values are supplied later by CellValueNeeded. Numeric and integer R vectors are
		/// right-aligned.
		/// </summary>
		private void DataFrameToGrid()
		{
			BeforeSetDataSource();
			DataGridView1.Columns.Clear();
			DataGridView1.ColumnCount = theDataFrame.ColumnCount;
			DataGridView1.RowCount = theDataFrame.RowCount;
			int i = 0;
			for (i = 0; i <= theDataFrame.ColumnCount - 1; i++)
			{
				DataGridView1.Columns[i].Name = theDataFrame.ColumnNames[i];
				if (theDataFrame[i].Type == RDotNet.Internals.SymbolicExpressionType.NumericVector || theDataFrame[i].Type == RDotNet.Internals.SymbolicExpressionType.IntegerVector)
				{
					DataGridView1.Columns[i].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
				}
				else
				{
					DataGridView1.Columns[i].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;
				}
			}
			AfterSetDataSource();
		}


		private string StatisticsToGrid(string fileName)
		{

			// An empty return means the file opened. Statistics numbers variables and cases from
			// 1, so grid column i maps to variable i + 1.
			string rtnErr = Statistics.OpenStatisticsDataFile(fileName);
			if (string.IsNullOrEmpty(rtnErr))
			{
				BeforeSetDataSource();
				DataGridView1.Columns.Clear();
				int nvar = Statistics.GetNumberOfVariables();
				DataGridView1.ColumnCount = nvar;
				int ncase = Statistics.GetNumberOfCases();
				DataGridView1.RowCount = ncase;
				int i = 0;
				for (i = 0; i <= nvar - 1; i++)
				{
					DataGridView1.Columns[i].Name = Statistics.GetVariableName(i + 1);
					// type 0 is numeric
					if (Statistics.GetVariableType(i + 1) == 0)
					{
						DataGridView1.Columns[i].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
					}
					else
					{
						DataGridView1.Columns[i].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;
					}
				}
				AfterSetDataSource();
			}
			return rtnErr;
		}
		
		private void TextDataFileToGrid(string filePath)
		{
			// The reader provides column and row counts before any data is read, so the grid can
			// be sized up front.
			TextDataFileReader tdfReader = new TextDataFileReader(filePath);
			BeforeSetDataSource();
			DataGridView1.Columns.Clear();
			DataGridView1.ColumnCount = tdfReader.nColumns;
			DataGridView1.RowCount = tdfReader.nRows;
			string[] thisLine = null;
			int row = 0;
			int i = 0;
			for (i = 0; i <= tdfReader.nColumns - 1; i++)
			{
				DataGridView1.Columns[i].Name = tdfReader.GetVariableName(i);
				if (tdfReader.typeNumeric[i])
				{
					DataGridView1.Columns[i].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
				}
				else
				{
					DataGridView1.Columns[i].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;
				}
			}
			row = 0;
			// Each parsed line fills the next grid row. Any exception, including a line with more
			// fields than columns or more lines than nRows, shows "Malformed text" and stops. Rows
			// already filled are kept.
			while (!tdfReader.EndOfData())
			{
				try
				{
					thisLine = tdfReader.ReadFields();
					row += 1;
					for (i = 0; i <= thisLine.Length - 1; i++)
					{
						DataGridView1[i, row - 1].Value = thisLine[i];
					}
				}
				catch
				{
					MessageBox.Show("Malformed text");
					break;
				}
			}
			AfterSetDataSource();
			if (tdfReader != null)
			{
				tdfReader.CloseFile();
				tdfReader = null;
			}
		}
		
		/// <summary>
		/// Row headers are numbered from 1, one loop over every row, so this takes longer on large
		/// tables.
		/// </summary>
		private void SetRowHeaders()
		{
			for (int i = 0; i <= DataGridView1.RowCount - 1; i++)
			{
				DataGridView1.Rows[i].HeaderCell.Value = (i + 1).ToString();
			}
			DataGridView1.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders);
		}
		
		/// <summary>
		/// This event only fires while VirtualMode is on. Grid indices are 0-based: SPSS values are
		/// fetched with +1 on each index, and R data frames are indexed directly as [row, column].
		/// An unknown format shows "&lt;error&gt;", while a thrown exception shows "&lt;ERROR&gt;".
		/// </summary>
		private void DataGridView1_CellValueNeeded(object sender, DataGridViewCellValueEventArgs e)
		{
			try
			{
				if (string.Equals(ConnectString, "SPSS", StringComparison.OrdinalIgnoreCase))
				{
					e.Value = Statistics.GetValue(e.RowIndex + 1, e.ColumnIndex + 1);
				}
				else if (string.Equals(ConnectString, "Rds", StringComparison.OrdinalIgnoreCase) || string.Equals(ConnectString, "RData", StringComparison.OrdinalIgnoreCase))
				{
					e.Value = theDataFrame[e.RowIndex, e.ColumnIndex];
				}
				else
				{
					e.Value = "<error>";
				}
			}
			catch
			{
				e.Value = "<ERROR>";
			}
		}
		
		/// <summary>
		/// Replaces the header texts with the fields of the file's first line, split on the
		/// delimiter that moduleSchema detects. Each character of the delimiter string counts as a
		/// separator. Nothing changes if the file cannot be read or the field count differs from
		/// the column count.
		/// </summary>
		private void FixUpTheColumnHeaders(string fileName)
		{

			string firstLine = "";
			StreamReader streamReader = null;
			try
			{
				streamReader = new System.IO.StreamReader(fileName, System.Text.Encoding.Default, true);
			}
			catch
			{
				return;
			}
			try
			{
				firstLine = streamReader.ReadLine();
			}
			catch
			{
				return;
			}
			finally
			{
				streamReader.Close();
			}
			
			string delimiter = moduleSchema.Schema_DelimiterFromFirstLine(firstLine);
			string[] theStrings = firstLine.Split(delimiter.ToCharArray());
			if (theStrings.Length != DataGridView1.Columns.Count)
			{
				return;
			}
			for (int i = 0; i <= theStrings.Length - 1; i++)
			{
				DataGridView1.Columns[i].HeaderText = theStrings[i];
			}
		}
		
		private void ReportError(string Msg, string EDescription)
		{
			MessageBox.Show(Msg + "\r\n\r\n" + EDescription);
		}

		/// <summary>
		/// GetUpperBound(0) is 0 only for exactly one file. For example, two dropped files give 1,
		/// and the result is "".
		/// </summary>
		public string DraggedFileName(System.Windows.Forms.IDataObject theData)
		{
			if (!theData.GetDataPresent(DataFormats.FileDrop))
				return "";
			object s = theData.GetData(DataFormats.FileDrop);
			string[] ss = (string[]) s;
			if (ss.GetUpperBound(0) != 0)
				return "";
			return ss[0];
		}

		private void DataGridView1_DragOver(System.Object sender, System.Windows.Forms.DragEventArgs e)
		{
			try
			{
				int EffectParam = (int) (e.Effect);
				GenericDragOver(DraggedFileName(e.Data), ref EffectParam);
				e.Effect = (DragDropEffects) EffectParam;
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}
		
		// the incoming Effect value is ignored, Effect is None unless a valid extension is given
		private void GenericDragOver(string PossibleFileName, ref int Effect)
		{
			if (!string.IsNullOrEmpty(PossibleFileName))
			{
				// ConstructConnect is used here only as a test of the extension; its result is
				// thrown away, and an exception means the file is refused.
				CPathDivide PathDivide = new CPathDivide(PossibleFileName);
				try
				{
					DbfileModuleCommonDataViewer.ConstructConnect(PathDivide.Extension);
					Effect = (int) DragDropEffects.Copy;
					return;
				}
				catch
				{
				}
			}
			Effect = (int) DragDropEffects.None;
		}
		
		/// <summary>
		/// Looks up rName in the R session attached by SetDatabase. A name that is not a data
		/// frame, or any R error, shows a message and unbinds the grid.
		/// </summary>
		private void ShowRDataFrame(string rName)
		{
			UseWaitCursor = true;
			try
			{
				SymbolicExpression exp = RReader.GetREngine(true, rName).GetSymbol(rName);
				if (exp.IsDataFrame())
				{
					theDataFrame = exp.AsDataFrame();
					DataFrameToGrid();
				}
				else
				{
					RReader.ErrorMessageNotDataFrame(rName);
					ClearGridOfData();
				}
			}
			catch
			{
				RReader.ErrorMessageGenericR(rName);
				ClearGridOfData();
			}
			finally
			{
				UseWaitCursor = false;
			}
		}
		
		private void List1_SelectedIndexChanged(System.Object eventSender, System.EventArgs eventArgs)
		{
			
			// RData tables come from R, so the OleDb query below is only for Excel and the empty
			// format string.
			if (string.Equals(ConnectString, "RData", StringComparison.OrdinalIgnoreCase))
			{
				ShowRDataFrame(List1.Text);
				return;
			}
			
			bool firstRowIsDataChoice = false;
			// For Excel, the first data row supplies the column headers and is then removed from
			// the data.
			if (Su.IsConnectExcel(ConnectString))
			{
				firstRowIsDataChoice = true;
			}
			

			try
			{
				string TableName = null;
				// Module1 flags decide whether the name from the list needs a trailing $ or :
				// before it is used in the query.
				if (Module1.TableNamesHaveTrailingDollar)
				{
					TableName = Module1.AddTrailingDollarIfNeeded(List1.Text);
				}
				else if (Module1.TableNamesHaveTrailingColon)
				{
					TableName = Module1.AddTrailingColonIfNeeded(List1.Text);
				}
				else
				{
					TableName = List1.Text;
				}
				data1_strSQL = "SELECT * FROM " + QuoteSqlName(TableName);
				OleDbCommand objCmdSelect = new OleDbCommand(data1_strSQL, data1_theConnection);
				OleDbDataAdapter objAdapter1 = new OleDbDataAdapter(objCmdSelect);
				DataTable objDataTable2 = new DataTable();
				objAdapter1.Fill(objDataTable2);
				int numberOfColumns = objDataTable2.Columns.Count;
				bool[] numericColumn = new bool[numberOfColumns + 1];
				int cols = 0;
				bool[] numericColumnUpdated = null;
				for (cols = 0; cols <= numberOfColumns - 1; cols++)
				{
					// A column counts as numeric unless its DataTable type is String. For Excel
					// this is refined below.
					numericColumn[cols] = ! string.Equals(objDataTable2.Columns[cols].DataType.Name, "String", StringComparison.OrdinalIgnoreCase);
				}
				BeforeSetDataSource();
				DataGridView1.DataSource = objDataTable2;
				// set any column headers
				if (firstRowIsDataChoice)
				{
					for (cols = 0; cols <= DataGridView1.Columns.Count - 1; cols++)
					{
						DataGridView1.Columns[cols].HeaderText = Convert.ToString(DataGridView1[cols, 0].Value);
					}
					// can't do RemoveAt, you get error because datatable hasn't concepts of row.
					objDataTable2.Rows[0].Delete();
				}
				// This part is for determining if a column is numeric
				numericColumnUpdated = new bool[numberOfColumns + 1];
				// Excel columns often come back as strings, so each column starts as numeric and
				// loses that status at the first cell IsExcelNonNumericString flags. For example,
				// a column of 3.5, DBNull and "#NULL!" stays right-aligned.
				if (firstRowIsDataChoice)
				{
					// scan the rows of Excel data to see if it is completely numeric
					for (cols = 0; cols <= numberOfColumns - 1; cols++)
					{
						numericColumnUpdated[cols] = true;
					}
					// scan all cells of Excel
					for (int rows = 0; rows <= DataGridView1.Rows.Count - 1; rows++)
					{
						for (int cols2 = 0; cols2 <= DataGridView1.Columns.Count - 1; cols2++)
						{
							if (numericColumnUpdated[cols2])
							{
								object objValue = DataGridView1[cols2, rows].Value;
								if (IsExcelNonNumericString(objValue))
								{
									numericColumnUpdated[cols2] = false;
								}
							}
						}
					}
					// make column headings unsortable
					for (int i = 0; i <= numberOfColumns - 1; i++)
					{
						DataGridView1.Columns[i].SortMode = DataGridViewColumnSortMode.NotSortable;
					}
				}

				else
				{
					// not first row, datatable has already done the number check
					for (int i = 0; i <= DataGridView1.Columns.Count - 1; i++)
					{
						numericColumnUpdated[i] = numericColumn[i];
					}
				}

				for (cols = 0; cols <= objDataTable2.Columns.Count - 1; cols++)
				{
					if (numericColumnUpdated[cols])
					{
						DataGridView1.Columns[cols].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
					}
					else
					{
						DataGridView1.Columns[cols].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;
					}
				}
				// Empty Excel cells are marked pink. DBNull shows "<null>", "#NULL!" keeps its
				// text, "" shows "<blank>" and a spaces-only value shows "<white space>". The
				// empty test comes first, so only non-empty whitespace gets the last label.
				if (firstRowIsDataChoice)
				{
					// set up cells containing null values
					for (int rows = 0; rows <= DataGridView1.Rows.Count - 1; rows++)
					{
						for (int cols2 = 0; cols2 <= DataGridView1.Columns.Count - 1; cols2++)
						{
							object objValue = DataGridView1[cols2, rows].Value;
							string strValue = objValue.ToString();
							if (Convert.IsDBNull(objValue))
							{
								DataGridView1[cols2, rows].Value = "<null>";
								DataGridView1[cols2, rows].Style.BackColor = System.Drawing.Color.Pink;
							}
							else if (string.Equals(strValue, "#NULL!", StringComparison.OrdinalIgnoreCase))
							{
								DataGridView1[cols2, rows].Style.BackColor = System.Drawing.Color.Pink;
							}
							else if (string.IsNullOrEmpty(strValue))
							{
								DataGridView1[cols2, rows].Value = "<blank>";
								DataGridView1[cols2, rows].Style.BackColor = System.Drawing.Color.Pink;
							}
							else if (string.IsNullOrWhiteSpace(strValue.Trim()))
							{
								DataGridView1[cols2, rows].Value = "<white space>";
								DataGridView1[cols2, rows].Style.BackColor = System.Drawing.Color.Pink;
							}

						}
					}
				}
				AfterSetDataSource();
				objDataTable2.Dispose();
				objAdapter1.Dispose();
				objCmdSelect.Dispose();
				SetRowHeaders();
			}
			catch
			{
				// Any failure here unbinds the grid without showing a message.
				ClearGridOfData();
				return;
			}
		}


		/// <summary>
		/// Returns true only for a string that is neither numeric, blank, whitespace-only nor
		/// "#NULL!". Null, DBNull and non-string values return false. For example, "abc" gives
		/// true, while "" and "#NULL!" give false.
		/// </summary>
		public static bool IsExcelNonNumericString(object objValue)
		{
			if (objValue != null)
			{
				if (Convert.IsDBNull(objValue) == false)
				{
					if (NumericHelper.IsNumeric(objValue) == false)
					{
						// is possibility objValue is "int[1:2]" which is regarded as non-numeric
						if (objValue is string)
						{
							if (string.IsNullOrWhiteSpace(Convert.ToString(objValue)) == false)
							{
								if (string.Equals(Convert.ToString(objValue), "#NULL!", StringComparison.OrdinalIgnoreCase) == false)
								{
									return true;
								}
							}
						}
					}
				}
			}
			return false;
		}
		
		/// <summary>
		/// Headers stay hidden while columns are rebuilt. AfterSetDataSource must follow to show
		/// them again.
		/// </summary>
		private void BeforeSetDataSource()
		{
			DataGridView1.ColumnHeadersVisible = false;
			DataGridView1.RowHeadersVisible = false;
		}
		
		/// <summary>
		/// Shows the headers again, numbers the rows, and fits rows, columns and header width to
		/// the new data.
		/// </summary>
		private void AfterSetDataSource()
		{
			DataGridView1.ColumnHeadersVisible = true;
			DataGridView1.RowHeadersVisible = true;
			SetRowHeaders();
			DataGridView1.AutoResizeRows(DataGridViewAutoSizeRowsMode.AllHeaders);
			DataGridView1.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.ColumnHeader);
			DataGridView1.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders);
		}
		
		private void ShowTable(string tableNameWithExtraCharacters)
		{
			try
			{
				string TableName = tableNameWithExtraCharacters;
				// Table names ending in "txt" are used unchanged. Others, such as "people#dbf",
				// get the trailing $ or : that the Module1 flags call for.
				if (TableName.ToLower().EndsWith("txt"))
				{
					// you can't have any $ or : on the end this time
				}
				else
				{
					if (Module1.TableNamesHaveTrailingDollar)
					{
						TableName = Module1.AddTrailingDollarIfNeeded(tableNameWithExtraCharacters);
					}
					else if (Module1.TableNamesHaveTrailingColon)
					{
						TableName = Module1.AddTrailingColonIfNeeded(tableNameWithExtraCharacters);
					}
				}
				data1_strSQL = "SELECT * FROM " + QuoteSqlName(TableName);
				OleDbCommand objCmdSelect = new OleDbCommand(data1_strSQL, data1_theConnection);
				OleDbDataAdapter objAdapter1 = new OleDbDataAdapter(objCmdSelect);
				DataTable objDataTable2 = new DataTable();
				objAdapter1.Fill(objDataTable2);
				BeforeSetDataSource();
				DataGridView1.DataSource = objDataTable2;
				for (int i = 0; i <= objDataTable2.Columns.Count - 1; i++)
				{
					if (string.Equals(objDataTable2.Columns[i].DataType.Name, "String", StringComparison.OrdinalIgnoreCase))
					{
						DataGridView1.Columns[i].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;
					}
					else
					{
						// Every non-String column type is right-aligned.
						DataGridView1.Columns[i].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
					}
				}
				AfterSetDataSource();
				objDataTable2.Dispose();
				objAdapter1.Dispose();
				objCmdSelect.Dispose();
			}
			catch
			{
				// A failed query only unbinds the grid.
				ClearGridOfData();
			}

		}
		
		public void ClearGridOfData()
		{
			try
			{
				// Only the DataSource binding is dropped, and any error doing so is ignored.
				DataGridView1.DataSource = null;
			}
			catch
			{
			}
		}

		private void List1_DragDrop(System.Object sender, System.Windows.Forms.DragEventArgs e)
		{
			try
			{ TryToDrop(e); }
			catch (Exception ex)
			{ GEHandlerModule.GEHandler(ex); }
		}
		
		private void List1_DragOver(System.Object sender, System.Windows.Forms.DragEventArgs e)
		{
			try
			{
				int EffectParam = (int) (e.Effect);
				GenericDragOver(DraggedFileName(e.Data), ref EffectParam);
				e.Effect = (DragDropEffects) EffectParam;
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}
		
		public void mnuGridBackground_Click(System.Object eventSender, System.EventArgs eventArgs)
		{
			try
			{
				// The second argument names the settings subkey, DataViewer\Grid or
				// DataViewer\List, that Form1_Load reads at startup.
				ControlBackgroundColor(this.DataGridView1, "Grid");
			}
			catch (Exception e)
			{
				YHandler.PushReport(this.Name, "mnuGridBackground_Click", e);
			}
		}
		
		public void mnuListBackground_Click(System.Object eventSender, System.EventArgs eventArgs)
		{
			try
			{
				ControlBackgroundColor(this.List1, "List");
			}
			catch (Exception e)
			{
				YHandler.PushReport(this.Name, "mnuListBackground_Click", e);
			}
		}
		//Display a color common dialog box so user can change background color.
		//CName parameter is used by registry when this command is for the controls that use the same subroutine.
		
		private void ControlBackgroundColor(Control C, string CName)
		{
			try
			{
				// The dialog starts from the control's BackColor. For the grid that is not the
				// cell color actually shown.
				CommonDialog1Color.Color = C.BackColor;
				if (!(CommonDialog1Color.ShowDialog() == DialogResult.Cancel))
				{
					//write user choice to system registry
					Module1.reg.SaveSettingD("DataViewer\\" + CName, "BackColor", CommonDialog1Color.Color.ToArgb());
					//Change color of the control.
					if (C is DataGridView)
					{
						((DataGridView) C).DefaultCellStyle.BackColor = Color.FromArgb(Convert.ToInt32(Module1.reg.GetSettingD("DataViewer\\" + CName, "BackColor", C.BackColor.ToArgb())));
					}
					else
					{
						C.BackColor = Color.FromArgb(Convert.ToInt32(Module1.reg.GetSettingD("DataViewer\\" + CName, "BackColor", C.BackColor.ToArgb())));
					}
				}
			}
			finally
			{
			}
		}
		
		public void mnuFileOpen_Click(System.Object eventSender, System.EventArgs eventArgs)
		{
			try
			{
				// An empty name makes OpenFile ask the user for a file.
				OpenFile("");
			}
			catch (Exception e)
			{
				GEHandlerModule.GEHandler(e);
			}
		}
		
		public void mnuGridFont_Click(System.Object eventSender, System.EventArgs eventArgs)
		{
			try
			{
				FontDialog F = new FontDialog();
				// The new font changes text size, so rows, columns and header width are fitted
				// again.
				Lib_FontDialog.SetFont(this.DataGridView1, F, "DataViewer\\Grid", Module1.reg);
				DataGridView1.AutoResizeRows(DataGridViewAutoSizeRowsMode.AllHeaders);
				DataGridView1.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.ColumnHeader);
				DataGridView1.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders);
			}
			catch (Exception e)
			{
				GEHandlerModule.GEHandler(e);
			}
		}
		
		public void mnuHelpContents_Click(System.Object eventSender, System.EventArgs eventArgs)
		{
			try
			{
				Su.ShowHelpByFileName("dataviewer1.html");
			}
			catch (Exception e)
			{
				GEHandlerModule.GEHandler(e);
			}
		}
		
		public void mnuListFont_Click(System.Object eventSender, System.EventArgs eventArgs)
		{
			try
			{
				FontDialog F = new FontDialog();
				Lib_FontDialog.SetFont(this.List1, F, "DataViewer\\List", Module1.reg);
			}
			catch (Exception e)
			{
				GEHandlerModule.GEHandler(e);
			}
		}
		
		public void mnuAbout_Click(System.Object eventSender, System.EventArgs eventArgs)
		{
			try
			{
				formclass_frmAbout FA = new formclass_frmAbout();
				FA.ShowDialog(this);
			}
			catch (Exception e)
			{
				GEHandlerModule.GEHandler(e);
			}
		}
		//Localize this form's font.
		
		private void LocalizeFont(ref Form F)
		{
			// Makes sure a default font name exists, taking it from F when the stored name is
			// empty.
			string n = rr.GetDefaultFontName();
			if (string.IsNullOrEmpty(n))
			{
				rr.SetDefaultFontName2(F);
				n = rr.GetDefaultFontName();
			}
			n = rr.ProportionalToFixed(n);
		}
		
		private void formclass_DataViewer2_KeyDown(System.Object sender, System.Windows.Forms.KeyEventArgs e)
		{
			// KeyPreview is on, so the form sees keys before its controls. The help handler runs
			// first, then Escape closes the form.
			HelpHelper.KeyUpHelpGEHandler(this, HelpPrefix, e);
			if (e.KeyCode == Keys.Escape)
			{
				Close();
			}
		}
		
		public void PresetFileAndTable(object fileName, object tableName)
		{
			// Must be called before the form loads. Convert.ToString turns null into "", which
			// Form1_Load treats as no preset.
			PresetFileName = Convert.ToString(fileName);
			PresetTableName = Convert.ToString(tableName);
		}
		private void formclass_DataViewer2_FormClosing(System.Object sender, System.Windows.Forms.FormClosingEventArgs e)
		{
			// Any statistics file still open is closed on every close of the form.
			Statistics.CloseDataFileIfOpen();
		}
	}
}
