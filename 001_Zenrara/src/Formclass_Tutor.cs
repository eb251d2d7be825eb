using System.Drawing;
using System.Windows.Forms;
using ClassLibrary1;

namespace Zenrara
{
    /// <summary>
    /// The modeling lab's panel: the values of the highlighted object's two parameters (TextB for
    /// the first, TextA for the second) and the fit they give.
    /// </summary>
    internal class Formclass_Tutor : Form
    {
        public TextBox TextA;
        public TextBox TextB;
        public Label LabelFit;

        public Formclass_Tutor()
        {
            Text = Rr.NoTranslate("Modeling Lab");
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            ShowInTaskbar = false;
            ClientSize = new Size(260, 110);
            var panel = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, Padding = new Padding(8) };
            TextB = new TextBox { Width = 120 };
            TextA = new TextBox { Width = 120 };
            LabelFit = new Label { AutoSize = true };
            panel.Controls.Add(new Label { Text = Rr.NoTranslate("Parameter 1"), AutoSize = true }, 0, 0);
            panel.Controls.Add(TextB, 1, 0);
            panel.Controls.Add(new Label { Text = Rr.NoTranslate("Parameter 2"), AutoSize = true }, 0, 1);
            panel.Controls.Add(TextA, 1, 1);
            panel.Controls.Add(LabelFit, 0, 2);
            panel.SetColumnSpan(LabelFit, 2);
            Controls.Add(panel);
            FormClosing += (s, e) =>
            {
                if (e.CloseReason == CloseReason.UserClosing)
                {
                    e.Cancel = true;
                    MakeInvisible();
                }
            };
        }

        public void MakeVisible()
        {
            MODULE1.Show_wf_over_mainform(this);
        }

        public void MakeInvisible()
        {
            Hide();
            Module1d.ButtonOutMenuUncheck(ADRAW.Cmd.Lab);
        }
    }
}
