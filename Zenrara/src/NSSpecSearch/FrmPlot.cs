/*
 * Plots the models listed in the specification search grid (FrmSpecSearch.Grid1) as a fit value
 * against number of parameters. It uses one of three stacked charts, picked by the plot-type
 * buttons, and the fit-measure buttons pick the grid column. UpdatePlot is the hub: it refreshes
 * the grid's lists through FrmSpecSearch, then DrawScatterplot or DrawBestFitOrScreePlot reads the
 * grid rows into an xy array and a parallel DisplayedModelNumbers array, and PlotArray loads
 * series 0 and keeps vx and vy for the best-point searches. On the scatter chart a red line in
 * series 1 passes through the best point for the chosen measure; hovering, dragging and clicking
 * are tracked through the shared fields MouseIsDown, MovingLineNow, LineDrawn, m_Slope and
 * m_Intercept. Fit measures for a point are built with formatting in the hidden Rich2 and copied
 * as RTF to Rich1, and the toolbar's copy, print and preview tools act on whichever chart is
 * visible.
 */
using System;
using System.Reflection;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Printing;
using System.Drawing.Imaging;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using ClassLibrary1;
using C1.Win.C1Chart;
using C1.Win.C1FlexGrid;
using Infragistics.Win.UltraWinToolbars;

namespace Zenrara.NSSpecSearch
{
    /// <summary>
    /// Form that plots the candidate models listed in FrmSpecSearch.Grid1, as fit value against
    /// number of parameters. Closing only hides it, so one instance is reused through DefInstance.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public class FrmPlot : Form
    {
        /// <summary>
        /// Container that owns ToolTip1 and the toolbar manager UBar1; Dispose releases it together
        /// with them.
        /// </summary>
        private System.ComponentModel.IContainer components;
        public System.Windows.Forms.ToolTip ToolTip1;
        public System.Windows.Forms.Label Label2;
        /// <summary>
        /// PicturePlot, PictureFit and PictureValue form the option column on the left of
        /// PictureClient; FrmPlot_Load stacks them and FrmPlot_Layout sizes the chart panel beside
        /// them.
        /// </summary>
        public System.Windows.Forms.Panel PicturePlot;
        public System.Windows.Forms.Label Label1;
        public System.Windows.Forms.Panel PictureFit;
        public System.Windows.Forms.Label Label3;
        public System.Windows.Forms.Panel PictureValue;
        public System.Windows.Forms.Panel PictureClient;
        public System.Windows.Forms.PictureBox ImageTouch;
        public System.Windows.Forms.PictureBox ImageTruck;
        internal System.Windows.Forms.ContextMenu ContextMenu1;
        internal System.Windows.Forms.MenuItem MenuItem1;
        internal System.Windows.Forms.MenuItem MenuItem2;
        internal System.Windows.Forms.MenuItem MenuItem3;
        /// <summary>
        /// Visible fit-values box. Its text is never typed directly: ShowFitMeasuresInBox replaces
        /// it with Rich2's RTF, and the plot-type handler clears it.
        /// </summary>
        internal System.Windows.Forms.RichTextBox Rich1;
        /// <summary>
        /// Scratch box, hidden in FrmPlot_Load, where Append and AppendSubscripted build the
        /// formatted text before it is copied to Rich1.
        /// </summary>
        internal System.Windows.Forms.RichTextBox Rich2;
        public System.Windows.Forms.RadioButton RadioFit_CMin;
        public System.Windows.Forms.RadioButton RadioFit_Difference;
        public System.Windows.Forms.RadioButton RadioFit_AIC;
        public System.Windows.Forms.RadioButton RadioFit_BCC;
        public System.Windows.Forms.RadioButton RadioFit_BIC;
        public System.Windows.Forms.RadioButton RadioFit_Ratio;
        public System.Windows.Forms.RadioButton RadioPlot_Scatter;
        public System.Windows.Forms.RadioButton RadioPlot_BestFit;
        public System.Windows.Forms.RadioButton RadioPlot_Scree;
        /// <summary>
        /// The three charts share panelChart and all dock to fill it, so they overlap;
        /// OptionPlot_0_CheckedChanged makes only the chart for the checked button visible.
        /// </summary>
        internal C1Chart chart1Scatter;
        internal C1Chart chart1BestFit;
        internal C1Chart chart1Scree;
        /// <summary>
        /// Toolbar manager; clicks on its tools go to UBar1_ToolClick, and LocalizeToolbar sets its
        /// captions.
        /// </summary>
        internal UltraToolbarsManager UBar1;
        internal UltraToolbarsDockArea _frmSpecSearch_Toolbars_Dock_Area_Top;
        internal UltraToolbarsDockArea _frmSpecSearch_Toolbars_Dock_Area_Bottom;
        internal UltraToolbarsDockArea _frmSpecSearch_Toolbars_Dock_Area_Left;
        internal UltraToolbarsDockArea _frmSpecSearch_Toolbars_Dock_Area_Right;
        internal System.Windows.Forms.Panel panelChart;
        /// <summary>
        /// Instance returned by DefInstance. Either DefInstance or the constructor sets it, and it
        /// stays null until one of them runs.
        /// </summary>
        private static FrmPlot m_vb6FormDefInstance;
        /// <summary>
        /// True only while DefInstance is running the constructor, so that constructor call
        /// registers itself as the default.
        /// </summary>
        private static bool m_InitializingDefInstance;
        private bool ChartMouseMoving_BeenHere = false;
        /// <summary>
        /// Grid column of the first fit measure (C). Fit columns 5..10 map to option indexes 0..5.
        /// </summary>
        private const short OptionFitOffset = 5;
        /// <summary>
        /// Set while ChartMouseMoving runs; a move event that arrives in that time is dropped.
        /// </summary>
        private bool ChartMouseMoving_Busy;
        private bool ShowFitMeasuresInBox_Busy;
        private bool DrawLine_Busy;
        /// <summary>
        /// Last fit column drawn by DrawBestFitOrScreePlot. It starts at 0, so while no fit button
        /// has yet been checked a zero column stays zero and the chart is hidden.
        /// </summary>
        private int DrawBestFitOrScreePlot_PreviousCol;
        /// <summary>
        /// Re-entrancy guards. DrawLine calls ShowFitMeasuresInBox, which refreshes the form, and
        /// mouse moves can arrive while a redraw is still running.
        /// </summary>
        private bool UBar1_ToolClick_Busy;
        /// <summary>
        /// Becomes true at the end of FrmPlot_Load. FrmPlot_Layout and OptionPlot_0_CheckedChanged
        /// do nothing until then.
        /// </summary>
        private bool MeIsLoaded = false;
        /// <summary>
        /// Model number for each plotted point, by index: point i of series 0 belongs to
        /// DisplayedModelNumbers[i]. ShowCloseModels relies on this, and CalculateDelta shifts the
        /// entries so they stay aligned with the scree points.
        /// </summary>
        private int[] DisplayedModelNumbers;
        /// <summary>
        /// Holds the model chosen from the point menu. ChartMouseMoving sets it to -999 on each
        /// handled move.
        /// </summary>
        private int SelectedModelNumber;
        /// <summary>
        /// Count of points in series 0 of the last plot. ChartMouseMoving returns at once while it
        /// is 0, and DrawBestFitOrScreePlot sets it to 0 before drawing, so a chart that ends up
        /// empty ignores the mouse.
        /// </summary>
        private int NDisplayedPoints;
        /// <summary>
        /// 0 means no line is drawn, 1 means a line with a fixed slope (Isocontour), and 2 means a
        /// line through the point (gNSampleMoments, 0) (DrawLineRatio).
        /// </summary>
        private short LineDrawn;
        /// <summary>
        /// The fit line in data units of the scatter chart, y = m_Intercept + m_Slope * x. DrawLine
        /// sets both values; PointCloseToLine and later drags read them.
        /// </summary>
        private double m_Intercept;
        private double m_Slope;
        /// <summary>
        /// Set by a left press on the scatter chart and cleared by the release. Only the scatter
        /// chart sets it, so a drag can start only there.
        /// </summary>
        private bool MouseIsDown;
        /// <summary>
        /// True from the moment a press over the line turns into a drag until the left button is
        /// released on the scatter chart.
        /// </summary>
        private bool MovingLineNow;
        /// <summary>
        /// Copies of the last plotted x (parameters) and y (fit) values. The best-point searches
        /// read them after PlotArray.
        /// </summary>
        private double[] vx;
        private double[] vy;
        /// <summary>
        /// While true, UpdatePlot returns without drawing. Init sets it so that checking several
        /// buttons produces one redraw.
        /// </summary>
        private bool SuppressUpdate;
        [DllImport("gdi32", EntryPoint = "CreateEnhMetaFileA", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        private static extern int CreateEnhMetaFileZ(int hdcRef, string lpFileName, int x, string lpDescription);
        [DllImport("gdi32", EntryPoint = "CloseEnhMetaFile", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        private static extern int CloseEnhMetaFile(int hDC);
        [DllImport("user32", EntryPoint = "OpenClipboard", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        private static extern int OpenClipboard(int hWnd);
        [DllImport("user32", EntryPoint = "EmptyClipboard", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        private static extern int EmptyClipboard();
        [DllImport("user32", EntryPoint = "CloseClipboard", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        private static extern int CloseClipboard();
        [DllImport("user32", EntryPoint = "SetClipboardData", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        private static extern int SetClipboardData(int wFormat, int hMem);
        public FrmPlot()
        {
            // The first instance becomes the shared default only if DefInstance is creating it, or
            // if this form's type declares the assembly entry point. Other instances stay
            // independent.
            if (m_vb6FormDefInstance == null)
            {
                if (m_InitializingDefInstance)
                {
                    m_vb6FormDefInstance = this;
                }
                else
                {
                    try
                    {
                        // EntryPoint can be null for a library assembly. The resulting exception
                        // is swallowed, so the instance is simply not registered.
                        if (Assembly.GetExecutingAssembly().EntryPoint.DeclaringType == GetType())
                        {
                            m_vb6FormDefInstance = this;
                        }
                    }
                    catch
                    {
                    }
                }
            }
            // Event handlers are attached at the end of InitializeComponent, so none of this
            // form's handlers run while the designer properties are being set.
            InitializeComponent();
        }

        /// <summary>
        /// Releasing components also disposes the tooltip and toolbar manager it owns; base.Dispose
        /// then disposes the controls.
        /// </summary>
        protected override void Dispose(bool Disposing)
        {
            if (Disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(Disposing);
        }

        /// <summary>
        /// Designer layout. Many positions set here are replaced at run time: FrmPlot_Load stacks
        /// the option panels, and FrmPlot_Layout resizes panelChart to fill the space beside them.
        /// </summary>
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(FrmPlot));
            UltraToolbar ultraToolbar1 = new UltraToolbar("Specification Search");
            StateButtonTool stateButtonTool1 = new StateButtonTool("toolCopy", "");
            StateButtonTool stateButtonTool2 = new StateButtonTool("toolPrint", "");
            StateButtonTool stateButtonTool3 = new StateButtonTool("toolPreview", "");
            StateButtonTool stateButtonTool4 = new StateButtonTool("toolHelpAbout", "");
            StateButtonTool stateButtonTool5 = new StateButtonTool("toolHelpContents", "");
            StateButtonTool stateButtonTool6 = new StateButtonTool("toolHelpContents", "");
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            StateButtonTool stateButtonTool7 = new StateButtonTool("toolHelpAbout", "");
            Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance4 = new Infragistics.Win.Appearance();
            StateButtonTool stateButtonTool8 = new StateButtonTool("toolPrint", "");
            Infragistics.Win.Appearance appearance5 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance6 = new Infragistics.Win.Appearance();
            StateButtonTool stateButtonTool9 = new StateButtonTool("toolCopy", "");
            Infragistics.Win.Appearance appearance7 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance8 = new Infragistics.Win.Appearance();
            PopupMenuTool popupMenuTool1 = new PopupMenuTool("PopupContext");
            StateButtonTool stateButtonTool10 = new StateButtonTool("toolPreview", "");
            Infragistics.Win.Appearance appearance9 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance10 = new Infragistics.Win.Appearance();
            ToolTip1 = new System.Windows.Forms.ToolTip(components);
            PictureClient = new System.Windows.Forms.Panel();
            panelChart = new System.Windows.Forms.Panel();
            chart1Scatter = new C1Chart();
            chart1BestFit = new C1Chart();
            chart1Scree = new C1Chart();
            Rich2 = new System.Windows.Forms.RichTextBox();
            PicturePlot = new System.Windows.Forms.Panel();
            RadioPlot_Scatter = new System.Windows.Forms.RadioButton();
            RadioPlot_Scree = new System.Windows.Forms.RadioButton();
            RadioPlot_BestFit = new System.Windows.Forms.RadioButton();
            Label2 = new System.Windows.Forms.Label();
            PictureFit = new System.Windows.Forms.Panel();
            RadioFit_Ratio = new System.Windows.Forms.RadioButton();
            RadioFit_BIC = new System.Windows.Forms.RadioButton();
            RadioFit_BCC = new System.Windows.Forms.RadioButton();
            RadioFit_AIC = new System.Windows.Forms.RadioButton();
            RadioFit_Difference = new System.Windows.Forms.RadioButton();
            RadioFit_CMin = new System.Windows.Forms.RadioButton();
            Label1 = new System.Windows.Forms.Label();
            PictureValue = new System.Windows.Forms.Panel();
            Rich1 = new System.Windows.Forms.RichTextBox();
            Label3 = new System.Windows.Forms.Label();
            ImageTouch = new System.Windows.Forms.PictureBox();
            ImageTruck = new System.Windows.Forms.PictureBox();
            ContextMenu1 = new System.Windows.Forms.ContextMenu();
            MenuItem1 = new System.Windows.Forms.MenuItem();
            MenuItem2 = new System.Windows.Forms.MenuItem();
            MenuItem3 = new System.Windows.Forms.MenuItem();
            UBar1 = new UltraToolbarsManager(components);
            _frmSpecSearch_Toolbars_Dock_Area_Top = new UltraToolbarsDockArea();
            _frmSpecSearch_Toolbars_Dock_Area_Bottom = new UltraToolbarsDockArea();
            _frmSpecSearch_Toolbars_Dock_Area_Left = new UltraToolbarsDockArea();
            _frmSpecSearch_Toolbars_Dock_Area_Right = new UltraToolbarsDockArea();
            PictureClient.SuspendLayout();
            panelChart.SuspendLayout();
            ((ISupportInitialize)chart1Scatter).BeginInit();
            ((ISupportInitialize)chart1BestFit).BeginInit();
            ((ISupportInitialize)chart1Scree).BeginInit();
            PicturePlot.SuspendLayout();
            PictureFit.SuspendLayout();
            PictureValue.SuspendLayout();
            ((ISupportInitialize)ImageTouch).BeginInit();
            ((ISupportInitialize)ImageTruck).BeginInit();
            ((ISupportInitialize)UBar1).BeginInit();
            SuspendLayout();
            // 
            // PictureClient
            // 
            PictureClient.BackColor = System.Drawing.SystemColors.Control;
            PictureClient.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            PictureClient.Controls.Add(panelChart);
            PictureClient.Controls.Add(Rich2);
            PictureClient.Controls.Add(PicturePlot);
            PictureClient.Controls.Add(PictureFit);
            PictureClient.Controls.Add(PictureValue);
            PictureClient.Cursor = System.Windows.Forms.Cursors.Default;
            PictureClient.Dock = System.Windows.Forms.DockStyle.Fill;
            PictureClient.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            PictureClient.ForeColor = System.Drawing.SystemColors.ControlText;
            PictureClient.Location = new System.Drawing.Point(0, 28);
            PictureClient.Name = "PictureClient";
            PictureClient.RightToLeft = System.Windows.Forms.RightToLeft.No;
            PictureClient.Size = new System.Drawing.Size(527, 370);
            PictureClient.TabIndex = 0;
            PictureClient.TabStop = true;
            PictureClient.Tag = "/0/0/";
            // 
            // panelChart
            // 
            panelChart.Controls.Add(chart1Scatter);
            panelChart.Controls.Add(chart1BestFit);
            panelChart.Controls.Add(chart1Scree);
            panelChart.Location = new System.Drawing.Point(112, 40);
            panelChart.Name = "panelChart";
            panelChart.Size = new System.Drawing.Size(376, 136);
            panelChart.TabIndex = 21;
            // 
            // chart1Scatter
            // 
            chart1Scatter.Dock = System.Windows.Forms.DockStyle.Fill;
            chart1Scatter.Font = new Font("Arial", 8f);
            chart1Scatter.Location = new System.Drawing.Point(0, 0);
            chart1Scatter.Name = "chart1Scatter";
            chart1Scatter.PropBag = resources.GetString("chart1Scatter.PropBag");
            chart1Scatter.Size = new System.Drawing.Size(376, 136);
            chart1Scatter.TabIndex = 18;
            chart1Scatter.Tag = "/0/11630/";
            // 
            // chart1BestFit
            // 
            chart1BestFit.Dock = System.Windows.Forms.DockStyle.Fill;
            chart1BestFit.Font = new Font("Arial", 8f);
            chart1BestFit.Location = new System.Drawing.Point(0, 0);
            chart1BestFit.Name = "chart1BestFit";
            chart1BestFit.PropBag = resources.GetString("chart1BestFit.PropBag");
            chart1BestFit.Size = new System.Drawing.Size(376, 136);
            chart1BestFit.TabIndex = 19;
            chart1BestFit.Tag = "/0/11650/";
            // 
            // chart1Scree
            // 
            chart1Scree.Dock = System.Windows.Forms.DockStyle.Fill;
            chart1Scree.Font = new Font("Arial", 8f);
            chart1Scree.Location = new System.Drawing.Point(0, 0);
            chart1Scree.Name = "chart1Scree";
            chart1Scree.PropBag = resources.GetString("chart1Scree.PropBag");
            chart1Scree.Size = new System.Drawing.Size(376, 136);
            chart1Scree.TabIndex = 20;
            chart1Scree.Tag = "/0/11640/";
            // 
            // Rich2
            // 
            Rich2.Location = new System.Drawing.Point(176, 184);
            Rich2.Name = "Rich2";
            Rich2.Size = new System.Drawing.Size(96, 24);
            Rich2.TabIndex = 17;
            Rich2.Text = "RichTextBox1";
            // 
            // PicturePlot
            // 
            PicturePlot.BackColor = System.Drawing.SystemColors.Control;
            PicturePlot.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            PicturePlot.Controls.Add(RadioPlot_Scatter);
            PicturePlot.Controls.Add(RadioPlot_Scree);
            PicturePlot.Controls.Add(RadioPlot_BestFit);
            PicturePlot.Controls.Add(Label2);
            PicturePlot.Cursor = System.Windows.Forms.Cursors.Default;
            PicturePlot.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            PicturePlot.ForeColor = System.Drawing.SystemColors.ControlText;
            PicturePlot.Location = new System.Drawing.Point(0, 0);
            PicturePlot.Name = "PicturePlot";
            PicturePlot.RightToLeft = System.Windows.Forms.RightToLeft.No;
            PicturePlot.Size = new System.Drawing.Size(115, 81);
            PicturePlot.TabIndex = 13;
            PicturePlot.TabStop = true;
            PicturePlot.Tag = "/0/0/";
            // 
            // RadioPlot_Scatter
            // 
            RadioPlot_Scatter.BackColor = System.Drawing.SystemColors.Control;
            RadioPlot_Scatter.Cursor = System.Windows.Forms.Cursors.Default;
            RadioPlot_Scatter.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            RadioPlot_Scatter.ForeColor = System.Drawing.SystemColors.ControlText;
            RadioPlot_Scatter.Location = new System.Drawing.Point(8, 16);
            RadioPlot_Scatter.Name = "RadioPlot_Scatter";
            RadioPlot_Scatter.RightToLeft = System.Windows.Forms.RightToLeft.No;
            RadioPlot_Scatter.Size = new System.Drawing.Size(120, 17);
            RadioPlot_Scatter.TabIndex = 16;
            RadioPlot_Scatter.TabStop = true;
            RadioPlot_Scatter.Tag = "/0/11431/";
            RadioPlot_Scatter.Text = "&Scatter";
            RadioPlot_Scatter.UseVisualStyleBackColor = false;
            // 
            // RadioPlot_Scree
            // 
            RadioPlot_Scree.BackColor = System.Drawing.SystemColors.Control;
            RadioPlot_Scree.Cursor = System.Windows.Forms.Cursors.Default;
            RadioPlot_Scree.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            RadioPlot_Scree.ForeColor = System.Drawing.SystemColors.ControlText;
            RadioPlot_Scree.Location = new System.Drawing.Point(8, 48);
            RadioPlot_Scree.Name = "RadioPlot_Scree";
            RadioPlot_Scree.RightToLeft = System.Windows.Forms.RightToLeft.No;
            RadioPlot_Scree.Size = new System.Drawing.Size(120, 17);
            RadioPlot_Scree.TabIndex = 15;
            RadioPlot_Scree.TabStop = true;
            RadioPlot_Scree.Tag = "/0/11433/";
            RadioPlot_Scree.Text = "Scre&e";
            RadioPlot_Scree.UseVisualStyleBackColor = false;
            // 
            // RadioPlot_BestFit
            // 
            RadioPlot_BestFit.BackColor = System.Drawing.SystemColors.Control;
            RadioPlot_BestFit.Cursor = System.Windows.Forms.Cursors.Default;
            RadioPlot_BestFit.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            RadioPlot_BestFit.ForeColor = System.Drawing.SystemColors.ControlText;
            RadioPlot_BestFit.Location = new System.Drawing.Point(8, 32);
            RadioPlot_BestFit.Name = "RadioPlot_BestFit";
            RadioPlot_BestFit.RightToLeft = System.Windows.Forms.RightToLeft.No;
            RadioPlot_BestFit.Size = new System.Drawing.Size(120, 17);
            RadioPlot_BestFit.TabIndex = 14;
            RadioPlot_BestFit.TabStop = true;
            RadioPlot_BestFit.Tag = "/0/11432/";
            RadioPlot_BestFit.Text = "Best fi&t";
            RadioPlot_BestFit.UseVisualStyleBackColor = false;
            // 
            // Label2
            // 
            Label2.BackColor = System.Drawing.SystemColors.Control;
            Label2.Cursor = System.Windows.Forms.Cursors.Default;
            Label2.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            Label2.ForeColor = System.Drawing.SystemColors.ControlText;
            Label2.Location = new System.Drawing.Point(8, 0);
            Label2.Name = "Label2";
            Label2.RightToLeft = System.Windows.Forms.RightToLeft.No;
            Label2.Size = new System.Drawing.Size(73, 17);
            Label2.TabIndex = 17;
            Label2.Tag = "//11441/";
            Label2.Text = "Plot type";
            Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // PictureFit
            // 
            PictureFit.BackColor = System.Drawing.SystemColors.Control;
            PictureFit.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            PictureFit.Controls.Add(RadioFit_Ratio);
            PictureFit.Controls.Add(RadioFit_BIC);
            PictureFit.Controls.Add(RadioFit_BCC);
            PictureFit.Controls.Add(RadioFit_AIC);
            PictureFit.Controls.Add(RadioFit_Difference);
            PictureFit.Controls.Add(RadioFit_CMin);
            PictureFit.Controls.Add(Label1);
            PictureFit.Cursor = System.Windows.Forms.Cursors.Default;
            PictureFit.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            PictureFit.ForeColor = System.Drawing.SystemColors.ControlText;
            PictureFit.Location = new System.Drawing.Point(0, 80);
            PictureFit.Name = "PictureFit";
            PictureFit.RightToLeft = System.Windows.Forms.RightToLeft.No;
            PictureFit.Size = new System.Drawing.Size(89, 161);
            PictureFit.TabIndex = 5;
            PictureFit.TabStop = true;
            PictureFit.Tag = "/0/0/";
            // 
            // RadioFit_Ratio
            // 
            RadioFit_Ratio.BackColor = System.Drawing.SystemColors.Control;
            RadioFit_Ratio.Cursor = System.Windows.Forms.Cursors.Default;
            RadioFit_Ratio.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            RadioFit_Ratio.ForeColor = System.Drawing.SystemColors.ControlText;
            RadioFit_Ratio.Location = new System.Drawing.Point(8, 136);
            RadioFit_Ratio.Name = "RadioFit_Ratio";
            RadioFit_Ratio.RightToLeft = System.Windows.Forms.RightToLeft.No;
            RadioFit_Ratio.Size = new System.Drawing.Size(73, 17);
            RadioFit_Ratio.TabIndex = 11;
            RadioFit_Ratio.TabStop = true;
            RadioFit_Ratio.Tag = "/0/11439/";
            RadioFit_Ratio.Text = "C / d&f";
            RadioFit_Ratio.UseVisualStyleBackColor = false;
            // 
            // RadioFit_BIC
            // 
            RadioFit_BIC.BackColor = System.Drawing.SystemColors.Control;
            RadioFit_BIC.Cursor = System.Windows.Forms.Cursors.Default;
            RadioFit_BIC.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            RadioFit_BIC.ForeColor = System.Drawing.SystemColors.ControlText;
            RadioFit_BIC.Location = new System.Drawing.Point(8, 112);
            RadioFit_BIC.Name = "RadioFit_BIC";
            RadioFit_BIC.RightToLeft = System.Windows.Forms.RightToLeft.No;
            RadioFit_BIC.Size = new System.Drawing.Size(73, 17);
            RadioFit_BIC.TabIndex = 10;
            RadioFit_BIC.TabStop = true;
            RadioFit_BIC.Tag = "/0/11438/";
            RadioFit_BIC.Text = "B&IC";
            RadioFit_BIC.UseVisualStyleBackColor = false;
            // 
            // RadioFit_BCC
            // 
            RadioFit_BCC.BackColor = System.Drawing.SystemColors.Control;
            RadioFit_BCC.Cursor = System.Windows.Forms.Cursors.Default;
            RadioFit_BCC.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            RadioFit_BCC.ForeColor = System.Drawing.SystemColors.ControlText;
            RadioFit_BCC.Location = new System.Drawing.Point(8, 88);
            RadioFit_BCC.Name = "RadioFit_BCC";
            RadioFit_BCC.RightToLeft = System.Windows.Forms.RightToLeft.No;
            RadioFit_BCC.Size = new System.Drawing.Size(73, 17);
            RadioFit_BCC.TabIndex = 9;
            RadioFit_BCC.TabStop = true;
            RadioFit_BCC.Tag = "/0/11437/";
            RadioFit_BCC.Text = "&BCC";
            RadioFit_BCC.UseVisualStyleBackColor = false;
            // 
            // RadioFit_AIC
            // 
            RadioFit_AIC.BackColor = System.Drawing.SystemColors.Control;
            RadioFit_AIC.Cursor = System.Windows.Forms.Cursors.Default;
            RadioFit_AIC.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            RadioFit_AIC.ForeColor = System.Drawing.SystemColors.ControlText;
            RadioFit_AIC.Location = new System.Drawing.Point(8, 64);
            RadioFit_AIC.Name = "RadioFit_AIC";
            RadioFit_AIC.RightToLeft = System.Windows.Forms.RightToLeft.No;
            RadioFit_AIC.Size = new System.Drawing.Size(73, 17);
            RadioFit_AIC.TabIndex = 8;
            RadioFit_AIC.TabStop = true;
            RadioFit_AIC.Tag = "/0/11436/";
            RadioFit_AIC.Text = "&AIC";
            RadioFit_AIC.UseVisualStyleBackColor = false;
            // 
            // RadioFit_Difference
            // 
            RadioFit_Difference.BackColor = System.Drawing.SystemColors.Control;
            RadioFit_Difference.Cursor = System.Windows.Forms.Cursors.Default;
            RadioFit_Difference.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            RadioFit_Difference.ForeColor = System.Drawing.SystemColors.ControlText;
            RadioFit_Difference.Location = new System.Drawing.Point(8, 40);
            RadioFit_Difference.Name = "RadioFit_Difference";
            RadioFit_Difference.RightToLeft = System.Windows.Forms.RightToLeft.No;
            RadioFit_Difference.Size = new System.Drawing.Size(73, 17);
            RadioFit_Difference.TabIndex = 7;
            RadioFit_Difference.TabStop = true;
            RadioFit_Difference.Tag = "/0/11435/";
            RadioFit_Difference.Text = "C - &df";
            RadioFit_Difference.UseVisualStyleBackColor = false;
            // 
            // RadioFit_CMin
            // 
            RadioFit_CMin.BackColor = System.Drawing.SystemColors.Control;
            RadioFit_CMin.Cursor = System.Windows.Forms.Cursors.Default;
            RadioFit_CMin.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            RadioFit_CMin.ForeColor = System.Drawing.SystemColors.ControlText;
            RadioFit_CMin.Location = new System.Drawing.Point(8, 16);
            RadioFit_CMin.Name = "RadioFit_CMin";
            RadioFit_CMin.RightToLeft = System.Windows.Forms.RightToLeft.No;
            RadioFit_CMin.Size = new System.Drawing.Size(73, 17);
            RadioFit_CMin.TabIndex = 6;
            RadioFit_CMin.TabStop = true;
            RadioFit_CMin.Tag = "/0/11434/";
            RadioFit_CMin.Text = "&C";
            RadioFit_CMin.UseVisualStyleBackColor = false;
            // 
            // Label1
            // 
            Label1.BackColor = System.Drawing.SystemColors.Control;
            Label1.Cursor = System.Windows.Forms.Cursors.Default;
            Label1.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            Label1.ForeColor = System.Drawing.SystemColors.ControlText;
            Label1.Location = new System.Drawing.Point(8, 0);
            Label1.Name = "Label1";
            Label1.RightToLeft = System.Windows.Forms.RightToLeft.No;
            Label1.Size = new System.Drawing.Size(73, 17);
            Label1.TabIndex = 12;
            Label1.Tag = "//11442/";
            Label1.Text = "Fit measure";
            Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // PictureValue
            // 
            PictureValue.BackColor = System.Drawing.SystemColors.Control;
            PictureValue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            PictureValue.Controls.Add(Rich1);
            PictureValue.Controls.Add(Label3);
            PictureValue.Cursor = System.Windows.Forms.Cursors.Default;
            PictureValue.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            PictureValue.ForeColor = System.Drawing.SystemColors.ControlText;
            PictureValue.Location = new System.Drawing.Point(8, 248);
            PictureValue.Name = "PictureValue";
            PictureValue.RightToLeft = System.Windows.Forms.RightToLeft.No;
            PictureValue.Size = new System.Drawing.Size(81, 97);
            PictureValue.TabIndex = 2;
            PictureValue.TabStop = true;
            PictureValue.Tag = "/0/11440/";
            // 
            // Rich1
            // 
            Rich1.BackColor = System.Drawing.SystemColors.Control;
            Rich1.BorderStyle = System.Windows.Forms.BorderStyle.None;
            Rich1.Location = new System.Drawing.Point(16, 40);
            Rich1.Name = "Rich1";
            Rich1.Size = new System.Drawing.Size(40, 32);
            Rich1.TabIndex = 5;
            Rich1.Text = "";
            // 
            // Label3
            // 
            Label3.BackColor = System.Drawing.SystemColors.Control;
            Label3.Cursor = System.Windows.Forms.Cursors.Default;
            Label3.Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            Label3.ForeColor = System.Drawing.SystemColors.ControlText;
            Label3.Location = new System.Drawing.Point(8, 0);
            Label3.Name = "Label3";
            Label3.RightToLeft = System.Windows.Forms.RightToLeft.No;
            Label3.Size = new System.Drawing.Size(65, 17);
            Label3.TabIndex = 4;
            Label3.Tag = "//11440/";
            Label3.Text = "Fit values";
            Label3.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // ImageTouch
            // 
            ImageTouch.Cursor = System.Windows.Forms.Cursors.Default;
            ImageTouch.Location = new System.Drawing.Point(216, 312);
            ImageTouch.Name = "ImageTouch";
            ImageTouch.Size = new System.Drawing.Size(49, 33);
            ImageTouch.TabIndex = 1;
            ImageTouch.TabStop = false;
            ImageTouch.Tag = "//0/";
            // 
            // ImageTruck
            // 
            ImageTruck.Cursor = System.Windows.Forms.Cursors.Default;
            ImageTruck.Location = new System.Drawing.Point(88, 312);
            ImageTruck.Name = "ImageTruck";
            ImageTruck.Size = new System.Drawing.Size(33, 33);
            ImageTruck.TabIndex = 2;
            ImageTruck.TabStop = false;
            ImageTruck.Tag = "//0/";
            // 
            // ContextMenu1
            // 
            ContextMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] { MenuItem1, MenuItem2, MenuItem3 });
            // 
            // MenuItem1
            // 
            MenuItem1.Index = 0;
            MenuItem1.Text = "alpha alpha";
            // 
            // MenuItem2
            // 
            MenuItem2.Index = 1;
            MenuItem2.Text = "beta beta";
            // 
            // MenuItem3
            // 
            MenuItem3.Index = 2;
            MenuItem3.Text = "gamma gamma";
            // 
            // UBar1
            // 
            UBar1.DesignerFlags = 1;
            UBar1.DockWithinContainer = this;
            UBar1.DockWithinContainerBaseType = typeof(System.Windows.Forms.Form);
            UBar1.ImageTransparentColor = System.Drawing.Color.Silver;
            UBar1.ShowFullMenusDelay = 500;
            UBar1.ShowShortcutsInToolTips = true;
            UBar1.Style = ToolbarStyle.Office2003;
            ultraToolbar1.DockedColumn = 0;
            ultraToolbar1.DockedRow = 0;
            ultraToolbar1.NonInheritedTools.AddRange(new ToolBase[] { stateButtonTool1, stateButtonTool2, stateButtonTool3, stateButtonTool4, stateButtonTool5 });
            ultraToolbar1.Text = "Specification Search";
            UBar1.Toolbars.AddRange(new UltraToolbar[] { ultraToolbar1 });
            appearance1.Image = resources.GetObject("Appearance1.Image");
            stateButtonTool6.SharedProps.AppearancesLarge.Appearance = appearance1;
            appearance2.Image = resources.GetObject("Appearance2.Image");
            stateButtonTool6.SharedProps.AppearancesSmall.Appearance = appearance2;
            stateButtonTool6.SharedProps.Caption = "Help";
            appearance3.Image = resources.GetObject("Appearance3.Image");
            stateButtonTool7.SharedProps.AppearancesLarge.Appearance = appearance3;
            appearance4.Image = resources.GetObject("Appearance4.Image");
            stateButtonTool7.SharedProps.AppearancesSmall.Appearance = appearance4;
            stateButtonTool7.SharedProps.Caption = "About this program";
            appearance5.Image = resources.GetObject("Appearance5.Image");
            stateButtonTool8.SharedProps.AppearancesLarge.Appearance = appearance5;
            appearance6.Image = resources.GetObject("Appearance6.Image");
            stateButtonTool8.SharedProps.AppearancesSmall.Appearance = appearance6;
            stateButtonTool8.SharedProps.Caption = "Print";
            stateButtonTool8.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlP;
            appearance7.Image = resources.GetObject("Appearance7.Image");
            stateButtonTool9.SharedProps.AppearancesLarge.Appearance = appearance7;
            appearance8.Image = resources.GetObject("Appearance8.Image");
            stateButtonTool9.SharedProps.AppearancesSmall.Appearance = appearance8;
            stateButtonTool9.SharedProps.Caption = "C&opy to clipboard";
            stateButtonTool9.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlC;
            popupMenuTool1.SharedProps.Caption = "PopupContext";
            appearance9.Image = resources.GetObject("Appearance9.Image");
            stateButtonTool10.SharedProps.AppearancesLarge.Appearance = appearance9;
            appearance10.Image = resources.GetObject("Appearance10.Image");
            stateButtonTool10.SharedProps.AppearancesSmall.Appearance = appearance10;
            stateButtonTool10.SharedProps.Caption = "Print preview";
            UBar1.Tools.AddRange(new ToolBase[] { stateButtonTool6, stateButtonTool7, stateButtonTool8, stateButtonTool9, popupMenuTool1, stateButtonTool10 });
            // 
            // _frmSpecSearch_Toolbars_Dock_Area_Top
            // 
            _frmSpecSearch_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            _frmSpecSearch_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(158, 190, 245);
            _frmSpecSearch_Toolbars_Dock_Area_Top.DockedPosition = DockedPosition.Top;
            _frmSpecSearch_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText;
            _frmSpecSearch_Toolbars_Dock_Area_Top.Location = new System.Drawing.Point(0, 0);
            _frmSpecSearch_Toolbars_Dock_Area_Top.Name = "_frmSpecSearch_Toolbars_Dock_Area_Top";
            _frmSpecSearch_Toolbars_Dock_Area_Top.Size = new System.Drawing.Size(527, 28);
            _frmSpecSearch_Toolbars_Dock_Area_Top.ToolbarsManager = UBar1;
            // 
            // _frmSpecSearch_Toolbars_Dock_Area_Bottom
            // 
            _frmSpecSearch_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            _frmSpecSearch_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(158, 190, 245);
            _frmSpecSearch_Toolbars_Dock_Area_Bottom.DockedPosition = DockedPosition.Bottom;
            _frmSpecSearch_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText;
            _frmSpecSearch_Toolbars_Dock_Area_Bottom.Location = new System.Drawing.Point(0, 398);
            _frmSpecSearch_Toolbars_Dock_Area_Bottom.Name = "_frmSpecSearch_Toolbars_Dock_Area_Bottom";
            _frmSpecSearch_Toolbars_Dock_Area_Bottom.Size = new System.Drawing.Size(527, 0);
            _frmSpecSearch_Toolbars_Dock_Area_Bottom.ToolbarsManager = UBar1;
            // 
            // _frmSpecSearch_Toolbars_Dock_Area_Left
            // 
            _frmSpecSearch_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            _frmSpecSearch_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(158, 190, 245);
            _frmSpecSearch_Toolbars_Dock_Area_Left.DockedPosition = DockedPosition.Left;
            _frmSpecSearch_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText;
            _frmSpecSearch_Toolbars_Dock_Area_Left.Location = new System.Drawing.Point(0, 28);
            _frmSpecSearch_Toolbars_Dock_Area_Left.Name = "_frmSpecSearch_Toolbars_Dock_Area_Left";
            _frmSpecSearch_Toolbars_Dock_Area_Left.Size = new System.Drawing.Size(0, 370);
            _frmSpecSearch_Toolbars_Dock_Area_Left.ToolbarsManager = UBar1;
            // 
            // _frmSpecSearch_Toolbars_Dock_Area_Right
            // 
            _frmSpecSearch_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            _frmSpecSearch_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(158, 190, 245);
            _frmSpecSearch_Toolbars_Dock_Area_Right.DockedPosition = DockedPosition.Right;
            _frmSpecSearch_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText;
            _frmSpecSearch_Toolbars_Dock_Area_Right.Location = new System.Drawing.Point(527, 28);
            _frmSpecSearch_Toolbars_Dock_Area_Right.Name = "_frmSpecSearch_Toolbars_Dock_Area_Right";
            _frmSpecSearch_Toolbars_Dock_Area_Right.Size = new System.Drawing.Size(0, 370);
            _frmSpecSearch_Toolbars_Dock_Area_Right.ToolbarsManager = UBar1;
            // 
            // FrmPlot
            // 
            AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            BackColor = System.Drawing.SystemColors.Control;
            ClientSize = new System.Drawing.Size(527, 398);
            Controls.Add(PictureClient);
            Controls.Add(ImageTouch);
            Controls.Add(ImageTruck);
            Controls.Add(_frmSpecSearch_Toolbars_Dock_Area_Right);
            Controls.Add(_frmSpecSearch_Toolbars_Dock_Area_Left);
            Controls.Add(_frmSpecSearch_Toolbars_Dock_Area_Top);
            Controls.Add(_frmSpecSearch_Toolbars_Dock_Area_Bottom);
            Cursor = System.Windows.Forms.Cursors.Default;
            Font = new Font("Arial", 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            Icon = (Icon)resources.GetObject("$this.Icon");
            KeyPreview = true;
            Location = new System.Drawing.Point(3, 18);
            Name = "frmPlot";
            RightToLeft = System.Windows.Forms.RightToLeft.No;
            StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            Tag = "/11430";
            Text = "Plot";
            PictureClient.ResumeLayout(false);
            panelChart.ResumeLayout(false);
            ((ISupportInitialize)chart1Scatter).EndInit();
            ((ISupportInitialize)chart1BestFit).EndInit();
            ((ISupportInitialize)chart1Scree).EndInit();
            PicturePlot.ResumeLayout(false);
            PictureFit.ResumeLayout(false);
            PictureValue.ResumeLayout(false);
            ((ISupportInitialize)ImageTouch).EndInit();
            ((ISupportInitialize)ImageTruck).EndInit();
            ((ISupportInitialize)UBar1).EndInit();
            ResumeLayout(false);
            chart1BestFit.MouseUp += Chart1BestFit_MouseUp;
            chart1Scatter.MouseDown += Chart1Scatter_MouseDown;
            chart1Scatter.MouseUp += Chart1Scatter_MouseUp;
            chart1BestFit.MouseMove += Chart1BestFit_MouseMove;
            chart1Scatter.MouseMove += Chart1Scatter_MouseMove;
            chart1Scree.MouseUp += Chart1Scree_MouseUp;
            chart1Scree.MouseMove += Chart1Scree_MouseMove;
            KeyUp += FrmPlot_KeyUp;
            Load += FrmPlot_Load;
            Layout += FrmPlot_Layout;
            Closing += FrmPlot_Closing;
            Closed += FrmPlot_Closed;
            RadioFit_CMin.CheckedChanged += OptionFit_0_CheckedChanged;
            RadioFit_Difference.CheckedChanged += OptionFit_0_CheckedChanged;
            RadioFit_AIC.CheckedChanged += OptionFit_0_CheckedChanged;
            RadioFit_BCC.CheckedChanged += OptionFit_0_CheckedChanged;
            RadioFit_BIC.CheckedChanged += OptionFit_0_CheckedChanged;
            RadioFit_Ratio.CheckedChanged += OptionFit_0_CheckedChanged;
            RadioPlot_Scatter.CheckedChanged += OptionPlot_0_CheckedChanged;
            RadioPlot_BestFit.CheckedChanged += OptionPlot_0_CheckedChanged;
            RadioPlot_Scree.CheckedChanged += OptionPlot_0_CheckedChanged;
            UBar1.ToolClick += UBar1_ToolClick;
        }

        /// <summary>
        /// Recreates the form whenever it is missing or has been disposed. The flag tells the
        /// constructor to register the new instance as the default.
        /// </summary>
        public static FrmPlot DefInstance
        {
            get
            {
                // The form is also rebuilt after it has been disposed, so a caller that kept the
                // old reference holds a different object from the one returned now.
                if (m_vb6FormDefInstance == null || m_vb6FormDefInstance.IsDisposed)
                {
                    m_InitializingDefInstance = true;
                    m_vb6FormDefInstance = new FrmPlot();
                    // The flag is cleared straight away, so a later new FrmPlot() made outside
                    // this getter is not registered.
                    m_InitializingDefInstance = false;
                }
                return m_vb6FormDefInstance;
            }
            set
            {
                // Assigning null makes the next read build a fresh form.
                m_vb6FormDefInstance = value;
            }
        }
       
        /// <summary>
        /// Print document shared by DoPrint and DoPreview. It is created on first use and then
        /// reused, so both print through MyDoc_PrintPage.
        /// </summary>
        private PrintDocument _myDoc = null;
        private PrintDocument MyDoc
        {
            [DebuggerNonUserCode()]
            get
            {
                return _myDoc;
            }
            // Assigning a new document moves the PrintPage handler over, so only the current
            // document has it attached.
            [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode()]
            set
            {
                // The old document loses its handler first, so printing it later would not call
                // MyDoc_PrintPage.
                if (_myDoc != null)
                {
                    _myDoc.PrintPage -= MyDoc_PrintPage;
                }
                _myDoc = value;
                if (value != null)
                {
                    _myDoc.PrintPage += MyDoc_PrintPage;
                }
            }
        }

        /// <summary>
        /// Resets the form to a scatterplot of C. SuppressUpdate stops each radio change from
        /// redrawing, so the plot is drawn once at the end.
        /// </summary>
        private void Init()
        {
            SuppressUpdate = true;
            // Checking Scatter raises OptionPlot_0_CheckedChanged, which sets which chart is
            // visible; its UpdatePlot call returns at once because of SuppressUpdate. If Scatter
            // is already checked, no event fires and visibility is left as it was.
            RadioPlot_Scatter.Checked = true;
            // OptionIndexFromCol(5) is always 0, so this always checks the C button.
            switch (OptionIndexFromCol(5))
            {
                case 0:
                    {
                        RadioFit_CMin.Checked = true;
                        break;
                    }

                case 1:
                    {
                        RadioFit_Difference.Checked = true;
                        break;
                    }

                case 2:
                    {
                        RadioFit_AIC.Checked = true;
                        break;
                    }

                case 3:
                    {
                        RadioFit_BCC.Checked = true;
                        break;
                    }

                case 4:
                    {
                        RadioFit_BIC.Checked = true;
                        break;
                    }

                case 5:
                    {
                        RadioFit_Ratio.Checked = true;
                        break;
                    }
            }

            SuppressUpdate = false;
            // With the flag cleared, this single UpdatePlot draws the plot for the buttons just
            // checked. It still does nothing if the form is hidden.
            UpdatePlot();
        }

        /// <summary>
        /// Any failure while building or showing the point menu is reported through GEHandler, so
        /// no exception leaves the mouse handler.
        /// </summary>
        private void ChartLButtonUp(C1Chart Chart2, int x, int Y)
        {
            try
            {
                ShowCloseModels(Chart2, x, Y);
            }
            catch (Exception exc)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(exc);
            }
        }

        /// <summary>
        /// Opens a context menu listing every point within 4 pixels of the click in both x and y.
        /// Overlapping points each get an entry. If no point is near, the menu opens empty.
        /// </summary>
        private void ShowCloseModels(C1Chart Chart2, int x, int Y)
        {
            double XX = 0;
            double YY = 0;
            int xPixel = 0;
            int yPixel = 0;

            // Only series 0, the data points, is searched. On the scatter chart the fit line lives
            // in series 1, so its end points are never offered as models.
            ChartDataSeries s = Chart2.ChartGroups[0].ChartData.SeriesList[0];
            ContextMenu1.MenuItems.Clear();

            for (int i = 0, loopTo = s.Length - 1; i <= loopTo; i++)
            {
                // Point i of the series pairs with DisplayedModelNumbers[i], because the drawing
                // methods filled both in the same order.
                XX = Convert.ToDouble(s.X[i]);
                YY = Convert.ToDouble(s.Y[i]);
                // Each data point is converted to pixels, so the tolerance stays the same at any
                // zoom or axis range.
                Chart2.ChartGroups[0].DataCoordToCoord(XX, YY, ref xPixel, ref yPixel);
                // Both distances must be under 4, so the near area is a square, not a circle. For
                // example, a point at pixel (100, 50) is listed for a click at (103, 47) but not
                // for one at (104, 50). The value in the item text uses the format ".00", so 7.5
                // shows as "7.50" and 0.5 as ".50", with no leading zero.
                if (Math.Abs(xPixel - x) < 4 && Math.Abs(yPixel - Y) < 4)
                {
                    // The item text has the form "<number or name> (<value>)". MenuItem_Click
                    // parses it back, so the two formats must stay in step.
                    ContextMenu1.MenuItems.Add(SModelNumberOrName(DisplayedModelNumbers[i]) + " (" + YY.ToString(".00") + ")", MenuItem_Click);
                }
            }

            // The menu opens at the click position, in the chart's own coordinates.
            ContextMenu1.Show(Chart2, new System.Drawing.Point(x, Y));
        }

        private void MenuItem_Click(object sender, EventArgs e)
        {
            // sender is a menu item that ShowCloseModels added, so its text has the "<number or
            // name> (<value>)" form.
            System.Windows.Forms.MenuItem m = (System.Windows.Forms.MenuItem)sender;
            try
            {
                var str = default(string);
                var strNew = default(string);
                var iPos = default(int);
                str = m.Text;
                // Takes the text before the first space. A numeric prefix is a model number; the
                // special models below show a name instead.
                iPos = str.IndexOf(" ") + 1;
                // For example, with "12 (34.50)" the first space is at index 2, iPos is 3, and the
                // substring is "12". Every item contains " (", so a space is always found.
                strNew = str.Substring(0, iPos - 1);
                if (NumericHelper.IsNumeric(strNew))
                {
                    // The number is stored and then passed to FrmSpecSearch.ShowTrimmedModel1.
                    SelectedModelNumber = int.Parse(strNew);
                    FrmSpecSearch.DefInstance.ShowTrimmedModel1(SelectedModelNumber);
                }
                else // here if null model
                {
                    // A named model is not opened. Its name is cut from the item text and shown in
                    // a message instead.
                    strNew = str;
                    // For named models, everything before " (" is the whole name, even if the name
                    // contains spaces.
                    iPos = strNew.IndexOf("(") + 1;
                    // iPos is 0 only when the text has no "(", and then the whole text is used as
                    // the name.
                    if (iPos > 0)
                        strNew = strNew.Substring(0, iPos - 1).Trim(' ');
                    // The name is passed as the %1 argument of the translated message, which is
                    // shown system-modal.
                    Interaction.MsgBox(Rr.XrMacro("11531_The path diagram for the %1 model can't be displayed.", strNew), MsgBoxStyle.SystemModal);
                }
            }
            catch (Exception exc)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(exc);
            }
        }

        /// <summary>
        /// Model numbers of 0 and below stand for the saturated model and the four null models. Any
        /// other number is shown as its digits.
        /// </summary>
        private string SModelNumberOrName(int ModelNumber)
        {
            string argResult = default;
            // For example, 0 gives the saturated model's long name and -2 the second null model's.
            // Numbers below -4 also fall through to the default, so -5 gives "-5".
            switch (ModelNumber)
            {
                case 0:
                    {
                        argResult = ModSpecSearch.LONGNAME_SATURATED;
                        break;
                    }

                case -1:
                    {
                        argResult = ModSpecSearch.LONGNAME_NULL1;
                        break;
                    }

                case -2:
                    {
                        argResult = ModSpecSearch.LONGNAME_NULL2;
                        break;
                    }

                case -3:
                    {
                        argResult = ModSpecSearch.LONGNAME_NULL3;
                        break;
                    }

                case -4:
                    {
                        argResult = ModSpecSearch.LONGNAME_NULL4;
                        break;
                    }

                default:
                    {
                        argResult = ModelNumber.ToString();
                        break;
                    }
            }

            return argResult;
        }

        private void Chart1BestFit_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            // Only the left button opens the point menu; other buttons are ignored. The best-fit
            // and scree charts have no MouseDown handler, so they never start a drag.
            if (e.Button == System.Windows.Forms.MouseButtons.Left)
            {
                ChartLButtonUp(chart1BestFit, e.X, e.Y);
            }
        }

        private void Chart1Scatter_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            try
            {
                if (e.Button == System.Windows.Forms.MouseButtons.Left)
                {
                    MouseIsDown = true;
                }
            }
            catch (Exception exc)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(exc);
            }
        }

        private void Chart1Scatter_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            try
            {
                if (e.Button == System.Windows.Forms.MouseButtons.Left)
                {
                    // The drag state is cleared before the menu is built, so the release that ends
                    // a drag also lists any points near the release position.
                    MouseIsDown = false;
                    MovingLineNow = false;
                    ChartLButtonUp(chart1Scatter, e.X, e.Y);
                }
            }
            catch (Exception exc)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(exc);
            }
        }

        /// <summary>
        /// Tracks hovering and dragging of the fit line. Once a drag has started, every move
        /// redraws the line through the cursor, whether or not the cursor is near the line.
        /// </summary>
        private void ChartMouseMoving(C1Chart Chart2, int x, int Y)
        {
            // With nothing plotted there is no line or axis range to test against.
            if (NDisplayedPoints == 0)
                return;
            // The busy flag drops re-entrant calls, so a move handled while a redraw is still
            // running does nothing.
            if (ChartMouseMoving_Busy)
            {
                return;
            }

            ChartMouseMoving_Busy = true;
            try
            {
                SelectedModelNumber = -999;
                double XX = 0;
                double YY = 0;
                // Converts pixels to data units, because PointCloseToLine and DrawLine work in
                // data units.
                Chart2.ChartGroups[0].CoordToDataCoord(x, Y, ref XX, ref YY);
                // During a drag the line follows the cursor even when the cursor is far from it.
                // LineDrawn decides which kind of line is redrawn.
                if (MovingLineNow)
                {
                    DrawLineWithPreviousSlope(XX, YY);
                }
                else if (PointCloseToLine(XX, YY))
                {
                    ChartMouseMoving_BeenHere = true;
                    Cursor = System.Windows.Forms.Cursors.Hand;
                    // Pressing the button while over the line starts a drag. Releasing it
                    // (Chart1Scatter_MouseUp) ends the drag.
                    if (MouseIsDown)
                    {
                        // Hovering alone never starts a drag: the button must already be down when
                        // the cursor is over the line.
                        MovingLineNow = true;
                    }
                }
                else
                {
                    // Away from the line, and when no line is drawn, the cursor goes back to the
                    // default arrow. During a drag the cursor is left unchanged.
                    Cursor = System.Windows.Forms.Cursors.Default;
                }
            }
            catch (Exception exc)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(exc);
            }
            finally
            {
                // The guard is cleared even when drawing throws, so later moves are still handled.
                ChartMouseMoving_Busy = false;
            }
        }

        private void Chart1BestFit_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            // Best-fit and scree charts share the hover code, but PlotArray resets LineDrawn to 0
            // when they are drawn, so afterwards no line is found and only the cursor is reset.
            ChartMouseMoving(chart1BestFit, e.X, e.Y);
        }

        private void Chart1Scatter_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            ChartMouseMoving(chart1Scatter, e.X, e.Y);
        }

        private void Chart1Scree_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            if (e.Button == System.Windows.Forms.MouseButtons.Left)
            {
                ChartLButtonUp(chart1Scree, e.X, e.Y);
            }
        }

        private void Chart1Scree_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            ChartMouseMoving(chart1Scree, e.X, e.Y);
        }

        private void FrmPlot_KeyUp(object eventSender, KeyEventArgs eventArgs)
        {
            try
            {
                // Each key release is first passed to the shared help handler with this form's
                // help prefix.
                ClassLibrary1.HelpHelper.KeyUpHelpGEHandler(this, "ss-plot-", eventArgs);
                // Ctrl+C and Ctrl+P are handled here as well as by the toolbar shortcuts, because
                // KeyPreview is set.
                if (eventArgs.KeyCode == Keys.C & eventArgs.Modifiers == Keys.Control)
                {
                    // & evaluates both comparisons, and Modifiers must equal Control exactly, so
                    // Ctrl+Shift+C does not reach CopyToClipboard.
                    CopyToClipboard();
                }
                else if (eventArgs.KeyCode == Keys.P & eventArgs.Modifiers == Keys.Control)
                {
                    PrintPlot();
                }
                else if (eventArgs.KeyCode == Keys.Escape)
                {
                    // Escape hides the form through MakeInvisible, which also updates the main
                    // window's toolbar.
                    MakeInvisible();
                }
            }
            catch (Exception exc)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(exc);
            }
        }

        private void FrmPlot_Load(object eventSender, EventArgs eventArgs)
        {
            try
            {
                PictureClient.BorderStyle = System.Windows.Forms.BorderStyle.None; // makes a 3-D look better on XP
                var oldFont = Rich2.Font;
                // The scratch box keeps its size and style but switches to Arial. Rich1 receives
                // Rich2's RTF, so the fit values are shown in this font.
                Rich2.Font = new Font("Arial", oldFont.Size, Su.GetFontStyle(oldFont.Bold, oldFont.Italic, oldFont.Strikeout, oldFont.Underline), oldFont.Unit, oldFont.GdiCharSet);
                Rich2.Hide();
                // The vertical caption set here is replaced whenever data is drawn, because
                // DrawScatterplot0 and DrawBestFitOrScreePlot write AxisY.Text.
                ChartLoad(chart1Scatter, "xx", Rr.Xr("11536_Number of Parameters"));
                // The scatter chart gets a second series (index 1). DrawLine draws the fit line
                // into it.
                chart1Scatter.ChartGroups[0].ChartData.SeriesList.AddNewSeries();
                // ChartLoad leaves the best-fit and scree charts with only one series.
                ChartLoad(chart1BestFit, "xx", Rr.Xr("11536_Number of Parameters"));
                ChartLoad(chart1Scree, "xx", Rr.Xr("11536_Number of Parameters"));
                panelChart.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
                // The option panels are stacked down the left side: plot type, then fit measure,
                // then fit values. The values panel fills the remaining height.
                PicturePlot.SetBounds(0, 0, 0, 0, BoundsSpecified.Location);
                // The fit panel sits directly below the plot panel and takes its width, and the
                // values panel follows below the fit panel.
                PictureFit.SetBounds(0, PicturePlot.Height, PicturePlot.Width, 0, BoundsSpecified.X | BoundsSpecified.Y | BoundsSpecified.Width);
                PictureValue.SetBounds(0, PictureFit.Top + PictureFit.Height, PicturePlot.Width, 0, BoundsSpecified.X | BoundsSpecified.Y | BoundsSpecified.Width);
                PictureValue.Height = ClientRectangle.Height - PictureValue.Top;
                Label1.SetBounds(0, 0, PicturePlot.ClientRectangle.Width, 0, BoundsSpecified.X | BoundsSpecified.Y | BoundsSpecified.Width);
                Label2.SetBounds(0, 0, PicturePlot.ClientRectangle.Width, 0, BoundsSpecified.X | BoundsSpecified.Y | BoundsSpecified.Width);
                Label3.SetBounds(0, 0, PicturePlot.ClientRectangle.Width, 0, BoundsSpecified.X | BoundsSpecified.Y | BoundsSpecified.Width);
                // Rich1 starts 6 pixels in, just below the label, and is stretched to the right
                // and bottom edges of PictureValue.
                Rich1.SetBounds(6, Label3.Height, 0, 0, BoundsSpecified.Location);
                Rich1.Width = PictureValue.ClientRectangle.Width - Rich1.Left;
                Rich1.Height = PictureValue.ClientRectangle.Height - Rich1.Top;
                Rich1.Text = "";
                // Toolbar captions are translated first, then all controls, then the charts;
                // DisallowCustomization is applied to the toolbar last.
                LocalizeToolbar();
                Rr.LocalizeControls(this);
                LocalizeChart(chart1BestFit);
                LocalizeChart(chart1Scree);
                LocalizeChart(chart1Scatter);
                ModSpecSearch.DisallowCustomization(UBar1);
            }
            catch (Exception exc)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(exc);
            }

            // This runs after the catch, so the form counts as loaded even if a step above failed.
            MeIsLoaded = true;
        }

        private void LocalizeTool(string key, string UntranslatedCaption)
        {
            // For example, "11487_Print" gets the translated caption for that key, and its Tag
            // becomes "11487".
            UBar1.Tools[key].SharedProps.Caption = ClassLibrary1.Rr.Xr(UntranslatedCaption);
            // The tag keeps the numeric prefix of the resource key. For example, "11487_Print"
            // gives "11487".
            UBar1.Tools[key].SharedProps.Tag = UntranslatedCaption.Split('_')[0];
        }

        private void LocalizeToolbar()
        {
            // Five tools are captioned, and each key must match a tool added to UBar1 in
            // InitializeComponent.
            LocalizeTool("toolCopy", "11293_Copy to clipboard");
            LocalizeTool("toolPrint", "11487_Print");
            LocalizeTool("toolPreview", "11211_Print preview");
            LocalizeTool("toolHelpContents", "11488_Help");
            LocalizeTool("toolHelpAbout", "11489_About this program");
        }

        private void LocalizeChart(C1Chart ChartY)
        {
        }

        /// <summary>
        /// Column to option index. For example, column 5 (C) gives 0, and column 10 (C/df) gives 5.
        /// </summary>
        public int OptionIndexFromCol(int col)
        {
            // No range check is done: column 12 gives 7 and column 0 gives -5, and no fit button
            // handles either value.
            return col - OptionFitOffset;
        }

        /// <summary>
        /// Returns 0 when no fit button is checked. DrawBestFitOrScreePlot then falls back to the
        /// previous column.
        /// </summary>
        public short ColFromOptionButton()
        {
            // The returned numbers are Grid1 column indexes: C is 5, C - df 6, AIC 7, BCC 8, BIC 9
            // and C/df 10. Each equals OptionFitOffset plus the option index.
            if (RadioFit_CMin.Checked)
            {
                return 5;
            }
            else
            {
                if (RadioFit_Difference.Checked)
                    return 6;
                else
                {
                    if (RadioFit_AIC.Checked)
                        return 7;
                    else
                    {
                        if (RadioFit_BCC.Checked)
                            return 8;
                        else
                        {
                            if (RadioFit_BIC.Checked)
                                return 9;
                            else
                            {
                                if (RadioFit_Ratio.Checked)
                                    return 10;
                                else
                                    return 0;
                            }
                        }
                    }
                }
            }
        }

        private void ChartLoad(C1Chart ChartY, string CaptionVertical, string CaptionHorizontal)
        {
            // Clearing and then adding leaves exactly one series, index 0, for the data.
            // FrmPlot_Load adds series 1 to the scatter chart only after this call, so the order
            // there matters.
            ChartY.ChartGroups[0].ChartData.SeriesList.Clear();
            ChartY.ChartGroups[0].ChartData.SeriesList.AddNewSeries();
            ChartY.ChartArea.AxisY.Text = CaptionVertical;
            ChartY.ChartArea.AxisX.Text = CaptionHorizontal;
        }

        /// <summary>
        /// Layout events fire during construction, before Load has sized the panels, so they are
        /// ignored until then. Errors during resizing are ignored.
        /// </summary>
        private void FrmPlot_Layout(object sender, System.Windows.Forms.LayoutEventArgs e)
        {
            if (!MeIsLoaded)
            {
            }
            else
            {
                try
                {
                    // On each layout the values panel and its text box are stretched down to the
                    // bottom of the client area.
                    PictureValue.Height = ClientRectangle.Height - PictureValue.Top;
                    Rich1.Height = PictureValue.ClientRectangle.Height - Rich1.Top;
                    // The chart panel starts at the right edge of the option column and fills the
                    // rest of PictureClient.
                    panelChart.Left = PicturePlot.Width;
                    panelChart.Top = 0;
                    panelChart.Width = PictureClient.Width - PicturePlot.Width;
                    panelChart.Height = PictureClient.Height;
                    // The chart back colours are reapplied on every layout pass.
                    chart1Scatter.BackColor = System.Drawing.SystemColors.Window;
                    chart1Scree.BackColor = chart1Scatter.BackColor;
                    chart1BestFit.BackColor = chart1Scatter.BackColor;
                }
                catch (Exception)
                {
                }
            }
        }

        private void FrmPlot_Closing(object eventSender, CancelEventArgs eventArgs)
        {
            try
            {
                // Closing is cancelled so the form is only hidden and can be shown again with its
                // state intact.
                eventArgs.Cancel = true;
                // Hiding goes through MakeInvisible, so the main window's toolbar buttons change
                // with it.
                MakeInvisible();
            }
            catch (Exception exc)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(exc);
            }
        }

        /// <summary>
        /// Keeps the main window's toolbar in step: the Plot button is unchecked and the short list
        /// becomes available again.
        /// </summary>
        public void MakeInvisible()
        {
            ModSpecSearch.StateButton("toolPlot").Checked = false;
            ModSpecSearch.StateButton("toolShortList").SharedProps.Enabled = true;
            // Hide keeps the form and its plot, and MakeVisible can show it again.
            this.Hide();
        }

        public void MakeVisible()
        {
            ModSpecSearch.StateButton("toolPlot").Checked = true;
            ModSpecSearch.StateButton("toolShortList").SharedProps.Enabled = false;
            // Shown with the search form as owner, so it stays in front of that form and is
            // minimized with it.
            this.Show(FrmSpecSearch.DefInstance);
            if (WindowState == FormWindowState.Minimized)
                WindowState = FormWindowState.Normal;
            // With KeepOnTop set, the main search form is made topmost and this form is passed to
            // BranchBound.FormFocus.
            if (CConfigSpecSearch.ConfigSpecSearch.KeepOnTop)
            {
                FrmSpecSearch.DefInstance.TopMost = true;
                BranchBound.FormFocus(this);
            }
            // Init runs after Show because UpdatePlot does nothing while the form is hidden.
            Init();
        }

        /// <summary>
        /// Loads the first NDisplayedPoints columns of xy into series 0 and pads both axes by 10%
        /// of the data range. For example, x from 2 to 12 gives an axis from 1 to 13. Any new plot
        /// drops the previous fit line state.
        /// </summary>
        public bool PlotArray(C1Chart Chart2, double[,] xy, int NDisplayedPoints)
        {
            int i = 0;
            var xMargin = default(double);
            var yMargin = default(double);
            // xy must have at least NDisplayedPoints columns; row 0 holds x and row 1 holds y.
            int iend = NDisplayedPoints - 1;
            // vx and vy are rebuilt on every call, so after a scree plot they hold the change
            // values, not C.
            vx = new double[NDisplayedPoints];
            vy = new double[NDisplayedPoints];
            ChartDataSeries S;
            for (i = 0; i <= iend; i++)
            {
                vx[i] = xy[0, i];
                vy[i] = xy[1, i];
            }

            // Any earlier line is forgotten: PointCloseToLine and drags do nothing until DrawLine
            // or DrawLineRatio runs again.
            LineDrawn = 0;
            S = Chart2.ChartGroups[0].ChartData.SeriesList[0];
            S.X.CopyDataIn(vx);
            S.Y.CopyDataIn(vy);
            // When every x value is the same, the margin is 0 and the axis minimum equals its
            // maximum.
            xMargin = (S.MaxX - S.MinX) * 0.1;
            yMargin = (S.MaxY - S.MinY) * 0.1;
            Chart2.ChartArea.AxisX.SetMinMax(S.MinX - xMargin, S.MaxX + xMargin);
            Chart2.ChartArea.AxisY.SetMinMax(S.MinY - yMargin, S.MaxY + yMargin);
            // The result is always false, and no caller in this form reads it.
            return false;
        }

        private void FrmPlot_Closed(object eventSender, EventArgs eventArgs)
        {
            try
            {
            }
            catch (Exception exc)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(exc);
            }
        }

        private void OptionFit_0_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                System.Windows.Forms.RadioButton RadioButton = (System.Windows.Forms.RadioButton)sender;
                // CheckedChanged fires for the button losing its check as well as the one gaining
                // it. Only the newly checked button redraws, so one change gives one redraw.
                if (RadioButton.Checked)
                {
                    // The help tag is updated before the redraw, so it matches the new plot and
                    // measure.
                    UpdateWhatsThis();
                    UpdatePlot();
                }
            }
            catch (Exception exc)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(exc);
            }
        }

        private void UpdateWhatsThis()
        {
            System.Windows.Forms.RadioButton[] RadioPlots = new System.Windows.Forms.RadioButton[] { RadioPlot_Scatter, RadioPlot_Scree, RadioPlot_BestFit };
            System.Windows.Forms.RadioButton[] RadioFits = new System.Windows.Forms.RadioButton[] { RadioFit_CMin, RadioFit_Difference, RadioFit_AIC, RadioFit_BCC, RadioFit_BIC, RadioFit_Ratio };
            // Only one plot button and one fit button are checked at a time, so the tag is set
            // once. The break leaves only the inner loop.
            for (int i = 0, loopTo = RadioPlots.GetUpperBound(0); i <= loopTo; i++)
            {
                if (RadioPlots[i].Checked)
                {
                    for (int j = 0, loopTo1 = RadioFits.GetUpperBound(0); j <= loopTo1; j++)
                    {
                        if (RadioFits[j].Checked)
                        {
                            // Help ID for the pair of plot and fit buttons. For example, Scree (i
                            // = 1) with AIC (j = 2) gives 11642, stored as "/0/11672/". The plot
                            // order here (Scatter, Scree, BestFit) differs from the on-screen
                            // order and must match the help IDs.
                            int k = 11630 + i * 10 + j;
                            Rich1.Tag = TagFromWhatsThisHelpID(k + 30);
                            Label3.Tag = Rich1.Tag;
                            break;
                        }
                    }
                }
            }
        }

        private string TagFromWhatsThisHelpID(int WhatsThisHelpID)
        {
            // For example, 11672 gives "/0/11672/".
            return "/0/" + WhatsThisHelpID.ToString() + "/";
        }

        private void OptionPlot_0_CheckedChanged(object sender, EventArgs e)
        {
            if (!MeIsLoaded)
            {
            }
            else
            {
                System.Windows.Forms.RadioButton RadioButton = (System.Windows.Forms.RadioButton)sender;
                if (RadioButton.Checked)
                {
                    try
                    {
                        // Fit values are only shown for the scatter line, so they are cleared when
                        // switching to the other plots.
                        if ((sender ==  RadioPlot_Scatter) == false)
                        {
                            Rich1.Text = "";
                        }

                        // Exactly one of the three charts becomes visible: the one that matches
                        // the checked button.
                        chart1Scatter.Visible = (sender ==  RadioPlot_Scatter);
                        chart1BestFit.Visible = (sender ==  RadioPlot_BestFit);
                        chart1Scree.Visible = (sender ==  RadioPlot_Scree);
                        UpdateWhatsThis();
                        // The redraw goes through UpdatePlot, which does nothing while
                        // SuppressUpdate is set or the form is hidden.
                        UpdatePlot();
                    }
                    catch (Exception exc)
                    {
                        ClassLibrary1.GEHandlerModule.GEHandler(exc);
                    }
                }
            }
        }

        private void SelectivelyEnableOptions()
        {
            // C/df stays available unless there are missing values and no saturated fit.
            RadioFit_Ratio.Enabled = !ModSpecSearch.gAnyMissingValues | BranchBound.HaveSaturatedFit();
        }

        public void UpdatePlot()
        {
            if (SuppressUpdate)
            {
            }
            else
            {
                // Hidden forms are not redrawn. MakeVisible calls Init, which redraws.
                if (Visible == false)
                {
                    return;
                }

                // The C/df button is enabled or disabled before drawing, so it reflects the
                // current search results.
                SelectivelyEnableOptions();
                // Best fit and scree plots call ShortOrLongList(2) and then ShortOrLongList(1).
                // The scatterplot calls only ShortOrLongList(2).
                if (RadioPlot_BestFit.Checked | RadioPlot_Scree.Checked)
                {
                    FrmSpecSearch.DefInstance.ShortOrLongList(2);
                    FrmSpecSearch.DefInstance.ShortOrLongList(1);
                }
                else
                {
                    FrmSpecSearch.DefInstance.ShortOrLongList(2);
                }

                if (RadioPlot_Scatter.Checked)
                {
                    // If no fit button is checked, the column is 0. DrawScatterplot0 then plots
                    // the points but matches no line case, so no line is drawn.
                    DrawScatterplot(ColFromOptionButton());
                }
                else if (RadioPlot_Scree.Checked)
                {
                    // For scree and best-fit plots, DrawBestFitOrScreePlot replaces a column of 0
                    // with the previous column.
                    DrawBestFitOrScreePlot(chart1Scree, ColFromOptionButton(), true);
                }
                else
                {
                    DrawBestFitOrScreePlot(chart1BestFit, ColFromOptionButton(), false);
                }
            }
        }

        private void PrintPlot()
        {
        }

        private void CopyToClipboard()
        {
        }

        private string Fmt(double x)
        {
            // The format has no digit before the point, so 0.25 gives ".250", while 2 gives
            // "2.000" and -3 gives "-3.000".
            return x.ToString(".000");
        }

        /// <summary>
        /// Each index line is written only for a null model whose status is 0. The value is left
        /// blank when it is negative.
        /// </summary>
        private void ShowNFIInBox(string Subscript, CFunctionValue FNull, double C)
        {
            if ((FNull.y_Status == 0))
            {
                // Each index takes one line: the name, the null model's number as a subscript, and
                // " = ".
                Append("\r\nNFI");
                AppendSubscripted(Subscript);
                Append(" = ");
                var nfi = ModSpecSearch.NFI(FNull, C);
                if (nfi >= 0d)
                {
                    Append( (Fmt(nfi)));
                }
            }
        }

        private void ShowCFIInBox(string Subscript, CFunctionValue FNull, double C, double df)
        {
            if ((FNull.y_Status == 0))
            {
                Append("\r\nCFI");
                AppendSubscripted(Subscript);
                Append(" = ");
                // As with NFI, a negative CFI leaves the value blank after the " = ".
                var cfi = ModSpecSearch.CFI(FNull, C, df);
                if (cfi >= 0d)
                {
                    Append( (Fmt(cfi)));
                }
            }
        }

        private void ShowRFIInBox(string Subscript, CFunctionValue FNull, double C, double df)
        {
            double fit = 0d;
            var na = false;

            // Bollen Rho1  1989,p.273-4
            if ((FNull.y_Status == 0))
            {
                Append("\r\nRFI");
                AppendSubscripted(Subscript);
                Append(" = ");
                // RFI returns its value and an n/a flag through ref; when the flag is set, only
                // the label is written.
                ModSpecSearch.RFI(FNull, C, df, ref fit, ref na);
                if (na == false)
                {
                    Append( (Fmt(fit)));
                }
            }
        }

        private void ShowTLIInBox(string Subscript, CFunctionValue FNull, double C, double df)
        {
            // TLI is also the Bentler-Bonnet non-normed fit index NNFI 1980.
            double fit = 0d;
            var na = false;
            if ((FNull.y_Status == 0))
            {
                Append("\r\nTLI");
                AppendSubscripted(Subscript);
                Append(" = ");
                // Same pattern as RFI: the value is written only when TLI does not mark it n/a.
                ModSpecSearch.TLI(FNull, C, df, ref fit, ref na);
                if (na == false)
                {
                    Append( (Fmt(fit)));
                }
            }
        }

        /// <summary>
        /// Setting SelectionStart to 999 places the caret at the end of the text, as long as the
        /// text is shorter than 999 characters.
        /// </summary>
        private void Append(string S)
        {
            Rich2.SelectionStart = 999;
            Rich2.SelectedText = S;
        }

        private void AppendSubscripted(string S)
        {
            // The caret goes to the end before the offset and smaller font are set, so they apply
            // only to the inserted subscript.
            Rich2.SelectionStart = 999;
            // Writes the subscript at 70% size, lowered by 2 pixels. The font and offset are then
            // restored, so later Append text is normal size.
            Rich2.SelectionCharOffset = -2;
            // The current font is saved before shrinking, so it can be restored for later text.
            Font fnt = Rich2.SelectionFont;
            Rich2.SelectionFont = new Font(Rich2.SelectionFont.FontFamily, Rich2.SelectionFont.Size * 0.7f);
            Rich2.SelectedText = S;
            Rich2.SelectionCharOffset = 0;
            // The caret moves to the end again after the insert, so the restored font applies to
            // the next Append and not to the subscript just written.
            Rich2.SelectionStart = 999;
            Rich2.SelectionFont = fnt;
        }

        /// <summary>
        /// Writes the fit measures of the point (nparams, C) into Rich2, then copies them to the
        /// visible Rich1 as RTF. Degrees of freedom: df = gNSampleMoments - nparams. For example,
        /// 21 moments and 8 parameters give df = 13.
        /// </summary>
        private void ShowFitMeasuresInBox( double nparams,  double C)
        {
            // A nested call returns at once instead of clearing the box while it is being built.
            if (ShowFitMeasuresInBox_Busy)
            {
                return;
            }
            ShowFitMeasuresInBox_Busy = true;
            // df is 0 or negative once nparams reaches gNSampleMoments; the C/df branch guards its
            // division against that.
            double df = ModSpecSearch.gNSampleMoments - nparams;
            // The scratch box is cleared, so each call shows only the measures for the current
            // point.
            Rich2.Text = "";
            if (RadioFit_CMin.Checked)
            {
                // F divides C by GrandNMinusR. For example, C = 26 and GrandNMinusR = 200 give F =
                // .130.
                Append("C=" + Fmt(C) + "\r\nF=" + Fmt(C / ModSpecSearch.GrandNMinusR));
                // The four NFI lines are added only when the saturated model has status 0.
                if ((ModSpecSearch.FSaturated.y_Status == 0))
                {
                    ShowNFIInBox("1", ModSpecSearch.FNull1, C);
                    ShowNFIInBox("2", ModSpecSearch.FNull2, C);
                    ShowNFIInBox("3", ModSpecSearch.FNull3, C);
                    ShowNFIInBox("4", ModSpecSearch.FNull4, C);
                }
            }
            else if (RadioFit_Difference.Checked)
            {
                // The raw C - df is shown first. NCP is then clamped at 0. For example, C = 10 and
                // df = 13 show -3.000, then NCP = 0.000.
                double NCP = C - df;
                Append("C - df = " + Fmt(NCP));
                if (NCP < 0d)
                    NCP = 0d;
                Append("\r\nNCP = " + Fmt(NCP));
                Append("\r\nF");
                AppendSubscripted("0");
                Append(" = " + Fmt(NCP / ModSpecSearch.GrandNMinusR));

                if ((ModSpecSearch.FSaturated.y_Status == 0))
                {
                    ShowCFIInBox("1", ModSpecSearch.FNull1, C, df);
                    ShowCFIInBox("2", ModSpecSearch.FNull2, C, df);
                    ShowCFIInBox("3", ModSpecSearch.FNull3, C, df);
                    ShowCFIInBox("4", ModSpecSearch.FNull4, C, df);
                }
            }
            else if (RadioFit_Ratio.Checked)
            {
                if ((ModSpecSearch.FSaturated.y_Status == 0))
                {
                    // C/df is left blank when df is 0.01 or less, to avoid dividing by zero or
                    // near zero.
                    if (df > 0.01d)
                    {
                        // For example, C = 26 and df = 13 give C / df = 2.000.
                        Append("C / df = " + Fmt(C / df));
                    }
                    else
                    {
                        Append("C / df = ");
                    }

                    var rmsea = ModSpecSearch.Rmsea(C, df);
                    if (rmsea >= 0d)
                    {
                        Append("\r\nRMSEA = " + Fmt(ModSpecSearch.Rmsea(C, df)));
                    }
                    else
                    {
                        Append("\r\nRMSEA = ");
                    }
                    ShowRFIInBox("1", ModSpecSearch.FNull1, C, df);
                    ShowRFIInBox("2", ModSpecSearch.FNull2, C, df);
                    ShowRFIInBox("3", ModSpecSearch.FNull3, C, df);
                    ShowRFIInBox("4", ModSpecSearch.FNull4, C, df);
                    ShowTLIInBox("1", ModSpecSearch.FNull1, C, df);
                    ShowTLIInBox("2", ModSpecSearch.FNull2, C, df);
                    ShowTLIInBox("3", ModSpecSearch.FNull3, C, df);
                    ShowTLIInBox("4", ModSpecSearch.FNull4, C, df);
                }
            }
            else if (RadioFit_AIC.Checked)
            {
                // AIC, BCC and BIC each take a single line computed from C and the parameter
                // count, with no null-model indexes.
                Append("AIC = " + Fmt(ModSpecSearch.F_AIC(C, nparams)));
            }
            else if (RadioFit_BCC.Checked)
            {
                Append("BCC = " + Fmt(ModSpecSearch.F_BCC(C, nparams)));
            }
            else if (RadioFit_BIC.Checked)
            {
                Append("BIC = " + Fmt(ModSpecSearch.F_BIC(C, nparams)));
            }
            // Copying as RTF keeps the subscripts and font sizes that plain text would lose.
            Rich1.Rtf = Rich2.Rtf;
            // The shared default instance is redrawn, so the new values appear at once, even
            // during a drag.
            DefInstance.Refresh();
            ShowFitMeasuresInBox_Busy = false;
        }

        /// <summary>
        /// Finds the point with the smallest y / (gNSampleMoments - x), which is C/df. Points with
        /// df of 0 or less are skipped. For example, with 10 moments, (4, 12) gives 2 and (6, 6)
        /// gives 1.5, so (6, 6) is chosen. Returns true when no point has positive df or the search
        /// fails; x0 and y0 are then not valid.
        /// </summary>
        public bool GetBestPointRatio(ref double x0, ref double y0)
        {
            int xStart = default;
            int iLast = default;
            int i = 0;
            double BestRatio = 0;
            double x = 0;
            double y = 0;
            double Ratio = 0;
            try
            {
                // With an empty vx, iLast is -1 and the loop below does not run; xStart = 0 is
                // then above -1, so true is returned. A null vx throws and also returns true.
                iLast = vx.GetUpperBound(0);
                for (xStart = 0; xStart <= iLast; xStart++)
                {
                    // The starting candidate is the first point with df above 0.01.
                    if ((ModSpecSearch.gNSampleMoments - vx[xStart]) > 0.01d)
                        break;
                }

                if ((xStart > iLast))
                {
                    return true;
                }

                x0 = vx[xStart];
                y0 = vy[xStart];
                // For example, with gNSampleMoments 10 and a first point of (4, 12), BestRatio
                // starts at 12 / 6 = 2.
                BestRatio = y0 / (ModSpecSearch.gNSampleMoments - x0);
                for ( i = 0;  i <= iLast;  i++)
                {
                    x = vx[i];
                    y = vy[i];
                    if ((ModSpecSearch.gNSampleMoments - x) > 0d)
                    {
                        Ratio = y / (ModSpecSearch.gNSampleMoments - x);
                        // The comparison is strict, so among equal ratios the earliest point is
                        // kept.
                        if (Ratio < BestRatio)
                        {
                            x0 = x;
                            y0 = y;
                            BestRatio = Ratio;
                        }
                    }
                }

                return false;
            }
            catch 
            {
                return true;
            }
        }

        /// <summary>
        /// Finds the point with the smallest y + Weight*x. A line of slope -Weight through that
        /// point has no point below it. For example, with Weight 2, (3, 10) gives 16 and (5, 4)
        /// gives 14, so (5, 4) is chosen. vx must hold at least one value.
        /// </summary>
        public void GetBestPoint(double Weight, ref double x0, ref double y0)
        {
            int UpperBound = vx.GetUpperBound(0);
            x0 = vx[0];
            y0 = vy[0];
            double BestValue = y0 + Weight * x0;
            for (int i = 1; i <= UpperBound; i++)
            {
                double x = vx[i];
                double y = vy[i];
                double TestValue = y + Weight * x;
                // The comparison is strict, so when two points give the same value the earlier one
                // is kept.
                if (TestValue < BestValue)
                {
                    x0 = x;
                    y0 = y;
                    BestValue = TestValue;
                }
            }
        }

        public void DrawLineWithPreviousSlope(double x, double Y)
        {
            // When no line has been drawn (0), a drag does nothing.
            switch (LineDrawn)
            {
                case 1:
                    {
                        DrawLine(x, Y, m_Slope);
                        break;
                    }

                case 2:
                    {
                        DrawLineRatio(x, Y);
                        break;
                    }
            }
        }

        /// <summary>
        /// Draws the line through (x, Y) and (gNSampleMoments, 0). Every point on it has the same
        /// C/df. For example, with 10 moments and point (6, 6), the slope is 6 / (6 - 10) = -1.5.
        /// </summary>
        public void DrawLineRatio(double x, double Y)
        {
            try
            {
                // The slope makes the line pass through (gNSampleMoments, 0). For example, with 10
                // moments and the point (4, 12), the slope is 12 / (4 - 10) = -2, and the line
                // meets y = 0 at x = 10.
                DrawLine(x, Y, Y / (x - ModSpecSearch.gNSampleMoments));
                // DrawLine has just set LineDrawn to 1. Setting 2 makes later drags call
                // DrawLineRatio, which recomputes the slope through the cursor instead of keeping
                // it.
                LineDrawn = 2;
            }
            catch
            {
                DrawLine(x, Y, 0d);
                LineDrawn = 2; // last DrawLine() blanks out LineDrawn...
            }
        }

        /// <summary>
        /// The line spans the whole x axis of the scatter chart, so its ends are computed at the
        /// axis min and max. For example, a slope of -2 through (5, 4) on an axis from 0 to 10 runs
        /// from y = 14 down to y = -6.
        /// </summary>
        public void DrawLine(double x, double Y, double Slope)
        {
            // A nested call returns without drawing anything.
            if (DrawLine_Busy)
            {
                return;
            }
            DrawLine_Busy = true;
            double MinX;
            double MaxX;
            double MinY;
            double MaxY;
            // The scatter chart's x-axis limits are used whichever chart is visible; PlotArray set
            // them for the last scatterplot.
            MinX = chart1Scatter.ChartArea.AxisX.Min;
            MaxX = chart1Scatter.ChartArea.AxisX.Max;
            MinY = Slope * (MinX - x) + Y;
            MaxY = Slope * (MaxX - x) + Y;
            ChartDataSeries S;
            // Series 1 is the one FrmPlot_Load adds to the scatter chart; the points stay in
            // series 0.
            S = chart1Scatter.ChartGroups[0].ChartData.SeriesList[1];
            S.LineStyle.Pattern = LinePatternEnum.Solid;
            S.LineStyle.Color = System.Drawing.Color.Red;
            S.SymbolStyle.Shape = SymbolShapeEnum.None;
            // The line is stored as exactly two points, its ends at the axis limits.
            S.X.Length = 2;
            S.Y.Length = 2;
            S.X[0] = MinX;
            S.X[1] = MaxX;
            S.Y[0] = MinY;
            S.Y[1] = MaxY;
            // For example, a slope of -2 through (5, 4) gives an intercept of 4 - 5 * (-2) = 14.
            m_Slope = Slope;
            // Intercept and slope are kept for PointCloseToLine. The fit box then shows the
            // measures for the point (x, Y).
            m_Intercept = Y - x * Slope;
            // Marks a fixed-slope line, so a drag keeps m_Slope and only moves the line.
            // DrawLineRatio then overrides this with 2.
            LineDrawn = 1;
            ShowFitMeasuresInBox(x, Y);
            DrawLine_Busy = false;
        }

        /// <summary>
        /// A point counts as near when it is within 1% of the axis range, measured either
        /// vertically or horizontally from the line. For a horizontal line the horizontal test
        /// divides by zero and never matches, so only the vertical test applies.
        /// </summary>
        public bool PointCloseToLine(double x, double Y)
        {
            try
            {
                if (LineDrawn != 0)
                {
                    // Vertical test. For example, with the y axis from 0 to 50 the tolerance is
                    // 0.5; on the line y = 14 - 2x, the cursor at (5, 4.3) is 0.3 above the line
                    // and counts as near.
                    if (Math.Abs(Y - (m_Intercept + m_Slope * x)) < 0.01d * (chart1Scatter.ChartArea.AxisY.Max - chart1Scatter.ChartArea.AxisY.Min))
                    {
                        return true;
                    }

                    // (Y - m_Intercept) / m_Slope is the x where the line reaches height Y, so
                    // this compares the horizontal gap with 1% of the x range.
                    if (Math.Abs(x - ((Y - m_Intercept) / m_Slope)) < 0.01d * (chart1Scatter.ChartArea.AxisX.Max - chart1Scatter.ChartArea.AxisX.Min))
                    {
                        return true;
                    }

                    return false;
                }

                return false;
            }
            catch
            {
                // Any failure counts as not near, so hovering never raises an error from here.
                return false;
            }
        }

        public void SetupForScatterplot()
        {
            ChartDataSeries S = default;
            S = chart1Scatter.ChartGroups[0].ChartData.SeriesList[0];
            // Points only, drawn as blue boxes with no connecting line.
            S.LineStyle.Pattern = LinePatternEnum.None;
            S.SymbolStyle.Color = System.Drawing.Color.Blue;
            S.SymbolStyle.Shape = SymbolShapeEnum.Box;
            S.SymbolStyle.Size = 4;
        }

        public void SetupForOneVariable(C1Chart Chart2)
        {
            ChartDataSeries S = default;
            S = Chart2.ChartGroups[0].ChartData.SeriesList[0];
            // Same markers as the scatterplot, but joined by a solid line in series order.
            S.LineStyle.Pattern = LinePatternEnum.Solid;
            S.SymbolStyle.Color = System.Drawing.Color.Blue;
            S.SymbolStyle.Shape = SymbolShapeEnum.Box;
            S.SymbolStyle.Size = 4;
        }

        public void DrawScatterplot(int col)
        {
            // The drawing runs inside a CRedrawSuppress scope, which is disposed when the block
            // exits, even on an exception.
            using (new CRedrawSuppress())
            {
                DrawScatterplot0(col);
            }
        }

        private void DrawScatterplot0(int col)
        {
            double[,] xy = default;
            int iDisplayed = 0;
            // Grid1 is read from the main search form's default instance.
            C1FlexGrid grid = FrmSpecSearch.DefInstance.Grid1;
            // Row 0 is the header row. The scatterplot counts every row with a C value, whether or
            // not the row is visible; the best-fit and scree plots count visible rows only.
            for (int i = 1, loopTo = grid.Rows.Count - 1; i <= loopTo; i++)
            {
                // The first pass only counts rows, to size the arrays. The second pass must use
                // the same test, or the indexes would not line up.
                if (!string.IsNullOrEmpty(grid[i, (int)FrmSpecSearch.EnumFitMeasure.colCMin] == null ? null : Convert.ToString(grid[i, (int)FrmSpecSearch.EnumFitMeasure.colCMin])))
                {
                    iDisplayed = iDisplayed + 1;
                }
            }

            int nmodels;
            nmodels = iDisplayed;
            // With no rows, nothing is plotted, and the chart keeps its previous data, line and
            // NDisplayedPoints.
            if (nmodels > 0)
            {
                xy = new double[2, nmodels];
                DisplayedModelNumbers = new int[nmodels];
            }

            iDisplayed = 0;
            for (int i = 1, loopTo1 = grid.Rows.Count - 1; i <= loopTo1; i++)
            {
                if (!string.IsNullOrEmpty(grid[i, (int)FrmSpecSearch.EnumFitMeasure.colCMin] == null ? null : Convert.ToString(grid[i, (int)FrmSpecSearch.EnumFitMeasure.colCMin])))
                {
                    // The model number is stored per point, so a clicked point can be traced back
                    // to its model.
                    DisplayedModelNumbers[iDisplayed] = FrmSpecSearch.DefInstance.TrickyModelIndex(i);
                    // x is the parameter count and y is C; both cells must convert to double.
                    xy[0, iDisplayed] = Convert.ToDouble(grid[i, (int)FrmSpecSearch.EnumFitMeasure.colParams]);
                    xy[1, iDisplayed] = Convert.ToDouble(grid[i, (int)FrmSpecSearch.EnumFitMeasure.colCMin]);
                    iDisplayed = iDisplayed + 1;
                }
            }

            if (nmodels > 0)
            {
                SetupForScatterplot();
                NDisplayedPoints = nmodels;
                // PlotArray must come before the line. It resets LineDrawn, refills vx and vy for
                // the best-point search, and sets the x-axis limits that DrawLine uses for the
                // line ends.
                PlotArray(chart1Scatter, xy, NDisplayedPoints);
                Refresh();
                // Chooses the slope of the fit line from the fit column. C (5) gives a horizontal
                // line at the smallest C. C - df (6) gives slope -1. AIC, BCC and BIC use their
                // factors. C/df (10) uses a line through (gNSampleMoments, 0).
                switch (col)
                {
                    case 5:
                        {
                            // Weight 0 picks the smallest C and draws a horizontal line through
                            // it, whatever the parameter count.
                            Isocontour(0.0d);
                            break;
                        }

                    case 8:
                        {
                            Isocontour(ModSpecSearch.BccFactor);
                            break;
                        }

                    case 7:
                        {
                            Isocontour(ModSpecSearch.AicFactor);
                            break;
                        }

                    case 9:
                        {
                            Isocontour(ModSpecSearch.BicFactor);
                            break;
                        }

                    case 6:
                        {
                            // Weight 1 picks the smallest C + params. Since df = gNSampleMoments -
                            // params, that is also the smallest C - df, and the line of slope -1
                            // keeps that value constant.
                            Isocontour(1.0d);
                            break;
                        }

                    case 10:
                        {
                            // C/df has no fixed slope, so a ratio search finds the best point and
                            // the line instead.
                            IsocontourRatio();
                            break;
                        }
                }

                // The y axis always shows C, whichever measure is selected, because the points are
                // always C against parameters.
                chart1Scatter.ChartArea.AxisY.Text = ModSpecSearch.ColumnLabel(5);
            }
        }

        private void IsocontourRatio()
        {
            double x0 = 0;
            double y0 = 0;
            // The return value is not checked. When no point has positive df, x0 and y0 stay 0,
            // and the line is drawn through (0, 0) and (gNSampleMoments, 0), along y = 0.
            GetBestPointRatio(ref x0, ref y0);
            DrawLineRatio(x0, y0);
        }

        private void Isocontour(double dNewValue)
        {
            double Weight;
            double x0 = 0;
            double y0 = 0;
            double Slope;
            Weight = dNewValue;
            GetBestPoint(Weight, ref x0, ref y0);
            // Along the drawn line, C + Weight * params stays equal to its value at the best
            // point. For example, Weight 2 and a best point of (5, 4) give slope -2 and the
            // constant 14.
            Slope = -Weight;
            DrawLine(x0, y0, Slope);
        }

        /// <summary>
        /// For AIC, BCC and BIC the value is recomputed from C and the parameter count. Other
        /// columns are read directly from the grid.
        /// </summary>
        private double FitValueWithUnscaledAIC(int row, int col)
        {
            C1FlexGrid grid = FrmSpecSearch.DefInstance.Grid1;
            // Unlike the other columns, these three are derived from the C and parameter cells of
            // the same row.
            switch (col)
            {
                case 7:
                    {
                        return ModSpecSearch.F_AIC(Convert.ToDouble(grid[row, (int)FrmSpecSearch.EnumFitMeasure.colCMin]), Convert.ToDouble(grid[row, (int)FrmSpecSearch.EnumFitMeasure.colParams]));
                    }

                case 8:
                    {
                        return ModSpecSearch.F_BCC(Convert.ToDouble(grid[row, (int)FrmSpecSearch.EnumFitMeasure.colCMin]), Convert.ToDouble(grid[row, (int)FrmSpecSearch.EnumFitMeasure.colParams]));
                    }

                case 9:
                    {
                        return ModSpecSearch.F_BIC(Convert.ToDouble(grid[row, (int)FrmSpecSearch.EnumFitMeasure.colCMin]), Convert.ToDouble(grid[row, (int)FrmSpecSearch.EnumFitMeasure.colParams]));
                    }

                default:
                    {
                        // Other columns, such as C at 5 or C/df at 10, are read as stored, and the
                        // cell must convert to double.
                        return Convert.ToDouble(grid[row, col]);
                    }
            }
        }

        public void DrawBestFitOrScreePlot(C1Chart Chart2, int col, bool bScree)
        {
            // Reset first, so if nothing ends up plotted the chart ignores mouse moves.
            NDisplayedPoints = 0;
            // Column 0 means no fit button is checked, so the last column used is drawn again.
            if (col == 0)
            {
                col = DrawBestFitOrScreePlot_PreviousCol;
            }

            // The column actually drawn is remembered, including a fallback one, so a later 0
            // repeats it.
            DrawBestFitOrScreePlot_PreviousCol = col;
            // Columns below 1, and columns 1, 3, 4 and 12, are not drawn; the chart is hidden for
            // them.
            if (col < 1 | col == 1 | col == 3 | col == 4 | col == 12)
            {
                // The chart is hidden and left as it is, and the grid selection is not moved.
                Chart2.Visible = false;
                return;
            }

            Chart2.Visible = true;
            double[,] xy = null;
            int iDisplayed = default;
            C1FlexGrid grid = FrmSpecSearch.DefInstance.Grid1;
            // Hidden grid rows are skipped, unlike in the scatterplot, and a row counts only if
            // the chosen column is not empty.
            for (int i = 1, loopTo = grid.Rows.Count - 1; i <= loopTo; i++)
            {
                if (grid.Rows[i].Visible)
                {
                    if (!string.IsNullOrEmpty(grid[i, col] == null ? null : Convert.ToString(grid[i, col])))
                    {
                        iDisplayed = iDisplayed + 1;
                    }
                }
            }

            int nmodels;
            nmodels = iDisplayed;
            if (nmodels > 0)
            {
                xy = new double[2, nmodels];
                DisplayedModelNumbers = new int[nmodels];
            }

            iDisplayed = 0;
            for (int i = 1, loopTo1 = grid.Rows.Count - 1; i <= loopTo1; i++)
            {
                if (grid.Rows[i].Visible)
                {
                    if (!string.IsNullOrEmpty(grid[i, col] == null ? null : Convert.ToString(grid[i, col])))
                    {
                        DisplayedModelNumbers[iDisplayed] = FrmSpecSearch.DefInstance.TrickyModelIndex(i);
                        xy[0, iDisplayed] = Convert.ToDouble(grid[i, (int)FrmSpecSearch.EnumFitMeasure.colParams]);
                        // The y value comes from the chosen column, with AIC, BCC and BIC
                        // recomputed from C and the parameter count.
                        xy[1, iDisplayed] = FitValueWithUnscaledAIC(i, col);
                        iDisplayed = iDisplayed + 1;
                    }
                }
            }

            // The line style is set even when there are no points.
            SetupForOneVariable(Chart2);
            double[,] xydelta;
            xydelta = null;
            if (bScree)
            {
                // A scree plot needs at least two points to produce one change.
                if (nmodels > 1)
                {
                    // CalculateDelta shrinks the points to the scree changes and shifts
                    // DisplayedModelNumbers, so the point menu still names the right models.
                    NDisplayedPoints = CalculateDelta(xy, ref xydelta);
                    PlotArray(Chart2, xydelta, NDisplayedPoints);
                    Chart2.ChartArea.AxisY.Text = Rr.XrMacro("11538_Change in %1", ModSpecSearch.FitMeasures[col].LongName);
                }
            }
            else
            {
                // With no points, the best-fit chart keeps its previous data while
                // NDisplayedPoints stays 0.
                if (nmodels > 0)
                {
                    NDisplayedPoints = nmodels;
                    PlotArray(Chart2, xy, NDisplayedPoints);
                    Chart2.ChartArea.AxisY.Text = ModSpecSearch.FitMeasures[col].LongName;
                }
            }

            // Selects the plotted column in the grid.
            grid.Col = col;
            // The grid's current column and selection move to the plotted column, also when there
            // was nothing to plot.
            grid.ColSel = col;
        }

        /// <summary>
        /// Builds the scree data. Each point after the first becomes (x_i, (y_{i-1} - y_i) / (x_i -
        /// x_{i-1})), and its model number shifts down with it. Returns the number of points kept.
        /// The value -20 marks a step with no change in x. For example, x = [3, 4, 4, 6] and y =
        /// [10, 7, 8, 2] give (4, 3), (4, -20), (6, 3) before cleanup.
        /// </summary>
        public int CalculateDelta(double[,] xy, ref double[,] xydelta)
        {
            int lastcol, i;
            int Index;
            // lastcol is the last point index, so n points give n - 1 changes.
            lastcol = xy.GetUpperBound(1);
            xydelta = new double[2, lastcol];
            for (i = 1; i <= lastcol; i++)
            {
                // Each change is stored at the x of the later point of its pair.
                xydelta[0, i - 1] = xy[0, i];
                if (xy[0, i] - xy[0, i - 1] == 0d)
                {
                    // -20 is a marker that the cleanup below replaces or trims. A genuine change
                    // of exactly -20 is treated the same way.
                    xydelta[1, i - 1] = -20d;
                }
                else
                {
                    // The sign makes a falling y give a positive change. For example, y going from
                    // 10 to 7 while x goes from 3 to 4 gives 3.
                    xydelta[1, i - 1] = (xy[1, i - 1] - xy[1, i]) / (xy[0, i] - xy[0, i - 1]);
                }

                // Model i-1 takes the number of model i. The last entry is left unchanged and lies
                // beyond the returned count; for example, models [a, b, c, d] become [b, c, d, d].
                DisplayedModelNumbers[i - 1] = DisplayedModelNumbers[i];
            }

            // Remove any duplicate horizonal values
            for (i = 1; i < lastcol; i++)
            {
                // For points sharing an x value, a marked value takes its neighbour's value. In
                // the example, (4, -20) becomes (4, 3).
                if (xydelta[0, i] == xydelta[0, i - 1])
                {
                    // Only a marker next to an unmarked value with the same x is filled in; if
                    // both are marked, both stay marked.
                    if (xydelta[1, i - 1] == -20d)
                    {
                        xydelta[1, i - 1] = xydelta[1, i];
                    }
                    else if (xydelta[1, i] == -20d)
                    {
                        xydelta[1, i] = xydelta[1, i - 1];
                    }
                }
            }

            Index = lastcol;
            // Leading points that are still marked are removed by shifting the rest left, and the
            // count goes down by one each time.
            while (Index > 0 && xydelta[1, 0] == -20d)
            {
                // For example, x = [3, 3, 5] and y = [9, 8, 4] give (3, -20) and (5, (8 - 4) / 2 =
                // 2). The first point is marked, so Index drops from 2 to 1 and only (5, 2) is
                // kept.
                Index = Index - 1;
                for (i = 0; i < Index; i++)
                {
                    xydelta[0, i] = xydelta[0, i + 1];
                    xydelta[1, i] = xydelta[1, i + 1];
                    DisplayedModelNumbers[i] = DisplayedModelNumbers[i + 1];
                }
            }

            // The caller plots only the first Index entries of xydelta.
            return Index;
        }

        private void UBar1_ToolClick(object sender, ToolClickEventArgs e)
        {
            // A click that arrives while a tool's action is still running, such as during the
            // modal About dialog or print preview, is ignored.
            if (UBar1_ToolClick_Busy)
            {
                return;
            }

            UBar1_ToolClick_Busy = true;
            try
            {
                // Each button is unchecked after its action, so the state buttons behave like push
                // buttons.
                if (e.Tool is StateButtonTool)
                {
                    // Only state-button tools are handled here; other tool types, such as the
                    // popup menu, do nothing.
                    switch (e.Tool.Key)
                    {
                        case "toolCopy":
                            {
                                DoCopy();
                                ((StateButtonTool)e.Tool).Checked = false;
                                break;
                            }

                        case "toolPrint":
                            {
                                DoPrint();
                                ((StateButtonTool)e.Tool).Checked = false;
                                break;
                            }

                        case "toolPreview":
                            {
                                DoPreview();
                                ((StateButtonTool)e.Tool).Checked = false;
                                break;
                            }

                        case "toolHelpAbout":
                            {
                                // TopMost is turned off while the About dialog is open, so this
                                // form does not cover the dialog. The configured setting is
                                // restored afterwards.
                                TopMost = false;
                                // The dialog is modal and owned by this form, so the next line
                                // runs only after it closes.
                                new Formclass_frmAbout().ShowDialog(this);
                                TopMost = CConfigSpecSearch.ConfigSpecSearch.KeepOnTop;
                                ((StateButtonTool)e.Tool).Checked = false;
                                break;
                            }

                        case "Help":
                        case "toolHelpContents":
                            {
                                DoHelpContents();
                                ((StateButtonTool)e.Tool).Checked = false;
                                break;
                            }
                    }
                }
            }
            catch (Exception exc)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(exc);
            }
            finally
            {
                UBar1_ToolClick_Busy = false;
            }
        }

        private void DoHelpContents()
        {
            try
            {
                // Help opens a fixed page by file name, not the context help used by the key
                // handler.
                ClassLibrary1.Su.ShowHelpByFileName("plotwindow.html");
            }
            catch (Exception exc)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(exc);
            }
        }

        private C1Chart DisplayedChart()
        {
            // The charts are chosen in the same order as ChartTitle, so a printed title always
            // matches the printed chart.
            if (RadioPlot_Scatter.Checked)
            {
                return chart1Scatter;
            }
            else if (RadioPlot_Scree.Checked)
            {
                return chart1Scree;
            }
            else
            {
                return chart1BestFit;
            }
        }

        private void DoCopy()
        {
            // Copies the chart that is currently visible, as a metafile.
            DisplayedChart().SaveImage(ImageFormat.Wmf);
        }

        private void DoPrint()
        {
            try
            {
                // Assigning through the MyDoc property attaches MyDoc_PrintPage to the new
                // document.
                if (MyDoc == null)
                {
                    MyDoc = new PrintDocument();
                }

                // PrintDocument.Print uses the document's default printer settings and shows no
                // printer selection dialog. Any error goes to DisplayPrintError.
                MyDoc.Print();
            }
            catch (Exception ex)
            {
                DisplayPrintError(ex);
            }
        }

        private string ChartTitle()
        {
            if (RadioPlot_Scatter.Checked)
            {
                return Rr.Xr("11708_Scatterplot");
            }
            else if (RadioPlot_Scree.Checked)
            {
                return Rr.Xr("11709_Scree plot");
            }
            else
            {
                return Rr.Xr("11710_Best fit for each number of parameters");
            }
        }

        private void DoPreview()
        {
            try
            {
                if (MyDoc == null)
                {
                    MyDoc = new PrintDocument();
                }

                // A new preview dialog is made each time, but it shares MyDoc, so preview and
                // print draw the same page.
                var ppvw = new System.Windows.Forms.PrintPreviewDialog();
                ppvw.Document = MyDoc;
                ppvw.ShowDialog(this);
            }
            catch (Exception ex)
            {
                DisplayPrintPreviewError(ex);
            }
        }

        private void DisplayPrintError(Exception ex)
        {
            // The translated message is followed by a blank line and the exception text.
            MessageBox.Show(Rr.Xr("11711_An error occurred while attempting to print.") + "\r\n\r\n" + ex.Message);
        }

        private void DisplayPrintPreviewError(Exception ex)
        {
            MessageBox.Show(Rr.Xr("11712_An error occurred while attempting to display a print preview.") + "\r\n\r\n" + ex.Message);
        }

        /// <summary>
        /// The title is printed in the top-left corner of the page. The visible chart fills the
        /// width of the margins and the upper half of their height.
        /// </summary>
        private void MyDoc_PrintPage(object sender, PrintPageEventArgs e)
        {
            // The title is drawn at (1, 1) in page units, outside the margins, in the form's font.
            e.Graphics.DrawString(ChartTitle(), this.Font, Brushes.Black, 1.0f, 1.0f);
            Rectangle rect = new Rectangle();
            rect.X = e.MarginBounds.Left;
            rect.Y = e.MarginBounds.Top;
            rect.Width = e.MarginBounds.Width;
            // For example, margins 650 wide and 900 high give a chart area of 650 by 450 at the
            // top-left margin corner. HasMorePages is never set, so each print is a single page.
            rect.Height = e.MarginBounds.Height / 2;
            DisplayedChart().Draw(e.Graphics, rect);
        }
    }
}
