/*
 * Builds a fixed-size window holding one C1FlexGrid and one C1Chart. InitializeComponent creates,
 * places and adds both controls between BeginInit/EndInit and SuspendLayout/ResumeLayout, and
 * Dispose releases the components container when disposing.
 */
namespace Zenrara.Interface
{
    using C1.Win.C1Chart;
    using C1.Win.C1FlexGrid;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    public class experimental : Form
    {
        private C1FlexGrid flexGrid;
        private C1Chart chart;
        private IContainer components = null;

        public experimental()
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

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager componentResourceManager = new System.ComponentModel.ComponentResourceManager(typeof(experimental));
            flexGrid = new C1.Win.C1FlexGrid.C1FlexGrid();
            chart = new C1.Win.C1Chart.C1Chart();
            ((System.ComponentModel.ISupportInitialize)(this.flexGrid)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.chart)).BeginInit();
            this.SuspendLayout();
            this.flexGrid.ColumnInfo = "10,1,0,0,0,95,Columns:";
            this.flexGrid.Location = new System.Drawing.Point(356, 42);
            this.flexGrid.Name = "c591627c18bddd925aaea5aa4615a42ee";
            this.flexGrid.Size = new System.Drawing.Size(240, 150);
            this.flexGrid.TabIndex = 0;
            this.chart.Location = new System.Drawing.Point(619, 330);
            this.chart.Name = "ca9a15ad3f97223d39d90a11d3a0490ce";
            this.chart.PropBag = componentResourceManager.GetString("c591627c18bddd925aaea5aa4615a42ee.PropBag");
            this.chart.Size = new System.Drawing.Size(200, 150);
            this.chart.TabIndex = 1;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(800, 450);
            this.Controls.Add(this.chart);
            this.Controls.Add(this.flexGrid);
            this.Name = "experimental";
            this.Text = "experimental";
            ((System.ComponentModel.ISupportInitialize)(this.flexGrid)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.chart)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
