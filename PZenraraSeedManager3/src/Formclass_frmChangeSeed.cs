using System;
using System.Windows.Forms;
using ClassLibrary1;

namespace PZenraraSeedManager3
{
    /// <summary>Asks for a new seed; OK saves it only when Module1.SeedIsValid accepts it.</summary>
    internal class Formclass_frmChangeSeed : Form
    {
        internal TextBox TextSeed;
        private Label LabelPrompt;
        private Button ButtonOK;
        private Button ButtonCancel;

        public Formclass_frmChangeSeed()
        {
            LabelPrompt = new Label();
            TextSeed = new TextBox();
            ButtonOK = new Button();
            ButtonCancel = new Button();
            LabelPrompt.Location = new System.Drawing.Point(12, 12);
            LabelPrompt.Size = new System.Drawing.Size(260, 20);
            LabelPrompt.Text = "New seed:";
            TextSeed.Location = new System.Drawing.Point(12, 36);
            TextSeed.Size = new System.Drawing.Size(260, 20);
            ButtonOK.Location = new System.Drawing.Point(104, 68);
            ButtonOK.Size = new System.Drawing.Size(80, 26);
            ButtonOK.Text = "OK";
            ButtonOK.Click += ButtonOK_Click;
            ButtonCancel.Location = new System.Drawing.Point(192, 68);
            ButtonCancel.Size = new System.Drawing.Size(80, 26);
            ButtonCancel.Text = "Cancel";
            ButtonCancel.DialogResult = DialogResult.Cancel;
            AcceptButton = ButtonOK;
            CancelButton = ButtonCancel;
            ClientSize = new System.Drawing.Size(284, 106);
            Controls.AddRange(new Control[] { LabelPrompt, TextSeed, ButtonOK, ButtonCancel });
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = "Change Seed";
            Load += (s, e) =>
            {
                TextSeed.Text = Module1.gs.m_seed.ToString();
                TextSeed.SelectAll();
                Rr.LocalizeControls(this);
            };
        }

        private void ButtonOK_Click(object sender, EventArgs e)
        {
            string s = TextSeed.Text.Trim();
            if (!Module1.SeedIsValid(s))
            {
                Module1.Set_Focus(TextSeed);
                return;
            }
            Module1.SaveSeedToRegistry(int.Parse(s));
            DialogResult = DialogResult.OK;
        }
    }
}
