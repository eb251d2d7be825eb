/*
 * A modal dialog that lets the user pick an equation syntax, a target language and an output file
 * name for a written program. On load it checks the radio buttons from the shared CConfig.Config
 * and builds a default file name. When it closes with OK, it copies the checked choices back into
 * that config and saves it to disk. Switching language rewrites the file name's extension to
 * match.
 */
using Microsoft.VisualBasic;
using System;
using System.IO;
using System.Text.Json;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using ClassLibrary1;
using System.Windows.Forms;


namespace Zenrara.NSWriteBasic
{
	public class FrmWriteProgram : Form
	{

        // Fields
        private IContainer components;
        internal GroupBox GroupBoxSyntax;
        internal RadioButton RadioButton1;
        internal RadioButton RadioButton2;
        internal RadioButton RadioButton3;
        internal Button buttonOK;
        internal Button buttonCancel;
        internal Button buttonGetFileName;
        internal SaveFileDialog SaveFileDialog1;
        internal ToolTip ToolTip1;
        internal TextBox txtFileName;
        internal GroupBox groupBoxLanguage;
        internal RadioButton radioButtonVB;
        internal RadioButton radioButtonPython;
        internal Label labelFileName;

        public FrmWriteProgram()
        {
            this.InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// The OK and Cancel buttons carry DialogResult values, so they close the modal dialog
        /// without handlers. The file-name box is read-only, so its text comes only from load, the
        /// save dialog or the language switch.
        /// </summary>
        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.components = new Container();
            ComponentResourceManager manager = new ComponentResourceManager(typeof(FrmWriteProgram));

            this.GroupBoxSyntax = new GroupBox();
            this.RadioButton3 = new RadioButton();
            this.RadioButton2 = new RadioButton();
            this.RadioButton1 = new RadioButton();
            this.buttonOK = new Button();
            this.buttonCancel = new Button();
            this.buttonGetFileName = new Button();
            this.SaveFileDialog1 = new SaveFileDialog();
            this.ToolTip1 = new ToolTip(this.components);
            this.labelFileName = new Label();
            this.txtFileName = new TextBox();
            this.groupBoxLanguage = new GroupBox();
            this.radioButtonVB = new RadioButton();
            this.radioButtonPython = new RadioButton();
            this.GroupBoxSyntax.SuspendLayout();
            this.groupBoxLanguage.SuspendLayout();
            this.SuspendLayout();


            //GroupBoxSyntax
            //
            this.GroupBoxSyntax.Anchor = AnchorStyles.Left | AnchorStyles.Top | AnchorStyles.Right;
            this.GroupBoxSyntax.Controls.Add(this.RadioButton3);
            this.GroupBoxSyntax.Controls.Add(this.RadioButton2);
            this.GroupBoxSyntax.Controls.Add(this.RadioButton1);
            this.GroupBoxSyntax.Location = new Point(279, 0x3e);
            this.GroupBoxSyntax.Name = "GroupBoxSyntax";
            this.GroupBoxSyntax.Size = new Size(0x109, 0x88);
            this.GroupBoxSyntax.TabIndex = 0;
            this.GroupBoxSyntax.TabStop = false;
            this.GroupBoxSyntax.Tag = "//3832/";
            this.GroupBoxSyntax.Text = "Syntax";
            //
            //RadioButton3
            //
            this.RadioButton3.Location = new Point(0x10, 0x58);
            this.RadioButton3.Name = "RadioButton3";
            this.RadioButton3.Size = new Size(0xa0, 0x18);
            this.RadioButton3.TabIndex = 2;
            this.RadioButton3.Tag = "";
            this.RadioButton3.Text = "&Sem.path \"v1\", \"F1\"";
            //
            //RadioButton2
            //
            this.RadioButton2.Location = new Point(0x10, 0x38);
            this.RadioButton2.Name = "RadioButton2";
            this.RadioButton2.Size = new Size(0xa0, 0x18);
            this.RadioButton2.TabIndex = 1;
            this.RadioButton2.Tag = "";
            this.RadioButton2.Text = "v&1 <-- F1";
            //
            //RadioButton1
            //
            this.RadioButton1.Location = new Point(0x10, 0x18);
            this.RadioButton1.Name = "RadioButton1";
            this.RadioButton1.Size = new Size(0xa0, 0x18);
            this.RadioButton1.TabIndex = 0;
            this.RadioButton1.Tag = "";
            this.RadioButton1.Text = "&v1 = F1 + (1) e";
            //
            //buttonOK
            //
            this.buttonOK.DialogResult = DialogResult.OK;
            this.buttonOK.Location = new Point(0x18, 0xe0);
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.Size = new Size(0x4b, 0x17);
            this.buttonOK.TabIndex = 1;
            this.buttonOK.Tag = "//3107/";
            this.buttonOK.Text = "OK";
            //
            //buttonCancel
            //
            this.buttonCancel.DialogResult = DialogResult.Cancel;
            this.buttonCancel.Location = new Point(0x80, 0xe0);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new Size(0x4b, 0x17);
            this.buttonCancel.TabIndex = 2;
            this.buttonCancel.Tag = "//3108/";
            this.buttonCancel.Text = "Cancel";
            //
            //buttonGetFileName
            //
            this.buttonGetFileName.Anchor = AnchorStyles.Right | AnchorStyles.Top;
            this.buttonGetFileName.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, 0);
            this.buttonGetFileName.Location = new Point(0x1f8, 0x18);
            this.buttonGetFileName.Name = "buttonGetFileName";
            this.buttonGetFileName.Size = new Size(40, 0x20);
            this.buttonGetFileName.TabIndex = 3;
            this.buttonGetFileName.Tag = "see-labelFileName";
            this.buttonGetFileName.Text = "...";
            this.buttonGetFileName.TextAlign = ContentAlignment.TopCenter;
            this.buttonGetFileName.Click += new EventHandler(this.ButtonGetFileName_Click);
            //
            //labelFileName
            //
            this.labelFileName.Location = new Point(0x18, 0);
            this.labelFileName.Name = "labelFileName";
            this.labelFileName.Size = new Size(100, 0x20);
            this.labelFileName.TabIndex = 5;
            this.labelFileName.Tag = "//3831/";
            this.labelFileName.Text = "&File name";
            this.labelFileName.TextAlign = ContentAlignment.MiddleLeft;
            //
            //txtFileName
            //
            this.txtFileName.Anchor = AnchorStyles.Left | AnchorStyles.Top | AnchorStyles.Right;
            this.txtFileName.Location = new Point(0x18, 0x20);
            this.txtFileName.Name = "txtFileName";
            this.txtFileName.ReadOnly = true;
            this.txtFileName.Size = new Size(0x1d8, 0x14);
            this.txtFileName.TabIndex = 6;
            this.txtFileName.Tag = "see-labelFileName";
            this.txtFileName.Text = "TextBox1";
            //
            //groupBoxLanguage
            //
            this.groupBoxLanguage.Anchor = AnchorStyles.Left | AnchorStyles.Top | AnchorStyles.Right;
            this.groupBoxLanguage.Controls.Add(this.radioButtonVB);
            this.groupBoxLanguage.Controls.Add(this.radioButtonPython);
            this.groupBoxLanguage.Location = new Point(0x1b, 0x3e);
            this.groupBoxLanguage.Name = "groupBoxLanguage";
            this.groupBoxLanguage.Size = new Size(0xf6, 0x88);
            this.groupBoxLanguage.TabIndex = 7;
            this.groupBoxLanguage.TabStop = false;
            this.groupBoxLanguage.Tag = "//3833/";
            this.groupBoxLanguage.Text = "Language";
            //
            //radioButtonVB
            //
            this.radioButtonVB.Location = new Point(0x10, 0x38);
            this.radioButtonVB.Name = "radioButtonVB";
            this.radioButtonVB.Size = new Size(0xa0, 0x18);
            this.radioButtonVB.TabIndex = 2;
            this.radioButtonVB.Tag = "";
            this.radioButtonVB.Text = "&Visual Basic";
            //
            //radioButtonPython
            //
            this.radioButtonPython.Location = new Point(0x10, 0x18);
            this.radioButtonPython.Name = "radioButtonPython";
            this.radioButtonPython.Size = new Size(0xa0, 0x18);
            this.radioButtonPython.TabIndex = 1;
            this.radioButtonPython.Tag = "";
            this.radioButtonPython.Text = "&Python";
            this.radioButtonPython.CheckedChanged += new EventHandler(this.radioButtonPython_CheckedChanged);
            //
            //FrmWriteProgram
            //
            this.AcceptButton = this.buttonOK;
            this.AutoScaleBaseSize = new Size(5, 13);
            this.CancelButton = this.buttonCancel;
            this.ClientSize = new Size(0x238, 0x109);
            this.Controls.Add(this.groupBoxLanguage);
            this.Controls.Add(this.txtFileName);
            this.Controls.Add(this.labelFileName);
            this.Controls.Add(this.buttonCancel);
            this.Controls.Add(this.buttonOK);
            this.Controls.Add(this.GroupBoxSyntax);
            this.Controls.Add(this.buttonGetFileName);
            this.FormBorderStyle = FormBorderStyle.Fixed3D;
            this.Icon = (Icon)manager.GetObject("$this.Icon");
            this.KeyPreview = true;
            this.Name = "FrmWriteProgram";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Tag = "//3830/";
            this.Text = "Write a Program";
            this.Activated += new EventHandler(this.FrmWriteProgram_Activated);
            this.Closed += new EventHandler(this.FrmWriteProgram_Closed);
            this.FormClosing += new FormClosingEventHandler(FrmWriteProgram_FormClosing);
            this.Load += new EventHandler(this.FrmWriteProgram_Load);
            this.KeyUp += new KeyEventHandler(this.FrmWriteProgram_KeyUp);
            this.GroupBoxSyntax.ResumeLayout(false);
            this.groupBoxLanguage.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        /// <summary>
        /// Settings change only when the dialog closes with OK, from the button or Enter through
        /// AcceptButton. If no button in a group is checked, that setting keeps its previous value.
        /// </summary>
        private void FrmWriteProgram_FormClosing(object sender, FormClosingEventArgs e) {
            if (DialogResult == DialogResult.OK) {
                if (RadioButton1.Checked) {
                	CConfig.Config.Syntax = ModWriteBasic.syntaxEnum.EQUATION;
                } else if (RadioButton2.Checked){
                	CConfig.Config.Syntax = ModWriteBasic.syntaxEnum.GRAPHIC;
                } else if (RadioButton3.Checked){
                	CConfig.Config.Syntax = ModWriteBasic.syntaxEnum.PATHCOV;
                }
                
                if (radioButtonPython.Checked){
                	CConfig.Config.Language = ModWriteBasic.languageEnum.PYTHON;
                } else if (radioButtonVB.Checked){
                	CConfig.Config.Language = ModWriteBasic.languageEnum.VB;
                }
                
                // Both settings are written together, so the next opening of the dialog restores
                // them.
                CConfig.Config.WriteConfiguration();
            }
        }
        
		private void FrmWriteProgram_Load(Object sender, EventArgs e) {
            this.Text = Rr.Xr("1114_Write a Program");
            this.labelFileName.Text = Rr.Xr("3831_File name");
            this.GroupBoxSyntax.Text = Rr.Xr("3832_Syntax");

            // Any syntax value other than the three known ones falls back to the first button, so
            // one syntax button is always checked.
            if (CConfig.Config.Syntax == ModWriteBasic.syntaxEnum.EQUATION) {
                this.RadioButton1.Checked = true;
            } else if (CConfig.Config.Syntax == ModWriteBasic.syntaxEnum.GRAPHIC) {
                this.RadioButton2.Checked = true;
            } else if (CConfig.Config.Syntax == ModWriteBasic.syntaxEnum.PATHCOV) {
                this.RadioButton3.Checked = true;
            } else {
                this.RadioButton1.Checked = true;
            }
            // init the language
			if (CConfig.Config.Language == ModWriteBasic.languageEnum.PYTHON) {
				// Checking Python here fires radioButtonPython_CheckedChanged on the placeholder
				// text. The file name is then rebuilt below, so that change does not last.
				this.radioButtonPython.Checked = true;
			} else if (CConfig.Config.Language == ModWriteBasic.languageEnum.VB) {
				this.radioButtonVB.Checked = true;
			} else {
				this.radioButtonPython.Checked = true;
			}
			
			// For example, a base name of "model" with VB saved gives "model.vb".
			this.txtFileName.Text = ModWriteBasic.GetInitialOutputFileBaseName() + "." + GetExtension(CConfig.Config.Language);
			ToolTip1.SetToolTip(txtFileName, txtFileName.Text);
			
            Rr.LocalizeControls(this);
        }
        
        /// <summary>
        /// Returns the extension without a dot. Any value other than PYTHON yields "vb".
        /// </summary>
        private string GetExtension(ModWriteBasic.languageEnum language) {
            switch (language) {
                case ModWriteBasic.languageEnum.PYTHON:
                    return "py";
                case ModWriteBasic.languageEnum.VB:
                default:
                    return "vb";
            }
        }
        
        private void FrmWriteProgram_Closed(object sender, EventArgs e) {

        }

        private void FrmWriteProgram_Activated(object sender, EventArgs e) {

        }

        private void ButtonGetFileName_Click(object sender, EventArgs e)
        {
        	// This dialog only fills in a name, so no overwrite prompt is shown.
        	SaveFileDialog1.OverwritePrompt = false;
        	SaveFileDialog1.FileName = txtFileName.Text;
			
        	// The filter follows the current language button.
        	if (radioButtonPython.Checked) {
        		SaveFileDialog1.Filter = "Python Files (*.py)|*.py";
        	} else {
        		SaveFileDialog1.Filter = "VB.NET Files (*.vb)|*.vb";
        	}
        	
			try {
                if (SaveFileDialog1.ShowDialog() == DialogResult.OK) {
					txtFileName.Text = SaveFileDialog1.FileName;
                }
			} catch (Exception ex) {
				// Errors from showing the dialog go to the shared handler instead of escaping the
				// click event.
				GEHandlerModule.GEHandler(ex);
			}
		}
		
		private void FrmWriteProgram_KeyUp(object sender, KeyEventArgs e) {
			// KeyPreview is on, so keys released inside child controls also reach this help
			// handler.
			HelpHelper.KeyUpHelpGEHandler(this, "wp-wp-", e);
		}
		
		/// <summary>
		/// This fires both when Python is checked and when choosing VB unchecks it, so one handler
		/// serves both buttons. For example, "out.py" becomes "out.vb", and a name with no
		/// extension gains one.
		/// </summary>
		private void radioButtonPython_CheckedChanged(object sender, EventArgs e) {
			if (radioButtonPython.Checked) {
				txtFileName.Text = System.IO.Path.ChangeExtension(txtFileName.Text, GetExtension(ModWriteBasic.languageEnum.PYTHON));
			} else {
				txtFileName.Text = System.IO.Path.ChangeExtension(txtFileName.Text, GetExtension(ModWriteBasic.languageEnum.VB));
			}
		}
	}
}
