using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Zenrara;
namespace Zenrara.NSSpecSearch
{
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public class frmPlot : Form
    {
        /// <summary>
        /// Holds the tooltip and the toolbar manager created in InitializeComponent. Dispose
        /// releases them through this container.
        /// </summary>
        private IContainer components;
        public ToolTip ToolTip1;
        public Label Label2;
        public Panel PicturePlot;
        public Label Label1;
        public Panel PictureFit;
        public Label Label3;
        public Panel PictureValue;
        public Panel PictureClient;
        public PictureBox ImageTouch;
        public PictureBox ImageTruck;
        /// <summary>
        /// Reused as the point popup. DrawPopupMenu_Renamed clears it and rebuilds its items on
        /// every click, so the three designer items do not survive the first popup.
        /// </summary>
        internal ContextMenu Copier;
        internal MenuItem PictSave;
        internal MenuItem PictPrev;
        internal MenuItem mnuPrint;
        /// <summary>
        /// The visible summary box in the value panel. It only receives finished RTF copied from
        /// Label2_2 at the end of CompareToOptions.
        /// </summary>
        internal RichTextBox Label1_2;
        /// <summary>
        /// A hidden scratch box. AddString and AddSubString build the formatted summary here before
        /// it is copied to Label1_2.
        /// </summary>
        internal RichTextBox Label2_2;
        public RadioButton RadioFit_CMin;
        public RadioButton RadioFit_Difference;
        public RadioButton RadioFit_AIC;
        public RadioButton RadioFit_BCC;
        public RadioButton RadioFit_BIC;
        public RadioButton RadioFit_Ratio;
        public RadioButton RadioPlot_Scatter;
        public RadioButton RadioPlot_BestFit;
        public RadioButton RadioPlot_Scree;
        /// <summary>
        /// The scatter chart. It is the only chart that gets a second series in Load, and that
        /// series holds the red reference line.
        /// </summary>
        internal C1.Win.C1Chart.C1Chart PicturePlot_2;
        /// <summary>
        /// The best-fit chart, drawn by DrawBestFitOrScreePlot with bScree false.
        /// </summary>
        internal C1.Win.C1Chart.C1Chart PicturePlot_3;
        /// <summary>
        /// The scree chart, drawn by DrawBestFitOrScreePlot with bScree true. Only one of the three
        /// charts is visible at a time.
        /// </summary>
        internal C1.Win.C1Chart.C1Chart PicturePlot_4;
        internal Infragistics.Win.UltraWinToolbars.UltraToolbarsManager UltraToolbarsManager1;
        internal Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _Toolbars_Dock_Area_Top;
        internal Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _Toolbars_Dock_Area_Bottom;
        internal Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _Toolbars_Dock_Area_Left;
        internal Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _Toolbars_Dock_Area_Right;
        internal Panel Panel1;
        /// <summary>
        /// The shared instance returned by DefInstance. The constructor sets it only under the
        /// conditions described there.
        /// </summary>
        private static frmPlot m_vb6FormDefInstance;
        /// <summary>
        /// True only while DefInstance is running its own new frmPlot(), so that the constructor
        /// registers that instance as the default.
        /// </summary>
        private static bool m_InitializingDefInstance;
        /// <summary>
        /// Guards PicturePlot_DrawChart against running inside itself. It is cleared in a finally
        /// block, so an exception cannot leave it set.
        /// </summary>
        private bool m_bEntered;
        /// <summary>
        /// Set to true by PicturePlot_DrawChart when the pointer comes near the reference line.
        /// </summary>
        private bool m_bClosePointClicked;
        /// <summary>
        /// Re-entry guard for CompareToOptions. It is set on entry and cleared after the RTF copy
        /// and the refresh.
        /// </summary>
        private bool m_NCompareDone;
        /// <summary>
        /// Re-entry guard for DrawLine. It is held across the CompareToOptions call, which
        /// refreshes the form.
        /// </summary>
        private bool m_CallerChecked;
        /// <summary>
        /// The last column drawn by DrawBestFitOrScreePlot. It is reused when that method is passed
        /// column 0.
        /// </summary>
        private int m_PreviousCol;
        /// <summary>
        /// Guards UltraToolbarsManager1_ToolClick, so that a click arriving during a modal dialog
        /// or a print is dropped.
        /// </summary>
        private bool m_bInHere;
        /// <summary>
        /// frmPlot_KeyUp passes this same text as a literal instead of through the constant.
        /// </summary>
        private const string sRegID = "AddOns\\SpecSearch\\Plot";
        private const short MARGIN = 5;
        /// <summary>
        /// The column last handed to either draw method. DrawScatterplot_Renamed saves it even when
        /// no point was plotted.
        /// </summary>
        private int m_savedcol;
        /// <summary>
        /// Parallel to series 0 of the chart last drawn: entry k is the model index of point k. It
        /// is rebuilt on each draw and shifted by CalculateDelta for scree plots.
        /// </summary>
        private int[] ModelIndexByPoint;
        private const double PROXYMITY_CROSSHAIRS_PCT = 0.05;
        /// <summary>
        /// Line modes for m_BBoldOrDashed. BBOLDSOLID means no line is drawn yet, BDASHEDSOLID
        /// means a line of fixed slope, and BRATIOSOLID means a line that pivots through
        /// (RHighAccuracy, 0).
        /// </summary>
        private const short BBOLDSOLID = 0;
        private const short BDASHEDSOLID = 1;
        private const short BRATIOSOLID = 2;
        /// <summary>
        /// The model index picked from the popup. Each mouse move over a chart resets it to -999.
        /// </summary>
        private int m_iModel1Index;
        /// <summary>
        /// The number of points in the array last plotted. Zero makes PicturePlot_DrawChart return
        /// at once, which disables hit-testing and dragging.
        /// </summary>
        private int m_PlotArrayCount;
        /// <summary>
        /// The current line mode, one of the three constants above. PlotArray resets it to
        /// BBOLDSOLID, and DrawLine and DrawLineRatio set the other two.
        /// </summary>
        private short m_BBoldOrDashed;
        /// <summary>
        /// Slope and intercept of the reference line, in data units, so that the line is y =
        /// m_Intercept + m_Slope * x. PointCloseToLine reads them.
        /// </summary>
        private double m_Slope;
        private double m_Intercept;
        /// <summary>
        /// Set by a left-button press on the scatter chart and cleared by its release. A drag can
        /// start only while it is true.
        /// </summary>
        private bool m_bMouseIsDown;
        /// <summary>
        /// True while the reference line is being dragged. It is cleared on left-button release
        /// over the scatter chart.
        /// </summary>
        private bool m_DrawStraightLine;
        /// <summary>
        /// Copies of the x and y values last given to PlotArray. GetBestPoint and GetBestPointRatio
        /// search these, not the chart series.
        /// </summary>
        private double[] xa;
        private double[] ya;
        /// <summary>
        /// While true, UpdatePlot returns at once. PrepareDialog holds it while it checks radio
        /// buttons whose handlers would otherwise redraw.
        /// </summary>
        private bool m_FitOptionsSettingBack;
        [DllImport("gdi32", EntryPoint="CreateEnhMetaFileA", CharSet=CharSet.Ansi, SetLastError=true, ExactSpelling=true)]
        private static extern int CreateEnhMetaFile(int hdcRef, string lpFileName, int nLeft, string lpDescription);
        [DllImport("gdi32", EntryPoint="CloseEnhMetaFile", CharSet=CharSet.Ansi, SetLastError=true, ExactSpelling=true)]
        private static extern int CloseEnhMetaFile(int hdc);
        [DllImport("user32", EntryPoint="OpenClipboard", CharSet=CharSet.Ansi, SetLastError=true, ExactSpelling=true)]
        private static extern int OpenClipboard(int hwnd);
        [DllImport("user32", EntryPoint="EmptyClipboard", CharSet=CharSet.Ansi, SetLastError=true, ExactSpelling=true)]
        private static extern int EmptyClipboard();
        [DllImport("user32", EntryPoint="CloseClipboard", CharSet=CharSet.Ansi, SetLastError=true, ExactSpelling=true)]
        private static extern int CloseClipboard();
        [DllImport("user32", EntryPoint="SetClipboardData", CharSet=CharSet.Ansi, SetLastError=true, ExactSpelling=true)]
        private static extern int SetClipboardData(int wFormat, int hMem);
        /// <summary>
        /// False until frmPlot_Load has run. frmPlot_Layout and RadioPlot_CheckedChanged ignore
        /// events until then.
        /// </summary>
        private bool m_bControlDone = false;
        /// <summary>
        /// Backing field for myDoc. It stays null until the first print or preview.
        /// </summary>
        private System.Drawing.Printing.PrintDocument _myDoc = null;

        public frmPlot()
        {
            // A new form becomes the default only when it is created through DefInstance or is the
            // startup form's type.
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
                        // For the start-up form, the first instance created is the default instance.
                        System.Reflection.Assembly asm;
                        asm = System.Reflection.Assembly.GetExecutingAssembly();
                        System.Reflection.MethodInfo ep;
                        ep = asm.EntryPoint;
                        // A library assembly has no entry point, so ep is null here. Reading
                        // DeclaringType then throws, and the empty catch leaves no default
                        // instance.
                        if (ep.DeclaringType == this.GetType())
                        {
                            m_vb6FormDefInstance = this;
                        }
                    }
                    catch
                    {
                    }
                }
            }
            //This call is required by the Windows Form Designer.
            InitializeComponent();
        }
        // Form overrides dispose to clean up the component list.
        protected override void Dispose(bool Disposing)
        {
            // Components are released only on an explicit dispose. The base call runs in both
            // cases.
            if (Disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(Disposing);
        }
        //Required by the Windows Form Designer
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmPlot));
            Infragistics.Win.UltraWinToolbars.UltraToolbar UltraToolbar1 = new Infragistics.Win.UltraWinToolbars.UltraToolbar("UltraToolbar1");
            Infragistics.Win.UltraWinToolbars.StateButtonTool StateButtonTool1 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("PictureMeta", "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool StateButtonTool2 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Print", "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool StateButtonTool3 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("PrintPreview", "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool StateButtonTool4 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Help", "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool StateButtonTool5 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Close", "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool StateButtonTool6 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Close", "");
            Infragistics.Win.Appearance ToolAppearance1 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance ToolAppearance2 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool StateButtonTool7 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Help", "");
            Infragistics.Win.Appearance ToolAppearance3 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance ToolAppearance4 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool StateButtonTool8 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Print", "");
            Infragistics.Win.Appearance ToolAppearance5 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance ToolAppearance6 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool StateButtonTool9 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("PictureMeta", "");
            Infragistics.Win.Appearance ToolAppearance7 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance ToolAppearance8 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.PopupMenuTool PopupMenuTool1 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Tools");
            Infragistics.Win.UltraWinToolbars.StateButtonTool StateButtonTool10 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("PrintPreview", "");
            Infragistics.Win.Appearance ToolAppearance9 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance ToolAppearance10 = new Infragistics.Win.Appearance();
            this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.PictureClient = new System.Windows.Forms.Panel();
            this.Panel1 = new System.Windows.Forms.Panel();
            this.PicturePlot_2 = new C1.Win.C1Chart.C1Chart();
            this.PicturePlot_3 = new C1.Win.C1Chart.C1Chart();
            this.PicturePlot_4 = new C1.Win.C1Chart.C1Chart();
            this.Label2_2 = new System.Windows.Forms.RichTextBox();
            this.PicturePlot = new System.Windows.Forms.Panel();
            this.RadioPlot_Scatter = new System.Windows.Forms.RadioButton();
            this.RadioPlot_Scree = new System.Windows.Forms.RadioButton();
            this.RadioPlot_BestFit = new System.Windows.Forms.RadioButton();
            this.Label2 = new System.Windows.Forms.Label();
            this.PictureFit = new System.Windows.Forms.Panel();
            this.RadioFit_Ratio = new System.Windows.Forms.RadioButton();
            this.RadioFit_BIC = new System.Windows.Forms.RadioButton();
            this.RadioFit_BCC = new System.Windows.Forms.RadioButton();
            this.RadioFit_AIC = new System.Windows.Forms.RadioButton();
            this.RadioFit_Difference = new System.Windows.Forms.RadioButton();
            this.RadioFit_CMin = new System.Windows.Forms.RadioButton();
            this.Label1 = new System.Windows.Forms.Label();
            this.PictureValue = new System.Windows.Forms.Panel();
            this.Label1_2 = new System.Windows.Forms.RichTextBox();
            this.Label3 = new System.Windows.Forms.Label();
            this.ImageTouch = new System.Windows.Forms.PictureBox();
            this.ImageTruck = new System.Windows.Forms.PictureBox();
            this.Copier = new System.Windows.Forms.ContextMenu();
            this.PictSave = new System.Windows.Forms.MenuItem();
            this.PictPrev = new System.Windows.Forms.MenuItem();
            this.mnuPrint = new System.Windows.Forms.MenuItem();
            this.UltraToolbarsManager1 = new Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(this.components);
            this._Toolbars_Dock_Area_Top = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this._Toolbars_Dock_Area_Bottom = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this._Toolbars_Dock_Area_Left = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this._Toolbars_Dock_Area_Right = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this.PictureClient.SuspendLayout();
            this.Panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)this.PicturePlot_2).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.PicturePlot_3).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.PicturePlot_4).BeginInit();
            this.PicturePlot.SuspendLayout();
            this.PictureFit.SuspendLayout();
            this.PictureValue.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)this.ImageTouch).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.ImageTruck).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.UltraToolbarsManager1).BeginInit();
            this.SuspendLayout();
            // 
            // PictureClient
            // 
            this.PictureClient.BackColor = System.Drawing.SystemColors.Control;
            this.PictureClient.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.PictureClient.Controls.Add(this.Panel1);
            this.PictureClient.Controls.Add(this.Label2_2);
            this.PictureClient.Controls.Add(this.PicturePlot);
            this.PictureClient.Controls.Add(this.PictureFit);
            this.PictureClient.Controls.Add(this.PictureValue);
            this.PictureClient.Cursor = System.Windows.Forms.Cursors.Default;
            this.PictureClient.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PictureClient.Font = new System.Drawing.Font("Arial", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
            this.PictureClient.ForeColor = System.Drawing.SystemColors.ControlText;
            this.PictureClient.Location = new System.Drawing.Point(0, 28);
            this.PictureClient.Name = "PictureClient";
            this.PictureClient.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.PictureClient.Size = new System.Drawing.Size(527, 370);
            this.PictureClient.TabIndex = 0;
            this.PictureClient.TabStop = true;
            this.PictureClient.Tag = "1";
            // 
            // Panel1
            // 
            this.Panel1.Controls.Add(this.PicturePlot_2);
            this.Panel1.Controls.Add(this.PicturePlot_3);
            this.Panel1.Controls.Add(this.PicturePlot_4);
            this.Panel1.Location = new System.Drawing.Point(112, 40);
            this.Panel1.Name = "Panel1";
            this.Panel1.Size = new System.Drawing.Size(376, 136);
            this.Panel1.TabIndex = 21;
            // 
            // PicturePlot_2
            // 
            this.PicturePlot_2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PicturePlot_2.Font = new System.Drawing.Font("Arial", 8f);
            this.PicturePlot_2.Location = new System.Drawing.Point(0, 0);
            this.PicturePlot_2.Name = "PicturePlot_2";
            this.PicturePlot_2.PropBag = resources.GetString("PicturePlot_2.PropBag");
            PicturePlot_2.Size = new System.Drawing.Size(376, 136);
            PicturePlot_2.TabIndex = 18;
            PicturePlot_2.Tag = "plot";
            // 
            // PicturePlot_3
            // 
            this.PicturePlot_3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PicturePlot_3.Font = new System.Drawing.Font("Arial", 8f);
            this.PicturePlot_3.Location = new System.Drawing.Point(0, 0);
            this.PicturePlot_3.Name = "PicturePlot_3";
            this.PicturePlot_3.PropBag = resources.GetString("PicturePlot_3.PropBag");
            PicturePlot_3.Size = new System.Drawing.Size(376, 136);
            PicturePlot_3.TabIndex = 19;
            PicturePlot_3.Tag = "plot";
            // 
            // PicturePlot_4
            // 
            this.PicturePlot_4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PicturePlot_4.Font = new System.Drawing.Font("Arial", 8f);
            this.PicturePlot_4.Location = new System.Drawing.Point(0, 0);
            this.PicturePlot_4.Name = "PicturePlot_4";
            this.PicturePlot_4.PropBag = resources.GetString("PicturePlot_4.PropBag");
            PicturePlot_4.Size = new System.Drawing.Size(376, 136);
            PicturePlot_4.TabIndex = 20;
            PicturePlot_4.Tag = "plot";
            // 
            // Label2_2
            // 
            Label2_2.Location = new System.Drawing.Point(176, 184);
            Label2_2.Name = "Label2_2";
            Label2_2.Size = new System.Drawing.Size(96, 24);
            Label2_2.TabIndex = 17;
            Label2_2.Text = "";
            // 
            // PicturePlot
            // 
            this.PicturePlot.BackColor = System.Drawing.SystemColors.Control;
            this.PicturePlot.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.PicturePlot.Controls.Add(this.RadioPlot_Scatter);
            this.PicturePlot.Controls.Add(this.RadioPlot_Scree);
            this.PicturePlot.Controls.Add(this.RadioPlot_BestFit);
            this.PicturePlot.Controls.Add(this.Label2);
            this.PicturePlot.Cursor = System.Windows.Forms.Cursors.Default;
            this.PicturePlot.Font = new System.Drawing.Font("Arial", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
            this.PicturePlot.ForeColor = System.Drawing.SystemColors.ControlText;
            this.PicturePlot.Location = new System.Drawing.Point(0, 0);
            this.PicturePlot.Name = "PicturePlot";
            this.PicturePlot.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.PicturePlot.Size = new System.Drawing.Size(115, 81);
            this.PicturePlot.TabIndex = 13;
            this.PicturePlot.TabStop = true;
            this.PicturePlot.Tag = "1";
            // 
            // RadioPlot_Scatter
            // 
            this.RadioPlot_Scatter.BackColor = System.Drawing.SystemColors.Control;
            this.RadioPlot_Scatter.Cursor = System.Windows.Forms.Cursors.Default;
            this.RadioPlot_Scatter.Font = new System.Drawing.Font("Arial", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
            this.RadioPlot_Scatter.ForeColor = System.Drawing.SystemColors.ControlText;
            this.RadioPlot_Scatter.Location = new System.Drawing.Point(8, 16);
            this.RadioPlot_Scatter.Name = "RadioPlot_Scatter";
            this.RadioPlot_Scatter.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.RadioPlot_Scatter.Size = new System.Drawing.Size(120, 17);
            this.RadioPlot_Scatter.TabIndex = 16;
            this.RadioPlot_Scatter.TabStop = true;
            this.RadioPlot_Scatter.Tag = "63m";
            this.RadioPlot_Scatter.Text = "Scatter Plot";
            this.RadioPlot_Scatter.UseVisualStyleBackColor = false;
            // 
            // RadioPlot_Scree
            // 
            this.RadioPlot_Scree.BackColor = System.Drawing.SystemColors.Control;
            this.RadioPlot_Scree.Cursor = System.Windows.Forms.Cursors.Default;
            this.RadioPlot_Scree.Font = new System.Drawing.Font("Arial", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
            this.RadioPlot_Scree.ForeColor = System.Drawing.SystemColors.ControlText;
            this.RadioPlot_Scree.Location = new System.Drawing.Point(8, 48);
            this.RadioPlot_Scree.Name = "RadioPlot_Scree";
            this.RadioPlot_Scree.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.RadioPlot_Scree.Size = new System.Drawing.Size(120, 17);
            this.RadioPlot_Scree.TabIndex = 15;
            this.RadioPlot_Scree.TabStop = true;
            this.RadioPlot_Scree.Tag = "63s";
            this.RadioPlot_Scree.Text = "Scree Plot";
            this.RadioPlot_Scree.UseVisualStyleBackColor = false;
            // 
            // RadioPlot_BestFit
            // 
            this.RadioPlot_BestFit.BackColor = System.Drawing.SystemColors.Control;
            this.RadioPlot_BestFit.Cursor = System.Windows.Forms.Cursors.Default;
            this.RadioPlot_BestFit.Font = new System.Drawing.Font("Arial", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
            this.RadioPlot_BestFit.ForeColor = System.Drawing.SystemColors.ControlText;
            this.RadioPlot_BestFit.Location = new System.Drawing.Point(8, 32);
            this.RadioPlot_BestFit.Name = "RadioPlot_BestFit";
            this.RadioPlot_BestFit.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.RadioPlot_BestFit.Size = new System.Drawing.Size(120, 17);
            this.RadioPlot_BestFit.TabIndex = 14;
            this.RadioPlot_BestFit.TabStop = true;
            this.RadioPlot_BestFit.Tag = "63b";
            this.RadioPlot_BestFit.Text = "Best Fit Plot";
            this.RadioPlot_BestFit.UseVisualStyleBackColor = false;
            // 
            // Label2
            // 
            this.Label2.BackColor = System.Drawing.SystemColors.Control;
            this.Label2.Cursor = System.Windows.Forms.Cursors.Default;
            this.Label2.Font = new System.Drawing.Font("Arial", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
            this.Label2.ForeColor = System.Drawing.SystemColors.ControlText;
            this.Label2.Location = new System.Drawing.Point(8, 0);
            this.Label2.Name = "Label2";
            this.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.Label2.Size = new System.Drawing.Size(73, 17);
            this.Label2.TabIndex = 17;
            this.Label2.Tag = "63p";
            this.Label2.Text = "Plot Style";
            this.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // PictureFit
            // 
            this.PictureFit.BackColor = System.Drawing.SystemColors.Control;
            this.PictureFit.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.PictureFit.Controls.Add(this.RadioFit_Ratio);
            this.PictureFit.Controls.Add(this.RadioFit_BIC);
            this.PictureFit.Controls.Add(this.RadioFit_BCC);
            this.PictureFit.Controls.Add(this.RadioFit_AIC);
            this.PictureFit.Controls.Add(this.RadioFit_Difference);
            this.PictureFit.Controls.Add(this.RadioFit_CMin);
            this.PictureFit.Controls.Add(this.Label1);
            this.PictureFit.Cursor = System.Windows.Forms.Cursors.Default;
            this.PictureFit.Font = new System.Drawing.Font("Arial", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
            this.PictureFit.ForeColor = System.Drawing.SystemColors.ControlText;
            this.PictureFit.Location = new System.Drawing.Point(0, 80);
            this.PictureFit.Name = "PictureFit";
            this.PictureFit.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.PictureFit.Size = new System.Drawing.Size(89, 161);
            this.PictureFit.TabIndex = 5;
            this.PictureFit.TabStop = true;
            this.PictureFit.Tag = "1";
            // 
            // RadioFit_Ratio
            // 
            this.RadioFit_Ratio.BackColor = System.Drawing.SystemColors.Control;
            this.RadioFit_Ratio.Cursor = System.Windows.Forms.Cursors.Default;
            this.RadioFit_Ratio.Font = new System.Drawing.Font("Arial", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
            this.RadioFit_Ratio.ForeColor = System.Drawing.SystemColors.ControlText;
            this.RadioFit_Ratio.Location = new System.Drawing.Point(8, 136);
            this.RadioFit_Ratio.Name = "RadioFit_Ratio";
            this.RadioFit_Ratio.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.RadioFit_Ratio.Size = new System.Drawing.Size(73, 17);
            this.RadioFit_Ratio.TabIndex = 11;
            this.RadioFit_Ratio.TabStop = true;
            this.RadioFit_Ratio.Tag = "10";
            this.RadioFit_Ratio.Text = "Ratio";
            this.RadioFit_Ratio.UseVisualStyleBackColor = false;
            // 
            // RadioFit_BIC
            // 
            this.RadioFit_BIC.BackColor = System.Drawing.SystemColors.Control;
            this.RadioFit_BIC.Cursor = System.Windows.Forms.Cursors.Default;
            this.RadioFit_BIC.Font = new System.Drawing.Font("Arial", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
            this.RadioFit_BIC.ForeColor = System.Drawing.SystemColors.ControlText;
            this.RadioFit_BIC.Location = new System.Drawing.Point(8, 112);
            this.RadioFit_BIC.Name = "RadioFit_BIC";
            this.RadioFit_BIC.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.RadioFit_BIC.Size = new System.Drawing.Size(73, 17);
            this.RadioFit_BIC.TabIndex = 10;
            this.RadioFit_BIC.TabStop = true;
            this.RadioFit_BIC.Tag = "9";
            this.RadioFit_BIC.Text = "BIC";
            this.RadioFit_BIC.UseVisualStyleBackColor = false;
            // 
            // RadioFit_BCC
            // 
            this.RadioFit_BCC.BackColor = System.Drawing.SystemColors.Control;
            this.RadioFit_BCC.Cursor = System.Windows.Forms.Cursors.Default;
            this.RadioFit_BCC.Font = new System.Drawing.Font("Arial", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
            this.RadioFit_BCC.ForeColor = System.Drawing.SystemColors.ControlText;
            this.RadioFit_BCC.Location = new System.Drawing.Point(8, 88);
            this.RadioFit_BCC.Name = "RadioFit_BCC";
            this.RadioFit_BCC.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.RadioFit_BCC.Size = new System.Drawing.Size(73, 17);
            this.RadioFit_BCC.TabIndex = 9;
            this.RadioFit_BCC.TabStop = true;
            this.RadioFit_BCC.Tag = "8";
            this.RadioFit_BCC.Text = "BCC";
            this.RadioFit_BCC.UseVisualStyleBackColor = false;
            // 
            // RadioFit_AIC
            // 
            this.RadioFit_AIC.BackColor = System.Drawing.SystemColors.Control;
            this.RadioFit_AIC.Cursor = System.Windows.Forms.Cursors.Default;
            this.RadioFit_AIC.Font = new System.Drawing.Font("Arial", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
            this.RadioFit_AIC.ForeColor = System.Drawing.SystemColors.ControlText;
            this.RadioFit_AIC.Location = new System.Drawing.Point(8, 64);
            this.RadioFit_AIC.Name = "RadioFit_AIC";
            this.RadioFit_AIC.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.RadioFit_AIC.Size = new System.Drawing.Size(73, 17);
            this.RadioFit_AIC.TabIndex = 8;
            this.RadioFit_AIC.TabStop = true;
            this.RadioFit_AIC.Tag = "7";
            this.RadioFit_AIC.Text = "AIC";
            this.RadioFit_AIC.UseVisualStyleBackColor = false;
            // 
            // RadioFit_Difference
            // 
            this.RadioFit_Difference.BackColor = System.Drawing.SystemColors.Control;
            this.RadioFit_Difference.Cursor = System.Windows.Forms.Cursors.Default;
            this.RadioFit_Difference.Font = new System.Drawing.Font("Arial", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
            this.RadioFit_Difference.ForeColor = System.Drawing.SystemColors.ControlText;
            this.RadioFit_Difference.Location = new System.Drawing.Point(8, 40);
            this.RadioFit_Difference.Name = "RadioFit_Difference";
            this.RadioFit_Difference.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.RadioFit_Difference.Size = new System.Drawing.Size(73, 17);
            this.RadioFit_Difference.TabIndex = 7;
            this.RadioFit_Difference.TabStop = true;
            this.RadioFit_Difference.Tag = "6";
            this.RadioFit_Difference.Text = "Difference";
            this.RadioFit_Difference.UseVisualStyleBackColor = false;
            // 
            // RadioFit_CMin
            // 
            this.RadioFit_CMin.BackColor = System.Drawing.SystemColors.Control;
            this.RadioFit_CMin.Cursor = System.Windows.Forms.Cursors.Default;
            this.RadioFit_CMin.Font = new System.Drawing.Font("Arial", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
            this.RadioFit_CMin.ForeColor = System.Drawing.SystemColors.ControlText;
            this.RadioFit_CMin.Location = new System.Drawing.Point(8, 16);
            this.RadioFit_CMin.Name = "RadioFit_CMin";
            this.RadioFit_CMin.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.RadioFit_CMin.Size = new System.Drawing.Size(73, 17);
            this.RadioFit_CMin.TabIndex = 6;
            this.RadioFit_CMin.TabStop = true;
            this.RadioFit_CMin.Tag = "5";
            this.RadioFit_CMin.Text = "CMin";
            this.RadioFit_CMin.UseVisualStyleBackColor = false;
            // 
            // Label1
            // 
            this.Label1.BackColor = System.Drawing.SystemColors.Control;
            this.Label1.Cursor = System.Windows.Forms.Cursors.Default;
            this.Label1.Font = new System.Drawing.Font("Arial", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
            this.Label1.ForeColor = System.Drawing.SystemColors.ControlText;
            this.Label1.Location = new System.Drawing.Point(8, 0);
            this.Label1.Name = "Label1";
            this.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.Label1.Size = new System.Drawing.Size(73, 17);
            this.Label1.TabIndex = 12;
            this.Label1.Tag = "64";
            this.Label1.Text = "Fit Criterion";
            this.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // PictureValue
            // 
            this.PictureValue.BackColor = System.Drawing.SystemColors.Control;
            this.PictureValue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.PictureValue.Controls.Add(this.Label1_2);
            this.PictureValue.Controls.Add(this.Label3);
            this.PictureValue.Cursor = System.Windows.Forms.Cursors.Default;
            this.PictureValue.Font = new System.Drawing.Font("Arial", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
            this.PictureValue.ForeColor = System.Drawing.SystemColors.ControlText;
            this.PictureValue.Location = new System.Drawing.Point(8, 248);
            this.PictureValue.Name = "PictureValue";
            this.PictureValue.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.PictureValue.Size = new System.Drawing.Size(81, 97);
            this.PictureValue.TabIndex = 2;
            this.PictureValue.TabStop = true;
            this.PictureValue.Tag = "2";
            // 
            // Label1_2
            // 
            this.Label1_2.BackColor = System.Drawing.SystemColors.Control;
            this.Label1_2.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.Label1_2.Location = new System.Drawing.Point(16, 40);
            this.Label1_2.Name = "Label1";
            this.Label1_2.Size = new System.Drawing.Size(40, 32);
            this.Label1_2.TabIndex = 5;
            this.Label1_2.Text = "";
            // 
            // Label3
            // 
            this.Label3.BackColor = System.Drawing.SystemColors.Control;
            this.Label3.Cursor = System.Windows.Forms.Cursors.Default;
            this.Label3.Font = new System.Drawing.Font("Arial", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
            this.Label3.ForeColor = System.Drawing.SystemColors.ControlText;
            this.Label3.Location = new System.Drawing.Point(8, 0);
            this.Label3.Name = "Label3";
            this.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.Label3.Size = new System.Drawing.Size(65, 17);
            this.Label3.TabIndex = 4;
            this.Label3.Tag = "65";
            this.Label3.Text = "Value";
            this.Label3.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // ImageTouch
            // 
            this.ImageTouch.Cursor = System.Windows.Forms.Cursors.Default;
            this.ImageTouch.Location = new System.Drawing.Point(216, 312);
            this.ImageTouch.Name = "ImageTouch";
            this.ImageTouch.Size = new System.Drawing.Size(49, 33);
            this.ImageTouch.TabIndex = 1;
            this.ImageTouch.TabStop = false;
            this.ImageTouch.Tag = "64894";
            // 
            // ImageTruck
            // 
            this.ImageTruck.Cursor = System.Windows.Forms.Cursors.Default;
            this.ImageTruck.Location = new System.Drawing.Point(88, 312);
            this.ImageTruck.Name = "ImageTruck";
            this.ImageTruck.Size = new System.Drawing.Size(33, 33);
            this.ImageTruck.TabIndex = 2;
            this.ImageTruck.TabStop = false;
            this.ImageTruck.Tag = "64894";
            // 
            // Copier
            // 
            this.Copier.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.PictSave,
            this.PictPrev,
            this.mnuPrint});
            // 
            // PictSave
            // 
            this.PictSave.Index = 0;
            this.PictSave.Text = "PictureMeta";
            // 
            // PictPrev
            // 
            this.PictPrev.Index = 1;
            this.PictPrev.Text = "PrintPreview";
            // 
            // mnuPrint
            // 
            this.mnuPrint.Index = 2;
            this.mnuPrint.Text = "Print";
            // 
            // UltraToolbarsManager1
            // 
            this.UltraToolbarsManager1.DesignerFlags = 1;
            this.UltraToolbarsManager1.DockWithinContainer = this;
            this.UltraToolbarsManager1.DockWithinContainerBaseType = typeof(System.Windows.Forms.Form);
            this.UltraToolbarsManager1.ImageTransparentColor = System.Drawing.Color.Silver;
            this.UltraToolbarsManager1.ShowFullMenusDelay = 500;
            this.UltraToolbarsManager1.ShowShortcutsInToolTips = true;
            this.UltraToolbarsManager1.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2003;
            UltraToolbar1.DockedColumn = 0;
            UltraToolbar1.DockedRow = 0;
            UltraToolbar1.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            StateButtonTool1,
            StateButtonTool2,
            StateButtonTool3,
            StateButtonTool4,
            StateButtonTool5});
            UltraToolbar1.Text = "UltraToolbar1";
            this.UltraToolbarsManager1.Toolbars.AddRange(new Infragistics.Win.UltraWinToolbars.UltraToolbar[] {
            UltraToolbar1});
            ToolAppearance1.Image = ((object)(resources.GetObject("ToolAppearance1.Image")));
            StateButtonTool6.SharedProps.AppearancesLarge.Appearance = ToolAppearance1;
            ToolAppearance2.Image = ((object)(resources.GetObject("ToolAppearance2.Image")));
            StateButtonTool6.SharedProps.AppearancesSmall.Appearance = ToolAppearance2;
            StateButtonTool6.SharedProps.Caption = "Close";
            ToolAppearance3.Image = ((object)(resources.GetObject("ToolAppearance3.Image")));
            StateButtonTool7.SharedProps.AppearancesLarge.Appearance = ToolAppearance3;
            ToolAppearance4.Image = ((object)(resources.GetObject("ToolAppearance4.Image")));
            StateButtonTool7.SharedProps.AppearancesSmall.Appearance = ToolAppearance4;
            StateButtonTool7.SharedProps.Caption = "Help";
            ToolAppearance5.Image = ((object)(resources.GetObject("ToolAppearance5.Image")));
            StateButtonTool8.SharedProps.AppearancesLarge.Appearance = ToolAppearance5;
            ToolAppearance6.Image = ((object)(resources.GetObject("ToolAppearance6.Image")));
            StateButtonTool8.SharedProps.AppearancesSmall.Appearance = ToolAppearance6;
            StateButtonTool8.SharedProps.Caption = "Print";
            StateButtonTool8.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlP;
            ToolAppearance7.Image = ((object)(resources.GetObject("ToolAppearance7.Image")));
            StateButtonTool9.SharedProps.AppearancesLarge.Appearance = ToolAppearance7;
            ToolAppearance8.Image = ((object)(resources.GetObject("ToolAppearance8.Image")));
            StateButtonTool9.SharedProps.AppearancesSmall.Appearance = ToolAppearance8;
            StateButtonTool9.SharedProps.Caption = "PictureMeta";
            StateButtonTool9.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlC;
            PopupMenuTool1.SharedProps.Caption = "Tools";
            ToolAppearance9.Image = ((object)(resources.GetObject("ToolAppearance9.Image")));
            StateButtonTool10.SharedProps.AppearancesLarge.Appearance = ToolAppearance9;
            ToolAppearance10.Image = ((object)(resources.GetObject("ToolAppearance10.Image")));
            StateButtonTool10.SharedProps.AppearancesSmall.Appearance = ToolAppearance10;
            StateButtonTool10.SharedProps.Caption = "PrintPreview";
            this.UltraToolbarsManager1.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            StateButtonTool6,
            StateButtonTool7,
            StateButtonTool8,
            StateButtonTool9,
            PopupMenuTool1,
            StateButtonTool10});
            this.UltraToolbarsManager1.ToolClick += new Infragistics.Win.UltraWinToolbars.ToolClickEventHandler(this.UltraToolbarsManager1_ToolClick);
            // 
            // _Toolbars_Dock_Area_Top
            // 
            this._Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(158)))), ((int)(((byte)(190)))), ((int)(((byte)(245)))));
            this._Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top;
            this._Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText;
            this._Toolbars_Dock_Area_Top.Location = new System.Drawing.Point(0, 0);
            this._Toolbars_Dock_Area_Top.Name = "_Toolbars_Dock_Area_Top";
            this._Toolbars_Dock_Area_Top.Size = new System.Drawing.Size(527, 28);
            this._Toolbars_Dock_Area_Top.ToolbarsManager = this.UltraToolbarsManager1;
            // 
            // _Toolbars_Dock_Area_Bottom
            // 
            this._Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(158)))), ((int)(((byte)(190)))), ((int)(((byte)(245)))));
            this._Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom;
            this._Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText;
            this._Toolbars_Dock_Area_Bottom.Location = new System.Drawing.Point(0, 398);
            this._Toolbars_Dock_Area_Bottom.Name = "_Toolbars_Dock_Area_Bottom";
            this._Toolbars_Dock_Area_Bottom.Size = new System.Drawing.Size(527, 0);
            this._Toolbars_Dock_Area_Bottom.ToolbarsManager = this.UltraToolbarsManager1;
            // 
            // _Toolbars_Dock_Area_Left
            // 
            this._Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(158)))), ((int)(((byte)(190)))), ((int)(((byte)(245)))));
            this._Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left;
            this._Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText;
            this._Toolbars_Dock_Area_Left.Location = new System.Drawing.Point(0, 28);
            this._Toolbars_Dock_Area_Left.Name = "_Toolbars_Dock_Area_Left";
            this._Toolbars_Dock_Area_Left.Size = new System.Drawing.Size(0, 370);
            this._Toolbars_Dock_Area_Left.ToolbarsManager = this.UltraToolbarsManager1;
            // 
            // _Toolbars_Dock_Area_Right
            // 
            this._Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(158)))), ((int)(((byte)(190)))), ((int)(((byte)(245)))));
            this._Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right;
            this._Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText;
            this._Toolbars_Dock_Area_Right.Location = new System.Drawing.Point(527, 28);
            this._Toolbars_Dock_Area_Right.Name = "_Toolbars_Dock_Area_Right";
            this._Toolbars_Dock_Area_Right.Size = new System.Drawing.Size(0, 370);
            this._Toolbars_Dock_Area_Right.ToolbarsManager = this.UltraToolbarsManager1;
            // 
            // frmPlot
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.BackColor = System.Drawing.SystemColors.Control;
            this.ClientSize = new System.Drawing.Size(527, 398);
            this.Controls.Add(this.PictureClient);
            this.Controls.Add(this.ImageTouch);
            this.Controls.Add(this.ImageTruck);
            this.Controls.Add(this._Toolbars_Dock_Area_Right);
            this.Controls.Add(this._Toolbars_Dock_Area_Left);
            this.Controls.Add(this._Toolbars_Dock_Area_Top);
            this.Controls.Add(this._Toolbars_Dock_Area_Bottom);
            this.Cursor = System.Windows.Forms.Cursors.Default;
            this.Font = new System.Drawing.Font("Arial", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("frmPlot.Icon")));
            this.KeyPreview = true;
            this.Location = new System.Drawing.Point(3, 18);
            this.Name = "frmPlot";
            this.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Tag = "0";
            this.Text = "Plot Fits";
            this.PictureClient.ResumeLayout(false);
            this.Panel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)this.PicturePlot_2).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.PicturePlot_3).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.PicturePlot_4).EndInit();
            this.PicturePlot.ResumeLayout(false);
            this.PictureFit.ResumeLayout(false);
            this.PictureValue.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)this.ImageTouch).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.ImageTruck).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.UltraToolbarsManager1).EndInit();
            this.ResumeLayout(false);
            // Events
            this.PicturePlot_3.MouseUp += new System.Windows.Forms.MouseEventHandler(this.PicturePlot_3_MouseUp);
            this.PicturePlot_2.MouseDown += new System.Windows.Forms.MouseEventHandler(this.PicturePlot_2_MouseDown);
            this.PicturePlot_2.MouseUp += new System.Windows.Forms.MouseEventHandler(this.PicturePlot_2_MouseUp);
            this.PicturePlot_3.MouseMove += new System.Windows.Forms.MouseEventHandler(this.PicturePlot_3_MouseMove);
            this.PicturePlot_2.MouseMove += new System.Windows.Forms.MouseEventHandler(this.PicturePlot_2_MouseMove);
            this.PicturePlot_4.MouseUp += new System.Windows.Forms.MouseEventHandler(this.PicturePlot_4_MouseUp);
            this.PicturePlot_4.MouseMove += new System.Windows.Forms.MouseEventHandler(this.PicturePlot_4_MouseMove);
            this.KeyUp += new System.Windows.Forms.KeyEventHandler(this.frmPlot_KeyUp);
            this.Load += new System.EventHandler(this.frmPlot_Load);
            this.Layout += new System.Windows.Forms.LayoutEventHandler(this.frmPlot_Layout);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.frmPlot_Closing);
            this.Closed += new System.EventHandler(this.frmPlot_Closed);
            this.RadioFit_CMin.CheckedChanged += new System.EventHandler(this.RadioFit_CheckedChanged);
            this.RadioFit_Difference.CheckedChanged += new System.EventHandler(this.RadioFit_CheckedChanged);
            this.RadioFit_AIC.CheckedChanged += new System.EventHandler(this.RadioFit_CheckedChanged);
            this.RadioFit_BCC.CheckedChanged += new System.EventHandler(this.RadioFit_CheckedChanged);
            this.RadioFit_BIC.CheckedChanged += new System.EventHandler(this.RadioFit_CheckedChanged);
            this.RadioFit_Ratio.CheckedChanged += new System.EventHandler(this.RadioFit_CheckedChanged);
            this.RadioPlot_Scatter.CheckedChanged += new System.EventHandler(this.RadioPlot_CheckedChanged);
            this.RadioPlot_BestFit.CheckedChanged += new System.EventHandler(this.RadioPlot_CheckedChanged);
            this.RadioPlot_Scree.CheckedChanged += new System.EventHandler(this.RadioPlot_CheckedChanged);
        }

        /// <summary>
        /// A new instance is created when none exists or the previous one was disposed. The flag
        /// makes the constructor register itself as the default instance.
        /// </summary>
        public static frmPlot DefInstance
        {
            get
            {
                if (m_vb6FormDefInstance == null || m_vb6FormDefInstance.IsDisposed)
                {
                    m_InitializingDefInstance = true;
                    m_vb6FormDefInstance = new frmPlot();
                    // Resetting the flag right away means forms created with new elsewhere do not
                    // replace the default unless they are the startup form.
                    m_InitializingDefInstance = false;
                }
                return m_vb6FormDefInstance;
            }
            set
            {
                // Assigning null makes the next get build a fresh form.
                m_vb6FormDefInstance = value;
            }
        }

        private System.Drawing.Printing.PrintDocument myDoc
        {
            [DebuggerNonUserCode()]
            get
            {
                return _myDoc;
            }
            // Replacing the document detaches PrintPage from the old one, so the page handler is
            // not attached twice.
            [MethodImpl(MethodImplOptions.Synchronized)]
            [DebuggerNonUserCode()]
            set
            {
                // The setter is synchronized on the form, so two threads cannot interleave the
                // detach and attach steps.
                if (_myDoc != null)
                {
                    _myDoc.PrintPage -= myDoc_PrintPage;
                }
                _myDoc = value;
                if (value != null)
                {
                    _myDoc.PrintPage += myDoc_PrintPage;
                }
            }
        }

        /// <summary>
        /// m_FitOptionsSettingBack suppresses UpdatePlot while the radio buttons are set, so the
        /// chart is drawn only once, at the end.
        /// </summary>
        private void PrepareDialog()
        {
            m_FitOptionsSettingBack = true;
            // Checking Scatter runs RadioPlot_CheckedChanged, which shows the scatter chart; its
            // UpdatePlot call returns early because of the flag.
            RadioPlot_Scatter.Checked = true;
            // OptionIndexFromCol(5) returns 5 - 5 = 0, so each prepare checks the CMin button.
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
            m_FitOptionsSettingBack = false;
            // A single redraw with the restored options. MakeVisible calls this after Show, so the
            // Visible test in UpdatePlot passes.
            UpdatePlot();
        }

        /// <summary>
        /// Sends any exception from hit-testing or from building the menu to GEHandler, so that the
        /// mouse handlers stay simple.
        /// </summary>
        private void DrawPopupMenu(C1.Win.C1Chart.C1Chart Chart1, int X, int Y)
        {
            try
            {
                DrawPopupMenu_Renamed(Chart1, X, Y);
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// Lists every plotted point within 3 pixels of the click in both directions, showing its
        /// model label and fit value, and then shows the menu at the click. ModelIndexByPoint must
        /// be parallel to series 0.
        /// </summary>
        private void DrawPopupMenu_Renamed(C1.Win.C1Chart.C1Chart Chart1, int X, int Y)
        {
            double xc, yc;
            int x = 0, y = 0;
            C1.Win.C1Chart.ChartDataSeries dr;
            int i;

            xc = 0;
            yc = 0;
            // Only series 0 is searched, so the reference line in series 1 of the scatter chart
            // never produces menu items.
            dr = Chart1.ChartGroups[0].ChartData.SeriesList[0];
            // When no point lies within range, no item is added before the menu is shown.
            Copier.MenuItems.Clear();
            for (i = 0; i <= dr.Length - 1; i++)
            {
                xc = Convert.ToDouble(dr.X[i]);
                yc = Convert.ToDouble(dr.Y[i]);
                // Converts each data point into chart pixels, which are the same units as the
                // mouse coordinates X and Y.
                Chart1.ChartGroups[0].DataCoordToCoord(xc, yc, ref x, ref y);
                // The tolerance is in pixels, not data units, so the hit area stays the same size
                // whatever the axis ranges are.
                if (Math.Abs(x - X) < 4 && Math.Abs(y - Y) < 4)
                {
                    // Indexes ModelIndexByPoint with the series position i. This holds only while
                    // series 0 shows the array built by the draw method that filled
                    // ModelIndexByPoint.
                    string modelnumber_label = GenerateModelIndexLabel(ModelIndexByPoint[i]);
                    string format = ZenraraFormsCode.Code500.GEStr(94252);
                    string number_label = ZenraraFormsCode.Code500.GEStr(131697);
                    // The y value, not x, is shown in the item, formatted with a pattern fetched
                    // through GEStr.
                    string format_number = yc.ToString(number_label);
                    string menu_text = modelnumber_label + format + format_number + ZenraraFormsCode.Code500.GEStr(602);
                    var tempLateThis = Copier.MenuItems;
                    // Every item shares btnModel_Click, which recovers the model from the item
                    // text rather than from any stored index.
                    MenuItem temp_UNUSED = tempLateThis.Add(menu_text, new EventHandler(btnModel_Click));
                }
            }
            // The menu opens at the click point, relative to the chart control.
            Copier.Show(Chart1, new Point(X, Y));
        }

        /// <summary>
        /// The menu text begins with the model number. Text before the separator is parsed; when it
        /// is not numeric, the part before the second separator is shown in a message instead.
        /// </summary>
        private void btnModel_Click(object Sender, EventArgs e)
        {
            MenuItem mnu = (MenuItem)Sender;
            var subString = default(string);
            var sNumber = default(string);
            string sCmd;
            int iPos;
            try
            {
                string tempRefParam = mnu.Text;
                subString = tempRefParam;
                string text = subString;
                string match = ZenraraFormsCode.Code500.GEStr(5759);
                // iPos is 1-based: a separator at index k gives iPos = k + 1, and Substring(0,
                // iPos - 1) keeps the k characters before it. For example, a separator at index 2
                // keeps the first two characters.
                iPos = text.IndexOf(match) + 1;
                var tempRefParam2 = subString.Substring(0, iPos - 1);
                sNumber = tempRefParam2;
                if (NumericHelper.IsNumeric(sNumber))
                {
                    // The chosen index is kept in m_iModel1Index until the next mouse move over a
                    // chart resets it to -999.
                    m_iModel1Index = int.Parse(sNumber);
                    frmSpecSearch.DefInstance.ShowTrimmedModel1(m_iModel1Index);
                }
                else
                {
                    // Text before the separator that does not parse as a number is not used as a
                    // model index. The whole item text is searched for a second separator instead.
                    sCmd = subString;
                    iPos = sCmd.IndexOf(ZenraraFormsCode.Code500.GEStr(566)) + 1;
                    // When the second separator is missing, iPos is 0 and the full item text goes
                    // into the message.
                    if (iPos > 0)
                    {
                        var tempRefParam3 = sCmd.Substring(0, iPos - 1);
                        sCmd = tempRefParam3.Trim(new char[] { ' ' });
                    }
                    Microsoft.VisualBasic.MsgBoxResult tempLateYes = Microsoft.VisualBasic.Interaction.MsgBox(ClassLibrary1.Rr.XrMacro(ZenraraFormsCode.Code500.GEStr(129934), sCmd), Microsoft.VisualBasic.MsgBoxStyle.SystemModal, null);
                }
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// Indices -4 through 0 map to fixed labels, and any other index is shown as its number.
        /// </summary>
        private string GenerateModelIndexLabel(int iModelIndex)
        {
            string sLabel = null;

            // Adding 4 maps indices -4..0 onto cases 0..4. For example, index -1 becomes case 3
            // and gets sLabelModelM1.
            switch (iModelIndex + 4)
            {
                case 0:
                    {
                        sLabel = ZenraraSpecSearchCode.sLabelModelM4;
                        break;
                    }
                case 1:
                    {
                        sLabel = ZenraraSpecSearchCode.sLabelModelM3;
                        break;
                    }
                case 2:
                    {
                        sLabel = ZenraraSpecSearchCode.sLabelModelM2;
                        break;
                    }
                case 3:
                    {
                        sLabel = ZenraraSpecSearchCode.sLabelModelM1;
                        break;
                    }
                case 4:
                    {
                        sLabel = ZenraraSpecSearchCode.sLabelModel0;
                        break;
                    }
                default:
                    {
                        // Positive indices, and indices below -4, are shown as their number. For
                        // example, 7 gives "7" and -5 gives "-5".
                        sLabel = iModelIndex.ToString();
                        break;
                    }
            }
            return sLabel;
        }

        /// <summary>
        /// A left-button release on the best-fit chart opens the point menu. No press or drag state
        /// is kept for this chart.
        /// </summary>
        private void PicturePlot_3_MouseUp(object eventSender, System.Windows.Forms.MouseEventArgs eventArgs)
        {
            if (eventArgs.Button == MouseButtons.Left)
            {
                DrawPopupMenu(PicturePlot_3, eventArgs.X, eventArgs.Y);
            }
        }

        /// <summary>
        /// Only the scatter chart records the pressed button, so only a move that follows a press
        /// here can start a line drag.
        /// </summary>
        private void PicturePlot_2_MouseDown(object eventSender, System.Windows.Forms.MouseEventArgs eventArgs)
        {
            try
            {
                if (eventArgs.Button == MouseButtons.Left)
                {
                    m_bMouseIsDown = true;
                }
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        private void PicturePlot_2_MouseUp(object eventSender, System.Windows.Forms.MouseEventArgs eventArgs)
        {
            try
            {
                if (eventArgs.Button == MouseButtons.Left)
                {
                    // The drag ends before the menu opens, so the menu lists the points near the
                    // spot where the line was released.
                    m_bMouseIsDown = false;
                    m_DrawStraightLine = false;
                    DrawPopupMenu(PicturePlot_2, eventArgs.X, eventArgs.Y);
                }
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// Handles mouse moves on any chart. While the line is being dragged, it redraws the line
        /// through the cursor. Near the line, it shows a hand cursor, and a pressed button starts a
        /// drag. It does nothing when no points are plotted.
        /// </summary>
        private void PicturePlot_DrawChart(C1.Win.C1Chart.C1Chart Chart1, int X, int Y)
        {
            if (m_PlotArrayCount == 0)
            {
                // With nothing plotted, there is no hit-testing or dragging, and the cursor is
                // left as it is.
                return;
            }
            // m_bEntered blocks mouse moves that arrive while a redraw from the previous move is
            // still running.
            if (m_bEntered)
            {
                return;
            }
            m_bEntered = true;
            try
            {
                // Clears the model index chosen earlier, so a stale model is not reused after the
                // pointer moves.
                m_iModel1Index = -999;
                double xu = 0;
                double yu = 0;
                bool outo;
                // Converts pixel coordinates into data units, which is what the line arithmetic
                // works in.
                outo = Chart1.ChartGroups[0].CoordToDataCoord(X, Y, ref xu, ref yu);
                if (m_DrawStraightLine)
                {
                    // During a drag, the line follows the pointer. A fixed-slope line is moved to
                    // pass through it, and a ratio line pivots about (RHighAccuracy, 0).
                    DrawLineWithPreviousSlope(xu, yu);
                }
                else if (PointCloseToLine(xu, yu))
                {
                    m_bClosePointClicked = true;
                    Cursor = Cursors.Hand;
                    // The drag starts only when the button is already down. The first move near
                    // the line sets m_DrawStraightLine, and the next move redraws the line.
                    if (m_bMouseIsDown)
                    {
                        m_DrawStraightLine = true;
                    }
                }
                else
                {
                    // Away from the line, the cursor goes back to the default.
                    Cursor = Cursors.Default;
                }
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
            finally
            {
                // Always releases the guard, even after an error, so that later moves are handled.
                m_bEntered = false;
            }
        }

        private void PicturePlot_2_MouseMove(object eventSender, System.Windows.Forms.MouseEventArgs eventArgs)
        {
            PicturePlot_DrawChart(PicturePlot_2, eventArgs.X, eventArgs.Y);
        }

        /// <summary>
        /// Moves over the best-fit and scree charts also go through PicturePlot_DrawChart.
        /// PlotArray resets the line mode to BBOLDSOLID for those plots, so unless a drag is under
        /// way these moves only reset the cursor.
        /// </summary>
        private void PicturePlot_3_MouseMove(object eventSender, System.Windows.Forms.MouseEventArgs eventArgs)
        {
            PicturePlot_DrawChart(PicturePlot_3, eventArgs.X, eventArgs.Y);
        }

        private void PicturePlot_4_MouseUp(object eventSender, System.Windows.Forms.MouseEventArgs eventArgs)
        {
            if (eventArgs.Button == System.Windows.Forms.MouseButtons.Left)
            {
                DrawPopupMenu(PicturePlot_4, eventArgs.X, eventArgs.Y);
            }
        }

        private void PicturePlot_4_MouseMove(object eventSender, System.Windows.Forms.MouseEventArgs eventArgs)
        {
            PicturePlot_DrawChart(PicturePlot_4, eventArgs.X, eventArgs.Y);
        }

        private void frmPlot_KeyUp(object eventSender, System.Windows.Forms.KeyEventArgs eventArgs)
        {
            try
            {
                // Help handling sees every key before the shortcuts below. KeyPreview is on, so
                // keys reach this handler from any child control.
                ClassLibrary1.HelpHelper.KeyUpHelpGEHandler(this, "AddOns\\SpecSearch\\Plot", eventArgs);
                // Modifiers must equal Control exactly, so Ctrl+Shift+C or Ctrl+Alt+P do not
                // count.
                if (eventArgs.KeyCode == Keys.C && eventArgs.Modifiers == Keys.Control)
                {
                    HandleCtrlC();
                }
                else if (eventArgs.KeyCode == Keys.P && eventArgs.Modifiers == Keys.Control)
                {
                    HandleCtrlP();
                }
                else if (eventArgs.KeyCode == Keys.Escape)
                {
                    // Escape hides the form the same way the Close tool does, and updates the spec
                    // search tools.
                    MakeInvisible();
                }
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        private void frmPlot_Load(object eventSender, System.EventArgs eventArgs)
        {
            try
            {
                PictureClient.BorderStyle = BorderStyle.None;
                Font oldFont = Label2_2.Font;
                // Label2_2 gets Arial at its existing size and style. AddSubString later derives
                // its smaller font from the family set here.
                Label2_2.Font = new Font("Arial", oldFont.Size, ClassLibrary1.Su.GetFontStyle(oldFont.Bold, oldFont.Italic, oldFont.Strikeout, oldFont.Underline), oldFont.Unit, oldFont.GdiCharSet);
                Label2_2.Hide();
                // Each chart is reset to a single empty series with the same axis titles. The axis
                // titles are overwritten later, when data is plotted.
                PrepareChart(PicturePlot_2, ZenraraFormsCode.Code500.GEStr(80902), ClassLibrary1.Rr.Xr(ZenraraFormsCode.Code500.GEStr(131721)));
                // Adds the second series to PicturePlot_2, which DrawLine uses for the reference
                // line. PrepareChart leaves each chart with only one series.
                PicturePlot_2.ChartGroups[0].ChartData.SeriesList.AddNewSeries();
                PrepareChart(PicturePlot_3, ZenraraFormsCode.Code500.GEStr(80902), ClassLibrary1.Rr.Xr(ZenraraFormsCode.Code500.GEStr(131721)));
                PrepareChart(PicturePlot_4, ZenraraFormsCode.Code500.GEStr(80902), ClassLibrary1.Rr.Xr(ZenraraFormsCode.Code500.GEStr(131721)));
                Panel1.BorderStyle = BorderStyle.Fixed3D;
                // Stacks the option panels down the left edge: plot style at the top, fit
                // criterion below it and the value panel below that. All three are as wide as the
                // plot-style panel.
                PicturePlot.SetBounds(0, 0, 0, 0, BoundsSpecified.Location);
                PictureFit.SetBounds(0, PicturePlot.Height, PicturePlot.Width, 0, BoundsSpecified.X | BoundsSpecified.Y | BoundsSpecified.Width);
                PictureValue.SetBounds(0, PictureFit.Top + PictureFit.Height, PicturePlot.Width, 0, BoundsSpecified.X | BoundsSpecified.Y | BoundsSpecified.Width);
                // The value panel stretches to the bottom of the form.
                PictureValue.Height = ClientRectangle.Height - PictureValue.Top;
                // The three titles span the client width of the plot-style panel, because the
                // other panels were just given the same outer width.
                Label1.SetBounds(0, 0, PicturePlot.ClientRectangle.Width, 0, BoundsSpecified.X | BoundsSpecified.Y | BoundsSpecified.Width);
                Label2.SetBounds(0, 0, PicturePlot.ClientRectangle.Width, 0, BoundsSpecified.X | BoundsSpecified.Y | BoundsSpecified.Width);
                Label3.SetBounds(0, 0, PicturePlot.ClientRectangle.Width, 0, BoundsSpecified.X | BoundsSpecified.Y | BoundsSpecified.Width);
                // The summary box starts 6 pixels in, just under the Value title, and fills the
                // rest of its panel.
                Label1_2.SetBounds(6, Label3.Height, 0, 0, BoundsSpecified.Location);
                Label1_2.Width = PictureValue.ClientRectangle.Width - Label1_2.Left;
                Label1_2.Height = PictureValue.ClientRectangle.Height - Label1_2.Top;
                Label1_2.Text = "";
                UpdateToolbar();
                ClassLibrary1.Rr.LocalizeControls(this);
                RoundCorners(PicturePlot_3);
                RoundCorners(PicturePlot_4);
                RoundCorners(PicturePlot_2);
                ZenraraSpecSearchCode.SwitchAppearance(UltraToolbarsManager1);
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
            // Set even when loading fails, so Layout and the plot buttons become active after
            // Load.
            m_bControlDone = true;
        }

        /// <summary>
        /// The caption is the translated text. The tag keeps the raw text up to the first
        /// underscore, or the whole text when there is no underscore; for example, "ab_cd" gives
        /// the tag "ab".
        /// </summary>
        private void SetToolCaption(string key, string caption)
        {
            UltraToolbarsManager1.Tools[key].SharedProps.Caption = ClassLibrary1.Rr.Xr(caption);
            UltraToolbarsManager1.Tools[key].SharedProps.Tag = caption.Split(new char[] { '_' })[0];
        }

        /// <summary>
        /// The keys must match the tools registered with the toolbar manager in
        /// InitializeComponent.
        /// </summary>
        private void UpdateToolbar()
        {
            SetToolCaption("PictureMeta", ZenraraFormsCode.Code500.GEStr(131774));
            SetToolCaption("Print", ZenraraFormsCode.Code500.GEStr(128739));
            SetToolCaption("PrintPreview", ZenraraFormsCode.Code500.GEStr(131821));
            SetToolCaption("Close", ZenraraFormsCode.Code500.GEStr(128762));
            SetToolCaption("Help", ZenraraFormsCode.Code500.GEStr(128783));
        }

        private void RoundCorners(C1.Win.C1Chart.C1Chart c2)
        {
        }

        /// <summary>
        /// Fit columns 5 through 10 map to option indices 0 through 5.
        /// </summary>
        public int OptionIndexFromCol(int col)
        {
            return col - 5;
        }

        /// <summary>
        /// Returns 0 when no fit button is checked. DrawBestFitOrScreePlot then falls back to the
        /// previous column.
        /// </summary>
        public short ColFromOptionButton()
        {
            // The six fit buttons share the PictureFit panel, so WinForms lets only one be
            // checked. The result is 5 plus the button's place in this list.
            if (RadioFit_CMin.Checked)
            {
                return 5;
            }
            else if (RadioFit_Difference.Checked)
            {
                return 6;
            }
            else if (RadioFit_AIC.Checked)
            {
                return 7;
            }
            else if (RadioFit_BCC.Checked)
            {
                return 8;
            }
            else if (RadioFit_BIC.Checked)
            {
                return 9;
            }
            else if (RadioFit_Ratio.Checked)
            {
                return 10;
            }
            else
            {
                return 0;
            }
        }

        /// <summary>
        /// Clears all series and adds one empty series, so the point data always starts at series
        /// 0. The y title comes first in the arguments.
        /// </summary>
        private void PrepareChart(C1.Win.C1Chart.C1Chart c2, string y_name, string x_name)
        {
            c2.ChartGroups[0].ChartData.SeriesList.Clear(); // First remove all series
            c2.ChartGroups[0].ChartData.SeriesList.AddNewSeries();
            c2.ChartArea.AxisY.Text = y_name;
            c2.ChartArea.AxisX.Text = x_name;
        }

        private void frmPlot_Layout(object eventSender, System.Windows.Forms.LayoutEventArgs eventArgs)
        {
            // Layout fires during InitializeComponent, before the controls are arranged by Load.
            if (!m_bControlDone)
            {
                return;
            }
            try
            {
                // Heights are recomputed on every layout, so the value panel and its text box
                // follow the form's height. Widths were fixed in Load.
                PictureValue.Height = ClientRectangle.Height - PictureValue.Top;
                Label1_2.Height = PictureValue.ClientRectangle.Height - Label1_2.Top;
                // The chart panel fills everything to the right of the option panels.
                Panel1.Left = PicturePlot.Width;
                Panel1.Top = 0;
                Panel1.Width = PictureClient.Width - PicturePlot.Width;
                Panel1.Height = PictureClient.Height;
                // Each layout sets the background of all three charts to the window colour, taken
                // from the scatter chart.
                PicturePlot_2.BackColor = SystemColors.Window;
                PicturePlot_4.BackColor = PicturePlot_2.BackColor;
                PicturePlot_3.BackColor = PicturePlot_2.BackColor;
            }
            catch (Exception)
            {
                // Should never crash because of resizing
            }
        }

        private void frmPlot_Closing(object eventSender, System.ComponentModel.CancelEventArgs eventArgs)
        {
            try
            {
                // Closing is cancelled and the form is only hidden, so DefInstance keeps its state
                // and can be shown again.
                eventArgs.Cancel = true;
                MakeInvisible();
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// Updates the spec search toolbar state before hiding, so the toolbar shows the plot as
        /// closed.
        /// </summary>
        public void MakeInvisible()
        {
            // Mirrors MakeVisible: the plot tool is unchecked and the other spec search tool is
            // enabled again.
            ZenraraSpecSearchCode.SpecTool(ZenraraFormsCode.Code500.GEStr(122070)).Checked = false;
            ZenraraSpecSearchCode.SpecTool(ZenraraFormsCode.Code500.GEStr(122043)).SharedProps.Enabled = true;
            Hide();
        }

        /// <summary>
        /// The form is owned by the spec search window, a minimised window is restored, and the
        /// dialog is then rebuilt from the current grid column.
        /// </summary>
        public void MakeVisible()
        {
            ZenraraSpecSearchCode.SpecTool(ZenraraFormsCode.Code500.GEStr(122070)).Checked = true;
            ZenraraSpecSearchCode.SpecTool(ZenraraFormsCode.Code500.GEStr(122043)).SharedProps.Enabled = false;
            // The spec search window becomes the owner, so this form stays in front of it and is
            // minimised with it.
            Show(frmSpecSearch.DefInstance);
            if (WindowState == FormWindowState.Minimized)
            {
                WindowState = FormWindowState.Normal;
            }
            // TopMost and the owner are set again only when the topmost setting is checked.
            // Otherwise both are left as they are.
            if (ZenraraSpecSearchCode.SpecMDIFormTopmost == CheckState.Checked)
            {
                frmSpecSearch.DefInstance.TopMost = ZenraraSpecSearchCode.SpecMDIFormTopmost == CheckState.Checked;
                SpecSearchGlobals.SetOwner(this);
            }
            PrepareDialog();
        }

        /// <summary>
        /// Copies the first NDisplayedPoints columns of xy into the chart's first series. Each axis
        /// is padded by 10% of the data range; for example, x from 2 to 12 gives an axis from 1 to
        /// 13. The method always returns false.
        /// </summary>
        public bool PlotArray(C1.Win.C1Chart.C1Chart Chart2, double[,] xy, int NDisplayedPoints)
        {
            int i;
            i = 0;
            int counter;

            // The upper loop bound. NDisplayedPoints may be smaller than the second dimension of
            // xy, as it is for scree deltas.
            counter = NDisplayedPoints - 1;

            // xa and ya are replaced on every call, so the best-point searches always work on the
            // array plotted last, on whichever chart.
            xa = new double[NDisplayedPoints];
            ya = new double[NDisplayedPoints];
            for (i = 0; i <= counter; i++)
            {
                // Row 0 of xy holds x values and row 1 holds y values.
                xa[i] = xy[0, i];
                ya[i] = xy[1, i];
            }

            // Resetting to BBOLDSOLID makes PointCloseToLine ignore the old line until a new one
            // is drawn.
            m_BBoldOrDashed = BBOLDSOLID;

            var s = Chart2.ChartGroups[0].ChartData.SeriesList[0];
            s.X.CopyDataIn(xa);
            s.Y.CopyDataIn(ya);
            // With one point, or with all x equal, the range and the margin are 0, so the axis
            // gets the same value as its minimum and maximum.
            double margin_x = (s.MaxX - s.MinX) * 0.1;
            double margin_y = (s.MaxY - s.MinY) * 0.1;
            Chart2.ChartArea.AxisX.SetMinMax(s.MinX - margin_x, s.MaxX + margin_x);
            Chart2.ChartArea.AxisY.SetMinMax(s.MinY - margin_y, s.MaxY + margin_y);
            return false;
        }

        private void frmPlot_Closed(object eventSender, System.EventArgs eventArgs)
        {
            try
            {
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        private void RadioFit_CheckedChanged(object eventSender, System.EventArgs eventArgs)
        {
            try
            {
                // CheckedChanged fires both for the button losing the check and for the button
                // gaining it. Only the newly checked button acts, so one click redraws once.
                bool pressed = ((RadioButton)eventSender).Checked;
                if (pressed)
                {
                    UpdateValueTags();
                    UpdatePlot();
                }
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        private void UpdateValueTags()
        {
            // The order of these arrays sets plotIndex and fitIndex. Changing it changes every
            // help tag computed below.
            RadioButton[] plotButtons = new RadioButton[] { RadioPlot_Scatter, RadioPlot_Scree, RadioPlot_BestFit };
            RadioButton[] fitButtons = new RadioButton[] { RadioFit_CMin, RadioFit_Difference, RadioFit_AIC, RadioFit_BCC, RadioFit_BIC, RadioFit_Ratio };
            int plotIndex;
            int fitIndex;
            int helpId;
            // The outer loop does not break, but only one plot button can be checked, so the tags
            // are written at most once.
            for (plotIndex = 0; plotIndex <= plotButtons.GetUpperBound(0); plotIndex++)
            {
                if (plotButtons[plotIndex].Checked)
                {
                    for (fitIndex = 0; fitIndex <= fitButtons.GetUpperBound(0); fitIndex++)
                    {
                        if (fitButtons[fitIndex].Checked)
                        {
                            // Example: with Scree at plotIndex 1 and AIC at fitIndex 2, helpId is
                            // 11630 + 10 + 2 = 11642, and the tag uses 11672. The button order
                            // here is Scatter, Scree, BestFit, which differs from the on-screen
                            // order.
                            helpId = 11630 + plotIndex * 10 + fitIndex;
                            // Label1_2 and Label3 share one tag. When no fit button is checked,
                            // neither tag changes.
                            Label1_2.Tag = HelpContextTag(helpId + 30);
                            Label3.Tag = Label1_2.Tag;
                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Puts the decimal digits of the id between a prefix and a suffix fetched through GEStr.
        /// For example, 11672 is inserted as its five digits.
        /// </summary>
        private string HelpContextTag(int helpId)
        {
            return ZenraraFormsCode.Code500.GEStr(131860) + helpId.ToString() + ZenraraFormsCode.Code500.GEStr(25120);
        }

        private void RadioPlot_CheckedChanged(object eventSender, System.EventArgs eventArgs)
        {
            // Before Load has finished, plot-style changes are ignored.
            if (!m_bControlDone)
            {
                return;
            }
            RadioButton button = (RadioButton)eventSender;
            // As with the fit buttons, only the newly checked button acts.
            if (button.Checked)
            {
                try
                {
                    // The value text is cleared only for the best-fit and scree plots.
                    if (button != RadioPlot_Scatter)
                    {
                        Label1_2.Text = "";
                    }
                    // Exactly one of the three charts is visible at a time, matching the checked
                    // style.
                    PicturePlot_2.Visible = button == RadioPlot_Scatter;
                    PicturePlot_3.Visible = button == RadioPlot_BestFit;
                    PicturePlot_4.Visible = button == RadioPlot_Scree;
                    UpdateValueTags();
                    UpdatePlot();
                }
                catch (Exception ex)
                {
                    ClassLibrary1.GEHandlerModule.GEHandler(ex);
                }
            }
        }

        private void UpdateLabels()
        {
            // Ratio is enabled when simple models are off or NineteenModels returns true. The
            // non-short-circuit | calls NineteenModels every time.
            RadioFit_Ratio.Enabled = !ZenraraSpecSearchCode.OnlySimpleModels | SpecSearchGlobals.NineteenModels();
        }

        /// <summary>
        /// Does nothing while settings are being restored or while the form is hidden. The list
        /// mode calls come before drawing, and the best-fit and scree plots switch to mode 2 and
        /// then mode 1.
        /// </summary>
        public void UpdatePlot()
        {
            if (m_FitOptionsSettingBack)
            {
                return;
            }
            if (!Visible)
            {
                return;
            }
            // Ratio availability is refreshed before each draw, even if the Ratio button is the
            // one checked.
            UpdateLabels();
            if (RadioPlot_BestFit.Checked || RadioPlot_Scree.Checked)
            {
                frmSpecSearch.DefInstance.ShortOrLongList(2);
                frmSpecSearch.DefInstance.ShortOrLongList(1);
            }
            else
            {
                frmSpecSearch.DefInstance.ShortOrLongList(2);
            }
            // The fit column is read at draw time and is 0 when no fit button is checked. The
            // scatter path then plots points but draws no new line.
            if (RadioPlot_Scatter.Checked)
            {
                DrawScatterplot(ColFromOptionButton());
            }
            else if (RadioPlot_Scree.Checked)
            {
                DrawBestFitOrScreePlot(PicturePlot_4, ColFromOptionButton(), true);
            }
            else
            {
                // The best-fit chart is the fallback when neither scatter nor scree is checked.
                DrawBestFitOrScreePlot(PicturePlot_3, ColFromOptionButton(), false);
            }
        }

        private void HandleCtrlP()
        {
        }

        private void HandleCtrlC()
        {
        }

        /// <summary>
        /// Every number in the summary uses the shared S_FORMAT pattern.
        /// </summary>
        private string DblFmt(double x)
        {
            return x.ToString(ZenraraSpecSearchCode.S_FORMAT);
        }

        /// <summary>
        /// Writes one criterion line: a caption, the criterion name as a subscript, a separator and
        /// then the value from PVGetR. Nothing is written when PVValue.State is not 0.
        /// </summary>
        private void PlotLabel(string LabelName, PVType PVValue, double VAL)
        {
            // VAL may be actually the number that must be subtracted from fit criterion (when criterion is CMIN)
            double df;

            if (PVValue.State == 0)
            {
                AddString(ZenraraFormsCode.Code500.GEStr(131867));
                AddSubString(LabelName);
                AddString(ZenraraFormsCode.Code500.GEStr(28513));
                df = ZenraraSpecSearchCode.PVGetR(PVValue, VAL);
                // A negative result is treated as a failure, so only the label is printed without
                // a number.
                if (df >= 0) // This prevents from printing the name of the parameters that crashed
                {
                    AddString(DblFmt(df));
                }
            }
        }

        /// <summary>
        /// The same layout as PlotLabel, but the value comes from PVGetR2, which also takes
        /// fixedparams. CompareToOptions passes CmDif here.
        /// </summary>
        private void PlotLabel2(string LabelName, PVType PVValue, double VAL, double fixedparams)
        {
            double df;

            if (PVValue.State == 0)
            {
                AddString(ZenraraFormsCode.Code500.GEStr(131878));
                AddSubString(LabelName);
                AddString(ZenraraFormsCode.Code500.GEStr(28513));
                df = ZenraraSpecSearchCode.PVGetR2(PVValue, VAL, fixedparams);
                if (df >= 0) // This prevents from printing the name of the parameters that crashed
                {
                    AddString(DblFmt(df));
                }
            }
        }

        /// <summary>
        /// Unlike PlotLabel, PVGetR3 returns its results through ref. df and ok start at 0 and
        /// false, so if the call leaves them untouched, 0 is printed.
        /// </summary>
        private void PlotLabel3(string LabelName, PVType PVValue, double VAL, double fixedparams)
        {
            double df = 0;
            bool ok = false;

            if (PVValue.State == 0)
            {
                AddString(ZenraraFormsCode.Code500.GEStr(131889));
                AddSubString(LabelName);
                AddString(ZenraraFormsCode.Code500.GEStr(28513));
                ZenraraSpecSearchCode.PVGetR3(PVValue, VAL, fixedparams, ref df, ref ok);
                // The value is printed only while the flag from PVGetR3 is false.
                if (!ok)
                {
                    AddString(DblFmt(df));
                }
            }
        }

        /// <summary>
        /// Mirrors PlotLabel3 with PVGetR4 and its own caption. In ratio mode, CompareToOptions
        /// calls both methods for each of the four criteria.
        /// </summary>
        private void PlotLabel4(string LabelName, PVType PVValue, double VAL, double fixedparams)
        {
            double df = 0;
            bool ok = false;

            if (PVValue.State == 0)
            {
                AddString(ZenraraFormsCode.Code500.GEStr(131900));
                AddSubString(LabelName);
                AddString(ZenraraFormsCode.Code500.GEStr(28513));
                ZenraraSpecSearchCode.PVGetR4(PVValue, VAL, fixedparams, ref df, ref ok);
                // The value is printed only while the flag from PVGetR4 is false.
                if (!ok)
                {
                    AddString(DblFmt(df));
                }
            }
        }

        /// <summary>
        /// Each call inherits the current selection font, which AddSubString restores after each
        /// subscript.
        /// </summary>
        private void AddString(string s)
        {
            // A start past the end of the text puts the caret at the end, so each piece is
            // appended. Text longer than 999 characters would not be appended at the end.
            Label2_2.SelectionStart = 999;
            Label2_2.SelectedText = s;
        }

        /// <summary>
        /// Appends text as a subscript, lowered by 2 and at 70% size, then restores the offset and
        /// font so the following text is normal.
        /// </summary>
        private void AddSubString(string s)
        {
            Font oldFont = null;
            var withBlock = Label2_2;
            withBlock.SelectionStart = 999;
            withBlock.SelectionCharOffset = -2;
            oldFont = withBlock.SelectionFont;
            // The subscript keeps the family and is 70% of the size; for example, 10 pt text gives
            // a 7 pt subscript.
            withBlock.SelectionFont = new Font(Label2_2.SelectionFont.FontFamily, Label2_2.SelectionFont.Size * 0.7f);
            withBlock.SelectedText = s;
            withBlock.SelectionCharOffset = 0;
            // The caret is moved to the end again before the old font is restored, so that the
            // normal font applies at the point after the subscript.
            withBlock.SelectionStart = 999;
            withBlock.SelectionFont = oldFont;
        }

        /// <summary>
        /// Writes the fit summary for the point (AIC_temp, VAL) into the hidden Label2_2, then
        /// copies its RTF into the visible Label1_2. CmDif is RHighAccuracy minus the x value.
        /// m_NCompareDone prevents nested runs while the form refreshes.
        /// </summary>
        private void CompareToOptions(double AIC_temp, double VAL)
        {
            double BestValue = 0;
            double CmDif = 0;
            if (m_NCompareDone)
            {
                return;
            }
            m_NCompareDone = true;
            // For example, RHighAccuracy 13 and x 5 give a CmDif of 8. The Difference and Ratio
            // modes use this value.
            CmDif = ZenraraSpecSearchCode.RHighAccuracy - AIC_temp;
            // The summary is rebuilt from empty on every call.
            Label2_2.Text = "";
            if (RadioFit_CMin.Checked)
            {
                // CMin mode prints VAL, then VAL divided by DF. For example, VAL 40 with DF 8
                // prints 40 and 5.
                AddString(ZenraraFormsCode.Code500.GEStr(131911) + DblFmt(VAL) + ZenraraFormsCode.Code500.GEStr(131916) + DblFmt(VAL / ZenraraSpecSearchCode.DF));
                // The four criterion lines are added only when PVType0.State is 0.
                if (ZenraraSpecSearchCode.PVType0.State == 0)
                {
                    PlotLabel(ZenraraFormsCode.Code500.GEStr(1970), ZenraraSpecSearchCode.PVCMin, VAL);
                    PlotLabel(ZenraraFormsCode.Code500.GEStr(1973), ZenraraSpecSearchCode.PVAIC, VAL);
                    PlotLabel(ZenraraFormsCode.Code500.GEStr(37147), ZenraraSpecSearchCode.PVBIC, VAL);
                    PlotLabel(ZenraraFormsCode.Code500.GEStr(37150), ZenraraSpecSearchCode.PVBCC, VAL);
                }
            }
            else if (RadioFit_Difference.Checked)
            {
                // For example, VAL 5 and CmDif 8 give -3. That value is printed first, then 0
                // after clamping, and the per-DF line uses the 0.
                BestValue = VAL - CmDif;
                AddString(ZenraraFormsCode.Code500.GEStr(131925) + DblFmt(BestValue));
                // The value is printed once before clamping and once after, so negative
                // differences show both as they are and as 0.
                if (BestValue < 0)
                {
                    BestValue = 0;
                }
                AddString(ZenraraFormsCode.Code500.GEStr(131944) + DblFmt(BestValue));
                AddString(ZenraraFormsCode.Code500.GEStr(131961));
                AddSubString(ZenraraFormsCode.Code500.GEStr(1967));
                AddString(ZenraraFormsCode.Code500.GEStr(28513) + DblFmt(BestValue / ZenraraSpecSearchCode.DF));
                if (ZenraraSpecSearchCode.PVType0.State == 0)
                {
                    PlotLabel2(ZenraraFormsCode.Code500.GEStr(1970), ZenraraSpecSearchCode.PVCMin, VAL, CmDif);
                    PlotLabel2(ZenraraFormsCode.Code500.GEStr(1973), ZenraraSpecSearchCode.PVAIC, VAL, CmDif);
                    PlotLabel2(ZenraraFormsCode.Code500.GEStr(37147), ZenraraSpecSearchCode.PVBIC, VAL, CmDif);
                    PlotLabel2(ZenraraFormsCode.Code500.GEStr(37150), ZenraraSpecSearchCode.PVBCC, VAL, CmDif);
                }
            }
            else if (RadioFit_Ratio.Checked)
            {
                // In ratio mode, nothing is written at all unless PVType0.State is 0.
                if (ZenraraSpecSearchCode.PVType0.State == 0)
                {
                    // The ratio is printed only when the divisor exceeds 0.01. Otherwise only the
                    // caption is written.
                    if (CmDif > 0.01)
                    {
                        AddString(ZenraraFormsCode.Code500.GEStr(131968) + DblFmt(VAL / CmDif));
                    }
                    else
                    {
                        AddString(ZenraraFormsCode.Code500.GEStr(131968));
                    }
                    BestValue = ZenraraSpecSearchCode.PVGetRatio(VAL, CmDif);
                    // A negative result from PVGetRatio prints only the caption.
                    if (BestValue >= 0)
                    {
                        AddString(ZenraraFormsCode.Code500.GEStr(131987) + DblFmt(ZenraraSpecSearchCode.PVGetRatio(VAL, CmDif)));
                    }
                    else
                    {
                        AddString(ZenraraFormsCode.Code500.GEStr(131987));
                    }
                    PlotLabel3(ZenraraFormsCode.Code500.GEStr(1970), ZenraraSpecSearchCode.PVCMin, VAL, CmDif);
                    PlotLabel3(ZenraraFormsCode.Code500.GEStr(1973), ZenraraSpecSearchCode.PVAIC, VAL, CmDif);
                    PlotLabel3(ZenraraFormsCode.Code500.GEStr(37147), ZenraraSpecSearchCode.PVBIC, VAL, CmDif);
                    PlotLabel3(ZenraraFormsCode.Code500.GEStr(37150), ZenraraSpecSearchCode.PVBCC, VAL, CmDif);
                    PlotLabel4(ZenraraFormsCode.Code500.GEStr(1970), ZenraraSpecSearchCode.PVCMin, VAL, CmDif);
                    PlotLabel4(ZenraraFormsCode.Code500.GEStr(1973), ZenraraSpecSearchCode.PVAIC, VAL, CmDif);
                    PlotLabel4(ZenraraFormsCode.Code500.GEStr(37147), ZenraraSpecSearchCode.PVBIC, VAL, CmDif);
                    PlotLabel4(ZenraraFormsCode.Code500.GEStr(37150), ZenraraSpecSearchCode.PVBCC, VAL, CmDif);
                }
            }
            else if (RadioFit_AIC.Checked)
            {
                // AIC, BCC and BIC take VAL as CMin and AIC_temp as the parameter count, the same
                // argument order GetListValue uses for grid rows.
                AddString(ZenraraFormsCode.Code500.GEStr(132008) + DblFmt(ZenraraSpecSearchCode.AICValue(VAL, AIC_temp)));
            }
            else if (RadioFit_BCC.Checked)
            {
                AddString(ZenraraFormsCode.Code500.GEStr(132021) + DblFmt(ZenraraSpecSearchCode.BCCValue(VAL, AIC_temp)));
            }
            else if (RadioFit_BIC.Checked)
            {
                AddString(ZenraraFormsCode.Code500.GEStr(132034) + DblFmt(ZenraraSpecSearchCode.BICValue(VAL, AIC_temp)));
            }
            // The visible box changes only here, in one step, after all the pieces have been
            // appended.
            Label1_2.Rtf = Label2_2.Rtf;
            // Refreshes the default instance, which is this form when the form was opened through
            // DefInstance.
            DefInstance.Refresh();
            m_NCompareDone = false;
        }

        /// <summary>
        /// Finds the point that minimises y / (RHighAccuracy - x), considering only points left of
        /// RHighAccuracy. It returns false when a point was found, and true when no x lies more
        /// than 0.01 below RHighAccuracy or an exception occurs; in those cases x0 and y0 are left
        /// unchanged.
        /// </summary>
        public bool GetBestPointRatio(ref double x0, ref double y0)
        {
            double bestx = 0;
            double besty = 0;
            double Value = 0;
            double BestValue = 0;
            int LastIndex = 0;
            int i;
            try
            {
                LastIndex = xa.GetUpperBound(0);
                for (i = 0; i <= LastIndex; i++)
                {
                    // The starting candidate must be at least 0.01 left of RHighAccuracy, so that
                    // the first ratio does not divide by a value near zero.
                    if (ZenraraSpecSearchCode.RHighAccuracy - xa[i] > 0.01)
                    {
                        break;
                    }
                }
                // When the loop ran out without a break, i is LastIndex + 1, and the method falls
                // through to return true.
                if (i <= LastIndex)
                {
                    x0 = xa[i];
                    y0 = ya[i];
                    // The first candidate sets the starting ratio. For example, x0 3 and y0 40
                    // with RHighAccuracy 13 give 40 / 10 = 4.
                    BestValue = y0 / (ZenraraSpecSearchCode.RHighAccuracy - x0);
                    // The search starts again at index 0, so points before the first candidate
                    // also compete. Unlike the first loop, points less than 0.01 left of
                    // RHighAccuracy are included.
                    for (i = 0; i <= LastIndex; i++)
                    {
                        bestx = xa[i];
                        besty = ya[i];
                        // Points at or right of RHighAccuracy are skipped, because their ratio
                        // would be undefined or negative.
                        if (ZenraraSpecSearchCode.RHighAccuracy - bestx > 0)
                        {
                            Value = besty / (ZenraraSpecSearchCode.RHighAccuracy - bestx);
                            // The comparison is strict, so on a tie the earlier point is kept.
                            if (Value < BestValue)
                            {
                                x0 = bestx;
                                y0 = besty;
                                BestValue = Value;
                            }
                        }
                    }
                    return false;
                }
            }
            catch
            {
            }
            return true;
        }

        /// <summary>
        /// Finds the point that minimises y + Weight * x. A line with slope -Weight through that
        /// point has no plotted point below it. For example, with Weight 2, (3, 50) scores 56 and
        /// (5, 40) scores 50, so (5, 40) is chosen. xa must hold at least one element.
        /// </summary>
        public void GetBestPoint(double Weight, ref double x0, ref double y0)
        {
            double bestx;
            double besty;
            double Value;
            double BestValue;
            int LastIndex;
            int i;

            // DrawScatterplot_Renamed calls PlotLine only after plotting a positive number of
            // points, so xa has at least one element here.
            LastIndex = xa.GetUpperBound(0);
            // Start with it best point
            x0 = xa[0];
            y0 = ya[0];
            BestValue = y0 + Weight * x0;
            for (i = 1; i <= LastIndex; i++)
            {
                bestx = xa[i];
                besty = ya[i];
                Value = besty + Weight * bestx;
                // The comparison is strict, so on equal scores the first point in xa wins.
                if (Value < BestValue)
                {
                    x0 = bestx;
                    y0 = besty;
                    BestValue = Value;
                }
            }
        }

        /// <summary>
        /// Called during a drag. In BDASHEDSOLID the stored slope is kept and the line is moved
        /// through (x, Y). In BRATIOSOLID the slope is recomputed. In BBOLDSOLID nothing is drawn.
        /// </summary>
        public void DrawLineWithPreviousSlope(double x, double Y)
        {
            switch (m_BBoldOrDashed)
            {
                case BDASHEDSOLID:
                    {
                        DrawLine(x, Y, m_Slope);
                        break;
                    }
                case BRATIOSOLID:
                    {
                        DrawLineRatio(x, Y);
                        break;
                    }
            }
        }

        /// <summary>
        /// The line passes through (x, Y) and (RHighAccuracy, 0). For example, with x = 3, Y = 40
        /// and RHighAccuracy = 13, the slope is 40 / (3 - 13) = -4.
        /// </summary>
        public void DrawLineRatio(double x, double Y)
        {
            try
            {
                // Floating-point division does not throw, so x equal to RHighAccuracy gives an
                // infinite or NaN slope here. The catch runs only when DrawLine throws, and then
                // it draws a flat line through (x, Y).
                DrawLine(x, Y, Y / (x - ZenraraSpecSearchCode.RHighAccuracy));
                // Setting the mode to BRATIOSOLID after DrawLine makes later drags recompute the
                // slope through (RHighAccuracy, 0) instead of keeping the old slope.
                m_BBoldOrDashed = BRATIOSOLID;
            }
            catch
            {
                DrawLine(x, Y, 0);
                m_BBoldOrDashed = BRATIOSOLID;
            }
        }

        /// <summary>
        /// Draws the reference line across the whole visible x range of the scatter chart, using
        /// series 1. Only PicturePlot_2 gets that second series in frmPlot_Load. The slope and
        /// intercept are stored so that PointCloseToLine can hit-test later.
        /// </summary>
        public void DrawLine(double x, double Y, double Slope)
        {
            double y1 = 0, y2 = 0, x1 = 0, x2 = 0;
            // y=slope*(x-x)+y
            C1.Win.C1Chart.ChartDataSeries series;
            // m_CallerChecked stops re-entry while CompareToOptions refreshes the form; a nested
            // call would redraw with stale values.
            if (m_CallerChecked)
            {
                return;
            }
            m_CallerChecked = true;
            // The line spans the current x axis, so PlotArray must already have set the axis
            // limits. For example, x 5, Y 40, Slope -2 and an axis minimum of 1 give y1 = -2 * (1
            // - 5) + 40 = 48.
            x1 = PicturePlot_2.ChartArea.AxisX.Min;
            x2 = PicturePlot_2.ChartArea.AxisX.Max;
            y1 = Slope * (x1 - x) + Y;
            y2 = Slope * (x2 - x) + Y;
            series = PicturePlot_2.ChartGroups[0].ChartData.SeriesList[1];
            series.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Solid;
            series.LineStyle.Color = Color.Red;
            series.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None;
            // Series 1 is resized to exactly two points on each call, so the previous line is
            // replaced rather than extended.
            series.X.Length = 2;
            series.Y.Length = 2;
            series.X[0] = x1;
            series.X[1] = x2;
            series.Y[0] = y1;
            series.Y[1] = y2;
            m_Slope = Slope;
            // The intercept is derived from the point and the slope. For example, the point (5,
            // 40) with slope -2 gives 40 - 5 * (-2) = 50.
            m_Intercept = Y - x * Slope;
            // DrawLine always leaves the mode at BDASHEDSOLID. DrawLineRatio sets BRATIOSOLID only
            // after this call returns.
            m_BBoldOrDashed = BDASHEDSOLID;
            // The anchor point is passed on as AIC_temp = x and VAL = Y, so the summary describes
            // the point the line passes through.
            CompareToOptions(x, Y);
            m_CallerChecked = false;
        }

        /// <summary>
        /// Returns true when (x, Y) is within 1% of either axis range from the current line,
        /// measured vertically or horizontally. It returns false while no line has been drawn,
        /// which is the BBOLDSOLID mode.
        /// </summary>
        public bool PointCloseToLine(double x, double Y)
        {
            try
            {
                if (m_BBoldOrDashed != BBOLDSOLID)
                {
                    // The tolerance is 1% of the scatter chart's axis ranges, whatever chart the
                    // pointer is over. For example, with a y axis from 0 to 100 and the line at y
                    // 50, Y must fall strictly between 49 and 51. With slope 0, the second test
                    // divides by zero and never matches.
                    if (Math.Abs(Y - (m_Intercept + m_Slope * x)) < 0.01 * (PicturePlot_2.ChartArea.AxisY.Max - PicturePlot_2.ChartArea.AxisY.Min))
                    {
                        return true;
                    }
                    else if (Math.Abs(x - (Y - m_Intercept) / m_Slope) < 0.01 * (PicturePlot_2.ChartArea.AxisX.Max - PicturePlot_2.ChartArea.AxisX.Min))
                    {
                        return true;
                    }
                    else
                    {
                        return false;
                    }
                }
                else
                {
                    return false;
                }
            }
            catch
            {
            }
            return false;
        }

        /// <summary>
        /// Points only, drawn as blue boxes of size 4 with no connecting line. The reference line
        /// lives in series 1.
        /// </summary>
        public void SetupForScatterplot()
        {
            C1.Win.C1Chart.ChartDataSeries series;
            series = PicturePlot_2.ChartGroups[0].ChartData.SeriesList[0];
            series.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.None;
            series.SymbolStyle.Color = Color.Blue;
            series.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Box;
            series.SymbolStyle.Size = 4;
        }

        /// <summary>
        /// The same symbols as the scatter, but joined by a solid line, for the best-fit and scree
        /// charts.
        /// </summary>
        public void SetupForOneVariable(C1.Win.C1Chart.C1Chart Chart2)
        {
            C1.Win.C1Chart.ChartDataSeries series;
            series = Chart2.ChartGroups[0].ChartData.SeriesList[0];
            series.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Solid;
            series.SymbolStyle.Color = Color.Blue;
            series.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Box;
            series.SymbolStyle.Size = 4;
        }

        public void DrawScatterplot(int col)
        {
            // A DisposeHelper is created before drawing and disposed right after the draw returns.
            var dh = new DisposeHelper();
            DrawScatterplot_Renamed(col);
            dh.Dispose();
        }

        /// <summary>
        /// Uses two passes: the first counts rows with a CMin value, and the second fills arrays of
        /// that size. Row 0 is skipped. When the count is 0, nothing is plotted, but the column is
        /// still saved.
        /// </summary>
        private void DrawScatterplot_Renamed(int col)
        {
            double[,] xy = null;
            int n, i, j;
            j = 0;
            var grid = frmSpecSearch.DefInstance.Grid1;
            // Each point is a row's parameter count against its CMin value, whatever col is. The
            // col argument chooses only the line drawn afterwards.
            int cminCol = (int)frmSpecSearch.GridColumn.colCMin;
            int paramsCol = (int)frmSpecSearch.GridColumn.colParams;
            // 1. count number of non-missing values
            for (i = 1; i < grid.Rows.Count; i++)
            {
                // Unlike DrawBestFitOrScreePlot, this includes hidden grid rows. Only rows with a
                // CMin value count.
                if (!string.IsNullOrEmpty(Convert.ToString(grid[i, cminCol])))
                {
                    j = j + 1;
                }
            }
            n = j;
            // When n is 0, xy and ModelIndexByPoint are not reallocated, and the fill loop below
            // finds no row to write.
            if (n > 0)
            {
                xy = new double[2, n];
                ModelIndexByPoint = new int[n];
            }
            // 2. fill list
            j = 0;
            for (i = 1; i < grid.Rows.Count; i++)
            {
                if (!string.IsNullOrEmpty(Convert.ToString(grid[i, cminCol])))
                {
                    // TrickyModelIndex turns grid row i into the model index that the popup shows
                    // and btnModel_Click opens.
                    ModelIndexByPoint[j] = frmSpecSearch.DefInstance.TrickyModelIndex(i);
                    xy[0, j] = Convert.ToDouble(grid[i, paramsCol]);
                    xy[1, j] = Convert.ToDouble(grid[i, cminCol]);
                    j = j + 1;
                }
            }
            // 3. plot
            if (n > 0)
            {
                SetupForScatterplot();
                // Setting the count before plotting is what turns on hit-testing and dragging in
                // PicturePlot_DrawChart.
                m_PlotArrayCount = n;
                bool tempLateYes = PlotArray(PicturePlot_2, xy, m_PlotArrayCount);
                Refresh();
                // The weight is the negated slope of the reference line. CMin gives a horizontal
                // line, and Difference gives a slope of -1.
                switch (col - 5)
                {
                    case 0:
                        {
                            PlotLine(0.0d);
                            break;
                        }
                    case 1:
                        {
                            PlotLine(1.0d);
                            break;
                        }
                    case 2:
                        {
                            PlotLine(ZenraraSpecSearchCode.AICWeight);
                            break;
                        }
                    case 3:
                        {
                            PlotLine(ZenraraSpecSearchCode.BCCWeight);
                            break;
                        }
                    case 4:
                        {
                            PlotLine(ZenraraSpecSearchCode.BICWeight);
                            break;
                        }
                    case 5:
                        {
                            // A col outside 5 to 10 draws no line, and series 1 keeps whatever
                            // line it held before.
                            PlotLineRatio();
                            break;
                        }
                }
                // The y axis always shows the CMin column label, because the scatter plots CMin
                // whatever criterion is chosen.
                PicturePlot_2.ChartArea.AxisY.Text = ZenraraSpecSearchCode.GetColumnLabel(5);
            }
            // The column is saved even when there were no points to plot.
            m_savedcol = col;
        }

        /// <summary>
        /// The result flag is not checked. When no point qualifies, x0 and y0 stay 0, so the line
        /// runs through (0, 0) with slope 0 and lies along the x axis.
        /// </summary>
        private void PlotLineRatio()
        {
            double x0 = 0, y0 = 0;
            GetBestPointRatio(ref x0, ref y0);
            DrawLineRatio(x0, y0);
        }

        /// <summary>
        /// The line has slope -Weight through the best point. For example, Weight 0 gives a
        /// horizontal line through the lowest y.
        /// </summary>
        private void PlotLine(double Weight)
        {
            double x0 = 0, y0 = 0;
            double lWeight;
            lWeight = Weight;
            GetBestPoint(lWeight, ref x0, ref y0);
            DrawLine(x0, y0, -(lWeight));
        }

        /// <summary>
        /// AIC, BCC and BIC (columns 7 to 9) are computed from CMin and the parameter count. Other
        /// columns are read directly from the grid.
        /// </summary>
        private double GetListValue(int Index, int col)
        {
            double valueRet = 0;
            var grid = frmSpecSearch.DefInstance.Grid1;
            int cminCol = (int)frmSpecSearch.GridColumn.colCMin;
            int paramsCol = (int)frmSpecSearch.GridColumn.colParams;
            // col - 7 gives cases 0, 1 and 2 for columns 7, 8 and 9.
            switch (col - 7)
            {
                case 0:
                    {
                        valueRet = ZenraraSpecSearchCode.AICValue(Convert.ToDouble(grid[Index, cminCol]), Convert.ToDouble(grid[Index, paramsCol]));
                        break;
                    }
                case 1:
                    {
                        valueRet = ZenraraSpecSearchCode.BCCValue(Convert.ToDouble(grid[Index, cminCol]), Convert.ToDouble(grid[Index, paramsCol]));
                        break;
                    }
                case 2:
                    {
                        valueRet = ZenraraSpecSearchCode.BICValue(Convert.ToDouble(grid[Index, cminCol]), Convert.ToDouble(grid[Index, paramsCol]));
                        break;
                    }
                default:
                    {
                        // Other columns are read directly from the grid. Callers pass only rows
                        // whose cell in col is not empty.
                        valueRet = Convert.ToDouble(grid[Index, col]);
                        break;
                    }
            }
            return valueRet;
        }

        /// <summary>
        /// Plots the chosen column, or its scree deltas, against the parameter count for visible
        /// grid rows only. Column 0 reuses the last column used. Columns below 1, and columns 1, 3,
        /// 4 and 12, hide the chart.
        /// </summary>
        public void DrawBestFitOrScreePlot(C1.Win.C1Chart.C1Chart Chart2, int col, bool bScree)
        {
            // Cleared first, so dragging stays off when this call plots nothing.
            m_PlotArrayCount = 0;
            double[,] xy = null;
            double[,] xydelta = null;
            int n, i, j;
            if (col == 0)
            {
                // m_PreviousCol starts at 0, so a first call with column 0 falls into the
                // hidden-chart branch.
                col = m_PreviousCol;
            }
            m_PreviousCol = col;
            if (col < 1 || col == 1 || col == 3 || col == 4 || col == 12)
            {
                Chart2.Visible = false;
            }
            else
            {
                Chart2.Visible = true;
                xy = null;
                n = 0;
                j = 0;
                var c = frmSpecSearch.DefInstance.Grid1;
                for (i = 1; i < c.Rows.Count; i++)
                {
                    // Both loops apply the same two tests, the row being visible and the cell
                    // being non-empty, so the fill loop writes exactly n entries.
                    if (c.Rows[i].Visible && !string.IsNullOrEmpty(Convert.ToString(c[i, col])))
                    {
                        j = j + 1;
                    }
                }
                n = j;
                if (n > 0)
                {
                    xy = new double[2, n];
                    ModelIndexByPoint = new int[n];
                }
                j = 0;
                for (i = 1; i < c.Rows.Count; i++)
                {
                    if (c.Rows[i].Visible && !string.IsNullOrEmpty(Convert.ToString(c[i, col])))
                    {
                        ModelIndexByPoint[j] = frmSpecSearch.DefInstance.TrickyModelIndex(i);
                        xy[0, j] = Convert.ToDouble(c[i, (int)frmSpecSearch.GridColumn.colParams]);
                        xy[1, j] = GetListValue(i, col);
                        j = j + 1;
                    }
                }
                SetupForOneVariable(Chart2);
                xydelta = null;
                if (bScree)
                {
                    // A scree plot needs at least two points to form one delta.
                    if (n > 1)
                    {
                        // Only the first m_PlotArrayCount delta columns are plotted. Entries left
                        // past that count after markers are dropped are never read by PlotArray.
                        m_PlotArrayCount = CalculateDelta(xy, ref xydelta);
                        bool tempLateYes = PlotArray(Chart2, xydelta, m_PlotArrayCount);
                        // The axis title inserts the column label into a template fetched through
                        // GEStr.
                        Chart2.ChartArea.AxisY.Text = ClassLibrary1.Rr.XrMacro(ZenraraFormsCode.Code500.GEStr(132047), ZenraraSpecSearchCode.gpColumnNames[col].sLabel);
                    }
                }
                else if (n > 0)
                {
                    m_PlotArrayCount = n;
                    bool tempLateYes = PlotArray(Chart2, xy, m_PlotArrayCount);
                    Chart2.ChartArea.AxisY.Text = ZenraraSpecSearchCode.gpColumnNames[col].sLabel;
                }
                // Moves the grid selection to the plotted column so that both windows show the
                // same criterion.
                c.Col = col;
                c.ColSel = col;
                // Saved only in the branch that plots. A hidden chart leaves m_savedcol unchanged.
                m_savedcol = col;
            }
        }

        /// <summary>
        /// Builds the scree series: each point gets the drop in the fit value from the previous
        /// model, divided by the gap in parameter count. For example, (3, 50) followed by (4, 42)
        /// gives the point (4, 8). -20.0 marks a pair with equal parameter counts, and the loops
        /// below resolve or drop those marks. The result has at most one point fewer than the
        /// input; the return value is how many points are valid.
        /// </summary>
        public int CalculateDelta(double[,] xy, ref double[,] xydelta)
        {
            // Deletes the Xs which have the same Y, and computes the deltas
            int i;
            int LastDim;
            // LastDim is the index of the last input point, which also equals the number of
            // deltas; for example, 5 points give 4 deltas.
            LastDim = xy.GetUpperBound(1);
            // There is one delta per adjacent pair, so the array is one entry shorter than xy.
            xydelta = new double[2, LastDim];
            for (i = 1; i <= LastDim; i++)
            {
                // Each delta takes the x of the later point of its pair.
                xydelta[0, i - 1] = xy[0, i];
                if (xy[0, i] - xy[0, i - 1] == 0)
                {
                    // -20.0 is a marker, not a real slope. It is replaced or removed below, and
                    // the marker test compares for exact equality.
                    xydelta[1, i - 1] = -20.0;
                }
                else
                {
                    xydelta[1, i - 1] = (xy[1, i - 1] - xy[1, i]) / (xy[0, i] - xy[0, i - 1]);
                }
                // ModelIndexByPoint is shifted along with the points, so that entry k still names
                // the model drawn at point k. The popup menu relies on this.
                ModelIndexByPoint[i - 1] = ModelIndexByPoint[i];
            }
            // When two neighbouring deltas share an x, a marked entry takes its neighbour's slope.
            // This means only unresolved markers are left at the front.
            for (i = 1; i < LastDim; i++)
            {
                // For example, deltas at x 4 and x 4 with values -20.0 and 6 both become 6. A
                // marker whose neighbour is also a marker stays a marker.
                if (xydelta[0, i] == xydelta[0, i - 1])
                {
                    if (xydelta[1, i - 1] == -20.0)
                    {
                        xydelta[1, i - 1] = xydelta[1, i];
                    }
                    else if (xydelta[1, i] == -20.0)
                    {
                        xydelta[1, i] = xydelta[1, i - 1];
                    }
                }
            }
            // Leading marked entries are dropped by shifting everything left, including the model
            // indices. LastDim can reach 0, which leaves nothing to plot.
            while (LastDim > 0 && xydelta[1, 0] == -20.0)
            {
                // For example, the deltas (-20.0, -20.0, 5) shrink from a count of 3 to 2 and then
                // to 1, leaving only 5 at the front.
                LastDim = LastDim - 1;
                for (i = 0; i < LastDim; i++)
                {
                    xydelta[0, i] = xydelta[0, i + 1];
                    xydelta[1, i] = xydelta[1, i + 1];
                    ModelIndexByPoint[i] = ModelIndexByPoint[i + 1];
                }
            }
            return LastDim;
        }

        private void UltraToolbarsManager1_ToolClick(object eventSender, Infragistics.Win.UltraWinToolbars.ToolClickEventArgs eventArgs)
        {
            // m_bInHere ignores tool clicks that arrive while a previous one is still being
            // handled.
            if (m_bInHere)
            {
                return;
            }
            m_bInHere = true;
            try
            {
                // Only state-button tools are handled, so a click on the Tools popup menu tool
                // does nothing here.
                if (eventArgs.Tool is Infragistics.Win.UltraWinToolbars.StateButtonTool)
                {
                    var Tool = (Infragistics.Win.UltraWinToolbars.StateButtonTool)eventArgs.Tool;
                    // These keys match the tool keys registered in InitializeComponent. An unknown
                    // key falls through with no action.
                    switch (Tool.Key)
                    {
                        case "PictureMeta":
                            {
                                PictureMeta();
                                // Unchecking after each action makes the state buttons behave like
                                // push buttons.
                                Tool.Checked = false;
                                break;
                            }
                        case "Print":
                            {
                                Print();
                                Tool.Checked = false;
                                break;
                            }
                        case "PrintPreview":
                            {
                                PrintPreview();
                                Tool.Checked = false;
                                break;
                            }
                        case "Help":
                            {
                                // TopMost is dropped while the dialog is open, so the dialog
                                // cannot end up behind this form, and then restored from the
                                // setting.
                                TopMost = false;
                                // The Help tool opens the about dialog modally, owned by this
                                // form.
                                var about = new ClassLibrary1.Formclass_frmAbout();
                                about.ShowDialog(this);
                                TopMost = ZenraraSpecSearchCode.SpecMDIFormTopmost == CheckState.Checked;
                                Tool.Checked = false;
                                break;
                            }
                        case "Close":
                            {
                                MakeInvisible();
                                Tool.Checked = false;
                                break;
                            }
                    }
                }
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
            finally
            {
                // The guard is released in finally, so a failed action does not block later tool
                // clicks.
                m_bInHere = false;
            }
        }

        /// <summary>
        /// Opens help by a file name fetched through GEStr. The result flag is ignored, and errors
        /// go to GEHandler.
        /// </summary>
        private void HelpButtonPressed()
        {
            try
            {
                string c = ZenraraFormsCode.Code500.GEStr(132084);
                bool d = ClassLibrary1.Su.ShowHelpByFileName(c);
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// Returns the chart that belongs to the checked plot style. Best-fit is the fallback.
        /// </summary>
        private C1.Win.C1Chart.C1Chart ActiveCanvas()
        {
            if (RadioPlot_Scatter.Checked)
            {
                return PicturePlot_2;
            }
            else if (RadioPlot_Scree.Checked)
            {
                return PicturePlot_4;
            }
            else
            {
                return PicturePlot_3;
            }
        }

        /// <summary>
        /// Saves the active chart as a Windows metafile through the chart's own SaveImage. The
        /// PictureMeta tool, with its Ctrl+C shortcut, leads here.
        /// </summary>
        private void PictureMeta()
        {
            ActiveCanvas().SaveImage(System.Drawing.Imaging.ImageFormat.Wmf);
        }

        /// <summary>
        /// The print document is created once and reused. Assigning it through myDoc attaches the
        /// PrintPage handler.
        /// </summary>
        private void Print()
        {
            try
            {
                if (myDoc == null)
                {
                    myDoc = new System.Drawing.Printing.PrintDocument();
                }
                // Prints straight to the printer settings of the document, with no print dialog.
                myDoc.Print();
            }
            catch (Exception ex)
            {
                RptError(ex);
            }
        }

        /// <summary>
        /// Uses the same plot-style order as ActiveCanvas, so the printed caption matches the chart
        /// printed under it.
        /// </summary>
        private string GetDescription()
        {
            if (RadioPlot_Scatter.Checked)
            {
                return ClassLibrary1.Rr.Xr(ZenraraFormsCode.Code500.GEStr(132115));
            }
            else if (RadioPlot_Scree.Checked)
            {
                return ClassLibrary1.Rr.Xr(ZenraraFormsCode.Code500.GEStr(132150));
            }
            else
            {
                return ClassLibrary1.Rr.Xr(ZenraraFormsCode.Code500.GEStr(132183));
            }
        }

        /// <summary>
        /// Shares the document with Print, so the preview and the printout come from the same
        /// PrintPage handler.
        /// </summary>
        private void PrintPreview()
        {
            try
            {
                if (myDoc == null)
                {
                    myDoc = new System.Drawing.Printing.PrintDocument();
                }
                System.Windows.Forms.PrintPreviewDialog printPreview = new System.Windows.Forms.PrintPreviewDialog();
                printPreview.Document = myDoc;
                // Modal and owned by this form. The dialog result is not used.
                System.Windows.Forms.DialogResult tempLateYes = printPreview.ShowDialog(this);
            }
            catch (Exception ex)
            {
                PrtError(ex);
            }
        }

        private void RptError(Exception e)
        {
            string message;
            // The message is a translated caption, a separator and the exception text. PrtError
            // builds the same shape with a different caption for preview errors.
            message = ClassLibrary1.Rr.Xr(ZenraraFormsCode.Code500.GEStr(53318)) + ZenraraFormsCode.Code500.GEStr(2291) + e.Message;
            System.Windows.Forms.MessageBox.Show(message);
        }

        private void PrtError(Exception e)
        {
            string message;
            message = ClassLibrary1.Rr.Xr(ZenraraFormsCode.Code500.GEStr(53419)) + ZenraraFormsCode.Code500.GEStr(2291) + e.Message;
            System.Windows.Forms.DialogResult tempCompareVar = System.Windows.Forms.MessageBox.Show(message);
        }

        /// <summary>
        /// The caption is drawn at the page corner, and the chart fills the top half of the margin
        /// area.
        /// </summary>
        private void myDoc_PrintPage(object sender, System.Drawing.Printing.PrintPageEventArgs e)
        {
            // Print the page
            e.Graphics.DrawString(GetDescription(), Font, System.Drawing.Brushes.Black, 1.0f, 1.0f);
            System.Drawing.Rectangle DrawRectangle;
            DrawRectangle = new System.Drawing.Rectangle();
            DrawRectangle.X = e.MarginBounds.Left;
            DrawRectangle.Y = e.MarginBounds.Top;
            DrawRectangle.Width = e.MarginBounds.Width;
            // The chart gets half the margin height; for example, a margin area 900 hundredths of
            // an inch tall gives it 450.
            DrawRectangle.Height = e.MarginBounds.Height / 2;
            // The chart draws itself into the page graphics. HasMorePages is left at false, so
            // exactly one page is printed.
            ActiveCanvas().Draw(e.Graphics, DrawRectangle);
        }
    }
}
