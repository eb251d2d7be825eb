/*
 * A window whose whole client area is one read-only grid. When it loads, the grid's Normal style
 * takes its number format from Module1.GetFormat, so cells drawn in that style afterwards use it.
 * Any exception raised while doing so goes to GEHandlerModule.GEHandler.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using ClassLibrary1;

namespace Zenrara.NSBayes
{
    /// <summary>
    /// Posterior means, standard deviations, medians, 90% intervals and correlations of all the
    /// parameters (filled by Module1.ShowMoments, again at every snapshot).
    /// </summary>
    public class FrmMultivariate : Form
    {
        public C1.Win.C1FlexGrid.C1FlexGrid multiGrid1;

        public FrmMultivariate()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            multiGrid1 = new C1.Win.C1FlexGrid.C1FlexGrid();
            ((System.ComponentModel.ISupportInitialize)multiGrid1).BeginInit();
            SuspendLayout();
            multiGrid1.Dock = DockStyle.Fill;
            multiGrid1.Name = "multiGrid1";
            multiGrid1.AllowEditing = false;
            ClientSize = new Size(600, 400);
            Controls.Add(multiGrid1);
            Name = "frmMultivariate";
            Load += FrmMultivariate_Load;
            ((System.ComponentModel.ISupportInitialize)multiGrid1).EndInit();
            ResumeLayout(false);
        }

        private void FrmMultivariate_Load(object sender, EventArgs e)
        {
            try
            {
                multiGrid1.Styles.Normal.Format = Module1.GetFormat();
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }
    }
}
