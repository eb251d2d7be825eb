/*
 * Shows the model's degrees of freedom in a tool window. MakeVisible recounts the numbers each
 * time it is called. When the user closes the window, the close is cancelled and turned into
 * MakeInvisible, which hides the window and unchecks the Df command.
 */
using System.Drawing;
using System.Windows.Forms;
using ClassLibrary1;

namespace Zenrara
{
    /// <summary>
    /// Degrees of freedom of the model: distinct sample moments, distinct parameters to be
    /// estimated (Module1b.Df_recalc) and their difference, for the groups' observed variables.
    /// </summary>
    internal class Formclass_DfForm : Form
    {
        public Label Label1;

        public Formclass_DfForm()
        {
            Text = Rr.NoTranslate("Degrees of Freedom");
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            ShowInTaskbar = false;
            ClientSize = new Size(300, 90);
            Label1 = new Label { Dock = DockStyle.Fill, Padding = new Padding(8) };
            Controls.Add(Label1);
            FormClosing += (s, e) =>
            {
                // Only a close by the user is cancelled; other close reasons go ahead.
                if (e.CloseReason == CloseReason.UserClosing)
                {
                    e.Cancel = true;
                    MakeInvisible();
                }
            };
        }

        public void MakeVisible()
        {
            int parameters = 0;
            // Df_recalc returns the parameter count through the ref argument.
            Module1b.Df_recalc(ref parameters);
            // Means are counted only if the analysis properties form exists and reports that means
            // are estimated.
            bool means = ADRAW.AnalysisPropertiesForm != null && ADRAW.AnalysisPropertiesForm.IsEstimatingMeans();
            int moments = 0;
            for (int g = 1; g <= CPublicVariables.dbGraphics.ngroups; g++)
            {
                int p = 0;
                // A group with no entry in ag_objects adds no observed variables.
                if (ADRAW.ag_objects.Count >= g)
                {
                    foreach (PDElement pde in ADRAW.ag_objects[g])
                    {
                        if (pde.IsObservedVariable())
                        {
                            p++;
                        }
                    }
                }
                // Example: 3 observed variables give 3*4/2 = 6 variances and covariances, plus 3
                // means if means are estimated, so 9 moments.
                moments += p * (p + 1) / 2 + (means ? p : 0);
            }
            // The difference is shown as it is and may be negative; for example, 9 moments and 7
            // parameters give 2.
            Label1.Text = Rr.NoTranslate("Number of distinct sample moments: ") + moments + "\r\n"
                + Rr.NoTranslate("Number of distinct parameters to be estimated: ") + parameters + "\r\n"
                + Rr.NoTranslate("Degrees of freedom: ") + (moments - parameters);
            MODULE1.Show_wf_over_mainform(this);
        }

        public void MakeInvisible()
        {
            Hide();
            Module1d.ButtonOutMenuUncheck(ADRAW.Cmd.Df);
        }
    }
}
