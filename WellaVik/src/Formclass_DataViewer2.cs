/*
 * Shows a data file in a grid. A file chosen through the menu, dropped on the form or preset
 * before loading goes to SetDatabase, which picks a branch from the connect string that
 * DbfileModuleCommonDataViewer.ConstructConnect derives from the file extension. R files and the
 * "SPSS" format fill the grid in virtual mode, where DataGridView1_CellValueNeeded fetches each
 * cell on demand; text files are copied cell by cell, and "dBase IV" and Excel tables are bound as
 * a DataTable. Files holding several tables (RData and Excel) list them in List1, and picking one
 * loads it through List1_SelectedIndexChanged. ConnectString is the shared state that the list and
 * cell handlers read again after each open, and fonts, colours and window bounds are saved to
 * CConfig and restored on the next load.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Diagnostics;
using System.Data;
using System.Data.OleDb;
using System.IO;
using System.Collections.Generic;
using ClassLibrary1;
using RDotNet;
using static ClassLibrary1.RReader;
using static ClassLibrary1.ModuleSchema;
using static ClassLibrary1.Lib_ShortPathName;
using static ClassLibrary1.Su;

namespace WellaVik
{
    /// <summary>
    /// Viewer window with a collapsible table list on the left (Panel1 of SplitContainer1) and a
    /// read-only grid on the right.
    /// </summary>
    public class Formclass_DataViewer2 : System.Windows.Forms.Form
    {

        /// <summary>
        /// InitializeComponent must run first, because MoreInitialization works on List1 and
        /// SplitContainer1, which it creates.
        /// </summary>
        public Formclass_DataViewer2() : base()
        {
            InitializeComponent();
            MoreInitialization();
        }

        //Form overrides dispose to clean up the component list.
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool Disposing)
        {
            // Components are released only on an explicit dispose; on the finalizer path
            // (Disposing false) only the base class runs.
            if (Disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(Disposing);
        }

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
        /// Name of the single R variable that the RData and Rds branches of SetDatabase assign
        /// their results to.
        /// </summary>
        private const string ZenraraDummyObject = "ZENRARA.DUMMY.OBJECT";

        /// <summary>
        /// Connect string of the file now open, such as "RData", "Rds", "Text", "SPSS", "dBase IV"
        /// or an Excel value. It decides how List1_SelectedIndexChanged loads a table and where
        /// DataGridView1_CellValueNeeded reads cells from, so it has to stay in step with what the
        /// grid shows.
        /// </summary>
        private string ConnectString = "";

        /// <summary>
        /// Prefix passed to the F1 help handler in Formclass_DataViewer2_KeyDown.
        /// </summary>
        private const string HelpPrefix = "dv-dv-";

        /// <summary>
        /// R data frame behind the grid after an Rds file or an RData table is loaded; the
        /// virtual-mode cell handler indexes it by row and column.
        /// </summary>
        private RDotNet.DataFrame theDataFrame = null;

        internal string data1_DatabaseName;
        /// <summary>
        /// Built by Su.MakeAdoConnectionString in SetDatabase and kept so that the OLE DB
        /// connection can be opened from it.
        /// </summary>
        internal string data1_ConnectionString;
        /// <summary>
        /// Opened by SetDatabase for "dBase IV" files and for Excel-branch files that
        /// ExcelDataReader did not read; closed at the start of the next SetDatabase. It stays
        /// unassigned when the workbook sheets were read into data1_ExcelSheets.
        /// </summary>
        internal OleDbConnection data1_theConnection;
        /// <summary>
        /// The sheets of the open Excel workbook, or null for other files.
        /// </summary>
        internal DataSet data1_ExcelSheets;
        /// <summary>
        /// Last SELECT statement built, either by ShowTable or by List1_SelectedIndexChanged.
        /// </summary>
        internal string data1_strSQL;




        /// <summary>
        /// Set by DataViewer: true when the viewer runs as its own program.
        /// </summary>
        public bool boolGlobalStandAlone;

        /// <summary>
        /// Filled by PresetFileAndTable before the form loads, used once by Form1_Load, then reset
        /// to empty.
        /// </summary>
        private string PresetFileName = "";
        private string PresetTableName = "";

        //Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;

        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Formclass_DataViewer2));
            ToolTip1 = new System.Windows.Forms.ToolTip(components);
            List1 = new System.Windows.Forms.ListBox();
            MainMenu1 = new System.Windows.Forms.MenuStrip();
            mnuFile = new System.Windows.Forms.ToolStripMenuItem();
            mnuFileOpen = new System.Windows.Forms.ToolStripMenuItem();
            mnuFormat = new System.Windows.Forms.ToolStripMenuItem();
            mnuListFont = new System.Windows.Forms.ToolStripMenuItem();
            mnuListBackground = new System.Windows.Forms.ToolStripMenuItem();
            mnuGridFont = new System.Windows.Forms.ToolStripMenuItem();
            mnuGridBackground = new System.Windows.Forms.ToolStripMenuItem();
            mnuHelpMain = new System.Windows.Forms.ToolStripMenuItem();
            mnuHelpContents = new System.Windows.Forms.ToolStripMenuItem();
            mnuAbout = new System.Windows.Forms.ToolStripMenuItem();
            CommonDialog1Color = new System.Windows.Forms.ColorDialog();
            OpenFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            SplitContainer1 = new System.Windows.Forms.SplitContainer();
            DataGridView1 = new System.Windows.Forms.DataGridView();
            MainMenu1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)SplitContainer1).BeginInit();
            SplitContainer1.Panel1.SuspendLayout();
            SplitContainer1.Panel2.SuspendLayout();
            SplitContainer1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)DataGridView1).BeginInit();
            SuspendLayout();
            //
            //List1
            //
            List1.BackColor = System.Drawing.SystemColors.Window;
            List1.Cursor = System.Windows.Forms.Cursors.Default;
            List1.Dock = System.Windows.Forms.DockStyle.Fill;
            List1.Font = new System.Drawing.Font("Arial", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
            List1.ForeColor = System.Drawing.SystemColors.WindowText;
            List1.IntegralHeight = false;
            List1.ItemHeight = 24;
            List1.Location = new System.Drawing.Point(0, 0);
            List1.Name = "List1";
            List1.RightToLeft = System.Windows.Forms.RightToLeft.No;
            List1.Size = new System.Drawing.Size(224, 467);
            List1.TabIndex = 1;
            List1.Tag = "//4202/";
            ToolTip1.SetToolTip(List1, "Data tables");
            //
            //MainMenu1
            //
            MainMenu1.ImageScalingSize = new System.Drawing.Size(32, 32);
            MainMenu1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] { mnuFile, mnuFormat, mnuHelpMain });
            MainMenu1.Location = new System.Drawing.Point(0, 0);
            MainMenu1.Name = "MainMenu1";
            MainMenu1.Size = new System.Drawing.Size(747, 40);
            MainMenu1.TabIndex = 3;
            //
            //mnuFile
            //
            mnuFile.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] { mnuFileOpen });
            mnuFile.Name = "mnuFile";
            mnuFile.Size = new System.Drawing.Size(64, 36);
            mnuFile.Tag = "/4200/3917/";
            mnuFile.Text = "&File";
            //
            //mnuFileOpen
            //
            mnuFileOpen.Name = "mnuFileOpen";
            mnuFileOpen.ShortcutKeys = System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.O;
            mnuFileOpen.Size = new System.Drawing.Size(275, 38);
            mnuFileOpen.Tag = "/4200/4204/";
            mnuFileOpen.Text = "&Open...";
            //
            //mnuFormat
            //
            mnuFormat.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] { mnuListFont, mnuListBackground, mnuGridFont, mnuGridBackground });
            mnuFormat.Name = "mnuFormat";
            mnuFormat.Size = new System.Drawing.Size(102, 36);
            mnuFormat.Tag = "/4200/3926/";
            mnuFormat.Text = "F&ormat";
            //
            //mnuListFont
            //
            mnuListFont.Name = "mnuListFont";
            mnuListFont.Size = new System.Drawing.Size(308, 38);
            mnuListFont.Tag = "/4200/4313/";
            mnuListFont.Text = "&List Font...";
            //
            //mnuListBackground
            //
            mnuListBackground.Name = "mnuListBackground";
            mnuListBackground.Size = new System.Drawing.Size(308, 38);
            mnuListBackground.Tag = "/4200/4315/";
            mnuListBackground.Text = "L&ist Background...";
            //
            //mnuGridFont
            //
            mnuGridFont.Name = "mnuGridFont";
            mnuGridFont.Size = new System.Drawing.Size(308, 38);
            mnuGridFont.Tag = "/4200/4314/";
            mnuGridFont.Text = "&Grid Font...";
            //
            //mnuGridBackground
            //
            mnuGridBackground.Name = "mnuGridBackground";
            mnuGridBackground.Size = new System.Drawing.Size(308, 38);
            mnuGridBackground.Tag = "/4200/4316/";
            mnuGridBackground.Text = "G&rid Background...";
            //
            //mnuHelpMain
            //
            mnuHelpMain.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] { mnuHelpContents, mnuAbout });
            mnuHelpMain.Name = "mnuHelpMain";
            mnuHelpMain.Size = new System.Drawing.Size(77, 36);
            mnuHelpMain.Tag = "/4200/3924/";
            mnuHelpMain.Text = "&Help";
            //
            //mnuHelpContents
            //
            mnuHelpContents.Name = "mnuHelpContents";
            mnuHelpContents.Size = new System.Drawing.Size(211, 38);
            mnuHelpContents.Tag = "/4200/4306/";
            mnuHelpContents.Text = "&Contents";
            //
            //mnuAbout
            //
            mnuAbout.Name = "mnuAbout";
            mnuAbout.Size = new System.Drawing.Size(211, 38);
            mnuAbout.Tag = "/4200/4307/";
            mnuAbout.Text = "&About";
            //
            //OpenFileDialog1
            //
            OpenFileDialog1.FileName = "OpenFileDialog1";
            //
            //SplitContainer1
            //
            SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            SplitContainer1.Location = new System.Drawing.Point(0, 40);
            SplitContainer1.Name = "SplitContainer1";
            SplitContainer1.Panel1.Controls.Add(List1);
            SplitContainer1.Panel2.Controls.Add(DataGridView1);
            SplitContainer1.Size = new System.Drawing.Size(747, 467);
            SplitContainer1.SplitterDistance = 224;
            SplitContainer1.TabIndex = 4;
            //
            //DataGridView1
            //
            DataGridView1.BackgroundColor = System.Drawing.SystemColors.ControlLight;
            DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill;
            DataGridView1.Location = new System.Drawing.Point(0, 0);
            DataGridView1.Name = "DataGridView1";
            DataGridView1.RowTemplate.Height = 24;
            DataGridView1.Size = new System.Drawing.Size(519, 467);
            DataGridView1.TabIndex = 0;
            DataGridView1.Tag = "//4201/";
            //
            //Formclass_DataViewer2
            //
            AutoScaleDimensions = new System.Drawing.SizeF(12f, 24f);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            BackColor = System.Drawing.SystemColors.Control;
            ClientSize = new System.Drawing.Size(747, 507);
            Controls.Add(SplitContainer1);
            Controls.Add(MainMenu1);
            Cursor = System.Windows.Forms.Cursors.Default;
            Font = new System.Drawing.Font("Arial", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
            Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
            KeyPreview = true;
            Location = new System.Drawing.Point(168, 165);
            Name = "Formclass_DataViewer2";
            RightToLeft = System.Windows.Forms.RightToLeft.No;
            StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            Tag = "/4200//";
            Text = "View Data";
            MainMenu1.ResumeLayout(false);
            MainMenu1.PerformLayout();
            SplitContainer1.Panel1.ResumeLayout(false);
            SplitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)SplitContainer1).EndInit();
            SplitContainer1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)DataGridView1).EndInit();
            ResumeLayout(false);
            PerformLayout();

            DragDrop += new System.Windows.Forms.DragEventHandler(Formclass_DataViewer2_DragDrop);
            DragOver += new System.Windows.Forms.DragEventHandler(Formclass_DataViewer2_DragOver);
            Load += new System.EventHandler(Form1_Load);
            DataGridView1.DragDrop += new System.Windows.Forms.DragEventHandler(DataGridView1_DragDrop);
            DataGridView1.CellValueNeeded += new System.Windows.Forms.DataGridViewCellValueEventHandler(DataGridView1_CellValueNeeded);
            DataGridView1.DragOver += new System.Windows.Forms.DragEventHandler(DataGridView1_DragOver);
            List1.SelectedIndexChanged += new System.EventHandler(List1_SelectedIndexChanged);
            List1.DragDrop += new System.Windows.Forms.DragEventHandler(List1_DragDrop);
            List1.DragOver += new System.Windows.Forms.DragEventHandler(List1_DragOver);
            mnuGridBackground.Click += new System.EventHandler(MnuGridBackground_Click);
            mnuListBackground.Click += new System.EventHandler(MnuListBackground_Click);
            mnuFileOpen.Click += new System.EventHandler(MnuFileOpen_Click);
            mnuGridFont.Click += new System.EventHandler(MnuGridFont_Click);
            mnuHelpContents.Click += new System.EventHandler(MnuHelpContents_Click);
            mnuListFont.Click += new System.EventHandler(MnuListFont_Click);
            mnuAbout.Click += new System.EventHandler(MnuAbout_Click);
            KeyDown += new System.Windows.Forms.KeyEventHandler(Formclass_DataViewer2_KeyDown);
            FormClosing += new System.Windows.Forms.FormClosingEventHandler(Formclass_DataViewer2_FormClosing);
        }

        /// <summary>
        /// The form starts with the table list collapsed; only the RData and Excel branches of
        /// SetDatabase show it again.
        /// </summary>
        private void MoreInitialization()
        {
            HideListbox();
        }

        private void ShowListbox()
        {
            SplitContainer1.Panel1Collapsed = false;
        }

        private void HideListbox()
        {
            // Clearing the items as well as collapsing the panel keeps a stale table name from a
            // previous file from being selected later.
            List1.Items.Clear();
            SplitContainer1.Panel1Collapsed = true;
        }

        private void Formclass_DataViewer2_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
        {
            // Drops on the form, the grid and the list all go through TryToDrop, so each target
            // opens files the same way.
            try
            {
                TryToDrop(e);
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        private void Formclass_DataViewer2_DragOver(object sender, System.Windows.Forms.DragEventArgs e)
        {
            try
            {
                // GenericDragOver takes its effect as an int by reference, so the enum is
                // converted there and back.
                int withEffect = (int)e.Effect;
                GenericDragOver(DraggedFileName(e.Data), ref withEffect);
                e.Effect = (DragDropEffects)withEffect;
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }




        /// <summary>
        /// Load order matters here: the saved bounds are restored, controls are localized, styles
        /// come from CConfig, and only then is a preset file opened.
        /// </summary>
        private void Form1_Load(System.Object eventSender, System.EventArgs eventArgs)
        {
            try
            {
                // With KeyPreview on, Formclass_DataViewer2_KeyDown sees Escape and the help key
                // before the focused control does.
                KeyPreview = true;
            }
            catch (Exception e)
            {
                YHandler.PushReport(Name, "Form_Load(1)", e);
            }

            Su.RestoreFormLocationSize(this, CConfig.GetConfiguration().DataViewerRectangle);
            try
            {
                // Rr.LocalizeControls may overwrite the caption. A caption set before Load
                // (anything other than the designer text "View Data") is put back; the default
                // caption is left to localization.
                string SaveNameInCaseOfDispose = this.Text;
                ClassLibrary1.Rr.LocalizeControls(this);
                if (!string.Equals(SaveNameInCaseOfDispose, "View Data", System.StringComparison.OrdinalIgnoreCase))
                {
                    this.Text = SaveNameInCaseOfDispose;
                }
                LocalizeMenu();
                DataGridView1.Font = CConfig.Config.GridFont.FormsFont();
                List1.Font = CConfig.Config.ListFont.FormsFont();
                DataGridView1.DefaultCellStyle.BackColor = Color.FromArgb(CConfig.Config.GridBackColor);
                List1.BackColor = Color.FromArgb(CConfig.Config.ListBackColor);
                DataGridView1.AllowDrop = true;
                DataGridView1.AllowUserToDeleteRows = false;
                DataGridView1.AllowUserToAddRows = false;
                DataGridView1.RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
                DataGridView1.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None;
                DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None;
                DataGridView1.ReadOnly = true;

                // DoubleBuffered is not public on DataGridView, so it is set through reflection to
                // reduce flicker while scrolling large grids.
                object doubleBufferedProperty = typeof(DataGridView).GetProperty("DoubleBuffered", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic);
                ((dynamic)doubleBufferedProperty).SetValue(DataGridView1, true, null);

                List1.Font = CConfig.Config.ListFont.FormsFont();
                DataGridView1.Font = CConfig.Config.GridFont.FormsFont();

                List1.AllowDrop = true;
                SplitContainer1.SplitterDistance = 150;

                // A new context helper is installed in Module1 for each viewer window and bound to
                // this window's handle.
                Module1.ContextHelper = new CContextHelper();
                Module1.ContextHelper.SetParentWindow(Handle.ToInt32(), this);
                Module1.ContextHelper.GetContextIDs("ZenraraReference");

                AllowDrop = true;
                // Runs before the preset file is opened below, since SetDatabase depends on
                // DbfileModuleCommonDataViewer to build its connect string.
                DbfileModuleCommonDataViewer.DbfileInitializeConstants();
                if (!string.IsNullOrEmpty(PresetFileName))
                {
                    // SetDatabase returns true on several early exits (an empty name, R not found,
                    // an Rds object that is not a data frame, an unrecognised extension, a failed
                    // statistics open) and from ReportUnreadableFile when an install is needed. In
                    // any of these cases the window closes right after loading.
                    if (SetDatabase(PresetFileName, PresetTableName))
                    {
                        Close();
                    }
                    PresetFileName = "";
                    PresetTableName = "";
                }
            }
            catch (Exception ex)
            {
                YHandler.PushReport(Name, "Form_Load(2)", ex);
            }
        }

        private void LocalizeMenu()
        {
            mnuFile.Text = Rr.Xr("3917_&File");
            mnuFileOpen.Text = Rr.Xr("4204_&Open...");
            mnuFormat.Text = Rr.Xr("3926_F&ormat");
            mnuListFont.Text = Rr.Xr("4313_&List Font...");
            mnuListBackground.Text = Rr.Xr("4315_L&ist Background...");
            mnuGridFont.Text = Rr.Xr("4314_&Grid Font...");
            mnuGridBackground.Text = Rr.Xr("4316_G&rid Background...");
            mnuHelpMain.Text = Rr.Xr("3109_&Help");
            mnuHelpContents.Text = Rr.Xr("4306_&Contents");
            mnuAbout.Text = Rr.Xr("4307_&About");
        }

        /// <summary>
        /// An empty name asks the user for a file through OpenFileDialog1, using the format saved
        /// under the "dbFormat" setting, or "SPSS" when none is saved. If no name comes back from
        /// the dialog, nothing is opened.
        /// </summary>
        public void OpenFile(string filename)
        {
            if (string.IsNullOrEmpty(filename))
            {
                string format = ClassLibrary1.Module4.GetSet("dbFormat", "SPSS");
                filename = DbfileModuleCommonDataViewer.GetDataFileNameDataViewer(OpenFileDialog1, format);
            }

            if (!string.IsNullOrEmpty(filename))
            {
                SetDatabase(filename, "");
            }
        }

        private void DataGridView1_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
        {
            try
            {
                TryToDrop(e);
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// Only a single dropped file is accepted, because DraggedFileName returns empty for
        /// anything else; the effect then reports Copy or None to the drag source.
        /// </summary>
        public void TryToDrop(DragEventArgs e)
        {
            string PossibleFileName = DraggedFileName(e.Data);
            if (!string.IsNullOrEmpty(PossibleFileName))
            {
                SetDatabase(PossibleFileName, "");
                e.Effect = DragDropEffects.Copy;
            }
            else
            {
                e.Effect = DragDropEffects.None;
            }
        }

        /// <summary>
        /// Clears the grid, closes any earlier OLE DB connection, then dispatches on the connect
        /// string for the file's extension. It returns false after a successful load, or when
        /// ReportUnreadableFile has shown a general error, and true on the early exits Form1_Load
        /// treats as a reason to close. An empty fileName only clears the grid and returns true.
        /// </summary>
        public bool SetDatabase(string fileName, string GivenTableName)
        {

            CHourGlass SaveCursor = new CHourGlass();

            try
            {
                // Unbinding before clearing the columns is needed because columns generated from a
                // data source cannot be removed while it is still bound.
                DataGridView1.DataSource = null;
                DataGridView1.Columns.Clear();
            }
            catch (Exception exception29)
            {
                return ReportUnreadableFile(fileName, exception29.Message);
            }

            try
            {
                // Errors while closing the previous connection are ignored, so a broken old
                // connection cannot stop a new file from opening.
                if (data1_theConnection != null && data1_theConnection.State != ConnectionState.Closed)
                    data1_theConnection.Close();
            }
            catch
            {
            }

            if (string.IsNullOrEmpty(fileName))
            {
                return true;
            }

            CPathDivide pd;
            try
            {
                // Names shorter than four characters make Substring throw, which is reported as an
                // unreadable file. Only ".dbf" paths are converted to short path names.
                if (string.Equals(fileName.Substring(fileName.Length - 4), ".dbf", StringComparison.OrdinalIgnoreCase))
                    fileName = ShortPathName(fileName);

                pd = new CPathDivide(fileName);
            }
            catch (Exception exception31)
            {
                return ReportUnreadableFile(fileName, exception31.Message);
            }

            try
            {
                // ConstructConnect throws for an extension it does not recognise, which is taken
                // as "not a data file". VirtualMode is reset here, and the R and "SPSS" branches
                // switch it back on.
                ConnectString = DbfileModuleCommonDataViewer.ConstructConnect(pd.Extension);
                DataGridView1.VirtualMode = false;
            }
            catch
            {
                MessageBox.Show(Rr.XrMacro("262_'%1' is not a valid data file name.", fileName), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                return true;
            }

            try
            {
                if (string.Equals(ConnectString, "RData", System.StringComparison.OrdinalIgnoreCase))
                {
                    // An RData file can hold many objects, so the list is shown and filled with
                    // the names of the data frames it contains.
                    DataGridView1.VirtualMode = true;
                    ShowListbox();
                    var re = GetREngine(false, fileName);
                    if (re == null)
                    {
                        var argmsg = GetErrorMessageRNotFound(fileName);
                        MessageBox.Show(argmsg);
                        return true;
                    }

                    // R string literals need forward slashes and escaped single quotes:
                    // C:\data\it's.RData becomes C:/data/it\'s.RData inside attach('...').
                    string SafileName = fileName.Replace("\\", "/").Replace("'", "\\'");
                    // Detaching first removes the previously attached file, so the ls(2) below
                    // lists only the objects of the file attached now, which R places at search
                    // position 2.
                    re.Evaluate("detach()");
                    var attachCommand = "attach('" + SafileName + "')";
                    var THE_REXP = re.Evaluate(attachCommand);
                    // Results are assigned to ZenraraDummyObject, so the R global environment
                    // holds one scratch name instead of printing or keeping many.
                    var fmatches = re.Evaluate(ZenraraDummyObject + " <- ls(2)");
                    var fileNames = fmatches.AsCharacter();
                    List1.Items.Clear();
                    for (int i = 0; i <= fileNames.Length - 1; i++)
                    {
                        // Each object name goes inside backticks with embedded backticks escaped,
                        // so names with spaces or symbols still evaluate. Only objects whose first
                        // class is "data.frame" (compared in lower case) are listed.
                        var zenraraTheClass = re.Evaluate(ZenraraDummyObject + " <- class(`" + fileNames[i].Replace("`", "\\`") + "`)");
                        var theclasses = zenraraTheClass.AsCharacter();
                        var theclass = theclasses[0];

                        if (theclass.ToLower() == "data.frame")
                        {
                            List1.Items.Add(fileNames[i]);
                        }
                    }
                    // The requested table is matched exactly first and case-insensitively second:
                    // a request for "Survey" finds "Survey" before "survey". Setting SelectedIndex
                    // raises List1_SelectedIndexChanged, which loads the frame.
                    for (int i = 0, loopTo = List1.Items.Count - 1; i <= loopTo; i++)
                    {
                        if (GivenTableName.Equals(List1.Items[i]))
                        {
                            List1.SelectedIndex = i;
                            break;
                        }
                    }

                    if (List1.SelectedIndex == -1)
                    {
                        for (int i = 0, loopTo1 = List1.Items.Count - 1; i <= loopTo1; i++)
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
                        // A missing table is reported only when a name was asked for; an empty
                        // GivenTableName leaves the choice to the user.
                        if (!string.IsNullOrEmpty(GivenTableName))
                        {
                            var argMsg = Rr.XrMacro2("265_There is no table called %1 in the file, %2.", GivenTableName, fileName);
                            MessageBox.Show(argMsg);
                        }
                    }
                    // A file with exactly one data frame shows it without waiting for a click.
                    if (List1.Items.Count == 1)
                    {
                        List1.SelectedIndex = 0; // will call List1_SelectedIndexChanged
                    }
                }
                else if (string.Equals(ConnectString, "Rds", System.StringComparison.OrdinalIgnoreCase))
                {
                    // An Rds file holds one object, so there is no list to show. The object is
                    // read into the scratch variable and must be a data frame for its cells to be
                    // served in virtual mode.
                    DataGridView1.VirtualMode = true;
                    var re = GetREngine(false, fileName);
                    if (re == null)
                    {
                        var argmsg1 = GetErrorMessageRNotFound(fileName);
                        MessageBox.Show(argmsg1);
                        return true;
                    }

                    string SafileName = fileName.Replace("\\", "/").Replace("'", "\\'");

                    var McommandToEvaluateCommand = "readRDS('" + SafileName + "')";
                    McommandToEvaluateCommand = ZenraraDummyObject + " <- " + McommandToEvaluateCommand;
                    var THE_REXP = re.Evaluate(McommandToEvaluateCommand);
                    if (!THE_REXP.IsDataFrame())
                    {
                        ErrorMessageNotDataFrame(Path.GetFileName(fileName));
                        return true;
                    }

                    // theDataFrame must be set before DataFrameToGrid, since the grid starts
                    // asking for cell values as soon as rows exist.
                    theDataFrame = THE_REXP.AsDataFrame();
                    HideListbox();
                    DataFrameToGrid();
                }
                else if (string.Equals(ConnectString, "Text", System.StringComparison.OrdinalIgnoreCase))
                {
                    HideListbox();
                    // Text files are not virtual: TextDataFileToGrid stores every cell in the
                    // grid.
                    TextDataFileToGrid(fileName);
                }
                else if (string.Equals(ConnectString, "SPSS", System.StringComparison.OrdinalIgnoreCase))
                {
                    DataGridView1.VirtualMode = true;
                    HideListbox();
                    // StatisticsToGrid returns an empty string on success; any other text is the
                    // library's error, shown to the user, after which SetDatabase returns true.
                    var errmsg = StatisticsToGrid(fileName);
                    if (!string.IsNullOrEmpty(errmsg))
                    {
                        DataGridView1.VirtualMode = false;
                        // this may help in saving memory
                        MessageBox.Show(errmsg);
                        return true;
                    }
                }
                else if (string.Equals(ConnectString, "dBase IV", System.StringComparison.OrdinalIgnoreCase))
                {

                    HideListbox();
                    // The folder serves as the database and the file as the table. A file
                    // people.dbf becomes the table name "people#dbf", which ShowTable wraps in
                    // brackets for the query.
                    data1_DatabaseName = pd.Directory; // strip the filename off the path
                    data1_ConnectionString = Su.MakeAdoConnectionString(ConnectString, data1_DatabaseName, fileName);
                    data1_theConnection = new OleDbConnection(data1_ConnectionString);
                    data1_theConnection.Open();
                    ShowTable(pd.NameOnly + "#" + pd.Extension);
                    // ShowTable already numbers the rows through AfterSetDataSource; this runs the
                    // same numbering a second time.
                    SetRowHeaders();
                }
                else if (string.Equals(ConnectString, "Excel 8.0", System.StringComparison.OrdinalIgnoreCase) || string.Equals(ConnectString, "Excel 2007", System.StringComparison.OrdinalIgnoreCase) || string.Equals(ConnectString, "", System.StringComparison.OrdinalIgnoreCase))
                {
                    data1_DatabaseName = fileName;
                    data1_ConnectionString = Su.MakeAdoConnectionString(ConnectString, data1_DatabaseName, fileName);
                    // The Excel OLE DB providers are Windows components: ExcelDataReader reads the
                    // workbook instead, into the tables that the provider would give.
                    data1_ExcelSheets = Su.IsConnectExcel(ConnectString) ? Module1.ReadExcelSheets(fileName) : null;
                    // When the sheets were not read into memory (non-Excel connect strings, or a
                    // null result from ReadExcelSheets), the OLE DB provider is opened instead.
                    if (data1_ExcelSheets == null)
                    {
                        data1_theConnection = new OleDbConnection(data1_ConnectionString);
                        data1_theConnection.Open();
                    }
                    Module1.DisplayListOfTables(this, data1_theConnection, GivenTableName);
                    ShowListbox();
                }

                // The caption becomes the file name only on paths that reach this line; the early
                // returns leave the previous caption.
                Text = pd.NameOnly + "." + pd.Extension;
                return false;
            }
            catch (Exception exception30)
            {
                return ReportUnreadableFile(fileName, exception30.Message);
            }

    }

    /// <summary>
    /// Returns true, so that a form opened with a preset file closes, only when the connect string
    /// needs a provider that IsAccess2007Installed says is absent; that case shows the install
    /// hint. Every other failure shows the message with the exception text and returns false.
    /// </summary>
    private bool ReportUnreadableFile(string fileName, string EDescription)
    {
        if (IsAccess2007Required(ConnectString) && !IsAccess2007Installed())
        {
            ClassLibrary1.Su.ShowMessageYouMayNeedToInstall(ClassLibrary1.Rr.XrMacro("261_It was not possible to read the file, %1.\r\n", fileName));
            return true;
        }
        ReportError(ClassLibrary1.Rr.XrMacro("261_It was not possible to read the file, %1.\r\n", fileName), EDescription);
        return false;
    }



    /// <summary>
    /// Builds only the column structure and row count. Cell values come later through
    /// DataGridView1_CellValueNeeded reading theDataFrame, so VirtualMode must already be on.
    /// Numeric and integer R vectors are right-aligned; every other type, factors included, is
    /// left-aligned.
    /// </summary>
    private void DataFrameToGrid()
    {
        BeforeSetDataSource();
        DataGridView1.Columns.Clear();
        int ncol = theDataFrame.ColumnCount;
        int nrow = theDataFrame.RowCount;
        DataGridView1.ColumnCount = ncol;
        DataGridView1.RowCount = nrow;
        for (int i = 0, loopTo = ncol - 1; i <= loopTo; i++)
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



    /// <summary>
    /// The statistics library uses 1-based variable numbers, so grid column i describes variable i
    /// + 1: column 0 is variable 1. Type 0 is right-aligned as numeric, and any other type code is
    /// left-aligned. The file stays open in the library while the grid reads cells from it;
    /// FormClosing closes it.
    /// </summary>
    private string StatisticsToGrid(string fileName)
    {
        //openfile
        string errmsg = LibraryColorAccess.Statistics.OpenStatisticsDataFile(fileName);
        if (string.IsNullOrEmpty(errmsg))
        {
            BeforeSetDataSource();
            DataGridView1.Columns.Clear();
            int ncol = LibraryColorAccess.Statistics.GetNumberOfVariables();
            DataGridView1.ColumnCount = ncol;
            int nrow = LibraryColorAccess.Statistics.GetNumberOfCases();
            DataGridView1.RowCount = nrow;
            for (int i = 0, loopTo = ncol - 1; i <= loopTo; i++)
            {
                DataGridView1.Columns[i].Name = LibraryColorAccess.Statistics.GetVariableName(i + 1);
                if (LibraryColorAccess.Statistics.GetVariableType(i + 1) == 0)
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
        return errmsg;
    }

    private void TextDataFileToGrid(string filePath)
    {
        // The grid is sized from the parser's NRows and NColumns before any line is read, and each
        // field is then written to the row given by a running counter.
        var parser = new TextDataFileReader(filePath);
        BeforeSetDataSource();
        DataGridView1.Columns.Clear();
        DataGridView1.ColumnCount = parser.NColumns;
        DataGridView1.RowCount = parser.NRows;
        for (int i = 0, loopTo = parser.NColumns - 1; i <= loopTo; i++)
        {
            DataGridView1.Columns[i].Name = parser.GetVariableName(i);
            if (parser.TypeNumeric[i])
            {
                DataGridView1.Columns[i].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
            }
            else
            {
                DataGridView1.Columns[i].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;
            }
        }
        int NRows = 0;
        // A row with more fields than columns, or more rows than NRows, throws inside the try, as
        // any ReadFields error does. All of these show "Malformed text" and stop reading, keeping
        // the rows already written.
        while (!parser.EndOfData())
        {
            try
            {
                string[] currentRow = parser.ReadFields(); // returns the empty string if the row is empty
                NRows += 1;
                for (int i = 0, loopTo1 = currentRow.Length - 1; i <= loopTo1; i++)
                {
                    DataGridView1[i, NRows - 1].Value = currentRow[i];
                }
            }
            catch
            {
                MessageBox.Show("Malformed text");
                break;
            }
        }
        AfterSetDataSource();
        // The parser's file is closed after the headers are restored, and only when reading
        // finished without an exception escaping this method.
        if (parser != null)
            parser.CloseFile(); // added 15 SEPT 2011
    }

    /// <summary>
    /// Row headers show 1-based numbers, so the first data row is labelled "1". The header width is
    /// then fitted to the longest label, so 10000 rows get a wider header column than 9 rows.
    /// </summary>
    private void SetRowHeaders()
    {
        for (int i = 0, loopTo = DataGridView1.RowCount - 1; i <= loopTo; i++)
        {
            DataGridView1.Rows[i].HeaderCell.Value = (i + 1).ToString();
        }
        DataGridView1.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders);
    }

    /// <summary>
    /// Called only in virtual mode, for cells the grid is about to draw. "SPSS" reads translate
    /// 0-based grid indexes to 1-based library indexes (row 0, column 0 → GetValue(1, 1)); R frames
    /// take 0-based indexes directly. A connect string of any other kind yields "&lt;error&gt;",
    /// and any exception, including an overflow in the checked block, yields "&lt;ERROR&gt;".
    /// </summary>
    private void DataGridView1_CellValueNeeded(object sender, DataGridViewCellValueEventArgs e)
    {
        try
        {
            if (string.Equals(ConnectString, "SPSS", System.StringComparison.OrdinalIgnoreCase))
            {
                checked
                {
                    e.Value = LibraryColorAccess.Statistics.GetValue(e.RowIndex + 1, e.ColumnIndex + 1);
                }
            }
            else if (string.Equals(ConnectString, "Rds", System.StringComparison.OrdinalIgnoreCase) || string.Equals(ConnectString, "RData", System.StringComparison.OrdinalIgnoreCase))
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



    private void ReportError(string Msg, string EDescription)
    {
        System.Windows.Forms.MessageBox.Show(Msg + "\r\n\r\n" + EDescription);
    }

    /// <summary>
    /// A drop of two files has upper bound 1, and an empty array has upper bound -1; both return
    /// "". Only exactly one file yields its path. Data without a file list also returns "".
    /// </summary>
    public string DraggedFileName(System.Windows.Forms.IDataObject theData)
    {
        // Only return a string if it is a single filename

        if (!theData.GetDataPresent(System.Windows.Forms.DataFormats.FileDrop))
        {
            return "";
        }
        var theFiles = (string[])theData.GetData(System.Windows.Forms.DataFormats.FileDrop);
        if (theFiles.GetUpperBound(0) != 0)
        {
            return "";
        }

        return theFiles[0];
    }

    private void DataGridView1_DragOver(object sender, System.Windows.Forms.DragEventArgs e)
    {
        try
        {
            int withEffect = (int)e.Effect;
            GenericDragOver(DraggedFileName(e.Data), ref withEffect);
            e.Effect = (System.Windows.Forms.DragDropEffects)withEffect;
        }
        catch (Exception ex)
        {
            ClassLibrary1.GEHandlerModule.GEHandler(ex);
        }
    }

    /// <summary>
    /// The extension is tested by calling ConstructConnect and discarding its result: if it does
    /// not throw, Copy is offered; otherwise the effect ends as None.
    /// </summary>
    private void GenericDragOver(string PossibleFileName, ref int Effect)
    {
        if (string.IsNullOrEmpty(PossibleFileName))
        {
            // stay NONE
        }
        else
        {
            var pd = new CPathDivide(PossibleFileName);
            try
            {
                DbfileModuleCommonDataViewer.ConstructConnect(pd.Extension);
                Effect = (int)DragDropEffects.Copy; // It looks like we can open it
                return;
            }
            catch
            {
            }
        }
        Effect = (int)DragDropEffects.None;
    }

    /// <summary>
    /// Looks up the named object through the R engine. A data frame fills the grid in virtual mode,
    /// while anything else, or any R error, shows a message and unbinds the grid. The wait cursor
    /// is cleared in finally, so it never stays on after an error.
    /// </summary>
    private void ShowRDataFrame(string rName)
    {
        UseWaitCursor = true;
        try
        {
            try
            {
                var r = GetREngine(true, rName);
                var re = r.GetSymbol(rName);
                if (re.IsDataFrame())
                {
                    theDataFrame = re.AsDataFrame();
                    DataFrameToGrid();
                }
                else
                {
                    ErrorMessageNotDataFrame(rName);
                    ClearGridOfData();
                }
            }
            catch
            {
                ErrorMessageGenericR(rName);
                ClearGridOfData();
            }
        }
        finally
        {
            UseWaitCursor = false;
        }
    }


    /// <summary>
    /// If the file type is RData, then we need to populate the grid somehow - Probably
    /// from data table names in the currently attached file. However, for DataFrame values,
    /// it may be iimportant to have a separate method - eg GetRDataFrame
    /// </summary>
    /// <param name="eventSender"></param>
    /// <param name="eventArgs"></param>
    private void List1_SelectedIndexChanged(System.Object eventSender, System.EventArgs eventArgs)
    {
        // RData list entries are R object names. In every other case the list holds table names
        // queried through OLE DB or taken from the workbook sheets read in memory.
        if (string.Equals(ConnectString, "RData", System.StringComparison.OrdinalIgnoreCase))
        {
            ShowRDataFrame(List1.Text);
        }
        else
        {
            bool storedIsConnectExcel = Su.IsConnectExcel(ConnectString);
            try
            {
                {
                    string StoredTrimmedTableName = null;
                    // Module1's flags say whether table names need a trailing "$" or ":" to be
                    // found. The same name is used both for the SQL text and as the key into
                    // data1_ExcelSheets.
                    if (Module1.TableNamesHaveTrailingDollar)
                    {
                        StoredTrimmedTableName = Module1.AddTrailingDollarIfNeeded(List1.Text);
                    }
                    else if (Module1.TableNamesHaveTrailingColon)
                    {
                        StoredTrimmedTableName = Module1.AddTrailingColonIfNeeded(List1.Text);
                    }
                    else
                    {
                        StoredTrimmedTableName = List1.Text;
                    }
                    data1_strSQL = "SELECT * FROM [" + StoredTrimmedTableName + "]";
                    OleDbCommand storedCommand = null;
                    OleDbDataAdapter StoredAdapter = null;
                    var storedDataTable = new DataTable();
                    // In-memory sheets are copied, so changes made here (such as deleting the
                    // header row) never reach the DataSet kept for later selections.
                    if (storedIsConnectExcel && data1_ExcelSheets != null)
                    {
                        storedDataTable = data1_ExcelSheets.Tables[StoredTrimmedTableName].Copy();
                    }
                    else
                    {
                        storedCommand = new OleDbCommand(data1_strSQL, data1_theConnection);
                        StoredAdapter = new OleDbDataAdapter(storedCommand);
                        StoredAdapter.Fill(storedDataTable);
                    }
                    int storedDataTable_Columns_Count = storedDataTable.Columns.Count;
                    // A column counts as numeric unless its .NET type name is "String". This array
                    // feeds the non-Excel alignment below.
                    var storedIsNumericArray = new bool[storedDataTable_Columns_Count + 1];
                    for (int column = 0, loopTo = storedDataTable_Columns_Count - 1; column <= loopTo; column++)
                    {
                        if (string.Equals(storedDataTable.Columns[column].DataType.Name, "String", System.StringComparison.OrdinalIgnoreCase))
                        {
                            storedIsNumericArray[column] = false;
                        }
                        else
                        {
                            storedIsNumericArray[column] = true;
                        }
                    }
                    BeforeSetDataSource();
                    DataGridView1.DataSource = storedDataTable;
                    // Before deletion, cell values in grid row 0 become the column headers. The
                    // deleted row is hidden by the table's default view, so it drops out of the
                    // grid and the row numbers start at the first data row.
                    if (storedIsConnectExcel)
                    {
                        // for Excel we ignore row 0; this is assumed to contain the column headers
                        for (int i = 0, loopTo1 = DataGridView1.Columns.Count - 1; i <= loopTo1; i++)
                        {
                            DataGridView1.Columns[i].HeaderText = Convert.ToString(DataGridView1[i, 0].Value);
                        }
                        storedDataTable.Rows[0].Delete();
                    }
                    var storedIsNumeric = new bool[storedDataTable_Columns_Count + 1];
                    // Excel has already been processed, so this part is concerned with Access part
                    // Access 2007 is supporting empty columns, so we should look at all the data and
                    // not just the column labels
                    if (storedIsConnectExcel)
                    {
                        // if Excel, we are selecting from the labels by default
                        for (int i = 0; i <= storedDataTable_Columns_Count - 1; i++)
                        {
                            storedIsNumeric[i] = true;
                        }
                        for (int i = 0, loopTo2 = DataGridView1.Rows.Count - 1; i <= loopTo2; i++)
                        {
                            for (int j = 0, loopTo3 = DataGridView1.Columns.Count - 1; j <= loopTo3; j++)
                            {
                                if (storedIsNumeric[j])
                                {
                                    var a1 = DataGridView1[j, i].Value;
                                    if (IsExcelNonNumericString(a1))
                                    {
                                        storedIsNumeric[j] = false;
                                    }
                                }
                            }
                        }
                        for (int i = 0, loopTo4 = storedDataTable_Columns_Count - 1; i <= loopTo4; i++)
                        {
                            // we want to keep the enumeration of the table row, which is meaningful to users
                            DataGridView1.Columns[i].SortMode = DataGridViewColumnSortMode.NotSortable;
                        }
                    }
                    else
                    {
                        for (int i = 0, loopTo5 = DataGridView1.Columns.Count - 1; i <= loopTo5; i++)
                            storedIsNumeric[i] = storedIsNumericArray[i];
                    }
                    for (int i = 0, loopTo6 = storedDataTable.Columns.Count - 1; i <= loopTo6; i++)
                    {
                        if (storedIsNumeric[i])
                        {
                            DataGridView1.Columns[i].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
                        }
                        else
                        {
                            DataGridView1.Columns[i].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;
                        }
                    }
                    // Empty and placeholder Excel cells are marked pink. DBNull becomes "<null>",
                    // an empty string "<blank>" and spaces only "<white space>"; "#NULL!" keeps
                    // its text.
                    if (storedIsConnectExcel)
                    {
                        for (int i = 0, loopTo7 = DataGridView1.Rows.Count - 1; i <= loopTo7; i++)
                        {
                            for (int j = 0, loopTo8 = DataGridView1.Columns.Count - 1; j <= loopTo8; j++)
                            {
                                object storedValue = DataGridView1[j, i].Value;
                                string StoredValueString = storedValue.ToString();
                                if (Convert.IsDBNull(storedValue))
                                {
                                    DataGridView1[j, i].Value = "<null>";
                                    DataGridView1[j, i].Style.BackColor = Color.Pink;
                                }
                                else if (string.Equals(StoredValueString, "#NULL!", System.StringComparison.OrdinalIgnoreCase))
                                {
                                    DataGridView1[j, i].Style.BackColor = Color.Pink;
                                }
                                else if (StoredValueString.Length == 0)
                                {
                                    DataGridView1[j, i].Value = "<blank>";
                                    DataGridView1[j, i].Style.BackColor = Color.Pink;
                                }
                                else if (StoredValueString.Trim().Length == 0)
                                {
                                    DataGridView1[j, i].Value = "<white space>";
                                    DataGridView1[j, i].Style.BackColor = Color.Pink;
                                }
                            }
                        }
                    }
                    // The headers come back only after all cell edits, so the grid is not redrawn
                    // once per changed cell.
                    AfterSetDataSource();
                    storedDataTable.Dispose();
                    StoredAdapter?.Dispose();
                    storedCommand?.Dispose();
                    SetRowHeaders();
                }
            }
            catch
            {
                // Any failure while loading the chosen table leaves an unbound grid and shows no
                // message.
                ClearGridOfData();
            }
        }
    }

    /// <summary>
    /// True if string cannot be converted to a number, and the string is not blank and the string is not #NULL!
    /// Added after the discovery of a data file with null numbers showing up as strings rather than numbers, that I imported from
    /// a Cannon Camera, with:
    /// 
    /// bool res = IsExcelNonNumericString("");
    /// bool res2 = IsExcelNonNumericString("#NULL!");
    /// bool res3 = IsExcelNonNumericString(null);
    /// bool res4 = IsExcelNonNumericString("   ");
    /// bool res5 = IsExcelNonNumericString(" ");
    /// bool res6 = IsExcelNonNumericString("A string");
    /// 
    /// only res6 returned true
    /// </summary>
    /// <param name="objValue"></param>
    public static bool IsExcelNonNumericString(object objValue)
    {
        // Returns true only for a non-blank string that NumericHelper.IsNumeric rejects and that
        // is not "#NULL!" in any letter case. A non-numeric value that is not a string, such as a
        // DateTime, gives false because of the string test.
        if (objValue is object)
        {
            if (!Convert.IsDBNull(objValue))
            {
                if (NumericHelper.IsNumeric(objValue) == false)
                {
                    if (objValue is string && string.IsNullOrWhiteSpace(Convert.ToString(objValue)) == false && string.Equals(Convert.ToString(objValue), "#NULL!", System.StringComparison.OrdinalIgnoreCase) == false)
                    {
                        return true;
                    }
                }
            }
        }

        return false;
    }

    /// <summary>
    /// This takes care of adding and deleting columns/rows. For efficieny it removes
    /// the columns/row headings and adds them back in afterwards.
    /// </summary>
    private void BeforeSetDataSource()
    {
        // Each method that fills the grid calls this first and AfterSetDataSource last, so headers
        // are not measured or drawn while columns and rows change.
        DataGridView1.ColumnHeadersVisible = false;
        DataGridView1.RowHeadersVisible = false;
    }

    private void AfterSetDataSource()
    {
        DataGridView1.ColumnHeadersVisible = true;
        DataGridView1.RowHeadersVisible = true;
        // Row numbers are assigned before the row heights and header widths are fitted, so the
        // header width accounts for the longest number.
        SetRowHeaders();
        // Rows sized by their headers alone come out too short for Mono to draw the cell text.
        DataGridView1.AutoResizeRows(DataGridViewAutoSizeRowsMode.DisplayedCells);
        // Columns are sized to their header text only, not to every cell, which keeps this fast on
        // large tables.
        DataGridView1.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.ColumnHeader);
        DataGridView1.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders);
    }

    /// <summary>
    /// Loads one table through data1_theConnection, which must already be open. Names ending in
    /// "txt" are used as given; other names get a trailing "$" or ":" when Module1's flags ask for
    /// it. String columns are left-aligned and all others right-aligned.
    /// </summary>
    private void ShowTable(string tableNameWithExtraCharacters)
    {
        try
        {
            string trimmedTableName = tableNameWithExtraCharacters; // this is only different in the case of excel files
            if (tableNameWithExtraCharacters.ToLower().EndsWith("txt"))
            {
            }
            else
            {
                if (Module1.TableNamesHaveTrailingDollar)
                {
                    trimmedTableName = Module1.AddTrailingDollarIfNeeded(tableNameWithExtraCharacters);
                }
                else if (Module1.TableNamesHaveTrailingColon)
                {
                    trimmedTableName = Module1.AddTrailingColonIfNeeded(tableNameWithExtraCharacters);
                }
            }
            data1_strSQL = "SELECT * FROM [" + trimmedTableName + "]";
            var storedCommand = new OleDbCommand(data1_strSQL, data1_theConnection);
            var StoredAdapter = new OleDbDataAdapter(storedCommand);
            var storedDataTable = new DataTable();
            StoredAdapter.Fill(storedDataTable);
            BeforeSetDataSource();
            DataGridView1.DataSource = storedDataTable;
            for (int i = 0, loopTo = storedDataTable.Columns.Count - 1; i <= loopTo; i++)
            {
                if (string.Equals(storedDataTable.Columns[i].DataType.Name, "String", System.StringComparison.OrdinalIgnoreCase))
                {
                    DataGridView1.Columns[i].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;
                }
                else
                {
                    DataGridView1.Columns[i].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
                }
            }
            AfterSetDataSource();
            storedDataTable.Dispose();
            StoredAdapter.Dispose();
            storedCommand.Dispose();
        }
        catch
        {
            // The grid is unbound and the exception is rethrown, so SetDatabase's handler can
            // report the file as unreadable.
            ClearGridOfData();
            throw;
        }
    }

    public void ClearGridOfData()
    {
        try
        {
            // Unbinding errors are ignored, so clearing is possible from any failure path.
            DataGridView1.DataSource = null;
        }
        catch
        {
        }
    }




    private void List1_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
    {
        try
        {
            TryToDrop(e);
        }
        catch (Exception ex)
        {
            ClassLibrary1.GEHandlerModule.GEHandler(ex);
        }
    }

    private void List1_DragOver(object sender, System.Windows.Forms.DragEventArgs e)
    {
        try
        {
            int withEffect = (int)e.Effect;
            GenericDragOver(DraggedFileName(e.Data), ref withEffect);
            e.Effect = (System.Windows.Forms.DragDropEffects)withEffect;
        }
        catch (Exception ex)
        {
            ClassLibrary1.GEHandlerModule.GEHandler(ex);
        }
    }

    public void MnuGridBackground_Click(System.Object eventSender, System.EventArgs eventArgs) // Handles mnuGridBackground.Click
    {
        // The dialog opens on the current colour. The choice is stored as an ARGB int, which
        // Form1_Load turns back into a Color on the next start.
        CommonDialog1Color.Color = DataGridView1.DefaultCellStyle.BackColor;
        if (CommonDialog1Color.ShowDialog() != DialogResult.Cancel)
        {
            DataGridView1.DefaultCellStyle.BackColor = CommonDialog1Color.Color;
            CConfig.Config.GridBackColor = CommonDialog1Color.Color.ToArgb();
        }
    }

    public void MnuListBackground_Click(System.Object eventSender, System.EventArgs eventArgs) // Handles mnuListBackground.Click
    {
        CommonDialog1Color.Color = List1.BackColor;
        if (CommonDialog1Color.ShowDialog() != DialogResult.Cancel)
        {
            List1.BackColor = CommonDialog1Color.Color;
            CConfig.Config.ListBackColor = CommonDialog1Color.Color.ToArgb();
        }
    }

    public void MnuFileOpen_Click(System.Object eventSender, System.EventArgs eventArgs) // Handles mnuFileOpen.Click
    {
        try
        {
            // An empty name makes OpenFile show the file dialog.
            OpenFile("");
        }
        catch (Exception ex)
        {
            ClassLibrary1.GEHandlerModule.GEHandler(ex);
        }
    }

    public void MnuGridFont_Click(System.Object eventSender, System.EventArgs eventArgs) // Handles mnuGridFont.Click
    {
        try
        {

            // The new font is kept in CConfig, and rows, columns and row headers are resized
            // because the text size has changed.
            DataGridView1.Font = ClassLibrary1.Lib_FontDialog.NewFormsFontFromOldUsingFontDialog(DataGridView1.Font);
            CConfig.Config.GridFont = new ClassLibrary1.ZenraraFont(DataGridView1.Font);
            DataGridView1.AutoResizeRows(DataGridViewAutoSizeRowsMode.DisplayedCells);
            DataGridView1.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.ColumnHeader);
            DataGridView1.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders);
        }
        catch (Exception ex)
        {
            ClassLibrary1.GEHandlerModule.GEHandler(ex);
        }
    }

    public void MnuHelpContents_Click(System.Object eventSender, System.EventArgs eventArgs) // Handles mnuHelpContents.Click
    {
        try
        {
            ClassLibrary1.Su.ShowHelpByFileName("dataviewer1.html");
        }
        catch (Exception ex)
        {
            ClassLibrary1.GEHandlerModule.GEHandler(ex);
        }
    }

    public void MnuListFont_Click(System.Object eventSender, System.EventArgs eventArgs) // Handles mnuListFont.Click
    {
        try
        {

            // Only the list font changes here; List1 keeps the item height set in the designer.
            List1.Font = ClassLibrary1.Lib_FontDialog.NewFormsFontFromOldUsingFontDialog(List1.Font);
            CConfig.Config.ListFont = new ClassLibrary1.ZenraraFont(List1.Font);
        }
        catch (Exception ex)
        {
            ClassLibrary1.GEHandlerModule.GEHandler(ex);
        }
    }

    public void MnuAbout_Click(System.Object eventSender, System.EventArgs eventArgs) // Handles mnuAbout.Click
    {
        try
        {

            var G = new ClassLibrary1.Formclass_frmAbout();
            G.ShowDialog(this);
        }
        catch (Exception ex)
        {
            ClassLibrary1.GEHandlerModule.GEHandler(ex);
        }
    }

    private void Formclass_DataViewer2_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
    {
        // The shared help handler may act on a help key first; Escape then closes the viewer.
        ClassLibrary1.HelpHelper.KeyUpHelpGEHandler(this, HelpPrefix, e);
        if (e.KeyCode == System.Windows.Forms.Keys.Escape)
        {
            Close();
        }
    }

    /// <summary>
    /// Must be called before the form is shown, since Form1_Load is the only reader of these
    /// values. The arguments are converted with Convert.ToString, so a null argument gives an empty
    /// name and no file is opened.
    /// </summary>
    public void PresetFileAndTable(object fileName, object tableName)
    {
        PresetFileName = Convert.ToString(fileName);
        PresetTableName = Convert.ToString(tableName);
    }

    private void Formclass_DataViewer2_FormClosing(object sender, FormClosingEventArgs e)
    {
        // The statistics file held open for virtual-mode reads is released. The window bounds are
        // then saved and written, so the next Form1_Load restores them through
        // DataViewerRectangle.
        LibraryColorAccess.Statistics.CloseDataFileIfOpen();
        CConfig.Config.DataViewerRectangle = new Rectangle(Left, Top, Width, Height);
        CConfig.Config.WriteConfiguration();
    }
}
}
