/*
 * Lists the files of one folder whose extensions appear in a fixed table of thirteen known types.
 * Each row shows the file's type name, last write time, a note and a rounded size, and the form
 * acts on the selected row. FillListView builds the rows and marks orphaned or invalid files
 * through InitialNote and checks for sibling files. Selecting a row runs SelectedIndexChangedSub,
 * which decides whether Open is live and writes a description; for .ZenraraP files, ReadZenraraP
 * also stores the data file and table that a later open hands to the data viewer. The folder is
 * held both as the process current directory and as Module1.ThisDir, which SetCurDir sets
 * together, and window size, list font and background colour persist through Module1.reg.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.IO;
using System.Text;
using WellaVik;
using ClassLibrary1;
using static ClassLibrary1.Rr;


namespace DorviRia
{
	/// <summary>
	/// Form behind the file list; GetTooltipProvider hands out its ToolTip1 component.
	/// </summary>
	internal class Formclass_frmFileManager : System.Windows.Forms.Form, IZenraraForm
	{

    #region Windows Form Designer generated code

    /// <summary>
    /// Container for components created with it in InitializeComponent, the main menu and the
    /// tooltip, and released in Dispose.
    /// </summary>
    private IContainer components = null;
    public System.Windows.Forms.ToolTip ToolTip1;

        public Formclass_frmFileManager() : base()
        {
            //This call is required by the Windows Form Designer.
            InitializeComponent();
        }
        //Form overrides dispose to clean up the component list.
        protected override void Dispose(bool Disposing)
        {
            // Only an explicit dispose releases the owned components; a call with Disposing false
            // skips them and goes straight to the base class.
            if (Disposing)
            {
                if ((components != null))
                {
                    components.Dispose();
                }
            }
            base.Dispose(Disposing);
        }

        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.
        //Do not modify it using the code editor.
        public System.Windows.Forms.Button cmdFolder;
        public System.Windows.Forms.Button cmdRefresh;
        public System.Windows.Forms.Button cmdOpen;
        public System.Windows.Forms.Button cmdDelete;
        public System.Windows.Forms.MainMenu MainMenu1;
        public System.Windows.Forms.MenuItem mnuFile;
        public System.Windows.Forms.MenuItem mnuFolder;
        public System.Windows.Forms.MenuItem mnuRefresh;
        public System.Windows.Forms.MenuItem mnuViewOpen;
        public System.Windows.Forms.MenuItem mnuDelete;
        public System.Windows.Forms.MenuItem mnuFormat;
        public System.Windows.Forms.MenuItem mnuListFont;
        public System.Windows.Forms.MenuItem mnuListBackground;
        public System.Windows.Forms.MenuItem mnuHelpMain;
        public System.Windows.Forms.MenuItem mnuHelpContents;
        public System.Windows.Forms.MenuItem mnuAbout;
        internal System.Windows.Forms.FolderBrowserDialog FolderBrowserDialog1;
        /// <summary>
        /// Each row has the file name without its extension as Text, then Type, Date, Note and Size
        /// sub-items at the positions held in Index_Type, Index_Date, Index_Note and Index_Size.
        /// </summary>
        internal System.Windows.Forms.ListView ListView1;
        internal System.Windows.Forms.ColorDialog ColorDialog1;
        /// <summary>
        /// Read-only description of the selected file, written by SelectedIndexChangedSub and
        /// ReadZenraraP; its font and back colour follow the list's.
        /// </summary>
        internal System.Windows.Forms.TextBox TextDescribe;
        internal System.Windows.Forms.FontDialog FontDialog1;
		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		[System.Diagnostics.DebuggerStepThrough()]private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Formclass_frmFileManager));
			this.cmdFolder = new System.Windows.Forms.Button();
			this.cmdRefresh = new System.Windows.Forms.Button();
			this.cmdOpen = new System.Windows.Forms.Button();
			this.cmdDelete = new System.Windows.Forms.Button();
			this.MainMenu1 = new System.Windows.Forms.MainMenu(this.components);
			this.mnuFile = new System.Windows.Forms.MenuItem();
			this.mnuFolder = new System.Windows.Forms.MenuItem();
			this.mnuRefresh = new System.Windows.Forms.MenuItem();
			this.mnuViewOpen = new System.Windows.Forms.MenuItem();
			this.mnuDelete = new System.Windows.Forms.MenuItem();
			this.mnuFormat = new System.Windows.Forms.MenuItem();
			this.mnuListFont = new System.Windows.Forms.MenuItem();
			this.mnuListBackground = new System.Windows.Forms.MenuItem();
			this.mnuHelpMain = new System.Windows.Forms.MenuItem();
			this.mnuHelpContents = new System.Windows.Forms.MenuItem();
			this.mnuAbout = new System.Windows.Forms.MenuItem();
			this.FolderBrowserDialog1 = new System.Windows.Forms.FolderBrowserDialog();
			this.ListView1 = new System.Windows.Forms.ListView();
			this.ColorDialog1 = new System.Windows.Forms.ColorDialog();
			this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.FontDialog1 = new System.Windows.Forms.FontDialog();
			this.TextDescribe = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			//
			//cmdFolder
			//
			this.cmdFolder.Anchor = System.Windows.Forms.AnchorStyles.Top;
			this.cmdFolder.BackColor = System.Drawing.SystemColors.Control;
			this.cmdFolder.Cursor = System.Windows.Forms.Cursors.Default;
			this.cmdFolder.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.cmdFolder.ForeColor = System.Drawing.SystemColors.ControlText;
			this.cmdFolder.Location = new System.Drawing.Point(40, 144);
			this.cmdFolder.Name = "cmdFolder";
			this.cmdFolder.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.cmdFolder.Size = new System.Drawing.Size(95, 25);
			this.cmdFolder.TabIndex = 1;
			this.cmdFolder.Tag = "//3611/View another folder";
			this.cmdFolder.Text = "&Browse";
			this.ToolTip1.SetToolTip(this.cmdFolder, "View another folder");
			this.cmdFolder.UseVisualStyleBackColor = false;
			//
			//cmdRefresh
			//
			this.cmdRefresh.Anchor = System.Windows.Forms.AnchorStyles.Top;
			this.cmdRefresh.BackColor = System.Drawing.SystemColors.Control;
			this.cmdRefresh.Cursor = System.Windows.Forms.Cursors.Default;
			this.cmdRefresh.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.cmdRefresh.ForeColor = System.Drawing.SystemColors.ControlText;
			this.cmdRefresh.Location = new System.Drawing.Point(144, 144);
			this.cmdRefresh.Name = "cmdRefresh";
			this.cmdRefresh.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.cmdRefresh.Size = new System.Drawing.Size(95, 25);
			this.cmdRefresh.TabIndex = 2;
			this.cmdRefresh.Tag = "//3612/Refresh the file list";
			this.cmdRefresh.Text = "&Refresh";
			this.ToolTip1.SetToolTip(this.cmdRefresh, "Refresh the file list");
			this.cmdRefresh.UseVisualStyleBackColor = false;
			//
			//cmdOpen
			//
			this.cmdOpen.Anchor = System.Windows.Forms.AnchorStyles.Top;
			this.cmdOpen.BackColor = System.Drawing.SystemColors.Control;
			this.cmdOpen.Cursor = System.Windows.Forms.Cursors.Default;
			this.cmdOpen.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.cmdOpen.ForeColor = System.Drawing.SystemColors.ControlText;
			this.cmdOpen.Location = new System.Drawing.Point(248, 144);
			this.cmdOpen.Name = "cmdOpen";
			this.cmdOpen.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.cmdOpen.Size = new System.Drawing.Size(95, 25);
			this.cmdOpen.TabIndex = 3;
			this.cmdOpen.Tag = "//3613/View the selected file";
			this.cmdOpen.Text = "&View/Open";
			this.ToolTip1.SetToolTip(this.cmdOpen, "View the selected file");
			this.cmdOpen.UseVisualStyleBackColor = false;
			//
			//cmdDelete
			//
			this.cmdDelete.Anchor = System.Windows.Forms.AnchorStyles.Top;
			this.cmdDelete.BackColor = System.Drawing.SystemColors.Control;
			this.cmdDelete.Cursor = System.Windows.Forms.Cursors.Default;
			this.cmdDelete.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.cmdDelete.ForeColor = System.Drawing.SystemColors.ControlText;
			this.cmdDelete.Location = new System.Drawing.Point(352, 144);
			this.cmdDelete.Name = "cmdDelete";
			this.cmdDelete.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.cmdDelete.Size = new System.Drawing.Size(94, 25);
			this.cmdDelete.TabIndex = 4;
			this.cmdDelete.Tag = "//3614/Delete the selected file(s)";
			this.cmdDelete.Text = "&Delete";
			this.ToolTip1.SetToolTip(this.cmdDelete, "Delete the selected file(s)");
			this.cmdDelete.UseVisualStyleBackColor = false;
			//
			//MainMenu1
			//
			this.MainMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
				this.mnuFile,
				this.mnuFormat,
				this.mnuHelpMain
			});
			//
			//mnuFile
			//
			this.mnuFile.Index = 0;
			this.mnuFile.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
				this.mnuFolder,
				this.mnuRefresh,
				this.mnuViewOpen,
				this.mnuDelete
			});
			this.mnuFile.Text = "3917_&File";
			//
			//mnuFolder
			//
			this.mnuFolder.Index = 0;
			this.mnuFolder.Text = "3601_&Browse...";
			//
			//mnuRefresh
			//
			this.mnuRefresh.Index = 1;
			this.mnuRefresh.Shortcut = System.Windows.Forms.Shortcut.F5;
			this.mnuRefresh.Text = "3602_&Refresh";
			//
			//mnuViewOpen
			//
			this.mnuViewOpen.Index = 2;
			this.mnuViewOpen.Text = "3603_&View/Open";
			//
			//mnuDelete
			//
			this.mnuDelete.Index = 3;
			this.mnuDelete.Shortcut = System.Windows.Forms.Shortcut.Del;
			this.mnuDelete.Text = "3604_&Delete";
			//
			//mnuFormat
			//
			this.mnuFormat.Index = 1;
			this.mnuFormat.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
				this.mnuListFont,
				this.mnuListBackground
			});
			this.mnuFormat.Text = "3926_F&ormat";
			//
			//mnuListFont
			//
			this.mnuListFont.Index = 0;
			this.mnuListFont.Text = "3605_&Font...";
			//
			//mnuListBackground
			//
			this.mnuListBackground.Index = 1;
			this.mnuListBackground.Text = "3606_&Background...";
			//
			//mnuHelpMain
			//
			this.mnuHelpMain.Index = 2;
			this.mnuHelpMain.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
				this.mnuHelpContents,
				this.mnuAbout
			});
			this.mnuHelpMain.Text = "3924_&Help";
			//
			//mnuHelpContents
			//
			this.mnuHelpContents.Index = 0;
			this.mnuHelpContents.Text = "3607_&Contents";
			//
			//mnuAbout
			//
			this.mnuAbout.Index = 1;
			this.mnuAbout.Text = "3608_&About";
			//
			//ListView1
			//
			this.ListView1.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.ListView1.Location = new System.Drawing.Point(8, 8);
			this.ListView1.Name = "ListView1";
			this.ListView1.Size = new System.Drawing.Size(472, 120);
			this.ListView1.TabIndex = 0;
			this.ListView1.Tag = "/0/3609/";
			this.ListView1.UseCompatibleStateImageBehavior = false;
			//
			//TextDescribe
			//
			this.TextDescribe.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.TextDescribe.Location = new System.Drawing.Point(8, 184);
			this.TextDescribe.Multiline = true;
			this.TextDescribe.Name = "TextDescribe";
			this.TextDescribe.ReadOnly = true;
			this.TextDescribe.Size = new System.Drawing.Size(472, 112);
			this.TextDescribe.TabIndex = 5;
			this.TextDescribe.Tag = "//3610/";
			//
			//formclass_frmFileManager
			//
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.BackColor = System.Drawing.SystemColors.Control;
			this.ClientSize = new System.Drawing.Size(487, 304);
			this.Controls.Add(this.TextDescribe);
			this.Controls.Add(this.ListView1);
			this.Controls.Add(this.cmdFolder);
			this.Controls.Add(this.cmdRefresh);
			this.Controls.Add(this.cmdOpen);
			this.Controls.Add(this.cmdDelete);
			this.Cursor = System.Windows.Forms.Cursors.Default;
			this.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.Icon = (Icon)resources.GetObject("$this.Icon");
			this.KeyPreview = true;
			this.Location = new System.Drawing.Point(134, 132);
			this.Menu = this.MainMenu1;
			this.Name = "formclass_frmFileManager";
			this.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Tag = "/3600";
			this.Text = "File &Manager...";
			this.ResumeLayout(false);
			this.PerformLayout();
			this.cmdDelete.Click += new System.EventHandler(this.cmdDelete_Click);
			this.cmdFolder.Click += new System.EventHandler(this.cmdFolder_Click);
			this.cmdRefresh.Click += new System.EventHandler(this.cmdRefresh_Click);
			this.cmdOpen.Click += new System.EventHandler(this.cmdOpen_Click);
			this.Load += new System.EventHandler(this.formclass_frmFileManager_Load);
			this.Closed += new System.EventHandler(this.formclass_frmFileManager_Closed);
			this.ListView1.DoubleClick += new System.EventHandler(this.ListView1_DoubleClick);
			this.mnuDelete.Popup += new System.EventHandler(this.mnuDelete_Popup);
			this.mnuDelete.Click += new System.EventHandler(this.mnuDelete_Click);
			this.mnuFolder.Popup += new System.EventHandler(this.mnuFolder_Popup);
			this.mnuFolder.Click += new System.EventHandler(this.mnuFolder_Click);
			this.mnuHelpContents.Click += new System.EventHandler(this.mnuHelpContents_Click);
			this.mnuListBackground.Popup += new System.EventHandler(this.mnuListBackground_Popup);
			this.mnuListBackground.Click += new System.EventHandler(this.mnuListBackground_Click);
			this.mnuListFont.Popup += new System.EventHandler(this.mnuListFont_Popup);
			this.mnuListFont.Click += new System.EventHandler(this.mnuListFont_Click);
			this.mnuRefresh.Popup += new System.EventHandler(this.mnuRefresh_Popup);
			this.mnuRefresh.Click += new System.EventHandler(this.mnuRefresh_Click);
			this.mnuViewOpen.Popup += new System.EventHandler(this.mnuViewOpen_Popup);
			this.mnuViewOpen.Click += new System.EventHandler(this.mnuViewOpen_Click);
			this.mnuAbout.Popup += new System.EventHandler(this.mnuAbout_Popup);
			this.mnuAbout.Click += new System.EventHandler(this.mnuAbout_Click);
			this.ListView1.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.ListView1_KeyPress);
			this.ListView1.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.ListView1_ColumnClick);
			this.KeyUp += new System.Windows.Forms.KeyEventHandler(this.form_KeyUp);
			this.ListView1.SelectedIndexChanged += new System.EventHandler(this.ListView1_SelectedIndexChanged);
			this.TextDescribe.GotFocus += new System.EventHandler(this.TextDescribe_GotFocus);

		}
        string[] XLate_Extensions = new string[14];
        string[] XLate_Types = new string[14];


        /// <summary>
        /// Maps between a file extension and its localized type name in either direction. With
        /// ExtensionGiven true, S is an extension and the type name comes back; otherwise S is a
        /// type name and the table's spelling of the extension comes back. Matching ignores case,
        /// and anything not in the table gives an empty string, which FillListView takes as a file
        /// to hide. Example: XLate("AMW", true) gives whatever Xr returned for "493_Path Diagram",
        /// and passing that text back with false gives "amw".
        /// </summary>
        string XLate(string S, bool ExtensionGiven)
        {
            string XLate = null;
            // The table is built once per form instance on the first call, so every later lookup
            // reuses the same Xr results.
            if (!XLate_BeenHere)
            {
                XLate_BeenHere = true;

                this.XLate_Extensions[1] = "ami";
                this.XLate_Types[1] = Xr("488_AMI file (v3.6)");
                this.XLate_Extensions[2] = "amj";
                this.XLate_Types[2] = Xr("489_AMJ file (v3.6)");
                this.XLate_Extensions[3] = "amd";
                this.XLate_Types[3] = Xr("490_AMD file (v3.6)");
                this.XLate_Extensions[4] = "amp";
                this.XLate_Types[4] = Xr("491_Graphics Output");
                this.XLate_Extensions[5] = "amo";
                this.XLate_Types[5] = Xr("492_Text Output (v4)");
                this.XLate_Extensions[6] = "amw";
                this.XLate_Types[6] = Xr("493_Path Diagram");
                this.XLate_Extensions[7] = "ZenraraBasic";
                this.XLate_Types[7] = Xr("494_Zenrara Basic");
                this.XLate_Extensions[8] = "ZenraraP";
                this.XLate_Types[8] = Xr("495_Data Summary");
                this.XLate_Extensions[9] = "ZenraraTN";
                this.XLate_Types[9] = Xr("496_Thumbnail for Path Diagram Viewer");
                this.XLate_Extensions[10] = "ZenraraMatrices";
                this.XLate_Types[10] = Xr("497_Matrix Representation");
                this.XLate_Extensions[11] = "ZenraraTNP";
                this.XLate_Types[11] = Xr("971_Thumbnail for Table Viewer (V4)");
                this.XLate_Extensions[12] = "ZenraraOutput";
                this.XLate_Types[12] = Xr("499_Text Output");
                this.XLate_Extensions[13] = "ZenraraRecode";
                this.XLate_Types[13] = Xr("12070_Data Recoding Rules");
            }
            int I = 0;
            if (ExtensionGiven)
            {
                // Both loops start at 1 because slot 0 holds nothing; if two type names came out
                // identical, the reverse lookup would return the lower-numbered extension.
                for (I = 1; I <= 13; I++)
                {
                    if (string.Equals(S, XLate_Extensions[I], StringComparison.OrdinalIgnoreCase))
                    {
                        return XLate_Types[I];
                    }
                }
                // No match on either branch ends in an empty string.
                XLate = "";
            }
            else
            {
                for (I = 1; I <= 13; I++)
                {
                    if (string.Equals(S, XLate_Types[I], StringComparison.OrdinalIgnoreCase))
                    {
                        return XLate_Extensions[I];
                    }
                }
                XLate = "";
            }
            return XLate;
        }

        /// <summary>
        /// Set by the first XLate call; it guards the one-time table fill.
        /// </summary>
        bool XLate_BeenHere;
        /// <summary>
        /// Deletes the file of every selected row through Lib_Recycle. The list is rebuilt only if
        /// at least one of those files no longer exists afterwards, so when nothing was removed the
        /// rows stay as they were.
        /// </summary>
        private void cmdDelete_Click(object eventSender, EventArgs eventArgs)
        {
            try
            {
                // With nothing selected, the handler returns before anything is focused or
                // deleted.
                if (IsNoneSelectedInListView())
                {
                    return;
                }

                System.Windows.Forms.ListViewItem itmX = default(System.Windows.Forms.ListViewItem);
                bool blnDeletedAnyFiles = false;

                focus();

                // Walks all rows and tests Selected on each; the rows themselves are not changed
                // inside the loop, since FillListView runs only after it ends.
                foreach (System.Windows.Forms.ListViewItem itmX_loopVariable in ListView1.Items)
                {
                    itmX = itmX_loopVariable;
                    if (itmX.Selected)
                    {
                        // The path to delete is rebuilt from the row as folder plus DisplayName;
                        // for example, "model1" with the path-diagram type gives
                        // ThisDir\model1.amw.
                        Lib_Recycle.DeleteAFile(Path.Combine(Module1.ThisDir, DisplayName(itmX)), true);
                        // The existence check is given the display name alone, without the folder
                        // the delete call above used.
                        if (!Su.File_exists(DisplayName(itmX)))
                        {
                            blnDeletedAnyFiles = true;
                        }
                    }
                }

                if (blnDeletedAnyFiles)
                {
                    FillListView();
                }
            }
            catch (Exception e)
            {
                GEHandlerModule.GEHandler(e);
            }
        }

        /// <summary>
        /// Rebuilds a file name from a row: its Text, a dot, and the extension XLate finds for the
        /// Type sub-item. The extension is the table's spelling, so its case can differ from the
        /// file on disk, and a type name not in the table leaves a trailing dot. Example: Text
        /// "model1" with the path-diagram type gives "model1.amw".
        /// </summary>
        public string DisplayName(System.Windows.Forms.ListViewItem itmX)
        {
            return itmX.Text + "." + XLate(itmX.SubItems[Index_Type].Text, false);
        }

        /// <summary>
        /// Lets the user pick a folder, starting at the current one, then makes it current and
        /// refills the list. The dialog's result is not checked: after Cancel, SelectedPath keeps
        /// the value set just before, so the same folder is set again and the list is refreshed.
        /// </summary>
        private void cmdFolder_Click(object eventSender, EventArgs eventArgs)
        {
            try
            {
                string NewPath = null;
                this.FolderBrowserDialog1.SelectedPath = Module1.ThisDir;
                this.FolderBrowserDialog1.ShowDialog();
                NewPath = this.FolderBrowserDialog1.SelectedPath;
                // An empty path leaves both the folder and the list untouched.
                if (!string.IsNullOrEmpty(NewPath))
                {
                    SetCurDir(NewPath);
                    FillListView();
                }
            }
            catch (Exception e)
            {
                GEHandlerModule.GEHandler(e);
            }
        }

        /// <summary>
        /// Rebuilds the list from the current folder, so files added or removed outside the form
        /// show up.
        /// </summary>
        private void cmdRefresh_Click(object eventSender, EventArgs eventArgs)
        {
            try
            {
                FillListView();
            }
            catch (Exception e)
            {
                GEHandlerModule.GEHandler(e);
            }
        }

        /// <summary>
        /// The button goes through the same method that double-click, Enter, space and the
        /// View/Open menu use.
        /// </summary>
        private void cmdOpen_Click(object eventSender, EventArgs eventArgs)
        {
            cmdOpenClickWithHandler();
        }

        string gFileName;
        bool gCloseQueryNeeded;

        /// <summary>
        /// Acts on the selected row by its extension. A .ZenraraP summary opens the data viewer as
        /// a dialog, preset to the data file and table, and .amw and .ZenraraOutput files go to the
        /// shell. Every other type does nothing, and with nothing selected the method returns at
        /// once.
        /// </summary>
        private void cmdOpenClickWithHandler()
        {
            try
            {
                focus();

                if (IsNoneSelectedInListView())
                {
                    return;
                }

                // SelectedFileName uses the table's extension spelling, so the lower-case switch
                // below matches the names in the XLate table.
                CPathDivide FileObj = new CPathDivide(SelectedFileName());
                string FileName = Path.Combine(Module1.ThisDir, FileObj.NamePlusExtension);

                switch (FileObj.Extension.ToLower())
                {
                    case "zenrarap":
                        {
                            Formclass_DataViewer2 tabViewer = new Formclass_DataViewer2();
                            // These two fields hold the values of the latest ReadZenraraP call,
                            // and FillListView's non-display reads overwrite them too; for the
                            // selected row they come from the display read made when it was
                            // selected.
                            tabViewer.PresetFileAndTable(ZenraraP_FileName, ZenraraP_TableName);
                            tabViewer.ShowDialog();
                            break;
                        }

                    case "amw":
                    case "zenraraoutput":
                        {
                            // The file is opened with whatever program is linked to its type,
                            // starting in the application folder. Where no program is linked, the
                            // error handler reports it.
                            Process.Start(new ProcessStartInfo(FileName) { UseShellExecute = true, WorkingDirectory = Application.StartupPath });
                            break;
                        }

                    // Other listed types have no opener here; EnableControls keeps Open off for
                    // them.
                    default:
                        break;
                }
            }
            catch (Exception e)
            {
                GEHandlerModule.GEHandler(e);
            }
        }

        [DllImport("shell32.dll", EntryPoint = "ShellExecuteA", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        private static extern int ShellExecute(int hWnd, string lpOperation, string lpFile, string lpParameters, string lpDirectory, int nShowCmd);

        /// <summary>
        /// Returns the first selected row's display name, or an empty string when nothing is
        /// selected.
        /// </summary>
        private string SelectedFileName()
        {
            if (IsNoneSelectedInListView())
            {
                return "";
            }

            return DisplayName(ListView1.SelectedItems[0]);
        }

        /// <summary>
        /// True when no row is selected; InitListView turns MultiSelect off, so at most one row is
        /// ever selected.
        /// </summary>
        private bool IsNoneSelectedInListView()
        {
            return ListView1.SelectedItems.Count == 0;
        }

        /// <summary>
        /// Only turns Open and Delete off, in both the buttons and the menu, and never turns them
        /// on; that is left to the selection handler. It tests the selection, so a filled list with
        /// no selected row also loses both actions.
        /// </summary>
        private void DisableSomeButtonsIfListViewEmpty()
        {
            if (IsNoneSelectedInListView())
            {
                cmdOpen.Enabled = false;
                mnuViewOpen.Enabled = false;
                cmdDelete.Enabled = false;
                mnuDelete.Enabled = false;
            }
        }

        /// <summary>
        /// Prepares shared state, restores the saved window size, localizes the form, moves to the
        /// saved folder and fills the list.
        /// </summary>
        private void formclass_frmFileManager_Load(object eventSender, EventArgs eventArgs)
        {
            try
            {
                // RunOnce comes first because it makes sure Module1.frmLogging exists before
                // Logging() is called on it below.
                RunOnce();

                try
                {
                    // Each saved dimension is read with the current size as default, and any error
                    // reading it is ignored, so a bad setting does not stop the form from loading.
                    Height = Module1.reg.GetSettingI("FileManager", "Height", Height);
                }
                catch (Exception e)
                {
                    // Oh well. Assume the user has just upgraded.
                }
                try
                {
                    Width = Module1.reg.GetSettingI("FileManager", "Width", Width);
                }
                catch (Exception e)
                {
                }

                //load the Logging form
                Module1.frmLogging.Logging();
                // A new context helper replaces any earlier one in Module1 and is tied to this
                // window by its handle.
                Module1.gContextHelper = new CContextHelper();
                Module1.gContextHelper.SetParentWindow(Handle.ToInt32(), this);
                Module1.gContextHelper.GetContextIDs("ZenraraReference");

                //translate the form into the selected language
                LocalizeControls(this);

                // When the saved path does not exist, SetCurDir keeps the directory already
                // current and ThisDir takes that.
                SetCurDir(CPDViewerPath.GetValue());

                #region Font and ListView1 BackColor
                // The description box gets the same saved font as the list, which matches
                // mnuListFont_Click copying the list font onto it.
                Lib_FontDialog.GetFontSettingsFromRegistry(ListView1, "FileManager\\ListView", Module1.reg);
                Lib_FontDialog.GetFontSettingsFromRegistry(TextDescribe, "FileManager\\ListView", Module1.reg);
                // The saved ARGB value is read with the current colour as default, and the
                // description box is painted to match.
                ListView1.BackColor = Color.FromArgb(Module1.reg.GetSettingI("FileManager\\Listview", "BackColor", ListView1.BackColor.ToArgb()));
                TextDescribe.BackColor = ListView1.BackColor;
                #endregion Font and ListView1 BackColor



                // InitListView has to run before FillListView, which sets the widths of columns 0
                // to 4 and would throw if those columns did not exist.
                InitListView();
                FillListView();

                // The setting is read as text and converted to a number, so "1" shows the help
                // monitor; a non-numeric value throws into the handler below after the list is
                // already filled.
                if (Convert.ToDouble(Module1.reg.GetSetting_Renamed("Technical", "ShowResourceIDs", 0.ToString())) == 1)
                {
                    Module1.frmHelpMonitor.Show(this);
                }

            }
            catch (Exception e)
            {
                GEHandlerModule.GEHandler(e);
            }
        }

        /// <summary>
        /// Closes and releases the shared logging form, then stores the window's final height and
        /// width for the next Load to restore.
        /// </summary>
        private void formclass_frmFileManager_Closed(object eventSender, EventArgs eventArgs)
        {
            try
            {
                // Skipped when the shared logging form is already null; nulling it afterwards lets
                // RunOnce on a later form create a new one.
                if (!(Module1.frmLogging == null))
                {
                    Module1.frmLogging.Close();
                    Module1.frmLogging = null;
                }

                Module1.reg.SaveSettingD("FileManager", "Height", Height);
                Module1.reg.SaveSettingD("FileManager", "Width", Width);
            }
            catch (Exception e)
            {
                GEHandlerModule.GEHandler(e);
            }
        }

        /// <summary>
        /// Double-click opens only while Open is enabled, so it follows the same per-type rules as
        /// the button.
        /// </summary>
        private void ListView1_DoubleClick(object sender, EventArgs e)
        {
            try
            {
                if (cmdOpen.Enabled)
                {
                    cmdOpenClickWithHandler();
                }
            }
            catch (Exception caughtExc)
            {
                GEHandlerModule.GEHandler(caughtExc);
            }
        }

        /// <summary>
        /// Sets only the Open button and menu item for the selected file; Delete is not touched.
        /// Open is on for .amw, .ZenraraP and .ZenraraOutput when a row is selected and its note is
        /// not the invalid-format text, and it is off for every other extension. Example: a
        /// selected "x.amw" with an empty note enables Open, while "x.ami" disables it whatever its
        /// note says.
        /// </summary>
        private void EnableControls(string Extension, string SNote)
        {
            bool blnEdititable = true;

            blnEdititable = !string.Equals(SNote, Xr("470_Invalid format"), StringComparison.OrdinalIgnoreCase);

            blnEdititable = blnEdititable && !IsNoneSelectedInListView();

            if (string.Equals(Extension, "amw", StringComparison.OrdinalIgnoreCase) ||
                string.Equals(Extension, "ZenraraP", StringComparison.OrdinalIgnoreCase) ||
                string.Equals(Extension, "ZenraraOutput", StringComparison.OrdinalIgnoreCase)
                )
            {
                cmdOpen.Enabled = blnEdititable;
                mnuViewOpen.Enabled = blnEdititable;
            }
            else if (
                string.Equals(Extension, "amo", StringComparison.OrdinalIgnoreCase) || // Classic
                string.Equals(Extension, "amp", StringComparison.OrdinalIgnoreCase) ||
                string.Equals(Extension, "ami", StringComparison.OrdinalIgnoreCase) ||
                string.Equals(Extension, "amj", StringComparison.OrdinalIgnoreCase) ||
                string.Equals(Extension, "amd", StringComparison.OrdinalIgnoreCase) ||
                string.Equals(Extension, "zenraratnp", StringComparison.OrdinalIgnoreCase) ||
                string.Equals(Extension, "ZenraraBasic", StringComparison.OrdinalIgnoreCase) ||
                string.Equals(Extension, "zenraratn", StringComparison.OrdinalIgnoreCase) ||
                string.Equals(Extension, "ZenraraRecode", StringComparison.OrdinalIgnoreCase)
                )
            {
                cmdOpen.Enabled = false;
                mnuViewOpen.Enabled = false;
            }
            else
            { //file was discovered, but unreadable
                cmdOpen.Enabled = false;
                mnuViewOpen.Enabled = false;
            }
        }

        /// <summary>
        /// Moves the keyboard focus to the list and ignores any exception, so callers need no
        /// handler of their own.
        /// </summary>
        private void focus()
        {
            try
            {
                ListView1.Focus();
            }
            catch (Exception e)
            {
                // Probably a System.NullReferenceException.
            }
        }

        /// <summary>
        /// Sends the Popup event down the same path as a click, so it runs the delete as well.
        /// </summary>
        public void mnuDelete_Popup(object eventSender, EventArgs eventArgs)
        {
            mnuDelete_Click(eventSender, eventArgs);
        }
        /// <summary>
        /// Runs the button handler with cmdDelete as sender, so the menu and the button share one
        /// code path.
        /// </summary>
        public void mnuDelete_Click(object eventSender, EventArgs eventArgs)
        {
            try
            {
                cmdDelete_Click(cmdDelete, new EventArgs());
            }
            catch (Exception e)
            {
                GEHandlerModule.GEHandler(e);
            }
        }

        /// <summary>
        /// Forwards Popup to the click path, as for the other menu items.
        /// </summary>
        public void mnuFolder_Popup(object eventSender, EventArgs eventArgs)
        {
            mnuFolder_Click(eventSender, eventArgs);
        }
        /// <summary>
        /// Shares the folder-browse path with the button.
        /// </summary>
        public void mnuFolder_Click(object eventSender, EventArgs eventArgs)
        {
            try
            {
                cmdFolder_Click(cmdFolder, new EventArgs());
            }
            catch (Exception e)
            {
                GEHandlerModule.GEHandler(e);
            }
        }

        /// <summary>
        /// Prefix passed to HelpHelper by the Contents menu and by key-ups routed through
        /// form_KeyUp, so both use the same help topics.
        /// </summary>
        const string HelpPrefix = "fm-fm-";

        public void mnuHelpContents_Click(object eventSender, EventArgs eventArgs)
        {
            try
            {
                HelpHelper.ShowByControl(this, HelpPrefix);
            }
            catch (Exception e)
            {
                GEHandlerModule.GEHandler(e);
            }
        }

        public void mnuListBackground_Popup(object eventSender, EventArgs eventArgs)
        {
            mnuListBackground_Click(eventSender, eventArgs);
        }
        /// <summary>
        /// Lets the user pick the list background, then gives the description box the same colour
        /// so the two stay alike.
        /// </summary>
        public void mnuListBackground_Click(object eventSender, EventArgs eventArgs)
        {
            try
            {
                ControlBackgroundColor(ListView1, "ListView");
                TextDescribe.BackColor = ListView1.BackColor;
            }
            catch (Exception e)
            {
                GEHandlerModule.GEHandler(e);
            }
        }

        /// <summary>
        /// Opens the colour dialog on the control's current colour, applies whatever colour the
        /// dialog holds afterwards, and saves it as ARGB under "FileManager\" plus CName. The
        /// dialog's result is not checked, so after Cancel the unchanged colour is applied and
        /// saved again. Errors here are swallowed without any message.
        /// </summary>
        private void ControlBackgroundColor(System.Windows.Forms.Control C, string CName)
        {
            try
            {

                ColorDialog1.Color = C.BackColor;
                ColorDialog1.ShowDialog();
                C.BackColor = ColorDialog1.Color;
                Module1.reg.SaveSettingD("FileManager\\" + CName, "BackColor", ColorDialog1.Color.ToArgb());
            }
            catch (Exception e)
            {
            }
        }

        public void mnuListFont_Popup(object eventSender, EventArgs eventArgs)
        {
            mnuListFont_Click(eventSender, eventArgs);
        }
        /// <summary>
        /// Lib_FontDialog.SetFont picks the list font and stores it under "FileManager\ListView";
        /// the font is then copied to the description box, which Load also reads from that same
        /// key.
        /// </summary>
        public void mnuListFont_Click(object eventSender, EventArgs eventArgs)
        {
            try
            {
                int BC;

                Lib_FontDialog.SetFont(ListView1, FontDialog1, "FileManager\\ListView", Module1.reg);
                BC = TextDescribe.BackColor.ToArgb();
                Lib_FontDialog.CopyFont(ListView1, TextDescribe);
            }
            catch (Exception e)
            {
                GEHandlerModule.GEHandler(e);
            }
        }

        /// <summary>
        /// Forwards Popup to the refresh path.
        /// </summary>
        public void mnuRefresh_Popup(object eventSender, EventArgs eventArgs)
        {
            mnuRefresh_Click(eventSender, eventArgs);
        }
        /// <summary>
        /// Shares the refresh path with the button; the menu item also carries the F5 shortcut.
        /// </summary>
        public void mnuRefresh_Click(object eventSender, EventArgs eventArgs)
        {
            try
            {
                cmdRefresh_Click(cmdRefresh, new EventArgs());
            }
            catch (Exception e)
            {
                GEHandlerModule.GEHandler(e);
            }
        }

        /// <summary>
        /// Forwards Popup to the View/Open path.
        /// </summary>
        public void mnuViewOpen_Popup(object eventSender, EventArgs eventArgs)
        {
            mnuViewOpen_Click(eventSender, eventArgs);
        }
        /// <summary>
        /// Shares the open path with the button.
        /// </summary>
        public void mnuViewOpen_Click(object eventSender, EventArgs eventArgs)
        {
            try
            {
                cmdOpen_Click(cmdOpen, new EventArgs());
            }
            catch (Exception e)
            {
                GEHandlerModule.GEHandler(e);
            }
        }

        public void mnuAbout_Popup(object eventSender, EventArgs eventArgs)
        {
            mnuAbout_Click(eventSender, eventArgs);
        }
        /// <summary>
        /// Creates the About form once, keeps it in Module1, and shows it modally over this form on
        /// every request.
        /// </summary>
        public void mnuAbout_Click(object eventSender, EventArgs eventArgs)
        {
            try
            {
                if (Module1.frmAbout == null)
                {
                    Module1.frmAbout = new Formclass_frmAbout();
                }

                Module1.frmAbout.ShowDialog(this);
            }
            catch (Exception e)
            {
                GEHandlerModule.GEHandler(e);
            }
        }




        /// <summary>
        /// Per-instance guard, so a second Load of the same form skips the setup in RunOnce.
        /// </summary>
        private bool RunOnce_blnBeenHere;
        /// <summary>
        /// Runs Init("DorviRia") and creates the shared logging form if none exists. The guard is
        /// set before Init, so an exception from Init is not retried on a later call.
        /// </summary>
        private void RunOnce()
        {
            if (RunOnce_blnBeenHere)
            {
                return;
            }
            RunOnce_blnBeenHere = true;

            Init("DorviRia");


            if (Module1.frmLogging == null)
            {
                Module1.frmLogging = new ClassLibrary1.Formclass_frmLogging();
            }
        }



        /// <summary>
        /// Changes the process-wide current directory when Path exists, then always copies the
        /// current directory into Module1.ThisDir and the window title, keeping the three equal.
        /// Relative names used elsewhere, such as the .ZenraraP file read on selection, resolve
        /// against this directory. Example: a missing folder leaves ThisDir at the previous current
        /// directory, and the title shows that directory.
        /// </summary>
        public void SetCurDir(string Path)
        {
            if (System.IO.Directory.Exists(Path))
            {
                System.IO.Directory.SetCurrentDirectory(Path);
            }
            Module1.ThisDir = System.IO.Directory.GetCurrentDirectory();
            Text = Xr("434_DorviRia") + " - " + Module1.ThisDir;
        }

        /// <summary>
        /// Sub-item positions, reset by FillListView from SubItems.Count as each row is built; with
        /// Text at 0 they come out as 1 for Type, 2 for Date, 3 for Note and 4 for Size. They stay
        /// at their default of 0 until a first row has been built.
        /// </summary>
        private int Index_Type;
        private int Index_Date;
        private int Index_Note;
        private int Index_Size;

        /// <summary>
        /// Data file path and table name from the latest ReadZenraraP call; cmdOpenClickWithHandler
        /// passes them to the data viewer.
        /// </summary>
        private string ZenraraP_FileName;
        private string ZenraraP_TableName;
        private const int SW_NORMAL = 1;
        private const int SE_ERR_NOASSOC = 31;

        /// <summary>
        /// Sets up a single-select, read-only details view with five columns, in the order
        /// FillListView adds sub-items. The starting width of 50 is replaced once FillListView
        /// sizes each column to its content. HideSelection off keeps the selected row marked while
        /// focus is elsewhere.
        /// </summary>
        private void InitListView()
        {
            ListView1.View = System.Windows.Forms.View.Details;
            ListView1.MultiSelect = false;
            ListView1.LabelEdit = false;
            ListView1.HideSelection = false;
            ListView1.Columns.Clear();
            ListView1.Columns.Add(Xr("471_Name"), 50, System.Windows.Forms.HorizontalAlignment.Left);
            ListView1.Columns.Add(Xr("472_Type"), 50, System.Windows.Forms.HorizontalAlignment.Left);
            ListView1.Columns.Add(Xr("473_Date"), 50, System.Windows.Forms.HorizontalAlignment.Left);
            ListView1.Columns.Add(Xr("474_Notes"), 50, System.Windows.Forms.HorizontalAlignment.Left);
            ListView1.Columns.Add(Xr("475_Size"), 50, System.Windows.Forms.HorizontalAlignment.Left);

            ListView1.FullRowSelect = true;
        }
        /// <summary>
        /// Rebuilds the rows from the files in ThisDir, then selects the first row, focuses the
        /// list, sizes the columns, and turns Open and Delete off if nothing ended up selected.
        /// Each row's note comes from InitialNote; if that leaves it empty, it comes from checks
        /// for the sibling files the type depends on. An exception keeps whatever rows were added
        /// so far, shows a plain message, and skips the selection and sizing steps.
        /// </summary>
        public void FillListView()
        {
            System.Windows.Forms.ListViewItem itmX = null;

            ListView1.Items.Clear();

            string Type = null;
            string SNote = null;
            // BeginUpdate holds back redraws while rows are added; both the error path and the
            // normal end call EndUpdate so drawing resumes.
            ListView1.BeginUpdate();
            try
            {
                string[] FilePath = null;
                // The "*.*" pattern only narrows the search. A file is listed only when XLate
                // knows its extension, so anything else in the folder is hidden rather than shown
                // as unknown.
                FilePath = Directory.GetFiles(Module1.ThisDir, "*.*");
                foreach (var FileName_loopVariable in FilePath)
                {
                    string FileName = FileName_loopVariable;
                    CPathDivide FilePathDivide = new CPathDivide("");

                    if (!string.IsNullOrEmpty(FileName))
                    {
                        FilePathDivide.ReInitialize(FileName);

                        // An empty type name means the extension is not in the XLate table, so the
                        // file gets no row.
                        if (string.IsNullOrWhiteSpace(XLate(FilePathDivide.Extension, true)))
                        {
                            // Become invisible when unrecognized.
                        }
                        else
                        {
                            itmX = new System.Windows.Forms.ListViewItem();
                            itmX.Text = FilePathDivide.NameOnly;

                            Type = XLate(FilePathDivide.Extension, true);
                            // InitialNote covers content checks: the ZenraraP parse, short .amp or
                            // .amo files, and a .ZenraraMatrices file without its .amw. A note it
                            // sets is kept, and the sibling checks below are skipped.
                            SNote = InitialNote(FileName, FilePathDivide.Extension);

                            if (string.IsNullOrEmpty(SNote))
                            {
                                FilePathDivide.ReInitialize(FileName);
                                string NamePath = Path.Combine(Module1.ThisDir, FilePathDivide.NameOnly);
                                // A file is an orphan when the file it belongs to is missing from
                                // ThisDir: .amj, .ZenraraTN and .ZenraraMatrices need a .amw of
                                // the same name, and .ZenraraTNP needs a .amp. Example: "run1.amj"
                                // with no "run1.amw" is marked as an orphan.
                                switch (FilePathDivide.Extension.ToLower())
                                {
                                    case "amj":
                                        if (!Su.File_exists(NamePath + ".amw"))
                                        {
                                            SNote = Xr("476_Orphan");
                                        }
                                        break;

                                    case "zenraratn":
                                        if (!Su.File_exists(NamePath + ".amw"))
                                        {
                                            SNote = Xr("476_Orphan");
                                        }
                                        break;

                                    case "zenraramatrices":
                                        if (!Su.File_exists(NamePath + ".amw"))
                                        {
                                            SNote = Xr("476_Orphan");
                                        }
                                        break;

                                    case "zenraratnp":
                                        if (!Su.File_exists(NamePath + ".amp"))
                                        {
                                            SNote = Xr("476_Orphan");
                                        }
                                        break;

                                    case "amp":
                                    case "amo":
                                        //if .amw is absent, and 1 of .ami/.amj/.amp, put up the warning.
                                        if (!Su.File_exists(NamePath + ".amw"))
                                        { //.amw is absent
                                            // For .amp and .amo, only the absence of all three of
                                            // .amw, .ami and .amj marks an orphan; either .ami or
                                            // .amj alone leaves the note empty.
                                            if (Su.File_exists(NamePath + ".ami"))
                                            {
                                            }
                                            else if (Su.File_exists(NamePath + ".amj"))
                                            {
                                                SNote = "";
                                            }
                                            else
                                            {
                                                SNote = Xr("476_Orphan");
                                            }
                                        }
                                        break;
                                }
                            }

                            itmX.SubItems.Add(Type);
                            // Each position is taken from the count right after its own Add, so
                            // the indices follow the order in which the sub-items are added.
                            Index_Type = itmX.SubItems.Count - 1;

                            // The date is the last write time as text in the current culture's
                            // format.
                            itmX.SubItems.Add(Convert.ToString(File.GetLastWriteTime(FileName)));
                            Index_Date = itmX.SubItems.Count - 1;

                            itmX.SubItems.Add(SNote);
                            Index_Note = itmX.SubItems.Count - 1;

                            // Size in KB: bytes divided by 1024, plus 0.5, then Convert.ToInt32,
                            // which rounds to nearest with ties to even. So 1536 bytes gives 1.5 +
                            // 0.5 = 2.0 and shows 2KB, while 2048 bytes gives 2.5 and rounds to 2.
                            // The text is left-padded with ten spaces and cut to its last ten
                            // characters, so "2KB" becomes seven spaces then "2KB", a fixed-width,
                            // right-aligned field.
                            itmX.SubItems.Add(("          " + (Convert.ToInt32(new System.IO.FileInfo(FileName).Length / 1024d + 0.5) + "KB")).Substring(("          " + (Convert.ToInt32(new System.IO.FileInfo(FileName).Length / 1024d + 0.5) + "KB")).Length - 10));
                            ListView1.Items.Add(itmX);
                        }
                    }
                }

            }
            catch (Exception e)
            {
                // EndUpdate must run here because the early return skips the call at the end.
                ListView1.EndUpdate();
                GEHandlerModule.ShowErrorNonTechnical(e);
                return; //early exit
            }

            // Selecting the first row raises SelectedIndexChanged, which enables the actions and
            // writes that file's description.
            SelectTopItem();

            ///This order puts the focus on the ListView,....
            focus();
            ///... so pressing a key lets one use the up/down arrow keys to select an item in the list.

            int I = 0;
            // Width -1 sizes each of the five columns to its widest entry, and anything over 150
            // pixels is then capped at 150.
            for (I = 0; I <= 4; I++)
            {
                ListView1.Columns[I].Width = -1;
                if (ListView1.Columns[I].Width > 150)
                {
                    ListView1.Columns[I].Width = 150;
                }
            }
            ListView1.EndUpdate();

            // Runs last, so an empty folder, where SelectTopItem found nothing, ends with Open and
            // Delete off.
            DisableSomeButtonsIfListViewEmpty();
        }

        /// <summary>
        /// Does nothing on an empty list.
        /// </summary>
        private void SelectTopItem()
        {
            if (ListView1.Items.Count > 0)
            {
                ListView1.Items[0].Selected = true;
            }
        }

        /// <summary>
        /// Returns a note for a file based on its content or size, or an empty string. A .ZenraraP
        /// file is parsed without display: result 1 (named data file missing) gives the orphan
        /// note, and 2 (unreadable) gives the invalid-format note. A .amp or .amo under 200 bytes
        /// is invalid, a .ZenraraMatrices file with no .amw of the same name beside it is an
        /// orphan, and every other extension gives an empty string.
        /// </summary>
        public string InitialNote(string FileName, string Extension)
        {
            string f2_1_Desc = null;
            f2_1_Desc = "";
            int ReadResult = 0;

            switch (Extension.ToLower())
            {
                case "zenrarap":
                    // This call also overwrites ZenraraP_FileName and ZenraraP_TableName.
                    ReadResult = ReadZenraraP(FileName, false);
                    if (ReadResult == 1)
                    {
                        f2_1_Desc = Xr("476_Orphan");
                    }
                    else if (ReadResult == 2)
                    {
                        f2_1_Desc = Xr("477_Invalid format");
                    }
                    break;

                case "amp":
                case "amo":
                    if (new System.IO.FileInfo(FileName).Length < 200)
                    {
                        f2_1_Desc = Xr("477_Invalid format");
                    }
                    break;

                case "zenraramatrices":
                    ClassLibrary1.CPathDivide divFileName = new ClassLibrary1.CPathDivide(FileName);
                    // The .amw is looked for in the file's own folder; when called from
                    // FillListView, that folder is ThisDir.
                    if (!ClassLibrary1.Su.File_exists(Path.Combine(divFileName.Directory, divFileName.NameOnly + ".amw")))
                    {
                        f2_1_Desc = Xr("476_Orphan");
                    }
                    break;
            }

            return f2_1_Desc;
        }

        /// <summary>
        /// Returns 0 when the file reads without trouble, and 1 when the data file it names is
        /// missing, which is checked only when Display is false. Any failure to open, parse or read
        /// gives 2. With Display true it writes the description into TextDescribe instead. It
        /// clears ZenraraP_FileName and ZenraraP_TableName first, so they hold values only from
        /// the latest read.
        /// </summary>
        private int ReadZenraraP(string PersistentFileName, bool Display)
        {
            int ReadZenraraP = 0;
            // Holds two line breaks, so each paragraph appended with it starts after a blank line.
            string CRLF = "\r\n\r\n";
            string SName = "";
            string SFunction = "";
            string FileName = "";
            int HasDataSpecification;
            string SelectionVariable = "";
            int IsNumeric;
            int NSubSpecs;
            string M = "";
            string D = "";
            ModuleDataSubset.EnumHasMissing HasMissing;
            ModuleDataSubset.EnumHasFit TryResultForThisModel;
            double ResultForThisModel;
            ModuleDataSubset.EnumHasFit TryResultForIndependenceModel;
            double ResultForIndependenceModel;

            int I = 0;
            ZenraraP_FileName = "";
            ZenraraP_TableName = "";

            ReadZenraraP = 0;

            System.IO.StreamReader inFile = null;
            try
            {
                // Encoding.Default is used unless the file starts with a byte-order mark, which
                // the true argument lets the reader detect.
                inFile = new StreamReader(PersistentFileName, Encoding.Default, true);
            }
            catch (Exception e2)
            {
                // A file that cannot be opened gives 2 at once; inFile is still null here, so
                // there is nothing to close.
                ReadZenraraP = 2;
                if (inFile != null)
                {
                    inFile.Close();
                    inFile = null;
                }
                return ReadZenraraP;
            }
            try
            {
                SFunction = Su.StreamReaderInputString(inFile);
                // The first field must parse to 5; any other number gives 2, and text that is not
                // a number throws into the catch, which also gives 2.
                if (double.Parse(SFunction) == 5)
                {
                    FileName = Su.StreamReaderInputString(inFile);
                    ZenraraP_FileName = Su.AbsolutePath(FileName, Module1.ThisDir);
                    // Without display the read stops after the file name, so listing a folder
                    // reads only two fields of each .ZenraraP file.
                    if (!Display)
                    {
                        if (!Su.File_exists(ZenraraP_FileName))
                        {
                            ReadZenraraP = 1;
                        }
                    }
                    else
                    { //only if Display = True

                        // The remaining fields must be read in exactly this order, because each
                        // StreamReaderInput call takes the next field; adding or dropping a read
                        // shifts every value after it.
                        SName = Su.StreamReaderInputString(inFile);
                        ZenraraP_TableName = SName;

                        CPathDivide FileObj = new CPathDivide(FileName);

                        // Flat files get a message that names only the file; other sources also
                        // name the table, with trailing dollar signs removed.
                        if (IsFlatFileExtension(FileObj.Extension))
                        {
                            TextDescribe.Text = XrMacro("478_Statistics calculated from %1.", ZenraraP_FileName);
                        }
                        else
                        {
                            TextDescribe.Text = XrMacro2("479_Statistics from the data table, %1, in the file, %2.", Su.RemoveAnyTrailingDollars(SName), ZenraraP_FileName);
                        }

                        HasDataSpecification = Su.StreamReaderInputInteger(inFile);

                        SelectionVariable = Su.StreamReaderInputString(inFile);

                        IsNumeric = Su.StreamReaderInputInteger(inFile);
                        string StrValue = "";
                        // When IsNumeric is 0 the selection value is read as a number, otherwise
                        // as text; either way it becomes a string for the message.
                        if (IsNumeric == 0)
                        {
                            StrValue = Su.StreamReaderInputDouble(inFile).ToString();
                        }
                        else
                        {
                            StrValue = Su.StreamReaderInputString(inFile);
                        }
                        // The selection sentence is added only when HasDataSpecification is
                        // non-zero, but its fields are read in every case so the reads stay
                        // aligned.
                        if (HasDataSpecification != 0)
                        {
                            AddToDescription(CRLF + XrMacro2("480_Statistics are calculated from cases for which %1 = %2.", SelectionVariable, StrValue));
                        }

                        NSubSpecs = Su.StreamReaderInputInteger(inFile);

                        AddToDescription(CRLF + Xr("481_Statistics are calculated for the following variables:"));
                        // Example: NSubSpecs 3 with names a, b and c appends " a, b, c."; with 0,
                        // the heading stands alone without a closing period.
                        for (I = 1; I <= NSubSpecs; I++)
                        {
                            SName = Su.StreamReaderInputString(inFile);
                            AddToDescription(" " + SName);
                            if (I == NSubSpecs)
                            {
                                AddToDescription(".");
                            }
                            else
                            {
                                AddToDescription(",");
                            }
                        }

                        // These two fields sit between the variable list and the missing-value
                        // flag, and reading them keeps the reads after them aligned.
                        M = Su.StreamReaderInputString(inFile);
                        D = Su.StreamReaderInputString(inFile);

                        HasMissing = (ModuleDataSubset.EnumHasMissing)Su.StreamReaderInputInteger(inFile);
                        TryResultForThisModel = (ModuleDataSubset.EnumHasFit)Su.StreamReaderInputInteger(inFile);
                        ResultForThisModel = Su.StreamReaderInputDouble(inFile);
                        TryResultForIndependenceModel = (ModuleDataSubset.EnumHasFit)Su.StreamReaderInputInteger(inFile);
                        ResultForIndependenceModel = Su.StreamReaderInputDouble(inFile);

                        // Missing-value and fit states other than the ones tested here add nothing
                        // to the text.
                        if (HasMissing == ModuleDataSubset.EnumHasMissing.HM_No)
                        {
                            AddToDescription(CRLF + Xr("482_There are no missing values."));
                        }
                        else if (HasMissing == ModuleDataSubset.EnumHasMissing.HM_Yes)
                        {
                            AddToDescription(CRLF + Xr("483_There are some missing values."));
                        }

                        if (TryResultForThisModel == ModuleDataSubset.EnumHasFit.HF_TriedAndFailed)
                        {
                            AddToDescription("\r\n" + Xr("484_There was a failed attempt to fit the saturated model."));
                        }
                        else if (TryResultForThisModel == ModuleDataSubset.EnumHasFit.HF_TriedAndSucceeded)
                        {
                            AddToDescription("\r\n" + Xr("485_For the saturated model, 'Function of log-likelihood' =") + " " + ResultForThisModel.ToString());
                        }

                        if (TryResultForIndependenceModel == ModuleDataSubset.EnumHasFit.HF_TriedAndFailed)
                        {
                            AddToDescription("\r\n" + Xr("486_There was a failed attempt to fit the independence model."));
                        }
                        else if (TryResultForIndependenceModel == ModuleDataSubset.EnumHasFit.HF_TriedAndSucceeded)
                        {
                            AddToDescription("\r\n" + Xr("487_For the independence model, 'Function of log-likelihood' =") + " " + ResultForIndependenceModel.ToString());
                        }
                    }
                }
                else
                {
                    ReadZenraraP = 2;
                }

                // The normal path closes the reader and returns here; only an exception reaches
                // the close below.
                if (inFile != null)
                {
                    inFile.Close();
                    inFile = null;
                }

                return ReadZenraraP;
            }
            catch (Exception e3)
            {
                ReadZenraraP = 2;
            }
            if (inFile != null)
            {
                inFile.Close();
                inFile = null;
            }

            ReadZenraraP = 2;
            return ReadZenraraP;
        }

        /// <summary>
        /// Appends to the description box; callers set or clear the text first.
        /// </summary>
        private void AddToDescription(string S)
        {
            TextDescribe.Text = TextDescribe.Text + S;
        }

        /// <summary>
        /// True only for dbf, txt, csv, wk1, sav and rds, compared without regard to case; every
        /// other extension, listed or not, gives false.
        /// </summary>
        public bool IsFlatFileExtension(string Extension)
        {
            bool IsFlatFileExtension = false;

            switch (Extension.ToLower())
            {
                case "dbf":
                case "txt":
                case "csv":
                case "wk1":
                case "sav":
                case "rds":
                    IsFlatFileExtension = true;
                    break;

                case "xls":
                case "mdb":
                case "wk3":
                case "wk4":
                case "rdata":
                    IsFlatFileExtension = false;
                    break;

                default:
                    IsFlatFileExtension = false;
                    break;
            }

            return IsFlatFileExtension;
        }

        /// <summary>
        /// Handles a newly selected row. It narrows Open through EnableControls using the row's
        /// extension and note, then replaces the description with text for its type. For .ZenraraP,
        /// the file itself is read with display on, which writes a detailed description and stores
        /// the data file and table that opening will use. Any exception, including the one from
        /// having no selected row, goes to the handler.
        /// </summary>
        private void SelectedIndexChangedSub()
        {
            try
            {
                string SNote = null;
                string PlusExtension = null;
                System.Windows.Forms.ListViewItem itmX = ListView1.SelectedItems[0];
                SNote = itmX.SubItems[Index_Note].Text;

                CPathDivide FileObj = new CPathDivide(DisplayName(itmX));

                EnableControls(FileObj.Extension, SNote);

                TextDescribe.Text = "";
                // The name plus a dot, for example "model1.", so messages can append an extension
                // such as "amw" to name a sibling file.
                PlusExtension = itmX.Text + ".";


                switch (XLate(itmX.SubItems[Index_Type].Text, false).ToLower())
                {
                    case "ami":
                        TextDescribe.Text = Xr("461_An Zenrara Text input file (Zenrara 3.6).");
                        break;

                    case "amj":
                        TextDescribe.Text = XrMacro("462_An Zenrara 3.6 temporary file. It can be re-created by running Zenrara Graphics 3.6 with %1amw as input.", PlusExtension);
                        break;

                    case "amd":
                        TextDescribe.Text = Xr("463_A Data file in Zenrara 3.6 format.");
                        break;

                    case "amp":
                        TextDescribe.Text = Xr("464_Graphics output.");
                        break;

                    case "amo":
                        TextDescribe.Text = Xr("465_A Text Output file (Zenrara 4).");
                        break;

                    case "zenraraoutput":
                        TextDescribe.Text = Xr("498_A Text Output file.");
                        break;

                    case "amw":
                        TextDescribe.Text = Xr("466_A path diagram file.");
                        break;

                    case "zenrarabasic":
                        TextDescribe.Text = Xr("467_An Zenrara Basic program.");
                        break;

                    case "zenrarap":
                        // The name is relative, for example "model1.ZenraraP", so it is found
                        // through the current directory that SetCurDir keeps on ThisDir.
                        ReadZenraraP(PlusExtension + "ZenraraP", true);
                        break;

                    case "zenraratn":
                        TextDescribe.Text = XrMacro("468_Thumbnail image of the path diagram in the first group of %1amw", PlusExtension);
                        break;

                    case "zenraratnp":
                        TextDescribe.Text = XrMacro("970_Thumbnail image for the title when %1amp is displayed in the Table Viewer", PlusExtension);
                        break;

                    case "zenraramatrices":
                        TextDescribe.Text = XrMacro("469_Matrix representation for the model specified in %1amw", PlusExtension);
                        break;
                    case "zenrararecode":
                        TextDescribe.Text = Xr("12072_Data recoding rules.");
                        break;

                }

                // Focus returns to the list so the arrow keys keep moving the selection.
                focus();
            }
            catch (Exception e)
            {
                GEHandlerModule.GEHandler(e);
            }
        }

        /// <summary>
        /// Enter and space open the selected file when Open is enabled. Either key is marked
        /// handled even when Open is off, so the list does not process it further.
        /// </summary>
        private void ListView1_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            try
            {
                if (e.KeyChar == '\r' || e.KeyChar == ' ')
                {
                    if (cmdOpen.Enabled)
                    {
                        cmdOpen_Click(cmdOpen, new EventArgs());
                    }
                    e.Handled = true;
                }
            }
            catch (Exception caughtExc)
            {
                GEHandlerModule.GEHandler(caughtExc);
            }
        }

        const int N13 = 13;

        private int ListView1_ColumnClick_PreviousColumn = -1;
        private bool ListView1_ColumnClick_SortBackwards = false;

        /// <summary>
        /// Clicking the same column again flips the direction, and a different column starts in
        /// forward order. Example: Date, Date, Name sorts by date forward, then by date reversed,
        /// then by name forward. The Date column gets the xDate mode and every other column gets
        /// xString.
        /// </summary>
        private void ListView1_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
        {
            try
            {
                if (e.Column == ListView1_ColumnClick_PreviousColumn)
                {
                    ListView1_ColumnClick_SortBackwards = !ListView1_ColumnClick_SortBackwards;
                }
                else
                {
                    ListView1_ColumnClick_SortBackwards = false;
                }
                ListViewItemComparer.DataType DT;
                if (e.Column == Index_Date)
                {
                    DT = ListViewItemComparer.DataType.xDate;
                }
                else
                {
                    DT = ListViewItemComparer.DataType.xString;
                }
                ListViewItemComparer Comparer = new ListViewItemComparer(e.Column, DT, ListView1_ColumnClick_SortBackwards);

                // Recorded before sorting so the next click can tell whether the same column was
                // clicked again.
                ListView1_ColumnClick_PreviousColumn = e.Column;
                ListView1.ListViewItemSorter = Comparer;
                ListView1.Sort();
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// Returns the form's single ToolTip component.
        /// </summary>
        public ToolTip GetTooltipProvider()
        {
            return ToolTip1;
        }

        /// <summary>
        /// KeyPreview is on, so key-ups from any control reach this handler first and are passed to
        /// HelpHelper with the help prefix.
        /// </summary>
        private void form_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            HelpHelper.KeyUpHelpGEHandler(this, HelpPrefix, e);
        }

        /// <summary>
        /// With no row selected, both actions go off; with one, they go on and
        /// SelectedIndexChangedSub then narrows Open by file type. Other counts leave the controls
        /// unchanged. Moving to another row usually raises this event twice, first with no
        /// selection and then with the new row, so the description is rebuilt once per change.
        /// </summary>
        private void ListView1_SelectedIndexChanged(object sender, EventArgs e)
        {
            switch (ListView1.SelectedItems.Count)
            {
                case 0:
                    cmdOpen.Enabled = false;
                    mnuViewOpen.Enabled = false;
                    cmdDelete.Enabled = false;
                    mnuDelete.Enabled = false;
                    break;
                case 1:
                    cmdOpen.Enabled = true;
                    mnuViewOpen.Enabled = true;
                    cmdDelete.Enabled = true;
                    mnuDelete.Enabled = true;
                    SelectedIndexChangedSub();
                    break;
            }
        }

        /// <summary>
        /// Any focus on the read-only box, by click or Tab, selects its whole text.
        /// </summary>
        private void TextDescribe_GotFocus(object sender, EventArgs e)
        {
            TextDescribe.SelectAll();
        }

        #endregion
    }
}
