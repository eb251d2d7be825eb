/*
 * Runs the Options dialog for the specification search, with tabs for current results, the next
 * search and appearance. The constructor loads settings from CConfigSpecSearch.ConfigSpecSearch
 * into the controls. FrmOptions_Load then fills the column list and the spinner limits, and only
 * after that does it set MeIsLoaded. Most handlers return early through ActivatingOrNotLoaded, so
 * changes made by code during construction, loading or activation are not written back. Once the
 * form is loaded, a user change is stored in ModSpecSearch and in the configuration object, and
 * FrmSpecSearch.DefInstance or FrmPlot.DefInstance is asked to refresh. Closing only hides the
 * form, so the one DefInstance keeps its state between showings.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Input;
using System.Linq;
using System.Windows.Forms;
using ClassLibrary1;
using System.Reflection;

namespace Zenrara.NSSpecSearch
{
    /// <summary>
    /// Two instance flags decide whether a handler may act: MeIsLoaded, which turns true once at
    /// the end of Load, and FormActivating, which is true during Load and during each Activated. A
    /// handler acts only when MeIsLoaded is true and FormActivating is false.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public class FrmOptions
        : Form, Rr.IZenraraForm
    {

        #region General

        /// <summary>Positions in ColumnVisibility (and List1) of the columns it is read for.</summary>
        public enum EnumColumnVisibility
        {
            colModelName = 1,
            /// <summary>
            /// Only two of the thirteen list positions have names here. CmdReset_Click and
            /// FrmOptions_Load use bare item numbers 1 to 13 instead.
            /// </summary>
            colRMSEA = 12,
        }

        /// <summary>
        /// Stays false through the constructor and nearly all of Load, so the CheckState and Value
        /// assignments in doFurtherInitialization do not fire real work.
        /// </summary>
        private bool MeIsLoaded = false;

        // DefInstance is a singleton.
        private static FrmOptions m_vb6FormDefInstance;
        /// <summary>
        /// True only while the DefInstance getter is inside its own call to new FrmOptions(). The
        /// constructor reads it to decide whether to register itself.
        /// </summary>
        private static bool m_InitializingDefInstance;
        /// <summary>
        /// Builds a new form on first use, or when the stored one has been disposed. Because
        /// closing the form is cancelled, a disposed instance only appears after an explicit
        /// Dispose.
        /// </summary>
        public static FrmOptions DefInstance
        {
            get
            {
                // Mimics single-instanced behavior.
                if (m_vb6FormDefInstance == null || m_vb6FormDefInstance.IsDisposed)
                {
                    // Tells the constructor that this construction comes from the getter, so the
                    // new form records itself as the default instance.
                    m_InitializingDefInstance = true;
                    m_vb6FormDefInstance = new FrmOptions();
                    m_InitializingDefInstance = false;
                }
                return m_vb6FormDefInstance;
            }
            // Assigning null makes the next get build a fresh form, which re-reads every setting
            // from the configuration.
            set
            {
                m_vb6FormDefInstance = value;
            }
        }

        // Used for generation of help keys. 
        private const string HelpPrefix = "ag-mpick-";
        /// <summary>
        /// Set at the start of Load and left set until the first Activated clears it in its finally
        /// block. It is also set for the duration of each later activation.
        /// </summary>
        private bool FormActivating = false;

        /// <summary>
        /// The order matters. Registration comes first, then InitializeComponent creates the
        /// controls and hooks the handlers, and then doFurtherInitialization copies the
        /// configuration into those controls while MeIsLoaded is still false.
        /// </summary>
        public FrmOptions()
        {
            // The instance is registered as the default only when the DefInstance getter is
            // creating it, or when this form type is the program's entry point. Any other new
            // FrmOptions leaves DefInstance untouched.
            if (m_vb6FormDefInstance == null)
            {
                if (m_InitializingDefInstance)
                {
                    m_vb6FormDefInstance = this;
                }
                else
                {
                    // If the executing assembly has no entry point, EntryPoint is null and the
                    // comparison throws. The empty catch then leaves DefInstance unset and
                    // construction continues.
                    try
                    {
                        //For the start-up form, the first instance created is the default instance.
                        if (System.Reflection.Assembly.GetExecutingAssembly().EntryPoint.DeclaringType == this.GetType())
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

            // Complete any other initialization.
            doFurtherInitialization();
        }
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool Disposing)
        {
            // Disposing is true only on an explicit Dispose. In that case components owns ToolTip1
            // and TimerCountArrows, which were created with this.components as their container.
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
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Holds the tooltips set in InitializeComponent and is handed out by GetTooltipProvider.
        /// </summary>
        public ToolTip ToolTip1;
        /// <summary>
        /// The designer sets a 5000 ms interval. StartTimer changes it to 2000 ms on each call, and
        /// the Tick handler switches the timer off again.
        /// </summary>
        public System.Windows.Forms.Timer TimerCountArrows;
        public System.Windows.Forms.Button cmdFont;
        public System.Windows.Forms.Button cmdLineColor;
        public System.Windows.Forms.Button cmdForecolor;
        public System.Windows.Forms.Button cmdBackcolor;
        public System.Windows.Forms.CheckBox chkNull4;
        public System.Windows.Forms.CheckBox chkNull3;
        public System.Windows.Forms.CheckBox chkNull2;
        public System.Windows.Forms.CheckBox chkNull1;
        public System.Windows.Forms.CheckBox chkSaturated;
        public System.Windows.Forms.Label Label4;
        public System.Windows.Forms.Label Label3;
        public System.Windows.Forms.Label Label2;
        public System.Windows.Forms.Label LabelCount;
        public System.Windows.Forms.Button cmdReset;
        public System.Windows.Forms.RadioButton _optionAIC_zero_based;
        public System.Windows.Forms.RadioButton _optionAIC_raw;
        public System.Windows.Forms.RadioButton _optionAIC_max1;
        public System.Windows.Forms.RadioButton _optionAIC_sum1;
        public System.Windows.Forms.RadioButton _OptionAlgorithm_forward;
        public System.Windows.Forms.RadioButton _OptionAlgorithm_backward;
        public System.Windows.Forms.RadioButton _OptionAlgorithm_allsubsets;
        public System.Windows.Forms.RadioButton _OptionAlgorithm_stepwise;
        public System.Windows.Forms.RadioButton _OptionAlgorithm_annealing;
        public System.Windows.Forms.CheckBox chkShowNull;
        public System.Windows.Forms.CheckBox chkShowSaturated;
        /// <summary>
        /// Holds the column-visibility check boxes. Item k (1-based) mirrors ColumnVisibility[k -
        /// 1], and the last item is also mirrored in OtherFit.
        /// </summary>
        public System.Windows.Forms.CheckedListBox List1;
        public System.Windows.Forms.CheckBox chkKeepOnTop;
        public System.Windows.Forms.CheckBox chkIgnore;
        public System.Windows.Forms.GroupBox Frame2;
        public System.Windows.Forms.Label Label1;
        internal System.Windows.Forms.TabPage tabCurrentResults;
        internal System.Windows.Forms.TabPage tabNextSearch;
        internal System.Windows.Forms.TabPage tabAppearance;
        public System.Windows.Forms.TabControl TabControl1;
        /// <summary>
        /// The designer range is 0 to 100 until Load narrows it to 0 to 10. The value is enabled
        /// for editing only while all-subsets is the chosen algorithm.
        /// </summary>
        public System.Windows.Forms.NumericUpDown NumericUpDownMaxOptional;
        /// <summary>
        /// Same range handling as NumericUpDownMaxOptional. Reset puts it at 10, the top of the
        /// range set in Load.
        /// </summary>
        public System.Windows.Forms.NumericUpDown NumericUpDownNBest;

        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.LabelCount = new System.Windows.Forms.Label();
            this.cmdReset = new System.Windows.Forms.Button();
            this._OptionAlgorithm_forward = new System.Windows.Forms.RadioButton();
            this.TimerCountArrows = new System.Windows.Forms.Timer(this.components);
            this.cmdFont = new System.Windows.Forms.Button();
            this.cmdLineColor = new System.Windows.Forms.Button();
            this.cmdForecolor = new System.Windows.Forms.Button();
            this.cmdBackcolor = new System.Windows.Forms.Button();
            this._OptionAlgorithm_annealing = new System.Windows.Forms.RadioButton();
            this._OptionAlgorithm_stepwise = new System.Windows.Forms.RadioButton();
            this._OptionAlgorithm_allsubsets = new System.Windows.Forms.RadioButton();
            this._OptionAlgorithm_backward = new System.Windows.Forms.RadioButton();
            this.chkNull4 = new System.Windows.Forms.CheckBox();
            this.chkNull3 = new System.Windows.Forms.CheckBox();
            this.chkNull2 = new System.Windows.Forms.CheckBox();
            this.chkNull1 = new System.Windows.Forms.CheckBox();
            this.chkSaturated = new System.Windows.Forms.CheckBox();
            this.Label4 = new System.Windows.Forms.Label();
            this.Label3 = new System.Windows.Forms.Label();
            this.Label2 = new System.Windows.Forms.Label();
            this.chkShowNull = new System.Windows.Forms.CheckBox();
            this.chkShowSaturated = new System.Windows.Forms.CheckBox();
            this.List1 = new System.Windows.Forms.CheckedListBox();
            this.chkKeepOnTop = new System.Windows.Forms.CheckBox();
            this.chkIgnore = new System.Windows.Forms.CheckBox();
            this.Frame2 = new System.Windows.Forms.GroupBox();
            this._optionAIC_raw = new System.Windows.Forms.RadioButton();
            this._optionAIC_zero_based = new System.Windows.Forms.RadioButton();
            this._optionAIC_max1 = new System.Windows.Forms.RadioButton();
            this._optionAIC_sum1 = new System.Windows.Forms.RadioButton();
            this.Label1 = new System.Windows.Forms.Label();
            this.TabControl1 = new System.Windows.Forms.TabControl();
            this.tabCurrentResults = new System.Windows.Forms.TabPage();
            this.tabNextSearch = new System.Windows.Forms.TabPage();
            this.NumericUpDownNBest = new System.Windows.Forms.NumericUpDown();
            this.NumericUpDownMaxOptional = new System.Windows.Forms.NumericUpDown();
            this.tabAppearance = new System.Windows.Forms.TabPage();
            this.Frame2.SuspendLayout();
            this.TabControl1.SuspendLayout();
            this.tabCurrentResults.SuspendLayout();
            this.tabNextSearch.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.NumericUpDownNBest)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.NumericUpDownMaxOptional)).BeginInit();
            this.tabAppearance.SuspendLayout();
            this.SuspendLayout();
            this.LabelCount.BackColor = System.Drawing.SystemColors.Control;
            this.LabelCount.Cursor = System.Windows.Forms.Cursors.Default;
            this.LabelCount.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.LabelCount.ForeColor = System.Drawing.SystemColors.ControlText;
            this.LabelCount.Location = new System.Drawing.Point(24, 16);
            this.LabelCount.Name = "LabelCount";
            this.LabelCount.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.LabelCount.Size = new System.Drawing.Size(257, 17);
            this.LabelCount.TabIndex = 26;
            this.LabelCount.Tag = "//11411/Number of models to fit";
            this.LabelCount.Text = "Label2";
            this.ToolTip1.SetToolTip(this.LabelCount, "Number of models to fit");
            this.cmdReset.BackColor = System.Drawing.SystemColors.Control;
            this.cmdReset.Cursor = System.Windows.Forms.Cursors.Default;
            this.cmdReset.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cmdReset.ForeColor = System.Drawing.SystemColors.ControlText;
            this.cmdReset.Location = new System.Drawing.Point(216, 144);
            this.cmdReset.Name = "cmdReset";
            this.cmdReset.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.cmdReset.Size = new System.Drawing.Size(73, 25);
            this.cmdReset.TabIndex = 32;
            this.cmdReset.Tag = "/0/11410/Restore options to defaults";
            this.cmdReset.Text = "R&eset";
            this.ToolTip1.SetToolTip(this.cmdReset, "Restore options to defaults");
            this._OptionAlgorithm_forward.BackColor = System.Drawing.SystemColors.Control;
            this._OptionAlgorithm_forward.Checked = true;
            this._OptionAlgorithm_forward.Cursor = System.Windows.Forms.Cursors.Default;
            this._OptionAlgorithm_forward.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._OptionAlgorithm_forward.ForeColor = System.Drawing.SystemColors.ControlText;
            this._OptionAlgorithm_forward.Location = new System.Drawing.Point(16, 64);
            this._OptionAlgorithm_forward.Name = "_OptionAlgorithm_forward";
            this._OptionAlgorithm_forward.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this._OptionAlgorithm_forward.Size = new System.Drawing.Size(160, 17);
            this._OptionAlgorithm_forward.TabIndex = 0;
            this._OptionAlgorithm_forward.TabStop = true;
            this._OptionAlgorithm_forward.Tag = "/0/11412/";
            this._OptionAlgorithm_forward.Text = "&Forward";
            this.TimerCountArrows.Interval = 5000;
            this.cmdFont.BackColor = System.Drawing.SystemColors.Control;
            this.cmdFont.Cursor = System.Windows.Forms.Cursors.Default;
            this.cmdFont.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cmdFont.ForeColor = System.Drawing.SystemColors.ControlText;
            this.cmdFont.Location = new System.Drawing.Point(100, 72);
            this.cmdFont.Name = "cmdFont";
            this.cmdFont.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.cmdFont.Size = new System.Drawing.Size(153, 25);
            this.cmdFont.TabIndex = 37;
            this.cmdFont.Tag = "/0/11443/";
            this.cmdFont.Text = "&Font";
            this.cmdLineColor.BackColor = System.Drawing.SystemColors.Control;
            this.cmdLineColor.Cursor = System.Windows.Forms.Cursors.Default;
            this.cmdLineColor.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cmdLineColor.ForeColor = System.Drawing.SystemColors.ControlText;
            this.cmdLineColor.Location = new System.Drawing.Point(100, 168);
            this.cmdLineColor.Name = "cmdLineColor";
            this.cmdLineColor.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.cmdLineColor.Size = new System.Drawing.Size(153, 25);
            this.cmdLineColor.TabIndex = 36;
            this.cmdLineColor.Tag = "/0/11446/";
            this.cmdLineColor.Text = "&Line Color";
            this.cmdForecolor.BackColor = System.Drawing.SystemColors.Control;
            this.cmdForecolor.Cursor = System.Windows.Forms.Cursors.Default;
            this.cmdForecolor.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cmdForecolor.ForeColor = System.Drawing.SystemColors.ControlText;
            this.cmdForecolor.Location = new System.Drawing.Point(100, 104);
            this.cmdForecolor.Name = "cmdForecolor";
            this.cmdForecolor.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.cmdForecolor.Size = new System.Drawing.Size(153, 25);
            this.cmdForecolor.TabIndex = 35;
            this.cmdForecolor.Tag = "/0/11444/";
            this.cmdForecolor.Text = "&Text Color";
            this.cmdBackcolor.BackColor = System.Drawing.SystemColors.Control;
            this.cmdBackcolor.Cursor = System.Windows.Forms.Cursors.Default;
            this.cmdBackcolor.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cmdBackcolor.ForeColor = System.Drawing.SystemColors.ControlText;
            this.cmdBackcolor.Location = new System.Drawing.Point(100, 136);
            this.cmdBackcolor.Name = "cmdBackcolor";
            this.cmdBackcolor.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.cmdBackcolor.Size = new System.Drawing.Size(153, 25);
            this.cmdBackcolor.TabIndex = 34;
            this.cmdBackcolor.Tag = "/0/11445/";
            this.cmdBackcolor.Text = "&Background Color";
            this._OptionAlgorithm_annealing.BackColor = System.Drawing.SystemColors.Control;
            this._OptionAlgorithm_annealing.Cursor = System.Windows.Forms.Cursors.Default;
            this._OptionAlgorithm_annealing.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._OptionAlgorithm_annealing.ForeColor = System.Drawing.SystemColors.ControlText;
            this._OptionAlgorithm_annealing.Location = new System.Drawing.Point(16, 88);
            this._OptionAlgorithm_annealing.Name = "_OptionAlgorithm_annealing";
            this._OptionAlgorithm_annealing.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this._OptionAlgorithm_annealing.Size = new System.Drawing.Size(129, 17);
            this._OptionAlgorithm_annealing.TabIndex = 3;
            this._OptionAlgorithm_annealing.Tag = "/0/11415/";
            this._OptionAlgorithm_annealing.Text = "Simulated a&nnealing";
            this._OptionAlgorithm_stepwise.BackColor = System.Drawing.SystemColors.Control;
            this._OptionAlgorithm_stepwise.Cursor = System.Windows.Forms.Cursors.Default;
            this._OptionAlgorithm_stepwise.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._OptionAlgorithm_stepwise.ForeColor = System.Drawing.SystemColors.ControlText;
            this._OptionAlgorithm_stepwise.Location = new System.Drawing.Point(200, 40);
            this._OptionAlgorithm_stepwise.Name = "_OptionAlgorithm_stepwise";
            this._OptionAlgorithm_stepwise.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this._OptionAlgorithm_stepwise.Size = new System.Drawing.Size(144, 17);
            this._OptionAlgorithm_stepwise.TabIndex = 1;
            this._OptionAlgorithm_stepwise.Tag = "/0/11414/";
            this._OptionAlgorithm_stepwise.Text = "Step&wise";
            this._OptionAlgorithm_allsubsets.BackColor = System.Drawing.SystemColors.Control;
            this._OptionAlgorithm_allsubsets.Cursor = System.Windows.Forms.Cursors.Default;
            this._OptionAlgorithm_allsubsets.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._OptionAlgorithm_allsubsets.ForeColor = System.Drawing.SystemColors.ControlText;
            this._OptionAlgorithm_allsubsets.Location = new System.Drawing.Point(16, 40);
            this._OptionAlgorithm_allsubsets.Name = "_OptionAlgorithm_allsubsets";
            this._OptionAlgorithm_allsubsets.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this._OptionAlgorithm_allsubsets.Size = new System.Drawing.Size(160, 17);
            this._OptionAlgorithm_allsubsets.TabIndex = 4;
            this._OptionAlgorithm_allsubsets.Tag = "/0/11416/";
            this._OptionAlgorithm_allsubsets.Text = "&All subsets";
            this._OptionAlgorithm_backward.BackColor = System.Drawing.SystemColors.Control;
            this._OptionAlgorithm_backward.Cursor = System.Windows.Forms.Cursors.Default;
            this._OptionAlgorithm_backward.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._OptionAlgorithm_backward.ForeColor = System.Drawing.SystemColors.ControlText;
            this._OptionAlgorithm_backward.Location = new System.Drawing.Point(200, 64);
            this._OptionAlgorithm_backward.Name = "_OptionAlgorithm_backward";
            this._OptionAlgorithm_backward.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this._OptionAlgorithm_backward.Size = new System.Drawing.Size(144, 17);
            this._OptionAlgorithm_backward.TabIndex = 2;
            this._OptionAlgorithm_backward.Tag = "/0/11413/";
            this._OptionAlgorithm_backward.Text = "&Backward";
            this.chkNull4.BackColor = System.Drawing.SystemColors.Control;
            this.chkNull4.Cursor = System.Windows.Forms.Cursors.Default;
            this.chkNull4.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkNull4.ForeColor = System.Drawing.SystemColors.ControlText;
            this.chkNull4.Location = new System.Drawing.Point(64, 248);
            this.chkNull4.Name = "chkNull4";
            this.chkNull4.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.chkNull4.Size = new System.Drawing.Size(217, 17);
            this.chkNull4.TabIndex = 15;
            this.chkNull4.Tag = "/0/11423/";
            this.chkNull4.Text = "Null &4";
            this.chkNull3.BackColor = System.Drawing.SystemColors.Control;
            this.chkNull3.Cursor = System.Windows.Forms.Cursors.Default;
            this.chkNull3.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkNull3.ForeColor = System.Drawing.SystemColors.ControlText;
            this.chkNull3.Location = new System.Drawing.Point(64, 232);
            this.chkNull3.Name = "chkNull3";
            this.chkNull3.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.chkNull3.Size = new System.Drawing.Size(217, 17);
            this.chkNull3.TabIndex = 14;
            this.chkNull3.Tag = "/0/11422/";
            this.chkNull3.Text = "Null &3";
            this.chkNull2.BackColor = System.Drawing.SystemColors.Control;
            this.chkNull2.Cursor = System.Windows.Forms.Cursors.Default;
            this.chkNull2.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkNull2.ForeColor = System.Drawing.SystemColors.ControlText;
            this.chkNull2.Location = new System.Drawing.Point(64, 216);
            this.chkNull2.Name = "chkNull2";
            this.chkNull2.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.chkNull2.Size = new System.Drawing.Size(217, 17);
            this.chkNull2.TabIndex = 13;
            this.chkNull2.Tag = "/0/11421/";
            this.chkNull2.Text = "Null &2";
            this.chkNull1.BackColor = System.Drawing.SystemColors.Control;
            this.chkNull1.Cursor = System.Windows.Forms.Cursors.Default;
            this.chkNull1.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkNull1.ForeColor = System.Drawing.SystemColors.ControlText;
            this.chkNull1.Location = new System.Drawing.Point(64, 200);
            this.chkNull1.Name = "chkNull1";
            this.chkNull1.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.chkNull1.Size = new System.Drawing.Size(217, 17);
            this.chkNull1.TabIndex = 12;
            this.chkNull1.Tag = "/0/11420/";
            this.chkNull1.Text = "Null &1";
            this.chkSaturated.BackColor = System.Drawing.SystemColors.Control;
            this.chkSaturated.Cursor = System.Windows.Forms.Cursors.Default;
            this.chkSaturated.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkSaturated.ForeColor = System.Drawing.SystemColors.ControlText;
            this.chkSaturated.Location = new System.Drawing.Point(64, 184);
            this.chkSaturated.Name = "chkSaturated";
            this.chkSaturated.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.chkSaturated.Size = new System.Drawing.Size(217, 17);
            this.chkSaturated.TabIndex = 11;
            this.chkSaturated.Tag = "/0/11419/";
            this.chkSaturated.Text = "&Saturated";
            this.Label4.BackColor = System.Drawing.SystemColors.Control;
            this.Label4.Cursor = System.Windows.Forms.Cursors.Default;
            this.Label4.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Label4.ForeColor = System.Drawing.SystemColors.ControlText;
            this.Label4.Location = new System.Drawing.Point(16, 168);
            this.Label4.Name = "Label4";
            this.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.Label4.Size = new System.Drawing.Size(312, 17);
            this.Label4.TabIndex = 31;
            this.Label4.Tag = "//11424/";
            this.Label4.Text = "Benchmark models";
            this.Label3.BackColor = System.Drawing.SystemColors.Control;
            this.Label3.Cursor = System.Windows.Forms.Cursors.Default;
            this.Label3.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Label3.ForeColor = System.Drawing.SystemColors.ControlText;
            this.Label3.Location = new System.Drawing.Point(56, 136);
            this.Label3.Name = "Label3";
            this.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.Label3.Size = new System.Drawing.Size(288, 17);
            this.Label3.TabIndex = 8;
            this.Label3.Tag = "//11418/";
            this.Label3.Text = "&Retain only the best ___ models.";
            this.Label2.BackColor = System.Drawing.SystemColors.Control;
            this.Label2.Cursor = System.Windows.Forms.Cursors.Default;
            this.Label2.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Label2.ForeColor = System.Drawing.SystemColors.ControlText;
            this.Label2.Location = new System.Drawing.Point(56, 112);
            this.Label2.Name = "Label2";
            this.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.Label2.Size = new System.Drawing.Size(288, 17);
            this.Label2.TabIndex = 5;
            this.Label2.Tag = "//11417/";
            this.Label2.Text = "&Use no more than ___ optional parameters.";
            this.chkShowNull.BackColor = System.Drawing.SystemColors.Control;
            this.chkShowNull.Cursor = System.Windows.Forms.Cursors.Default;
            this.chkShowNull.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkShowNull.ForeColor = System.Drawing.SystemColors.ControlText;
            this.chkShowNull.Location = new System.Drawing.Point(8, 96);
            this.chkShowNull.Name = "chkShowNull";
            this.chkShowNull.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.chkShowNull.Size = new System.Drawing.Size(145, 33);
            this.chkShowNull.TabIndex = 18;
            this.chkShowNull.Tag = "/0/11403/";
            this.chkShowNull.Text = "Show &null models";
            this.chkShowSaturated.BackColor = System.Drawing.SystemColors.Control;
            this.chkShowSaturated.Cursor = System.Windows.Forms.Cursors.Default;
            this.chkShowSaturated.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkShowSaturated.ForeColor = System.Drawing.SystemColors.ControlText;
            this.chkShowSaturated.Location = new System.Drawing.Point(8, 64);
            this.chkShowSaturated.Name = "chkShowSaturated";
            this.chkShowSaturated.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.chkShowSaturated.Size = new System.Drawing.Size(145, 33);
            this.chkShowSaturated.TabIndex = 17;
            this.chkShowSaturated.Tag = "/0/11402/";
            this.chkShowSaturated.Text = "&Show saturated model";
            this.List1.BackColor = System.Drawing.SystemColors.Window;
            this.List1.Cursor = System.Windows.Forms.Cursors.Default;
            this.List1.Font = new System.Drawing.Font("Arial", 7.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.List1.ForeColor = System.Drawing.SystemColors.WindowText;
            this.List1.Location = new System.Drawing.Point(160, 24);
            this.List1.Name = "List1";
            this.List1.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.List1.Size = new System.Drawing.Size(184, 102);
            this.List1.TabIndex = 21;
            this.List1.Tag = "/0/11409/";
            this.chkKeepOnTop.BackColor = System.Drawing.SystemColors.Control;
            this.chkKeepOnTop.Cursor = System.Windows.Forms.Cursors.Default;
            this.chkKeepOnTop.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkKeepOnTop.ForeColor = System.Drawing.SystemColors.ControlText;
            this.chkKeepOnTop.Location = new System.Drawing.Point(8, 128);
            this.chkKeepOnTop.Name = "chkKeepOnTop";
            this.chkKeepOnTop.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.chkKeepOnTop.Size = new System.Drawing.Size(145, 33);
            this.chkKeepOnTop.TabIndex = 19;
            this.chkKeepOnTop.Tag = "/0/11404/";
            this.chkKeepOnTop.Text = "Keep on to&p";
            this.chkIgnore.BackColor = System.Drawing.SystemColors.Control;
            this.chkIgnore.Cursor = System.Windows.Forms.Cursors.Default;
            this.chkIgnore.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkIgnore.ForeColor = System.Drawing.SystemColors.ControlText;
            this.chkIgnore.Location = new System.Drawing.Point(8, 24);
            this.chkIgnore.Name = "chkIgnore";
            this.chkIgnore.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.chkIgnore.Size = new System.Drawing.Size(145, 33);
            this.chkIgnore.TabIndex = 16;
            this.chkIgnore.Tag = "/0/11401/";
            this.chkIgnore.Text = "Ig&nore inadmissibility and instability";
            this.Frame2.BackColor = System.Drawing.SystemColors.Control;
            this.Frame2.Controls.Add(this._optionAIC_raw);
            this.Frame2.Controls.Add(this._optionAIC_zero_based);
            this.Frame2.Controls.Add(this._optionAIC_max1);
            this.Frame2.Controls.Add(this._optionAIC_sum1);
            this.Frame2.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Frame2.ForeColor = System.Drawing.SystemColors.ControlText;
            this.Frame2.Location = new System.Drawing.Point(8, 176);
            this.Frame2.Name = "Frame2";
            this.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.Frame2.Size = new System.Drawing.Size(336, 89);
            this.Frame2.TabIndex = 30;
            this.Frame2.TabStop = false;
            this.Frame2.Tag = "///";
            this.Frame2.Text = "BCC, AIC, BIC";
            this._optionAIC_raw.BackColor = System.Drawing.SystemColors.Control;
            this._optionAIC_raw.Cursor = System.Windows.Forms.Cursors.Default;
            this._optionAIC_raw.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._optionAIC_raw.ForeColor = System.Drawing.SystemColors.ControlText;
            this._optionAIC_raw.Location = new System.Drawing.Point(16, 16);
            this._optionAIC_raw.Name = "_optionAIC_raw";
            this._optionAIC_raw.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this._optionAIC_raw.Size = new System.Drawing.Size(281, 17);
            this._optionAIC_raw.TabIndex = 22;
            this._optionAIC_raw.TabStop = true;
            this._optionAIC_raw.Tag = "/0/11405/";
            this._optionAIC_raw.Text = "&Raw";
            this._optionAIC_zero_based.BackColor = System.Drawing.SystemColors.Control;
            this._optionAIC_zero_based.Cursor = System.Windows.Forms.Cursors.Default;
            this._optionAIC_zero_based.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._optionAIC_zero_based.ForeColor = System.Drawing.SystemColors.ControlText;
            this._optionAIC_zero_based.Location = new System.Drawing.Point(16, 32);
            this._optionAIC_zero_based.Name = "_optionAIC_zero_based";
            this._optionAIC_zero_based.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this._optionAIC_zero_based.Size = new System.Drawing.Size(281, 17);
            this._optionAIC_zero_based.TabIndex = 23;
            this._optionAIC_zero_based.TabStop = true;
            this._optionAIC_zero_based.Tag = "/0/11406/";
            this._optionAIC_zero_based.Text = "&Zero-based (min = 0)";
            this._optionAIC_max1.BackColor = System.Drawing.SystemColors.Control;
            this._optionAIC_max1.Cursor = System.Windows.Forms.Cursors.Default;
            this._optionAIC_max1.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._optionAIC_max1.ForeColor = System.Drawing.SystemColors.ControlText;
            this._optionAIC_max1.Location = new System.Drawing.Point(16, 48);
            this._optionAIC_max1.Name = "_optionAIC_max1";
            this._optionAIC_max1.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this._optionAIC_max1.Size = new System.Drawing.Size(281, 17);
            this._optionAIC_max1.TabIndex = 24;
            this._optionAIC_max1.TabStop = true;
            this._optionAIC_max1.Tag = "/0/11407/";
            this._optionAIC_max1.Text = "A&kaike weights / Bayes factors (max = 1)";
            this._optionAIC_sum1.BackColor = System.Drawing.SystemColors.Control;
            this._optionAIC_sum1.Cursor = System.Windows.Forms.Cursors.Default;
            this._optionAIC_sum1.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._optionAIC_sum1.ForeColor = System.Drawing.SystemColors.ControlText;
            this._optionAIC_sum1.Location = new System.Drawing.Point(16, 64);
            this._optionAIC_sum1.Name = "_optionAIC_sum1";
            this._optionAIC_sum1.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this._optionAIC_sum1.Size = new System.Drawing.Size(281, 17);
            this._optionAIC_sum1.TabIndex = 25;
            this._optionAIC_sum1.TabStop = true;
            this._optionAIC_sum1.Tag = "/0/11408/";
            this._optionAIC_sum1.Text = "&Akaike weights / Bayes factors (sum = 1)";
            this.Label1.BackColor = System.Drawing.SystemColors.Control;
            this.Label1.Cursor = System.Windows.Forms.Cursors.Default;
            this.Label1.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Label1.ForeColor = System.Drawing.SystemColors.ControlText;
            this.Label1.Location = new System.Drawing.Point(168, 8);
            this.Label1.Name = "Label1";
            this.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.Label1.Size = new System.Drawing.Size(168, 17);
            this.Label1.TabIndex = 20;
            this.Label1.Tag = "//11409/";
            this.Label1.Text = "&Display";
            this.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            this.TabControl1.Controls.Add(this.tabCurrentResults);
            this.TabControl1.Controls.Add(this.tabNextSearch);
            this.TabControl1.Controls.Add(this.tabAppearance);
            this.TabControl1.Location = new System.Drawing.Point(8, 8);
            this.TabControl1.Name = "TabControl1";
            this.TabControl1.SelectedIndex = 0;
            this.TabControl1.Size = new System.Drawing.Size(360, 312);
            this.TabControl1.TabIndex = 28;
            this.tabCurrentResults.Controls.Add(this.cmdReset);
            this.tabCurrentResults.Controls.Add(this.Label1);
            this.tabCurrentResults.Controls.Add(this.chkShowNull);
            this.tabCurrentResults.Controls.Add(this.chkShowSaturated);
            this.tabCurrentResults.Controls.Add(this.List1);
            this.tabCurrentResults.Controls.Add(this.chkKeepOnTop);
            this.tabCurrentResults.Controls.Add(this.chkIgnore);
            this.tabCurrentResults.Controls.Add(this.Frame2);
            this.tabCurrentResults.Location = new System.Drawing.Point(4, 23);
            this.tabCurrentResults.Name = "tabCurrentResults";
            this.tabCurrentResults.Size = new System.Drawing.Size(352, 285);
            this.tabCurrentResults.TabIndex = 0;
            this.tabCurrentResults.Tag = "11426///";
            this.tabCurrentResults.Text = "Current results";
            this.tabNextSearch.Controls.Add(this.NumericUpDownNBest);
            this.tabNextSearch.Controls.Add(this.NumericUpDownMaxOptional);
            this.tabNextSearch.Controls.Add(this.chkNull4);
            this.tabNextSearch.Controls.Add(this.chkNull3);
            this.tabNextSearch.Controls.Add(this.chkNull2);
            this.tabNextSearch.Controls.Add(this.chkNull1);
            this.tabNextSearch.Controls.Add(this.chkSaturated);
            this.tabNextSearch.Controls.Add(this.Label4);
            this.tabNextSearch.Controls.Add(this.Label3);
            this.tabNextSearch.Controls.Add(this.Label2);
            this.tabNextSearch.Controls.Add(this._OptionAlgorithm_annealing);
            this.tabNextSearch.Controls.Add(this._OptionAlgorithm_stepwise);
            this.tabNextSearch.Controls.Add(this._OptionAlgorithm_allsubsets);
            this.tabNextSearch.Controls.Add(this._OptionAlgorithm_backward);
            this.tabNextSearch.Controls.Add(this._OptionAlgorithm_forward);
            this.tabNextSearch.Controls.Add(this.LabelCount);
            this.tabNextSearch.Location = new System.Drawing.Point(4, 23);
            this.tabNextSearch.Name = "tabNextSearch";
            this.tabNextSearch.Size = new System.Drawing.Size(352, 285);
            this.tabNextSearch.TabIndex = 1;
            this.tabNextSearch.Tag = "11427///";
            this.tabNextSearch.Text = "Next search";
            this.NumericUpDownNBest.Location = new System.Drawing.Point(16, 135);
            this.NumericUpDownNBest.Name = "NumericUpDownNBest";
            this.NumericUpDownNBest.Size = new System.Drawing.Size(40, 20);
            this.NumericUpDownNBest.TabIndex = 35;
            this.NumericUpDownMaxOptional.Location = new System.Drawing.Point(16, 111);
            this.NumericUpDownMaxOptional.Name = "NumericUpDownMaxOptional";
            this.NumericUpDownMaxOptional.Size = new System.Drawing.Size(40, 20);
            this.NumericUpDownMaxOptional.TabIndex = 34;
            this.tabAppearance.Controls.Add(this.cmdFont);
            this.tabAppearance.Controls.Add(this.cmdLineColor);
            this.tabAppearance.Controls.Add(this.cmdForecolor);
            this.tabAppearance.Controls.Add(this.cmdBackcolor);
            this.tabAppearance.Location = new System.Drawing.Point(4, 23);
            this.tabAppearance.Name = "tabAppearance";
            this.tabAppearance.Size = new System.Drawing.Size(352, 285);
            this.tabAppearance.TabIndex = 2;
            this.tabAppearance.Tag = "11428///";
            this.tabAppearance.Text = "Appearance";
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.BackColor = System.Drawing.SystemColors.Control;
            this.ClientSize = new System.Drawing.Size(466, 328);
            this.Controls.Add(this.TabControl1);
            this.Cursor = System.Windows.Forms.Cursors.Default;
            this.Font = new System.Drawing.Font("Arial", 8.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.HelpButton = true;
            this.KeyPreview = true;
            this.Location = new System.Drawing.Point(2, 17);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmOptions";
            this.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Tag = "/11400";
            this.Text = "Options";
            this.Frame2.ResumeLayout(false);
            this.TabControl1.ResumeLayout(false);
            this.tabCurrentResults.ResumeLayout(false);
            this.tabNextSearch.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.NumericUpDownNBest)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.NumericUpDownMaxOptional)).EndInit();
            this.tabAppearance.ResumeLayout(false);
            this.ResumeLayout(false);

            this.chkIgnore.CheckStateChanged += new System.EventHandler(this.ChkIgnore_CheckStateChanged);
            this.chkKeepOnTop.CheckStateChanged += new System.EventHandler(this.ChkKeepOnTop_CheckStateChanged);
            this.cmdFont.Click += new System.EventHandler(this.CmdFont_Click);
            this.cmdForecolor.Click += new System.EventHandler(this.CmdForecolor_Click);
            this.chkNull1.CheckStateChanged += new System.EventHandler(this.ChkNull1_CheckStateChanged);
            this.chkNull2.CheckStateChanged += new System.EventHandler(this.ChkNull2_CheckStateChanged);
            this.chkNull3.CheckStateChanged += new System.EventHandler(this.ChkNull3_CheckStateChanged);
            this.chkNull4.CheckStateChanged += new System.EventHandler(this.ChkNull4_CheckStateChanged);
            this.chkSaturated.CheckStateChanged += new System.EventHandler(this.ChkSaturated_CheckStateChanged);
            this.chkShowNull.CheckStateChanged += new System.EventHandler(this.ChkShowNull_CheckStateChanged);
            this.chkShowSaturated.CheckStateChanged += new System.EventHandler(this.ChkShowSaturated_CheckStateChanged);
            this.cmdBackcolor.Click += new System.EventHandler(this.CmdBackColor_Click);
            this.cmdLineColor.Click += new System.EventHandler(this.CmdLineColor_Click);
            this.cmdReset.Click += new System.EventHandler(this.CmdReset_Click);
            this.Activated += new System.EventHandler(this.FrmOptions_Activated);
            this.Load += new System.EventHandler(this.FrmOptions_Load);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.FrmOptions_Closing);
            this.NumericUpDownMaxOptional.ValueChanged += new System.EventHandler(this.NumericUpDownMaxOptional_ValueChanged);
            this.NumericUpDownNBest.ValueChanged += new System.EventHandler(this.NumericUpDownNBest_ValueChanged);
            this.List1.Enter += new System.EventHandler(this.List1_Enter);
            this.List1.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.List1_ItemCheck);
            this._optionAIC_zero_based.CheckedChanged += new System.EventHandler(this.OptionAIC_CheckedChanged);
            this._optionAIC_raw.CheckedChanged += new System.EventHandler(this.OptionAIC_CheckedChanged);
            this._optionAIC_max1.CheckedChanged += new System.EventHandler(this.OptionAIC_CheckedChanged);
            this._optionAIC_sum1.CheckedChanged += new System.EventHandler(this.OptionAIC_CheckedChanged);
            this._OptionAlgorithm_forward.CheckedChanged += new System.EventHandler(this.OptionAlgorithm_allsubsets_CheckedChanged);
            this._OptionAlgorithm_backward.CheckedChanged += new System.EventHandler(this.OptionAlgorithm_allsubsets_CheckedChanged);
            this._OptionAlgorithm_allsubsets.CheckedChanged += new System.EventHandler(this.OptionAlgorithm_allsubsets_CheckedChanged);
            this._OptionAlgorithm_stepwise.CheckedChanged += new System.EventHandler(this.OptionAlgorithm_allsubsets_CheckedChanged);
            this._OptionAlgorithm_annealing.CheckedChanged += new System.EventHandler(this.OptionAlgorithm_allsubsets_CheckedChanged);
            this.TimerCountArrows.Tick += new System.EventHandler(this.TimerCountArrows_Tick);
            this.KeyUp += new System.Windows.Forms.KeyEventHandler(this.FrmOptions_KeyUp);
        }



        #endregion

        #region Algorithm tab

        // Options
        // * AIC--Action taken when AIC requested
        // * Ignore admissibility and stability
        // * Display NBest ARUPs
        // * Keep on top
        // * Column visibility
        // * OtherFit--Column not associated with a parameter

        private void ChkIgnore_CheckStateChanged(object eventSender, System.EventArgs eventArgs)
        {
            // The guard sits inside the try here, so even a failure in the guard would be reported
            // through GEHandler.
            try
            {
                if (ActivatingOrNotLoaded())
                {
                    return;
                }
                // Both flags take the same check state because one box controls both admissibility
                // and stability.
                ModSpecSearch.DefaultIgnoreAdmiss = chkIgnore.CheckState;
                ModSpecSearch.DefaultIgnoreStable = chkIgnore.CheckState;
                // Only Checked counts as ignoring. An Indeterminate box would store false in both
                // configuration flags.
                CConfigSpecSearch.ConfigSpecSearch.IgnoreAdmiss = ModSpecSearch.DefaultIgnoreAdmiss == CheckState.Checked;
                CConfigSpecSearch.ConfigSpecSearch.IgnoreStable = ModSpecSearch.DefaultIgnoreStable == CheckState.Checked;

                int OldCol = FrmSpecSearch.DefInstance.Grid1.Col;

                // The sorting column is rebuilt because ignoring or respecting inadmissible and
                // unstable results changes which models are ranked.
                FrmSpecSearch.DefInstance.MakeSortingColumn();
                // The plot is updated after the sorting column is rebuilt, so it draws from the
                // new ranking.
                FrmPlot.DefInstance.UpdatePlot();
            }
            catch (Exception Exc)
            {
                GEHandlerModule.GEHandler(Exc);
            }
        }

        /// <summary>
        /// Stores the keep-on-top choice and applies it immediately to FrmSpecSearch.DefInstance.
        /// </summary>
        private void ChkKeepOnTop_CheckStateChanged(object eventSender, System.EventArgs eventArgs)
        {
            try
            {
                if (ActivatingOrNotLoaded())
                {
                    return;
                }
                CConfigSpecSearch.ConfigSpecSearch.KeepOnTop = chkKeepOnTop.CheckState == CheckState.Checked;
                // The setting is applied to the main search form, not to this dialog. The dialog
                // then gets the focus back.
                FrmSpecSearch.DefInstance.TopMost = CConfigSpecSearch.ConfigSpecSearch.KeepOnTop;
                BranchBound.FormFocus(this);
            }
            catch (Exception Exc)
            {
                GEHandlerModule.GEHandler(Exc);
            }
        }

        // Return alternative number
        private short Alternative(bool C0, bool C1, bool C2, bool C3)
        {
            // Returns the index of the first true flag, checking C0 first. For example,
            // Alternative(false, true, true, false) returns 1, and all four false returns -1.
            short Alternative;
            // Returns alternative number requested
            if (C0)
            {
                Alternative = 0;
            }
            else if (C1)
            {
                Alternative = 1;
            }
            else if (C2)
            {
                Alternative = 2;
            }
            else if (C3)
            {
                Alternative = 3;
            }
            else
            {
                Alternative = -1;
            }
            return Alternative;
        }

        #endregion

        #region Results tab

        /// <summary>
        /// Here the guard sits outside the try, so only the font change itself is routed to
        /// GEHandler.
        /// </summary>
        private void CmdFont_Click(object eventSender, System.EventArgs eventArgs)
        {
            if (ActivatingOrNotLoaded())
            {
                return;
            }
            try
            {
                FrmSpecSearch.DefInstance.ChangeFonts();
            }
            catch (Exception Exc)
            {
                GEHandlerModule.GEHandler(Exc);
            }
        }

        private void CmdForecolor_Click(object eventSender, System.EventArgs eventArgs)
        {
            if (ActivatingOrNotLoaded())
            {
                return;
            }
            try
            {
                // The dialog is seeded with the grid's current text colour. Cancelling it
                // therefore writes that same colour back. Any exception is swallowed silently
                // rather than reported.
                FrmSpecSearch.DefInstance.ColorDialog1.Color = FrmSpecSearch.DefInstance.Grid1.ForeColor;
                FrmSpecSearch.DefInstance.ColorDialog1.ShowDialog();
                FrmSpecSearch.DefInstance.Grid1.ForeColor = FrmSpecSearch.DefInstance.ColorDialog1.Color;
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Called only from OptionAIC_CheckedChanged, after Default_OptionAIC and the configuration
        /// have been updated.
        /// </summary>
        private void UpdateAIC()
        {
            FrmSpecSearch.DefInstance.RecalculateRawAIC();
            // The order matters: the raw values are recomputed first, then rescaled according to
            // Default_OptionAIC, then the column headers are relabelled to match the chosen
            // scaling.
            FrmSpecSearch.DefInstance.RescaleAIC();
            FrmSpecSearch.DefInstance.LabelAICColumns();
        }

        #endregion

        #region Searching tab

        /// <summary>
        /// Null1 to Null4 and Saturated are only stored in the configuration, with no grid or plot
        /// refresh. They take effect when the next search runs.
        /// </summary>
        private void ChkNull1_CheckStateChanged(object eventSender, System.EventArgs eventArgs)
        {
            if (ActivatingOrNotLoaded())
            {
                return;
            }
            try
            {
                CConfigSpecSearch.ConfigSpecSearch.Null1 = chkNull1.CheckState == CheckState.Checked;
            }
            catch (Exception Exc)
            {
                GEHandlerModule.GEHandler(Exc);
            }
        }

        private void ChkNull2_CheckStateChanged(object eventSender, System.EventArgs eventArgs)
        {
            if (ActivatingOrNotLoaded())
            {
                return;
            }
            try
            {
                CConfigSpecSearch.ConfigSpecSearch.Null2 = chkNull2.CheckState == CheckState.Checked;
            }
            catch (Exception Exc)
            {
                GEHandlerModule.GEHandler(Exc);
            }
        }

        private void ChkNull3_CheckStateChanged(object eventSender, System.EventArgs eventArgs)
        {
            if (ActivatingOrNotLoaded())
            {
                return;
            }
            try
            {
                CConfigSpecSearch.ConfigSpecSearch.Null3 = chkNull3.CheckState == CheckState.Checked;
            }
            catch (Exception Exc)
            {
                GEHandlerModule.GEHandler(Exc);
            }
        }

        private void ChkNull4_CheckStateChanged(object eventSender, System.EventArgs eventArgs)
        {
            if (ActivatingOrNotLoaded())
            {
                return;
            }
            try
            {
                CConfigSpecSearch.ConfigSpecSearch.Null4 = chkNull4.CheckState == CheckState.Checked;
            }
            catch (Exception Exc)
            {
                GEHandlerModule.GEHandler(Exc);
            }
        }

        /// <summary>
        /// Stores the choice of including the saturated model among the benchmarks, in the same way
        /// as the four null-model boxes.
        /// </summary>
        private void ChkSaturated_CheckStateChanged(object eventSender, System.EventArgs eventArgs)
        {
            if (ActivatingOrNotLoaded())
            {
                return;
            }
            try
            {
                CConfigSpecSearch.ConfigSpecSearch.Saturated = chkSaturated.CheckState == CheckState.Checked;
            }
            catch (Exception Exc)
            {
                GEHandlerModule.GEHandler(Exc);
            }
        }

        /// <summary>
        /// The setting is stored before the grid is rebuilt, so DisplayOnGrid already sees the new
        /// ShowNull value.
        /// </summary>
        private void ChkShowNull_CheckStateChanged(object eventSender, System.EventArgs eventArgs)
        {
            if (ActivatingOrNotLoaded())
            {
                return;
            }
            try
            {
                CConfigSpecSearch.ConfigSpecSearch.ShowNull = chkShowNull.CheckState == CheckState.Checked;
                // Redraw is suppressed while the grid is rebuilt from the latest sort column, so
                // the rows appear in one refresh.
                using (CRedrawSuppress x = new CRedrawSuppress())
                {
                    // With nested using blocks the reformatter is disposed first and the redraw
                    // suppressor second. This unwinds them in the reverse order of creation.
                    using (CReformatter x2 = new CReformatter())
                    { BranchBound.DisplayOnGrid(FrmSpecSearch.DefInstance.LatestSortCol); FrmPlot.DefInstance.UpdatePlot(); }
                }
            }
            catch (Exception Exc)
            {
                GEHandlerModule.GEHandler(Exc);
            }
        }

        private void ChkShowSaturated_CheckStateChanged(object eventSender, System.EventArgs eventArgs)
        {
            if (ActivatingOrNotLoaded())
            {
                return;
            }
            try
            {
                using (CRedrawSuppress x = new CRedrawSuppress())
                {
                    using (CReformatter x2 = new CReformatter())
                    { BranchBound.DisplayOnGrid(FrmSpecSearch.DefInstance.LatestSortCol); }
                }
                // This plot update runs after both using blocks have been disposed, unlike the
                // ShowNull handler, which updates the plot inside them.
                FrmPlot.DefInstance.UpdatePlot();
                // Unlike ShowNull, this setting is stored only after the grid and plot have been
                // redrawn.
                CConfigSpecSearch.ConfigSpecSearch.ShowSaturated = chkShowSaturated.CheckState == CheckState.Checked;
            }
            catch (Exception Exc)
            {
                GEHandlerModule.GEHandler(Exc);
            }
        }

        #endregion

        #region Appearance tab

        /// <summary>
        /// This handler has no ActivatingOrNotLoaded guard, so it acts even while the form is
        /// loading or activating.
        /// </summary>
        private void CmdBackColor_Click(object eventSender, System.EventArgs eventArgs)
        {
            try
            {
                FrmSpecSearch.DefInstance.ColorDialog1.Color = FrmSpecSearch.DefInstance.Grid1.BackColor;
                // The result of ShowDialog is not checked. On Cancel the dialog's colour is still
                // the current one set above, so the grid colour stays the same.
                FrmSpecSearch.DefInstance.ColorDialog1.ShowDialog();
                FrmSpecSearch.DefInstance.Grid1.BackColor = FrmSpecSearch.DefInstance.ColorDialog1.Color;
                // The empty area below the last row is recoloured as well, so the grid background
                // looks uniform.
                FrmSpecSearch.DefInstance.Grid1.Styles.EmptyArea.BackColor = FrmSpecSearch.DefInstance.ColorDialog1.Color;
            }
            catch
            {
            }
        }

        /// <summary>
        /// There is no guard and no try here. An exception from the colour dialog or the diagram
        /// redraw leaves this click handler unhandled.
        /// </summary>
        private void CmdLineColor_Click(object eventSender, System.EventArgs eventArgs)
        {
            FrmSpecSearch.DefInstance.ShowColorDialog();
            Pd.DiagramRedrawDiagram();
        }

        /// <summary>
        /// A Default_Algorithm outside 0 to 4 checks nothing, so the radio group keeps its previous
        /// selection.
        /// </summary>
        private void CheckDefaultAlgorithm()
        {
            // The codes are 0 = forward, 1 = backward, 2 = all-subsets, 3 = stepwise and 4 =
            // annealing, matching the algorithm CheckedChanged handler.
            switch (ModSpecSearch.Default_Algorithm)
            {
                case 0: _OptionAlgorithm_forward.Checked = true; break;
                case 1: _OptionAlgorithm_backward.Checked = true; break;
                case 2: _OptionAlgorithm_allsubsets.Checked = true; break;
                case 3: _OptionAlgorithm_stepwise.Checked = true; break;
                case 4: _OptionAlgorithm_annealing.Checked = true; break;
            }
        }
        /// <summary>
        /// Every assignment below fires its control's handler, and because the form is loaded those
        /// handlers write through to the configuration. A control already in the target state fires
        /// nothing, so its stored value stays as it was.
        /// </summary>
        private void CmdReset_Click(object eventSender, System.EventArgs eventArgs)
        {
            try
            {
                using (CRedrawSuppress x = new CRedrawSuppress())
                {
                    using (CReformatter x2 = new CReformatter())
                    {
                        // 2 is all-subsets, the default restored by Reset.
                        ModSpecSearch.Default_Algorithm = 2;
                        // Checking the all-subsets button fires the shared algorithm handler. It
                        // stores Algorithm = 2 and enables both spinners and their labels before
                        // the spinner values are reset below.
                        CheckDefaultAlgorithm();
                        chkIgnore.CheckState = CheckState.Checked;
                        chkShowSaturated.CheckState = CheckState.Checked;
                        chkShowNull.CheckState = CheckState.Unchecked;
                        chkKeepOnTop.CheckState = CheckState.Checked;

                        // This fires OptionAIC_CheckedChanged, which stores OptionAIC = 1 and runs
                        // UpdateAIC. The previously checked button's unchecked event is ignored by
                        // that handler.
                        _optionAIC_zero_based.Checked = true;

                        // SetList takes the 1-based item number. Items 7 and 13 are reset to
                        // hidden and all others to shown. Item 13 is the last one, so its
                        // ItemCheck handler also sets OtherFit.
                        this.SetList(1, value: true);
                        this.SetList(2, value: true);
                        this.SetList(3, value: true);
                        this.SetList(4, value: true);
                        this.SetList(5, value: true);
                        this.SetList(6, value: true);
                        this.SetList(7, value: false);
                        this.SetList(8, value: true);
                        this.SetList(9, value: true);
                        this.SetList(10, value: true);
                        this.SetList(11, value: true);
                        this.SetList(12, value: true);
                        this.SetList(13, value: false);

                        // Each assignment fires its own change handler, so the configuration is
                        // updated as each control changes. The redraw suppressor and reformatter
                        // around this block batch the resulting grid work.
                        NumericUpDownMaxOptional.Value = 0;
                        // 10 is the Maximum set in Load, so this assignment is within range and
                        // does not throw.
                        NumericUpDownNBest.Value = 10;
                        chkSaturated.CheckState = CheckState.Checked;
                        chkNull1.CheckState = CheckState.Checked;
                        chkNull2.CheckState = CheckState.Checked;
                        chkNull3.CheckState = CheckState.Checked;
                        chkNull4.CheckState = CheckState.Checked;
                        // Unlike the other reset steps, the colour is pushed straight to the main
                        // form rather than through a control on this dialog.
                        FrmSpecSearch.DefInstance.SetMagicColor(ModSpecSearch.INITIAL_MAGICCOLOR);
                    }
                }
            }
            catch (Exception Exc)
            {
                GEHandlerModule.GEHandler(Exc);
            }
        }
        /// <summary>
        /// col is 1-based. For example, SetList(13, false) unchecks index 12, and SetList(0, …)
        /// would pass -1 and throw.
        /// </summary>
        private void SetList(int col, bool value)
        {
            // SetItemChecked raises ItemCheck, so each call runs List1_ItemCheck, which stores the
            // value and calls ShowColumns once per item.
            List1.SetItemChecked(col - 1, value);
            // Clears the selection that SetItemChecked may leave behind, so no row shows as
            // highlighted.
            List1.SelectedIndex = -1;
        }
        /// <summary>
        /// Runs every time the dialog becomes active, including the first showing after Load.
        /// </summary>
        private void FrmOptions_Activated(object eventSender, System.EventArgs eventArgs)
        {
            try
            {
                // While this flag is set, every handler that calls ActivatingOrNotLoaded returns
                // early. Resetting SelectedIndex or recounting arrows here therefore cannot write
                // back into the configuration or redraw the grid.
                this.FormActivating = true;

                List1.SelectedIndex = -1;
                try
                {
                    // The count runs while handlers are inert. Any control change it triggers on
                    // this form is therefore not written back.
                    FrmSpecSearch.DefInstance.CountTheOptionalArrows();
                }
                finally
                {
                    // Clearing the flag in finally keeps the form responsive even if the count
                    // throws. On the first activation this is also where the flag raised in Load
                    // is cleared.
                    this.FormActivating = false;
                }
            }
            catch (Exception Exc)
            {
                GEHandlerModule.GEHandler(Exc);
            }
        }

        /// <summary>
        /// Returns true while the form is loading or activating, and also before Load has finished.
        /// During those times control changes come from code rather than the user, so handlers must
        /// not push them into ModSpecSearch or CConfigSpecSearch. If the check itself throws, true
        /// is returned, so the handler is skipped rather than acting.
        /// </summary>
        private bool ActivatingOrNotLoaded()
        {
            // The expression cannot realistically throw. The catch makes any failure count as not
            // ready.
            try
            { return this.FormActivating || !this.MeIsLoaded; }
            catch (Exception )
            { return true; }
        }
        /// <summary>
        /// Called once from the constructor, after InitializeComponent. Because MeIsLoaded is
        /// false, none of the CheckState, Checked or Value assignments here write back into the
        /// configuration.
        /// </summary>
        private void doFurtherInitialization()
        {
            // The tab control is moved to the top-left corner, and the window is sized to it plus
            // the non-client border. Width minus ClientRectangle.Width gives the frame thickness.
            // The designer's 466-wide client area therefore shrinks to fit the 360x312 tab
            // control.
            this.TabControl1.SetBounds(0, 0, 0, 0, BoundsSpecified.Location);
            // The height is sized the same way. For example, a frame 8 pixels wider than the
            // client area gives a width of 360 + 8 = 368.
            this.Width = this.TabControl1.Width + this.Width - this.ClientRectangle.Width;
            this.Height = this.TabControl1.Height + this.Height - this.ClientRectangle.Height;
            this.TabControl1.SelectedIndex = 0;

            // Admissibility and stability share the single chkIgnore box. Only DefaultIgnoreAdmiss
            // drives the box, so a configuration where the two values differ shows the
            // admissibility value.
            ModSpecSearch.DefaultIgnoreAdmiss = (CheckState)(CConfigSpecSearch.ConfigSpecSearch.IgnoreAdmiss ? 1 : 0);
            ModSpecSearch.DefaultIgnoreStable = (CheckState)(CConfigSpecSearch.ConfigSpecSearch.IgnoreStable ? 1 : 0);
            chkIgnore.CheckState = ModSpecSearch.DefaultIgnoreAdmiss;
            chkShowSaturated.CheckState = (CheckState)(CConfigSpecSearch.ConfigSpecSearch.ShowSaturated ? 1 : 0);
            chkShowNull.CheckState = (CheckState)(CConfigSpecSearch.ConfigSpecSearch.ShowNull ? 1 : 0);
            chkKeepOnTop.CheckState = (CheckState)(CConfigSpecSearch.ConfigSpecSearch.KeepOnTop ? 1 : 0);
            ModSpecSearch.Default_OptionAIC = CConfigSpecSearch.ConfigSpecSearch.OptionAIC;
            // The codes follow Alternative's order. A value outside 0 to 3 leaves all four AIC
            // buttons unchecked, because the designer checks none of them.
            switch (ModSpecSearch.Default_OptionAIC)
            {
                case 0:
                    _optionAIC_raw.Checked = true;
                    break;
                case 1:
                    _optionAIC_zero_based.Checked = true;
                    break;
                case 2:
                    _optionAIC_max1.Checked = true;
                    break;
                case 3:
                    _optionAIC_sum1.Checked = true;
                    break;
            }
            // The annealing button is hidden, although CheckDefaultAlgorithm can still check it
            // when the stored Algorithm is 4.
            this._OptionAlgorithm_annealing.Visible = false;
            ModSpecSearch.Default_MaxOptional = CConfigSpecSearch.ConfigSpecSearch.MaxOptional;
            // NumericUpDown throws if the value is outside Minimum..Maximum. At this point the
            // designer defaults of 0..100 apply, not the 0..10 set later in Load.
            this.NumericUpDownMaxOptional.Value = ModSpecSearch.Default_MaxOptional;
            ModSpecSearch.Default_Algorithm = CConfigSpecSearch.ConfigSpecSearch.Algorithm;
            // A stored Algorithm outside 0 to 4 leaves the designer's default, the forward button,
            // checked.
            CheckDefaultAlgorithm();
            ModSpecSearch.Default_NBest = CConfigSpecSearch.ConfigSpecSearch.NBest;
            // Like MaxOptional, a stored NBest must lie within the designer range of 0 to 100
            // here, or the assignment throws.
            this.NumericUpDownNBest.Value = ModSpecSearch.Default_NBest;
            chkSaturated.CheckState = (CheckState)(CConfigSpecSearch.ConfigSpecSearch.Saturated ? 1 : 0);
            chkNull1.CheckState = (CheckState)(CConfigSpecSearch.ConfigSpecSearch.Null1 ? 1 : 0);
            chkNull2.CheckState = (CheckState)(CConfigSpecSearch.ConfigSpecSearch.Null2 ? 1 : 0);
            chkNull3.CheckState = (CheckState)(CConfigSpecSearch.ConfigSpecSearch.Null3 ? 1 : 0);
            chkNull4.CheckState = (CheckState)(CConfigSpecSearch.ConfigSpecSearch.Null4 ? 1 : 0);
        }

        /// <summary>
        /// Runs before the first Activated. It leaves FormActivating raised so that Activated's
        /// finally can clear it.
        /// </summary>
        private void FrmOptions_Load(object eventSender, System.EventArgs eventArgs)
        {
            try
            {
                // FormActivating is never reset in Load itself. It is cleared when Activated
                // ends, so guarded handlers stay inert until the first activation after load.
                this.FormActivating = true;

                // Called while FormActivating is true, so text changes made to controls here do
                // not reach the guarded handlers.
                Rr.LocalizeControls(this);

                // Loop counter for the 1-based item numbers used below.
                int k = 0;

                // Items are numbered 1 to 13 but the list and ColumnVisibility are indexed 0 to
                // 12. For example, item 13 maps to index 12. The list must therefore already hold
                // at least 13 items, or SetItemChecked throws and the handler below reports it.
                for (k = 1; k <= 13; k++)
                    List1.SetItemChecked(k - 1, CConfigSpecSearch.ConfigSpecSearch.ColumnVisibility[k - 1]);
            }
            catch (Exception Exc)
            {
                // A failure in the localize or list step is reported, and Load still goes on to
                // set the limits and mark itself loaded.
                GEHandlerModule.GEHandler(Exc);
            }
            // These limits are set after the list loop, so they apply even if the loop throws. A
            // configured MaxOptional or NBest above 10 has already been assigned in the
            // constructor, before these limits exist.
            NumericUpDownMaxOptional.Minimum = 0;
            NumericUpDownMaxOptional.Maximum = 10;
            NumericUpDownNBest.Minimum = 0;
            NumericUpDownNBest.Maximum = 10;

            // The help handlers are added once per load. Since the form is only hidden on close,
            // Load does not run again for the same instance.
            ClassLibrary1.HelpHelper.AddHelpRequestedHandlers(this, new HelpEventHandler(this.HandleHelpRequested));
            // Set last, after the list and limits have been filled from the configuration. Until
            // here every guarded handler stays inert, including the CheckState assignments made in
            // doFurtherInitialization from the constructor.
            this.MeIsLoaded = true;
        }

        /// <summary>
        /// Handles both the close box and any other close request on this instance.
        /// </summary>
        private void FrmOptions_Closing(object eventSender, System.ComponentModel.CancelEventArgs eventArgs)
        {
            try
            {
                // The close is cancelled and the form is only hidden, so the DefInstance singleton
                // survives and keeps its control state for the next show. Disposing here would
                // make DefInstance build a fresh form, re-reading every setting from the
                // configuration.
                eventArgs.Cancel = true;
                // Hides the form through MakeInvisible so the toolbar button is updated as well.
                this.MakeInvisible();
            }
            catch (Exception Exc)
            {
                GEHandlerModule.GEHandler(Exc);
            }

        }

        /// <summary>
        /// Public so other forms can hide the dialog in the same way. Closing and the Escape key
        /// both use it.
        /// </summary>
        public void MakeInvisible()
        {
            // The toolbar toggle that opens this dialog is unchecked so that it matches the hidden
            // state.
            ModSpecSearch.StateButton("toolOptions").Checked = false;
            // Hide keeps the window handle and all control values. A later Show brings back the
            // same state.
            this.Hide();
        }

        /// <summary>
        /// Stores the new limit on optional parameters and recounts the optional arrows on the main
        /// form.
        /// </summary>
        private void NumericUpDownMaxOptional_ValueChanged(object sender, EventArgs e)
        {
            try
            {
                if (ActivatingOrNotLoaded())
                {
                    return;
                }
                // DecimalPlaces stays at its default of 0, so the decimal Value is already whole
                // and the conversion does not round.
                ModSpecSearch.Default_MaxOptional = System.Convert.ToInt32(NumericUpDownMaxOptional.Value);
                CConfigSpecSearch.ConfigSpecSearch.MaxOptional = ModSpecSearch.Default_MaxOptional;
                // The recount lets the main form reflect the new MaxOptional straight away.
                FrmSpecSearch.DefInstance.CountTheOptionalArrows();
            }
            catch (Exception Exc)
            {
                GEHandlerModule.GEHandler(Exc);
            }
        }

        /// <summary>
        /// Builds the projected-count text from the current MaxOptional spinner and the chosen
        /// algorithm.
        /// </summary>
        public void ShowProjectedNModels()
        {
            // The label is cleared first, so an algorithm code outside 0 to 4 leaves it blank.
            LabelCount.Text = "";

            int MaxOptional = Convert.ToInt32(NumericUpDownMaxOptional.Value);
            // The spinner value is passed through, so the projection uses what is on screen even
            // if the spinner is disabled.
            int NIterations = FrmSpecSearch.DefInstance.GetProjectedNModels(MaxOptional);
            switch (ModSpecSearch.Default_Algorithm)
            {
                case 0: case 1: case 2: // forward, backward, all-subsets
                    // Only exactly 1 uses the singular text. 0 falls to the plural branch and
                    // reads as "0 models".
                    if (NIterations == 1)
                    {
                        this.LabelCount.Text = Rr.Xr("11492_1 model will be fitted");
                    }
                    else
                    {
                        // Thousands separators are used here, for example 12345 is shown as
                        // "12,345". The stepwise message below uses the plain number.
                        LabelCount.Text = Rr.XrMacro("11493_%1 models will be fitted", NIterations.ToString("#,##0"));
                    }
                    break;
                case 3: // Stepwise
                    if (NIterations == 1)
                    {
                        LabelCount.Text = Rr.Xr("11494_1 model will be fitted per pass");
                    }
                    else
                    {
                        LabelCount.Text = Rr.XrMacro("11495_%1 models will be fitted per pass", NIterations.ToString());
                    }
                    break;
                // Annealing gives no projected count, so the label is left empty.
                case 4: // Simulated annealing
                    LabelCount.Text = "";
                    break;
            }
        }

        /// <summary>
        /// Stores the best-N limit in both places. Unlike MaxOptional, nothing on the main form is
        /// refreshed.
        /// </summary>
        private void NumericUpDownNBest_ValueChanged(object sender, EventArgs e)
        {
            if (ActivatingOrNotLoaded())
            {
                return;
            }
            try
            {
                ModSpecSearch.Default_NBest = System.Convert.ToInt32(NumericUpDownNBest.Value);
                CConfigSpecSearch.ConfigSpecSearch.NBest = ModSpecSearch.Default_NBest;
            }
            catch (Exception Exc)
            {
                GEHandlerModule.GEHandler(Exc);
            }

        }

        /// <summary>
        /// Runs when keyboard focus moves into the list.
        /// </summary>
        private void List1_Enter(object eventSender, System.EventArgs eventArgs)
        {
            if (ActivatingOrNotLoaded())
            {
                return;
            }
            try
            {
                // Selects the first item on entry if none is selected, so keyboard focus lands on
                // a visible row.
                if (List1.SelectedIndex == -1)
                {
                    List1.SelectedIndex = 0;
                }
            }
            catch
            {
            }

        }

        // List1 is the Columns to show list in the Options dialog.
        private void List1_ItemCheck(object eventSender, System.Windows.Forms.ItemCheckEventArgs eventArgs)
        {
            // ItemCheck fires before the box changes, for user clicks and for SetItemChecked calls
            // alike.
            try
            {
                if (ActivatingOrNotLoaded())
                {
                    return;
                }
                // eventArgs.NewValue is the state being applied. The list's own checked state
                // still holds the old value while ItemCheck runs, so it cannot be read here
                // instead.
                int ItemNum = eventArgs.Index + 1;
                // For example, Index 12 gives ItemNum 13. With a 13-item list that takes the
                // OtherFit branch below.
                CConfigSpecSearch.ConfigSpecSearch.ColumnVisibility[ItemNum - 1] = eventArgs.NewValue == CheckState.Checked;
                // The last item in the list stands for OtherFit rather than a parameter column.
                // Its value is stored in OtherFit as well as in ColumnVisibility, because line
                // 1209 has already written it there.
                if (ItemNum == List1.Items.Count)
                {
                    CConfigSpecSearch.ConfigSpecSearch.OtherFit = eventArgs.NewValue == CheckState.Checked;
                }
                else
                {
                    CConfigSpecSearch.ConfigSpecSearch.ColumnVisibility[ItemNum - 1] = eventArgs.NewValue == CheckState.Checked;
                }
                // ShowColumns is called once per item change, so a Reset toggling thirteen items
                // calls it thirteen times inside the redraw suppressor.
                FrmSpecSearch.DefInstance.ShowColumns();
            }
            catch (Exception Exc)
            {
                GEHandlerModule.GEHandler(Exc);
            }
        }
        /// <summary>
        /// Maps the four AIC buttons to codes 0 to 3 and rescales the AIC columns on the main form.
        /// </summary>
        private void OptionAIC_CheckedChanged(object eventSender, System.EventArgs eventArgs)
        {
            if (ActivatingOrNotLoaded())
            {
                return;
            }
            // All four AIC radio buttons share this handler. Switching from one to another fires
            // it twice, once for the button being unchecked and once for the button being checked.
            // Acting only on the checked sender keeps the rescale to a single run.
            var ASender = (RadioButton)eventSender;
            if (ASender.Checked)
            {
                try
                {

                    // Index order is raw = 0, zero-based = 1, max = 1 gives 2, sum = 1 gives 3.
                    // This matches the switch in doFurtherInitialization. It yields -1 only if no
                    // button is checked.
                    ModSpecSearch.Default_OptionAIC = Alternative(_optionAIC_raw.Checked,
                        _optionAIC_zero_based.Checked,
                        _optionAIC_max1.Checked,
                        _optionAIC_sum1.Checked);
                    // The code is stored before UpdateAIC so that the rescale reads the new
                    // choice.
                    CConfigSpecSearch.ConfigSpecSearch.OptionAIC = ModSpecSearch.Default_OptionAIC;
                    UpdateAIC();
                }
                catch (Exception Exc)
                {
                    GEHandlerModule.GEHandler(Exc);
                }
            }

        }

        /// <summary>
        /// Public hook that lets another form run the tick logic directly.
        /// </summary>
        public void FireTimer()
        {
            // Runs the tick handler at once, on the calling thread, without waiting for the
            // interval.
            TimerCountArrows_Tick(TimerCountArrows, new EventArgs());
        }
        /// <summary>
        /// Switching Enabled off and on restarts the countdown from zero, so only the last of
        /// several quick calls produces a tick.
        /// </summary>
        public void StartTimer()
        {
            TimerCountArrows.Enabled = false;
            // Restarting the timer with a shorter interval than the designer's 5000 ms pushes the
            // tick back 2 seconds after each call. Repeated calls coalesce into a single tick.
            TimerCountArrows.Interval = 2000;
            TimerCountArrows.Enabled = true;
        }
        /// <summary>
        /// All five algorithm buttons share this handler, despite its name.
        /// </summary>
        private void OptionAlgorithm_allsubsets_CheckedChanged(object eventsender, System.EventArgs e)
        {
            if (ActivatingOrNotLoaded())
            {
                return;
            }
            var ASender = (RadioButton)eventsender;
            // Only the newly checked button acts. The unchecked one in the same switch returns
            // without doing anything.
            if (ASender.Checked)
            {
                try
                {
                    // The codes 0 to 4 must match those in CheckDefaultAlgorithm and in
                    // ShowProjectedNModels.
                    if (eventsender == _OptionAlgorithm_forward) { ModSpecSearch.Default_Algorithm = 0; }
                    else if (eventsender == _OptionAlgorithm_backward) { ModSpecSearch.Default_Algorithm = 1; }
                    else if (eventsender == _OptionAlgorithm_allsubsets) { ModSpecSearch.Default_Algorithm = 2; }
                    else if (eventsender == _OptionAlgorithm_stepwise) { ModSpecSearch.Default_Algorithm = 3; }
                    else if (eventsender == _OptionAlgorithm_annealing) { ModSpecSearch.Default_Algorithm = 4; }
                    CConfigSpecSearch.ConfigSpecSearch.Algorithm = ModSpecSearch.Default_Algorithm;
 
                    // The maximum number of optional parameters and the best-N limit are enabled
                    // only for all-subsets. Under every other algorithm they stay disabled but
                    // keep their values.
                    bool AllSubsets = _OptionAlgorithm_allsubsets.Checked;
                    // Under every other algorithm the spinners cannot be changed.
                    NumericUpDownMaxOptional.Enabled = AllSubsets;
                    NumericUpDownNBest.Enabled = AllSubsets;
                    Label2.Enabled = AllSubsets;
                    Label3.Enabled = AllSubsets;
                    // The optional arrows are recounted on the main form after any algorithm
                    // change.
                    FrmSpecSearch.DefInstance.CountTheOptionalArrows();
                }
                catch (Exception Exc)
                {
                    GEHandlerModule.GEHandler(Exc);
                }
            }
        }

        /// <summary>
        /// Runs from the timer once the interval has passed after StartTimer, or at once through
        /// FireTimer.
        /// </summary>
        private void TimerCountArrows_Tick(object eventSender, System.EventArgs eventArgs)
        {
            try
            {
                // The tick is a one-shot. The timer disables itself and needs StartTimer to run
                // again.
                TimerCountArrows.Enabled = false;

            }
            catch (Exception Exc)
            {
                GEHandlerModule.GEHandler(Exc);
            }
        }

        /// <summary>
        /// Exposes this form's ToolTip component to callers.
        /// </summary>
        public ToolTip GetTooltipProvider()
        {

            return this.ToolTip1;
        }

        /// <summary>
        /// KeyPreview is true, so this runs for keys released while any control on the form has
        /// focus.
        /// </summary>
        private void FrmOptions_KeyUp(object eventSender, System.Windows.Forms.KeyEventArgs eventArgs)
        {
            try
            {
                // The help key is built from the selected tab, so F1 gives help for the page in
                // view rather than for the whole dialog.
                ClassLibrary1.HelpHelper.KeyUpHelpGEHandler(this.TabControl1.SelectedTab, HelpPrefix, eventArgs);

                // Default to closing the form
                if (eventArgs.KeyCode == Keys.Escape)
                {
                    // Escape hides the dialog the same way the close box does, keeping the
                    // instance alive.
                    this.MakeInvisible();
                }
            }
            catch (Exception Exc)
            {
                GEHandlerModule.GEHandler(Exc);
            }
        }

        // Event handler for mouse-based help
        private void HandleHelpRequested(object sender, System.Windows.Forms.HelpEventArgs hlpevent)
        {
            // Shares HelpPrefix with the F1 path in FrmOptions_KeyUp, so mouse help and keyboard
            // help build their keys from the same prefix.
            HelpHelper.HandleHelpRequestedGEHandler(HelpPrefix, sender, hlpevent);
        }

        #endregion
    }
}
