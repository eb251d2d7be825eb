/*
 * Fixed-size dialog that asks for text with masking. OK and Cancel set DialogResult, and Enter and
 * Esc reach them through AcceptButton and CancelButton. Label1 and TextBox1 are public, so a
 * caller can set the prompt and read the entry.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace ClassLibrary1
{
    public class PasswordInput : Form
    {
        public PasswordInput()
        {
            InitializeComponent();
        }

        // The form overrides Dispose To clean up the component list.
        [DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                    components.Dispose();
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        private IContainer components;

        internal Button ButtonOK;
        public Label Label1;
        public Button ButtonCancel;
        public TextBox TextBox1;

        public CheckBox CheckBoxShowPassword;

        // NOTE: The following procedure is required by the Windows Form Designer
        // It can be modified using the Windows Form Designer.  
        // Do not modify it using the code editor.
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            Label1 = new Label();
            TextBox1 = new TextBox();
            ButtonOK = new Button();
            ButtonCancel = new Button();
            CheckBoxShowPassword = new CheckBox();
            SuspendLayout();
            // 
            // Label1
            // 
            Label1.Location = new Point(21, 12);
            Label1.Name = "Label1";
            Label1.Size = new Size(307, 53);
            Label1.TabIndex = 0;
            Label1.Text = "Label1";
            // 
            // TextBox1
            // 
            TextBox1.Location = new Point(24, 68);
            TextBox1.Name = "TextBox1";
            TextBox1.Size = new Size(304, 20);
            TextBox1.TabIndex = 1;
            // 
            // ButtonOK
            // 
            ButtonOK.DialogResult = DialogResult.OK;
            ButtonOK.Location = new Point(344, 22);
            ButtonOK.Name = "ButtonOK";
            ButtonOK.Size = new Size(75, 30);
            ButtonOK.TabIndex = 2;
            ButtonOK.Text = "OK";
            ButtonOK.UseVisualStyleBackColor = true;
            // 
            // ButtonCancel
            // 
            ButtonCancel.DialogResult = DialogResult.Cancel;
            ButtonCancel.Location = new Point(344, 58);
            ButtonCancel.Name = "ButtonCancel";
            ButtonCancel.Size = new Size(75, 31);
            ButtonCancel.TabIndex = 3;
            ButtonCancel.Text = "Button2";
            ButtonCancel.UseVisualStyleBackColor = true;
            // 
            // CheckBoxShowPassword
            // 
            CheckBoxShowPassword.AutoSize = true;
            CheckBoxShowPassword.Location = new Point(24, 97);
            CheckBoxShowPassword.Name = "CheckBoxShowPassword";
            CheckBoxShowPassword.Size = new Size(81, 17);
            CheckBoxShowPassword.TabIndex = 4;
            CheckBoxShowPassword.Text = "CheckBox1";
            CheckBoxShowPassword.UseVisualStyleBackColor = true;
            // 
            // PasswordInput
            // 
            AcceptButton = ButtonOK;
            AutoScaleDimensions = new SizeF(6f, 13f);
            AutoScaleMode = AutoScaleMode.Font;
            CancelButton = ButtonCancel;
            ClientSize = new Size(440, 126);
            ControlBox = false;
            Controls.Add(CheckBoxShowPassword);
            Controls.Add(ButtonCancel);
            Controls.Add(ButtonOK);
            Controls.Add(TextBox1);
            Controls.Add(Label1);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "PasswordInput";
            StartPosition = FormStartPosition.CenterParent;
            Text = "PasswordInput";
            ResumeLayout(false);
            PerformLayout();
            CheckBoxShowPassword.CheckedChanged += CheckBoxShowPassword_CheckedChanged;
            Load += PasswordInput_Load;
        }

        private void CheckBoxShowPassword_CheckedChanged(object sender, EventArgs e)
        {
            // The box is masked whenever the check box is not checked, so unchecking it restores
            // the system password character.
            TextBox1.UseSystemPasswordChar = CheckBoxShowPassword.CheckState != CheckState.Checked;
        }

        private void PasswordInput_Load(object sender, EventArgs e)
        {
            // The dialog opens masked with the check box cleared. The mask is also set directly,
            // because no CheckedChanged event fires if the box was already unchecked.
            CheckBoxShowPassword.CheckState = CheckState.Unchecked;
            TextBox1.UseSystemPasswordChar = true;
        }
    }
}
