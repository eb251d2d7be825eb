/*
 * Lets the user copy chosen properties of the currently selected diagram element, qq[FormerlyHO],
 * into the running defaults for this path diagram and/or into .amt template files. Init sets which
 * property checkboxes are on for the element's type and builds the target list. In that list item
 * 0 is this diagram and item n maps to colTemplateFileNames[n-1], so the two must always change
 * together. On OK each checked template goes through the same steps: all its lines are read into
 * colLinesInFile, matching key lines are edited in memory, the file is backed up to .AmtBackup and
 * then rewritten whole as Unicode text.
 */
using System;
using System.Collections.Specialized;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using ClassLibrary1;
using Microsoft.VisualBasic;
using static Zenrara.Pd;
using static Zenrara.ADRAW;
using static Zenrara.CPublicVariables;
using static ClassLibrary1.GEHandlerModule;
using static ClassLibrary1.GetPaths;
using static ClassLibrary1.FileHelper;
using static ClassLibrary1.Lib_Recycle;
using static ClassLibrary1.Rr;
using static ClassLibrary1.Su;
using static Zenrara.Module1d;
using static Zenrara.MformCode;

namespace Zenrara
{
    /// <summary>
    /// Implements IZenraraForm; GetTooltipProvider hands out ToolTip1 for that interface.
    /// </summary>
    internal class Formclass_frmObjectDefaults : Form, IZenraraForm
    {

        /// <summary>
        /// Only builds the controls and wires their events; checkbox states and the target list
        /// stay empty until Init runs.
        /// </summary>
        public Formclass_frmObjectDefaults()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool Disposing)
        {
            if (Disposing)
            {
                if (components is not null)
                {
                    components.Dispose();
                }
            }

            base.Dispose(Disposing);
        }

        public ToolTip ToolTip1;
        public Button cmdOtherTemplates;
        public CheckBox chkColors;
        public CheckBox chkPenWidth;
        public CheckBox chkNameFont;
        public CheckBox chkParameterFont;
        public CheckBox chkParameterOrientation;
        public CheckBox chkVisibility;
        public CheckBox chkTitleFont;
        /// <summary>
        /// Target list: item 0 is the current path diagram, and every later item is a template
        /// whose file path sits at one index lower in colTemplateFileNames.
        /// </summary>
        public CheckedListBox List1;
        public Button cmdCancel;
        public Button cmdOK;
        public Label Label2;
        public Label Label1;
        internal FolderBrowserDialog FolderBrowserDialog1;
        /// <summary>
        /// Hosts List1 with one pixel of padding, so the panel's back color shows as a thin border
        /// that the focus handlers recolor.
        /// </summary>
        internal Panel Panel1;
        public CheckBox chkAllGroups;
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Creates and lays out every control, makes cmdOK and cmdCancel the Accept and Cancel
        /// buttons, and attaches the event handlers only after ResumeLayout.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(
                typeof(Formclass_frmObjectDefaults));
            ToolTip1 = new ToolTip(components);
            cmdOtherTemplates = new Button();
            chkColors = new CheckBox();
            chkPenWidth = new CheckBox();
            chkNameFont = new CheckBox();
            chkParameterFont = new CheckBox();
            chkParameterOrientation = new CheckBox();
            chkVisibility = new CheckBox();
            chkTitleFont = new CheckBox();
            List1 = new CheckedListBox();
            cmdCancel = new Button();
            cmdOK = new Button();
            Label2 = new Label();
            Label1 = new Label();
            FolderBrowserDialog1 = new FolderBrowserDialog();
            chkAllGroups = new CheckBox();
            Panel1 = new Panel();
            Panel1.SuspendLayout();
            SuspendLayout();
            cmdOtherTemplates.BackColor = System.Drawing.SystemColors.Control;
            cmdOtherTemplates.Cursor = Cursors.Default;
            cmdOtherTemplates.Font = new Font("Arial", 8.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,
                                              0);
            cmdOtherTemplates.ForeColor = System.Drawing.SystemColors.ControlText;
            cmdOtherTemplates.Location = new Point(8, 336);
            cmdOtherTemplates.Name = "cmdOtherTemplates";
            cmdOtherTemplates.RightToLeft = System.Windows.Forms.RightToLeft.No;
            cmdOtherTemplates.Size = new Size(73, 25);
            cmdOtherTemplates.TabIndex = 12;
            cmdOtherTemplates.Tag = "/3510/3510/Browse for templates";
            cmdOtherTemplates.Text = "&Browse";
            ToolTip1.SetToolTip(cmdOtherTemplates, "Browse for templates");
            cmdOtherTemplates.UseVisualStyleBackColor = false;
            chkColors.BackColor = System.Drawing.SystemColors.Control;
            chkColors.Cursor = Cursors.Default;
            chkColors.Font = new Font("Arial", 8.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            chkColors.ForeColor = System.Drawing.SystemColors.ControlText;
            chkColors.Location = new Point(24, 34);
            chkColors.Name = "chkColors";
            chkColors.RightToLeft = System.Windows.Forms.RightToLeft.No;
            chkColors.Size = new Size(241, 17);
            chkColors.TabIndex = 1;
            chkColors.Tag = "/3501/3501/";
            chkColors.Text = "&Colors";
            chkColors.UseVisualStyleBackColor = false;
            chkPenWidth.BackColor = System.Drawing.SystemColors.Control;
            chkPenWidth.Cursor = Cursors.Default;
            chkPenWidth.Font = new Font("Arial", 8.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            chkPenWidth.ForeColor = System.Drawing.SystemColors.ControlText;
            chkPenWidth.Location = new Point(24, 54);
            chkPenWidth.Name = "chkPenWidth";
            chkPenWidth.RightToLeft = System.Windows.Forms.RightToLeft.No;
            chkPenWidth.Size = new Size(241, 17);
            chkPenWidth.TabIndex = 2;
            chkPenWidth.Tag = "/3502/3502/";
            chkPenWidth.Text = "Pen &width";
            chkPenWidth.UseVisualStyleBackColor = false;
            chkNameFont.BackColor = System.Drawing.SystemColors.Control;
            chkNameFont.Cursor = Cursors.Default;
            chkNameFont.Font = new Font("Arial", 8.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            chkNameFont.ForeColor = System.Drawing.SystemColors.ControlText;
            chkNameFont.Location = new Point(24, 74);
            chkNameFont.Name = "chkNameFont";
            chkNameFont.RightToLeft = System.Windows.Forms.RightToLeft.No;
            chkNameFont.Size = new Size(241, 17);
            chkNameFont.TabIndex = 3;
            chkNameFont.Tag = "/3504/3504/";
            chkNameFont.Text = "Variable &name font";
            chkNameFont.UseVisualStyleBackColor = false;
            chkParameterFont.BackColor = System.Drawing.SystemColors.Control;
            chkParameterFont.Cursor = Cursors.Default;
            chkParameterFont.Font = new Font("Arial", 8.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,
                                             0);
            chkParameterFont.ForeColor = System.Drawing.SystemColors.ControlText;
            chkParameterFont.Location = new Point(24, 114);
            chkParameterFont.Name = "chkParameterFont";
            chkParameterFont.RightToLeft = System.Windows.Forms.RightToLeft.No;
            chkParameterFont.Size = new Size(241, 17);
            chkParameterFont.TabIndex = 5;
            chkParameterFont.Tag = "/3506/3506/";
            chkParameterFont.Text = "&Parameter font";
            chkParameterFont.UseVisualStyleBackColor = false;
            chkParameterOrientation.BackColor = System.Drawing.SystemColors.Control;
            chkParameterOrientation.Cursor = Cursors.Default;
            chkParameterOrientation.Font = new Font("Arial", 8.0f, System.Drawing.FontStyle.Regular,
                                                    System.Drawing.GraphicsUnit.Point, 0);
            chkParameterOrientation.ForeColor = System.Drawing.SystemColors.ControlText;
            chkParameterOrientation.Location = new Point(24, 134);
            chkParameterOrientation.Name = "chkParameterOrientation";
            chkParameterOrientation.RightToLeft = System.Windows.Forms.RightToLeft.No;
            chkParameterOrientation.Size = new Size(241, 17);
            chkParameterOrientation.TabIndex = 6;
            chkParameterOrientation.Tag = "/3507/3507/";
            chkParameterOrientation.Text = "Parameter &orientation";
            chkParameterOrientation.UseVisualStyleBackColor = false;
            chkVisibility.BackColor = System.Drawing.SystemColors.Control;
            chkVisibility.Cursor = Cursors.Default;
            chkVisibility.Font = new Font("Arial", 8.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,
                                          0);
            chkVisibility.ForeColor = System.Drawing.SystemColors.ControlText;
            chkVisibility.Location = new Point(24, 154);
            chkVisibility.Name = "chkVisibility";
            chkVisibility.RightToLeft = System.Windows.Forms.RightToLeft.No;
            chkVisibility.Size = new Size(241, 17);
            chkVisibility.TabIndex = 7;
            chkVisibility.Tag = "/3508/3508/";
            chkVisibility.Text = "&Visibility";
            chkVisibility.UseVisualStyleBackColor = false;
            chkTitleFont.BackColor = System.Drawing.SystemColors.Control;
            chkTitleFont.Cursor = Cursors.Default;
            chkTitleFont.Font = new Font("Arial", 8.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            chkTitleFont.ForeColor = System.Drawing.SystemColors.ControlText;
            chkTitleFont.Location = new Point(24, 94);
            chkTitleFont.Name = "chkTitleFont";
            chkTitleFont.RightToLeft = System.Windows.Forms.RightToLeft.No;
            chkTitleFont.Size = new Size(241, 17);
            chkTitleFont.TabIndex = 4;
            chkTitleFont.Tag = "/3505/3505/";
            chkTitleFont.Text = "&Title font";
            chkTitleFont.UseVisualStyleBackColor = false;
            List1.BackColor = System.Drawing.SystemColors.Window;
            List1.BorderStyle = BorderStyle.FixedSingle;
            List1.Cursor = Cursors.Default;
            List1.Dock = DockStyle.Fill;
            List1.Font = new Font("Arial", 8.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            List1.ForeColor = System.Drawing.SystemColors.WindowText;
            List1.IntegralHeight = false;
            List1.Location = new Point(1, 1);
            List1.Name = "List1";
            List1.RightToLeft = System.Windows.Forms.RightToLeft.No;
            List1.Size = new Size(247, 62);
            List1.TabIndex = 11;
            List1.Tag = "/3509/3509/";
            cmdCancel.BackColor = System.Drawing.SystemColors.Control;
            cmdCancel.Cursor = Cursors.Default;
            cmdCancel.DialogResult = DialogResult.Cancel;
            cmdCancel.Font = new Font("Arial", 8.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText;
            cmdCancel.Location = new Point(184, 336);
            cmdCancel.Name = "cmdCancel";
            cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No;
            cmdCancel.Size = new Size(73, 25);
            cmdCancel.TabIndex = 14;
            cmdCancel.Tag = "/0/3108/";
            cmdCancel.Text = "Cancel";
            cmdCancel.UseVisualStyleBackColor = false;
            cmdOK.BackColor = System.Drawing.SystemColors.Control;
            cmdOK.Cursor = Cursors.Default;
            cmdOK.Font = new Font("Arial", 8.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            cmdOK.ForeColor = System.Drawing.SystemColors.ControlText;
            cmdOK.Location = new Point(96, 336);
            cmdOK.Name = "cmdOK";
            cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No;
            cmdOK.Size = new Size(73, 25);
            cmdOK.TabIndex = 13;
            cmdOK.Tag = "/0/3107/";
            cmdOK.Text = "OK";
            cmdOK.UseVisualStyleBackColor = false;
            Label2.BackColor = System.Drawing.SystemColors.Control;
            Label2.Cursor = Cursors.Default;
            Label2.Font = new Font("Arial", 8.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            Label2.ForeColor = System.Drawing.SystemColors.ControlText;
            Label2.Location = new Point(8, 216);
            Label2.Name = "Label2";
            Label2.RightToLeft = System.Windows.Forms.RightToLeft.No;
            Label2.Size = new Size(249, 17);
            Label2.TabIndex = 9;
            Label2.Tag = "//3509/";
            Label2.Text = "&Set default properties in...";
            Label1.BackColor = System.Drawing.SystemColors.Control;
            Label1.Cursor = Cursors.Default;
            Label1.Font = new Font("Arial", 8.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            Label1.ForeColor = System.Drawing.SystemColors.ControlText;
            Label1.Location = new Point(8, 8);
            Label1.Name = "Label1";
            Label1.RightToLeft = System.Windows.Forms.RightToLeft.No;
            Label1.Size = new Size(265, 17);
            Label1.TabIndex = 0;
            Label1.Tag = "//3511/";
            Label1.Text = "Set defaults for these properties";
            chkAllGroups.BackColor = System.Drawing.SystemColors.Control;
            chkAllGroups.Cursor = Cursors.Default;
            chkAllGroups.Font = new Font("Arial", 8.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            chkAllGroups.ForeColor = System.Drawing.SystemColors.ControlText;
            chkAllGroups.Location = new Point(24, 174);
            chkAllGroups.Name = "chkAllGroups";
            chkAllGroups.RightToLeft = System.Windows.Forms.RightToLeft.No;
            chkAllGroups.Size = new Size(241, 17);
            chkAllGroups.TabIndex = 8;
            chkAllGroups.Tag = "/3512/3512/";
            chkAllGroups.Text = "&All groups";
            chkAllGroups.UseVisualStyleBackColor = false;
            Panel1.BackColor = System.Drawing.SystemColors.Control;
            Panel1.Controls.Add(List1);
            Panel1.Location = new Point(8, 232);
            Panel1.Name = "Panel1";
            Panel1.Padding = new Padding(1, 1, 1, 1);
            Panel1.Size = new Size(249, 64);
            Panel1.TabIndex = 10;
            AcceptButton = cmdOK;
            AutoScaleBaseSize = new Size(5, 13);
            BackColor = System.Drawing.SystemColors.Control;
            CancelButton = cmdCancel;
            ClientSize = new Size(264, 371);
            Controls.Add(Panel1);
            Controls.Add(chkAllGroups);
            Controls.Add(cmdOtherTemplates);
            Controls.Add(chkColors);
            Controls.Add(chkPenWidth);
            Controls.Add(chkNameFont);
            Controls.Add(chkParameterFont);
            Controls.Add(chkParameterOrientation);
            Controls.Add(chkVisibility);
            Controls.Add(chkTitleFont);
            Controls.Add(cmdCancel);
            Controls.Add(cmdOK);
            Controls.Add(Label2);
            Controls.Add(Label1);
            Cursor = Cursors.Default;
            Font = new Font("Arial", 8.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            HelpButton = true;
            Icon = (Icon)resources.GetObject("$this.Icon");
            KeyPreview = true;
            Location = new Point(3, 22);
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "formclass_frmObjectDefaults";
            RightToLeft = System.Windows.Forms.RightToLeft.No;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Tag = "/3500";
            Text = "Set Default Object Properties";
            Panel1.ResumeLayout(false);
            ResumeLayout(false);

            cmdCancel.Click += CmdCancel_Click;
            cmdOK.Click += CmdOK_Click;
            cmdOtherTemplates.Click += CmdOtherTemplates_Click;
            Load += Formclass_frmObjectDefaults_Load;
            KeyUp += Form_KeyUp;
            List1.GotFocus += List1_GotFocus;
            List1.LostFocus += List1_LostFocus;
        }

        /// <summary>
        /// Hides rather than closes, so the form instance, its list and its checkbox states stay
        /// alive for the next showing.
        /// </summary>
        private void CmdCancel_Click(object eventSender, EventArgs eventArgs)
        {
            try
            {
                Hide();
            }
            catch (Exception ex)
            {
                GEHandler(ex);
            }
        }

        /// <summary>
        /// Copies each checked property group from th into the shared default variables that new
        /// objects in this diagram draw on. Nothing is written to disk here.
        /// </summary>
        private void SetDefaultsForThisPathDiagram(PDElement th)
        {
            // Set defaults for this path diagram.
            PDElementType ObjectType = th.o_type;

            if (chkColors.CheckState==CheckState.Checked)
            {
                // Fill colors are taken only from ellipses and rectangles.
                if (ObjectType==PDElementType.o_type_ellipse | ObjectType==PDElementType.o_type_rect)
                {
                    ObjectFillColor = th.FillColor;
                    ObjectFillColor2 = th.FillColor2;
                }

                // Name color also applies to titles, unlike the fill colors above.
                if (ObjectType==PDElementType.o_type_ellipse | ObjectType==PDElementType.o_type_rect | ObjectType == PDElementType.o_type_title)
                    ObjectNameColor = th.NameColor;

                // Border and parameter colors apply to every type except titles.
                if (ObjectType!=PDElementType.o_type_title)
                {
                    ObjectBorderColor = th.BorderColor;
                    ObjectBorderColor2=th.BorderColor2;
                    ObjectParameterColor = th.ParameterColor;
                }
            }

            if (chkPenWidth.CheckState==CheckState.Checked)
                ObjectPenwidth = th.PenWidth;

            if (chkTitleFont.CheckState==CheckState.Checked)
            {
                // Title font and variable-name font both read th's NameFont values.
                // EnableCheckBoxes enables chkTitleFont only for titles and chkNameFont only for
                // rectangles and ellipses, so at most one of these two blocks runs for a given
                // element.
                default_tp_fontsize = th.NameFontSize;
                default_tp_fontbold = th.NameFontBold;
                default_tp_fontitalic = th.NameFontItalic;
            }

            if (chkNameFont.CheckState==CheckState.Checked)
            {
                default_vp_fontsize = th.NameFontSize;
                default_vp_fontbold = th.NameFontBold;
                default_vp_fontitalic = th.NameFontItalic;
            }

            if (chkParameterFont.CheckState==CheckState.Checked)
            {
                default_pp_fontsize = th.ParameterFontSize;
                default_pp_fontbold = th.ParameterFontBold;
                default_pp_fontitalic = th.ParameterFontItalic;
            }

            if (chkParameterOrientation.CheckState==CheckState.Checked)
            {
                Default_ParameterOrientation = th.ParameterOrientation;
            }

            if (chkVisibility.CheckState==CheckState.Checked)
            {
                ObjectInvisiblePicture = th.InvisiblePicture;
                ObjectInvisibleName = th.InvisibleName;
                ObjectInvisibleParameters = th.InvisibleParameters;
            }

            if (chkAllGroups.CheckState==CheckState.Checked)
                ObjectAllGroupsChecked = th.Value_Allgroups;
        }

        /// <summary>
        /// Resets the checkboxes for the selected element's type and then rebuilds the target list
        /// from scratch, discarding any earlier selections or browsed folders.
        /// </summary>
        public void Init()
        {
            EnableCheckBoxes();
            MakeTemplateList();
        }

        /// <summary>
        /// Recreates colTemplateFileNames together with the list so their index offset of one
        /// starts fresh. Item 0, the current diagram, starts checked.
        /// </summary>
        private void MakeTemplateList()
        {
            List1.Items.Clear();
            colTemplateFileNames = new StringCollection();
            List1.Items.Add(Xr("427_This path diagram"));
            List1.SetItemChecked(0, true);
            AppendTemplatesFromDirectory(Templates());
        }

        /// <summary>
        /// Path must already end with a separator, because file names are joined to it directly.
        /// The VB Dir function keeps its enumeration state between calls: the first call sets the
        /// pattern and each argument-less Dir() returns the next match, so no other Dir call may
        /// happen inside this loop.
        /// </summary>
        private void AppendTemplatesFromDirectory(string Path)
        {
            // Appends all .amt files from a directory path to the list.
            var PD = new CPathDivide("");
            string DirInfo = FileSystem.Dir(Path + "*.*", FileAttribute.Normal);

            while (!string.IsNullOrEmpty(DirInfo))
            {
                string File = Path + DirInfo;
                // Skips directories, so only plain files are checked for the .amt extension.
                if ((FileSystem.GetAttr(File) & FileAttribute.Directory)==0)
                {
                    // This is a file, not a directory.
                    PD.ReInitialize(File);
                    string Extension = PD.Extension;
                    if (string.Equals(Extension, "amt", StringComparison.OrdinalIgnoreCase))
                    {
                        // Templates from the default template folder show their bare name. Those
                        // from a browsed folder are prefixed with their directory, so same-named
                        // templates in different folders stay distinct for OnList.
                        string Name = string.Equals(Path, Templates(), StringComparison.OrdinalIgnoreCase)
                                          ? PD.NameOnly
                                          : PD.Directory + "\\" + PD.NameOnly;
                        string Item = Name + " " + Xr("428_template");
                        // The duplicate check is case-insensitive on the display text, so browsing
                        // the same folder twice adds nothing new.
                        if (!OnList(Item))
                        {
                            // The most recently used template goes to index 1, right under "this
                            // path diagram", and starts checked. Its path goes to the front of
                            // colTemplateFileNames to keep the offset. Example: list [This, A, B]
                            // with files [a, b]; finding recent R gives [This, R, A, B] with files
                            // [r, a, b].
                            if (string.Equals(File, gMostRecentTemplate, StringComparison.OrdinalIgnoreCase))
                            {
                                List1.Items.Insert(1, Item);
                                List1.SetItemChecked(1, true);
                                if (colTemplateFileNames.Count==0)
                                {
                                    colTemplateFileNames.Add(File);
                                }
                                else
                                {
                                    colTemplateFileNames.Insert(0, File);
                                }
                            }
                            else
                            {
                                // Other templates are appended at the end of both collections,
                                // keeping list index n paired with file index n-1.
                                List1.Items.Add(Item);
                                colTemplateFileNames.Add(File);
                            }
                        }
                    }
                }

                DirInfo = FileSystem.Dir();
            }
        }

        /// <summary>
        /// Linear, case-insensitive scan of List1's display strings; it returns false when the list
        /// is empty.
        /// </summary>
        private bool OnList(string S)
        {
            // Returns true if the string is on the list.
            for (int I = 0, loopTo = List1.Items.Count - 1; I <= loopTo; I++)
            {
                if (string.Equals(List1.Items[I].ToString(), S, StringComparison.OrdinalIgnoreCase)) 
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Throws if FormerlyHO is not a valid index into qq, since it is read here without the
        /// check that CmdOK_Click makes.
        /// </summary>
        private void EnableCheckBoxes()
        {
            PDElementType ObjectType = qq[FormerlyHO].o_type;

            // First unchecks and disables every checkbox placed directly on the form. Each box
            // enabled below is therefore also checked, and the others stay unchecked, which limits
            // both copy paths to properties that fit the element type.
            foreach (Control Ctl in Controls)
            {
                if (Ctl is CheckBox CBox)
                {
                    CBox.Checked = false;
                    CBox.Enabled = false;
                }
            }

            // Colors and visibility apply to every element type.
            chkColors.CheckState = CheckState.Checked;
            chkColors.Enabled = true;

            chkVisibility.CheckState = CheckState.Checked;
            chkVisibility.Enabled = true;

            if (ObjectType!=PDElementType.o_type_title)
            {
                chkPenWidth.CheckState = CheckState.Checked;
                chkPenWidth.Enabled = true;
                chkParameterFont.CheckState = CheckState.Checked;
                chkParameterFont.Enabled = true;
                chkParameterOrientation.CheckState = CheckState.Checked;
                chkParameterOrientation.Enabled = true;
            }

            if (ObjectType==PDElementType.o_type_title)
            {
                chkTitleFont.CheckState = CheckState.Checked;
                chkTitleFont.Enabled = true;
            }

            if (ObjectType!=PDElementType.o_type_title)
            {
                // "All groups" is offered only for non-title elements, and only when the graphics
                // have more than one group and DistinctCheck on the interface properties form is
                // unchecked.
                if (dbGraphics.ngroups>1 && InterfacePropertiesForm.DistinctCheck.CheckState==CheckState.Unchecked)
                {
                    chkAllGroups.CheckState = CheckState.Checked;
                    chkAllGroups.Enabled = true;
                }
            }

            if (ObjectType==PDElementType.o_type_rect | ObjectType==PDElementType.o_type_ellipse)
            {
                chkNameFont.CheckState = CheckState.Checked;
                chkNameFont.Enabled = true;
            }
        }

        /// <summary>
        /// Leaves the dialog open without a message if the selected object number is no longer
        /// valid.
        /// </summary>
        private void CmdOK_Click(object eventSender, EventArgs eventArgs)
        {
            try
            {
                if (!IsValidObjectNumber(FormerlyHO))
                    return;

                PDElement th = qq[FormerlyHO];

                if (List1.GetItemChecked(0))
                    SetDefaultsForThisPathDiagram(th);

                var loopTo = List1.Items.Count - 1;
                checked
                {
                    // Starts at 1 because item 0 was handled above; I-1 maps each list row to its
                    // template path. A failure in one template is reported inside
                    // SetDefaultsInTemplate and does not stop the remaining templates.
                    for (int I = 1; I <= loopTo; I++)
                    {
                        if (List1.GetItemChecked(I))
                            SetDefaultsInTemplate(colTemplateFileNames[I - 1], th);
                    }

                    Hide();
                }
            }
            catch (Exception ex)
            {
                GEHandler(ex);
            }
        }

        /// <summary>
        /// Goes through read, edit in memory, back up, then overwrite. Editing comes before the
        /// backup, so a template with the wrong format leaves no backup and the file is untouched.
        /// The backup comes before the overwrite, so the .AmtBackup copy holds the earlier contents
        /// if writing fails.
        /// </summary>
        private void SetDefaultsInTemplate(string TemplateFileName, PDElement th)
        {
            // Set defaults in a template file.
            StreamReader PFile;
            StreamWriter CFile;

            // Shared with ChangeTemplateLine, which edits this collection in place; it is reset
            // for every template.
            colLinesInFile = new StringCollection();

            try
            {
                // Reads with the system default encoding but lets a byte order mark override it,
                // while the write below always uses UTF-16, so a template's encoding can change
                // after the first edit.
                PFile = new StreamReader(TemplateFileName, System.Text.Encoding.Default, true);
            }
            catch
            {
                MessageBox.Show(XrMacro("429_An error occurred while attempting to read the file, %1. The file was not modified.",
                                        TemplateFileName));
                return;
            }

            try
            {
                while (!PFile.EndOfStream)
                {
                    string S = PFile.ReadLine();
                    colLinesInFile.Add(S);
                }
            }
            catch
            {
                if (PFile is not null)
                {
                    PFile.Close();
                    PFile = null;
                }

                MessageBox.Show(XrMacro("429_An error occurred while attempting to read the file, %1. The file was not modified.",
                                        TemplateFileName));
                return;
            }

            if (PFile is not null)
            {
                PFile.Close();
                PFile = null;
            }

            // True means a format error was already reported; the file on disk has not been
            // touched at that point.
            if (ModifyTemplate(TemplateFileName, th))
                return;

            if (BackupTemplate(TemplateFileName))
                return;

            try
            {
                // Opens with append false, which truncates the template before any line is
                // written.
                CFile = new StreamWriter(TemplateFileName, false, System.Text.Encoding.Unicode);
            }
            catch
            {
                MessageBox.Show(XrMacro("430_An error occurred while attempting to modify the file, %1.", TemplateFileName));
                return;
            }

            try
            {
                int I;
                var loopTo = colLinesInFile.Count;
                checked
                {
                    // Writes every buffered line in its original order, including the ones
                    // ChangeTemplateLine replaced.
                    for (I = 1; I <= loopTo; I++)
                        CFile.WriteLine(colLinesInFile[I - 1]);
                }
            }
            catch
            {
                if (CFile is not null)
                {
                    CFile.Close();
                    CFile = null;
                }

                MessageBox.Show(XrMacro("430_An error occurred while attempting to modify the file, %1.", TemplateFileName));
                return;
            }

            if (CFile is not null)
            {
                CFile.Close();
                CFile = null;
            }
        }

        /// <summary>
        /// Covers the same property groups as SetDefaultsForThisPathDiagram and also writes fill
        /// angle, border angle and linear/radial fill. The first ChangeTemplateLine that returns
        /// true aborts the rest, and because all edits are only in colLinesInFile, nothing reaches
        /// disk.
        /// </summary>
        private bool ModifyTemplate(string TemplateFileName, PDElement th)
        {
            // Modify a template here.
            // If error, then return True.

            bool R = false;

            PDElementType o_type = th.o_type;

            if (chkColors.CheckState==CheckState.Checked)
            {
                if (o_type==PDElementType.o_type_ellipse | o_type==PDElementType.o_type_rect)
                {
                    // FillColor and FillColor2 are passed as they are, while most other values are
                    // turned into text with ToString or Convert.ToString.
                    if (ChangeTemplateLine(TemplateFileName, "ObjectFillColor", th.FillColor))
                        return true;
                    if (ChangeTemplateLine(TemplateFileName, "ObjectFillColor2", th.FillColor2))
                        return true;
                    if (ChangeTemplateLine(TemplateFileName, "ObjectFillAngle", th.FillAngle.ToString()))
                        return true;
                    if (ChangeTemplateLine(TemplateFileName, "ObjectBorderAngle", th.BorderAngle.ToString()))
                        return true;
                    if (ChangeTemplateLine(TemplateFileName, "ObjectFillLinearOrRadial", th.FillLinearOrRadial.ToString()))
                        return true;
                }

                if (o_type==PDElementType.o_type_ellipse | o_type==PDElementType.o_type_rect | o_type == PDElementType.o_type_title)
                {
                    if (ChangeTemplateLine(TemplateFileName, "ObjectNameColor", Convert.ToString(th.NameColor)))
                        return true;
                }

                if (o_type!=PDElementType.o_type_title)
                {
                    if (ChangeTemplateLine(TemplateFileName, "ObjectBorderColor", th.BorderColor))
                        return true;
                    if (ChangeTemplateLine(TemplateFileName, "ObjectBorderColor2", th.BorderColor2))
                        return true;

                    if (ChangeTemplateLine(TemplateFileName, "ObjectParameterColor", Convert.ToString(th.ParameterColor)))
                        return true;
                }
            }

            if (chkPenWidth.CheckState==CheckState.Checked)
                if (ChangeTemplateLine(TemplateFileName, "ObjectPenwidth", th.PenWidth.ToString()))
                    return true;

            if (chkTitleFont.CheckState==CheckState.Checked)
            {
                if (ChangeTemplateLine(TemplateFileName, "tp_fontsize", th.NameFontSize.ToString()))
                    return true;
                if (ChangeTemplateLine(TemplateFileName, "tp_bold", th.NameFontBold.ToString()))
                    return true;
                if (ChangeTemplateLine(TemplateFileName, "tp_italic", th.NameFontItalic.ToString()))
                    return true;
            }

            if (chkNameFont.CheckState==CheckState.Checked)
            {
                if (ChangeTemplateLine(TemplateFileName, "vp_fontsize", th.NameFontSize.ToString()))
                    return true;
                if (ChangeTemplateLine(TemplateFileName, "vp_bold", th.NameFontBold.ToString()))
                    return true;
                if (ChangeTemplateLine(TemplateFileName, "vp_italic", th.NameFontItalic.ToString()))
                    return true;
            }

            if (chkParameterFont.CheckState==CheckState.Checked)
            {
                if (ChangeTemplateLine(TemplateFileName, "pp_fontsize", th.ParameterFontSize.ToString()))
                    return true;
                if (ChangeTemplateLine(TemplateFileName, "pp_bold", th.ParameterFontBold.ToString()))
                    return true;
                if (ChangeTemplateLine(TemplateFileName, "pp_italic", th.ParameterFontItalic.ToString()))
                    return true;
            }

            if (chkParameterOrientation.CheckState==CheckState.Checked)
                if (ChangeTemplateLine(TemplateFileName, "pp_tilt", th.ParameterOrientation.ToString()))
                    return true;

            if (chkVisibility.CheckState==CheckState.Checked)
            {
                if (ChangeTemplateLine(TemplateFileName, "ObjectInvisiblePicture", Convert.ToString(th.InvisiblePicture)))
                    return true;
                if (ChangeTemplateLine(TemplateFileName, "ObjectInvisibleName", Convert.ToString(th.InvisibleName)))
                    return true;
                if (ChangeTemplateLine(TemplateFileName, "ObjectInvisibleParameters", Convert.ToString(th.InvisibleParameters)))
                    return true;
            }

            if (chkAllGroups.CheckState==CheckState.Checked)
                if (ChangeTemplateLine(TemplateFileName, "ObjectAllGroupsChecked", Convert.ToString(th.Value_Allgroups)))
                    return true;

            return R;
        }

        /// <summary>
        /// Scans the buffered lines from the top for "KeyName=" and replaces everything after the
        /// "=", keeping the key's original spelling. Example: line "objectpenwidth=1" with value
        /// "2" becomes "objectpenwidth=2". Only the first match is changed. If the key is missing,
        /// nothing is added and the result is false.
        /// </summary>
        private bool ChangeTemplateLine(string TemplateFileName, string KeyName, string KeyValue)
        {
            // Modifies a template file
            // If error, then return True.
            bool R = false;
            int NumLines;
            checked
            {
                NumLines = colLinesInFile.Count;

                // Including "=" in the key stops "ObjectFillColor=" from matching a line
                // "ObjectFillColor2=...".
                string Key = KeyName + "=";
                int LengthKey = Key.Length;
                for (int I = 1; I <= NumLines; I++)
                {
                    string LineIn = colLinesInFile[I - 1];
                    // Reaching a line equal to "endpr" before the key counts as a wrong-format
                    // file. The key must appear above that line, otherwise the whole template is
                    // rejected.
                    if (string.Equals(LineIn, "endpr", StringComparison.OrdinalIgnoreCase))
                    {
                        MessageBox.Show(
                            XrMacro("431_The template file, %1, has the wrong format. No changes to the file will be made.",
                                    TemplateFileName), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information);
                        return true;
                    }

                    if (LineIn.Length>=LengthKey && string.Equals(LineIn.Substring(0, LengthKey), Key, StringComparison.OrdinalIgnoreCase))
                    {
                        // Found it
                        colLinesInFile.RemoveAt(I - 1);
                        colLinesInFile.Insert(I - 1, LineIn.Substring(0, LengthKey) + KeyValue);
                        break;
                    }
                }

                return R;
            }
        }

        /// <summary>
        /// Returns true when the backup could not be made, which makes SetDefaultsInTemplate leave
        /// the template alone. The backup sits beside the template and is named from its NameOnly
        /// plus ".AmtBackup".
        /// </summary>
        private bool BackupTemplate(string TemplateFileName)
        {
            // Backup template to TemplateFileName.AmtBackup
            bool R = false;
            var PD = new CPathDivide(TemplateFileName);
            string BackupFileName = PD.Directory + "\\" + PD.NameOnly + ".AmtBackup";

            // A backup left by an earlier run is deleted first. A true result from DeleteAFile is
            // taken as failure.
            if (File_exists(BackupFileName))
            {
                if (DeleteAFile(BackupFileName, false))
                {
                    MessageBox.Show(XrMacro2("432_An error occurred while attempting to delete the file, %1. The file, %2, will not be modified.",
                                             BackupFileName, TemplateFileName));
                    return true;
                }
            }

            // A true result from DuplicateAFileAndRename is likewise taken as failure to copy.
            if (DuplicateAFileAndRename(TemplateFileName, BackupFileName))
            {
                MessageBox.Show(XrMacro("433_An error occurred while attempting to back up the file, %1. The file will not be modified.", TemplateFileName));
                return true;
            }

            return R;
        }

        /// <summary>
        /// Starts from the last browsed folder, which is kept on ObjectPropertiesForm, or from "My
        /// Computer" when there is none.
        /// </summary>
        private void CmdOtherTemplates_Click(object eventSender, EventArgs eventArgs)
        {
            try
            {
                if (string.IsNullOrEmpty(ObjectPropertiesForm.PreviousPath))
                {
                    FolderBrowserDialog1.SelectedPath = "My Computer";
                }
                else
                {
                    FolderBrowserDialog1.SelectedPath = ObjectPropertiesForm.PreviousPath;
                }

                FolderBrowserDialog1.ShowDialog();

                // The dialog result is not examined. Whatever non-blank SelectedPath holds
                // afterwards is remembered and scanned, with a separator added because
                // AppendTemplatesFromDirectory joins file names straight onto the path.
                if (!string.IsNullOrWhiteSpace(FolderBrowserDialog1.SelectedPath))
                {
                    ObjectPropertiesForm.PreviousPath = FolderBrowserDialog1.SelectedPath;
                    AppendTemplatesFromDirectory(ObjectPropertiesForm.PreviousPath + "\\");
                }
            }
            catch (Exception ex)
            {
                GEHandler(ex);
            }
        }

        /// <summary>
        /// Localizes the control texts and attaches the help handlers once the form loads.
        /// </summary>
        private void Formclass_frmObjectDefaults_Load(object eventSender, EventArgs eventArgs)
        {
            try
            {
                LocalizeControls(this);
                HelpHelper.AddHelpRequestedHandlers(this, HandleHelpRequested);
            }
            catch (Exception ex)
            {
                GEHandler(ex);
            }
        }

        public ToolTip GetTooltipProvider()
        {
            return ToolTip1;
        }

        /// <summary>
        /// Shared by F1 key handling and the title-bar help button, so both lead to the same help
        /// topics.
        /// </summary>
        private const string HelpPrefix = "ag-od-";

        /// <summary>
        /// KeyPreview is on, so this sees keys before the focused control does.
        /// </summary>
        private void Form_KeyUp(object sender, KeyEventArgs e)
        {
            HelpHelper.KeyUpHelpGEHandler(this, HelpPrefix, e);
        }

        private void HandleHelpRequested(object sender, HelpEventArgs hlpevent)
        {
            HelpHelper.HandleHelpRequestedGEHandler(HelpPrefix, sender, hlpevent);
        }

        /// <summary>
        /// Template paths in list order, one index behind List1 because row 0 is the current
        /// diagram.
        /// </summary>
        private StringCollection colTemplateFileNames;
        /// <summary>
        /// Line buffer of the template being processed; filled by SetDefaultsInTemplate and edited
        /// by ChangeTemplateLine.
        /// </summary>
        private StringCollection colLinesInFile;

        /// <summary>
        /// Darkens the panel's one-pixel padding so it shows as a focus border around the list.
        /// </summary>
        private void List1_GotFocus(object sender, EventArgs e)
        {
            Panel1.BackColor = System.Drawing.SystemColors.ControlDarkDark;
        }

        private void List1_LostFocus(object sender, EventArgs e)
        {
            Panel1.BackColor = System.Drawing.SystemColors.Control;
        }
    }
}
