/*
 * Collects the number of completed data sets (1 to 10000, default 10) and the output path, and
 * hands both to DataImputationModule1.Impute. It starts the imputation, shows any failure text it
 * returns, and opens the options dialog on request. While the run lasts, the window is disabled.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using ClassLibrary1;

namespace Zenrara.NSImputation
{
    /// <summary>
    /// The data imputation window: the number of completed data sets, the file they are written
    /// to (text, or IBM SPSS Statistics .sav), the imputation options, and Impute.
    /// </summary>
    public class FrmDataImputation : Form
    {
        internal Label LabelNumberOfDataSets;
        internal NumericUpDown NumberOfDataSets;
        internal Label LabelFile;
        internal TextBox TextBoxFile;
        internal Button cmdBrowse;
        internal Button cmdOptions;
        internal Button cmdImpute;
        internal Button cmdClose;
        internal SaveFileDialog SaveFileDialog1;

        public FrmDataImputation()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            LabelNumberOfDataSets = new Label();
            NumberOfDataSets = new NumericUpDown();
            LabelFile = new Label();
            TextBoxFile = new TextBox();
            cmdBrowse = new Button();
            cmdOptions = new Button();
            cmdImpute = new Button();
            cmdClose = new Button();
            SaveFileDialog1 = new SaveFileDialog();
            ((System.ComponentModel.ISupportInitialize)NumberOfDataSets).BeginInit();
            SuspendLayout();
            LabelNumberOfDataSets.Location = new Point(12, 14);
            LabelNumberOfDataSets.Size = new Size(180, 20);
            LabelNumberOfDataSets.Text = Rr.NoTranslate("Number of completed data sets");
            NumberOfDataSets.Location = new Point(200, 12);
            NumberOfDataSets.Size = new Size(80, 20);
            NumberOfDataSets.Minimum = 1;
            NumberOfDataSets.Maximum = 10000;
            NumberOfDataSets.Value = 10;
            NumberOfDataSets.Name = "NumberOfDataSets";
            LabelFile.Location = new Point(12, 44);
            LabelFile.Size = new Size(180, 20);
            LabelFile.Text = Rr.NoTranslate("Completed data file");
            TextBoxFile.Location = new Point(12, 66);
            TextBoxFile.Size = new Size(330, 20);
            TextBoxFile.Name = "TextBoxFile";
            cmdBrowse.Location = new Point(348, 64);
            cmdBrowse.Size = new Size(30, 23);
            cmdBrowse.Text = "...";
            cmdBrowse.Click += CmdBrowse_Click;
            Button[] buttons = { cmdOptions, cmdImpute, cmdClose };
            string[] captions = { "&Options...", "&Impute", "&Close" };
            for (int i = 0; i < buttons.Length; i++)
            {
                buttons[i].Location = new Point(126 + i * 86, 100);
                buttons[i].Size = new Size(80, 25);
                buttons[i].Text = Rr.NoTranslate(captions[i]);
            }
            cmdOptions.Click += CmdOptions_Click;
            cmdImpute.Click += CmdImpute_Click;
            cmdClose.Click += (s, e) => Close();
            SaveFileDialog1.Filter = "Text (*.txt)|*.txt|IBM SPSS Statistics (*.sav)|*.sav";
            SaveFileDialog1.DefaultExt = ".txt";
            Controls.AddRange(new Control[] { LabelNumberOfDataSets, NumberOfDataSets, LabelFile, TextBoxFile, cmdBrowse, cmdOptions, cmdImpute, cmdClose });
            ClientSize = new Size(390, 136);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            Name = "frmDataImputation";
            Text = Rr.NoTranslate("Data Imputation");
            Load += FrmDataImputation_Load;
            ((System.ComponentModel.ISupportInitialize)NumberOfDataSets).EndInit();
            ResumeLayout(false);
        }

        public bool IsClosed()
        {
            // DataImputationMain uses this to build a new window once the old one has been closed,
            // because a closed modeless form is disposed and cannot be shown again.
            return IsDisposed;
        }

        private void FrmDataImputation_Load(object sender, EventArgs e)
        {
            try
            {
                if (TextBoxFile.Text == "")
                {
                    string amw = Pd.AmwFileName();
                    if (!string.IsNullOrEmpty(amw))
                    {
                        // Passing null to ChangeExtension drops the extension, so a model file
                        // models\study.amw suggests models\study_C.txt.
                        TextBoxFile.Text = System.IO.Path.ChangeExtension(amw, null) + "_C.txt";
                    }
                }
                Rr.LocalizeControls(this);
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        private void CmdBrowse_Click(object sender, EventArgs e)
        {
            try
            {
                // Seeding the dialog with the current text opens it on the path already typed.
                SaveFileDialog1.FileName = TextBoxFile.Text;
                if (SaveFileDialog1.ShowDialog(this) == DialogResult.OK)
                {
                    TextBoxFile.Text = SaveFileDialog1.FileName;
                }
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        private void CmdOptions_Click(object sender, EventArgs e)
        {
            try
            {
                // Init runs before every showing, so the fields show the stored options rather
                // than whatever was left after a cancelled edit.
                frmDataImputationOptions.DefInstance.Init();
                frmDataImputationOptions.DefInstance.ShowDialog(this);
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        private void CmdImpute_Click(object sender, EventArgs e)
        {
            try
            {
                if (TextBoxFile.Text.Trim() == "")
                {
                    // With an empty path, Browse is offered first. If it is cancelled, the path
                    // stays empty and nothing runs.
                    CmdBrowse_Click(sender, e);
                    if (TextBoxFile.Text.Trim() == "")
                    {
                        return;
                    }
                }
                string xml = "";
                // A nonzero result from GetXML stops here, before the window is disabled.
                if (Pd.GetXML(ref xml) != 0)
                {
                    return;
                }
                // Disabling the window blocks a second Impute click and any edits while the
                // sampler runs on this thread.
                Enabled = false;
                string failure = DataImputationModule1.Impute(xml, (int)NumberOfDataSets.Value, TextBoxFile.Text.Trim(), "");
                if (failure != "")
                {
                    Su.WinformsErrorMessageBox(failure);
                }
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
            finally
            {
                // Re-enabling is skipped for a window that was disposed while Impute ran.
                if (!IsDisposed)
                {
                    Enabled = true;
                }
            }
        }
    }
}
