/*
 * Holds the options dialog of the specification search: three tab pages whose controls
 * LoadSettings fills from registry settings and mirrors into ssglobal.Globals, and whose change
 * handlers write each new value back and push it to the search window or plot. The constructor
 * builds the controls and loads values before Load runs; Load localizes the form, restores column
 * visibility from Globals.Columns, limits both spinners to 0 to 10, and sets formLoaded last, so
 * IgnoreEvents keeps those programmatic changes from being saved. Callers share one instance
 * through DefInstance, and closing or Escape only hides it.
 */
using ClassLibrary1;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace Zenrara.NSSpecSearch
{
	[EditorBrowsable(EditorBrowsableState.Advanced)]
	public class frmOptions : Form, ClassLibrary1.Rr.IZenraraForm
	{
		/// <summary>
		/// Owns ToolTip1 and TimerCountArrows, so Dispose releases both through it.
		/// </summary>
		private IContainer components;

		public ToolTip ToolTip1;

		public Timer TimerCountArrows;

		public Button cmdFont;

		public Button cmdLineColor;

		public Button cmdForecolor;

		public Button cmdBackcolor;

		public CheckBox chkNull4;

		public CheckBox chkNull3;

		public CheckBox chkNull2;

		public CheckBox chkNull1;

		public CheckBox chkSaturated;

		public Label Label4;

		public Label Label3;

		public Label Label2;

		public Label LabelCount;

		public Button cmdReset;

		public CheckBox chkShowNull;

		public CheckBox chkShowSaturated;

		public CheckedListBox List1;

		public CheckBox chkKeepOnTop;

		public CheckBox chkIgnore;

		public GroupBox Frame2;

		public Label Label1;

		internal TabPage TabPage2;

		internal TabPage TabPage3;

		internal TabPage TabPageColors;

		public RadioButton _optionAIC_zero_based;

		public RadioButton _optionAIC_raw;

		public RadioButton _optionAIC_max1;

		public RadioButton _optionAIC_sum1;

		public RadioButton _OptionAlgorithm_forward;

		public RadioButton _OptionAlgorithm_backward;

		public RadioButton _OptionAlgorithm_allsubsets;

		public RadioButton _OptionAlgorithm_stepwise;

		public RadioButton _OptionAlgorithm_annealing;

		public TabControl TabControl1;

		public NumericUpDown NumericUpDownMaxOptional;

		public NumericUpDown NumericUpDownNBest;

		/// <summary>
		/// The shared form handed out by DefInstance; it stays set while the form is only hidden.
		/// </summary>
		private static frmOptions defaultInstance;

		/// <summary>
		/// True only while the DefInstance getter is running the constructor.
		/// </summary>
		private static bool initializingDefInstance;

		/// <summary>
		/// Set during Load and Activated so control changes made there are not treated as user
		/// edits.
		/// </summary>
		private bool suppressEvents;

		private const string OptionsRegistryKey = "AddOns\\SpecSearch\\Options";

		private const string ColumnPickPrefix = "ag-mpick-";

		/// <summary>
		/// Stays false until the very end of frmOptions_Load; IgnoreEvents reads it.
		/// </summary>
		private bool formLoaded = false;

		public static frmOptions DefInstance
		{
			get
			{
				// A disposed instance is replaced, so callers never receive a form whose handle is
				// gone.
				if (frmOptions.defaultInstance == null || frmOptions.defaultInstance.IsDisposed)
				{
					// The constructor checks this flag to know it is being built by the accessor
					// and registers itself as the default instance.
					frmOptions.initializingDefInstance = true;
					frmOptions.defaultInstance = new frmOptions();
					frmOptions.initializingDefInstance = false;
				}
				return frmOptions.defaultInstance;
			}
			// Any value is accepted, including null; a null slot makes the next get build a new
			// form.
			set
			{
				frmOptions.defaultInstance = value;
			}
		}

		public frmOptions()
		{
			// Only the first instance can claim the default slot; later instances built with new
			// stay independent of DefInstance.
			if (frmOptions.defaultInstance == null)
			{
				if (frmOptions.initializingDefInstance)
				{
					frmOptions.defaultInstance = this;
				}
				else
				{
					try
					{
						Assembly executingAssembly = Assembly.GetExecutingAssembly();
						MethodInfo entryPoint = executingAssembly.EntryPoint;
						Type declaringType = entryPoint.DeclaringType;
						Type type = base.GetType();
						// Outside the accessor, the instance becomes the default only when this
						// form type declares the assembly entry point; any failure in that lookup
						// is swallowed and the slot stays empty.
						if (declaringType == type)
						{
							frmOptions.defaultInstance = this;
						}
					}
					catch (Exception)
					{
					}
				}
			}
			// Controls must exist before LoadSettings assigns their values, so this order cannot
			// be swapped.
			this.InitializeComponent();
			this.LoadSettings();
		}

		/// <summary>
		/// The base Form disposes child controls; only the components container needs releasing
		/// here.
		/// </summary>
		protected override void Dispose(bool Disposing)
		{
			if (Disposing)
			{
				if (this.components != null)
				{
					this.components.Dispose();
				}
			}
			base.Dispose(Disposing);
		}

		/// <summary>
		/// Builds every control and places it on one of the three tab pages; event handlers are
		/// attached only after ResumeLayout, so initial values set here, such as the forward
		/// algorithm being checked, raise no handler. The 5000 ms timer interval set here is
		/// replaced by 2000 whenever StartTimer runs.
		/// </summary>
		[DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.components = new Container();
			this.ToolTip1 = new ToolTip(this.components);
			this.LabelCount = new Label();
			this.cmdReset = new Button();
			this.TimerCountArrows = new Timer(this.components);
			this.cmdFont = new Button();
			this.cmdLineColor = new Button();
			this.cmdForecolor = new Button();
			this.cmdBackcolor = new Button();
			this._OptionAlgorithm_annealing = new RadioButton();
			this._OptionAlgorithm_stepwise = new RadioButton();
			this._OptionAlgorithm_allsubsets = new RadioButton();
			this._OptionAlgorithm_backward = new RadioButton();
			this._OptionAlgorithm_forward = new RadioButton();
			this.chkNull4 = new CheckBox();
			this.chkNull3 = new CheckBox();
			this.chkNull2 = new CheckBox();
			this.chkNull1 = new CheckBox();
			this.chkSaturated = new CheckBox();
			this.Label4 = new Label();
			this.Label3 = new Label();
			this.Label2 = new Label();
			this.chkShowNull = new CheckBox();
			this.chkShowSaturated = new CheckBox();
			this.List1 = new CheckedListBox();
			this.chkKeepOnTop = new CheckBox();
			this.chkIgnore = new CheckBox();
			this.Frame2 = new GroupBox();
			this._optionAIC_raw = new RadioButton();
			this._optionAIC_zero_based = new RadioButton();
			this._optionAIC_max1 = new RadioButton();
			this._optionAIC_sum1 = new RadioButton();
			this.Label1 = new Label();
			this.TabControl1 = new TabControl();
			this.TabPage2 = new TabPage();
			this.TabPage3 = new TabPage();
			this.NumericUpDownNBest = new NumericUpDown();
			this.NumericUpDownMaxOptional = new NumericUpDown();
			this.TabPageColors = new TabPage();
			this.Frame2.SuspendLayout();
			this.TabControl1.SuspendLayout();
			this.TabPage2.SuspendLayout();
			this.TabPage3.SuspendLayout();
			this.NumericUpDownNBest.BeginInit();
			this.NumericUpDownMaxOptional.BeginInit();
			this.TabPageColors.SuspendLayout();
			base.SuspendLayout();
			this.LabelCount.BackColor = SystemColors.Control;
			this.LabelCount.Cursor = Cursors.Default;
			this.LabelCount.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.LabelCount.ForeColor = SystemColors.ControlText;
			this.LabelCount.Location = new Point(24, 16);
			this.LabelCount.Name = reqs.StringTable.Get(118557);
			this.LabelCount.RightToLeft = RightToLeft.No;
			this.LabelCount.Size = new Size(257, 17);
			this.LabelCount.TabIndex = 26;
			this.LabelCount.Tag = reqs.StringTable.Get(118578);
			this.LabelCount.Text = reqs.StringTable.Get(2599);
			this.ToolTip1.SetToolTip(this.LabelCount, reqs.StringTable.Get(118641));
			this.cmdReset.BackColor = SystemColors.Control;
			this.cmdReset.Cursor = Cursors.Default;
			this.cmdReset.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.cmdReset.ForeColor = SystemColors.ControlText;
			this.cmdReset.Location = new Point(216, 144);
			this.cmdReset.Name = reqs.StringTable.Get(118688);
			this.cmdReset.RightToLeft = RightToLeft.No;
			this.cmdReset.Size = new Size(73, 25);
			this.cmdReset.TabIndex = 32;
			this.cmdReset.Tag = reqs.StringTable.Get(118705);
			this.cmdReset.Text = reqs.StringTable.Get(118778);
			this.ToolTip1.SetToolTip(this.cmdReset, reqs.StringTable.Get(118791));
			this.TimerCountArrows.Interval = 5000;
			this.cmdFont.BackColor = SystemColors.Control;
			this.cmdFont.Cursor = Cursors.Default;
			this.cmdFont.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.cmdFont.ForeColor = SystemColors.ControlText;
			this.cmdFont.Location = new Point(100, 72);
			this.cmdFont.Name = reqs.StringTable.Get(118846);
			this.cmdFont.RightToLeft = RightToLeft.No;
			this.cmdFont.Size = new Size(153, 25);
			this.cmdFont.TabIndex = 37;
			this.cmdFont.Tag = reqs.StringTable.Get(118861);
			this.cmdFont.Text = reqs.StringTable.Get(26759);
			this.cmdLineColor.BackColor = SystemColors.Control;
			this.cmdLineColor.Cursor = Cursors.Default;
			this.cmdLineColor.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.cmdLineColor.ForeColor = SystemColors.ControlText;
			this.cmdLineColor.Location = new Point(100, 168);
			this.cmdLineColor.Name = reqs.StringTable.Get(118880);
			this.cmdLineColor.RightToLeft = RightToLeft.No;
			this.cmdLineColor.Size = new Size(153, 25);
			this.cmdLineColor.TabIndex = 36;
			this.cmdLineColor.Tag = reqs.StringTable.Get(118905);
			this.cmdLineColor.Text = reqs.StringTable.Get(118924);
			this.cmdForecolor.BackColor = SystemColors.Control;
			this.cmdForecolor.Cursor = Cursors.Default;
			this.cmdForecolor.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.cmdForecolor.ForeColor = SystemColors.ControlText;
			this.cmdForecolor.Location = new Point(100, 104);
			this.cmdForecolor.Name = reqs.StringTable.Get(118947);
			this.cmdForecolor.RightToLeft = RightToLeft.No;
			this.cmdForecolor.Size = new Size(153, 25);
			this.cmdForecolor.TabIndex = 35;
			this.cmdForecolor.Tag = reqs.StringTable.Get(118972);
			this.cmdForecolor.Text = reqs.StringTable.Get(118991);
			this.cmdBackcolor.BackColor = SystemColors.Control;
			this.cmdBackcolor.Cursor = Cursors.Default;
			this.cmdBackcolor.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.cmdBackcolor.ForeColor = SystemColors.ControlText;
			this.cmdBackcolor.Location = new Point(100, 136);
			this.cmdBackcolor.Name = reqs.StringTable.Get(119014);
			this.cmdBackcolor.RightToLeft = RightToLeft.No;
			this.cmdBackcolor.Size = new Size(153, 25);
			this.cmdBackcolor.TabIndex = 34;
			this.cmdBackcolor.Tag = reqs.StringTable.Get(119039);
			this.cmdBackcolor.Text = reqs.StringTable.Get(119058);
			this._OptionAlgorithm_annealing.BackColor = SystemColors.Control;
			this._OptionAlgorithm_annealing.Cursor = Cursors.Default;
			this._OptionAlgorithm_annealing.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this._OptionAlgorithm_annealing.ForeColor = SystemColors.ControlText;
			this._OptionAlgorithm_annealing.Location = new Point(16, 88);
			this._OptionAlgorithm_annealing.Name = reqs.StringTable.Get(119093);
			this._OptionAlgorithm_annealing.RightToLeft = RightToLeft.No;
			this._OptionAlgorithm_annealing.Size = new Size(129, 17);
			this._OptionAlgorithm_annealing.TabIndex = 3;
			this._OptionAlgorithm_annealing.Tag = reqs.StringTable.Get(119146);
			this._OptionAlgorithm_annealing.Text = reqs.StringTable.Get(119165);
			this._OptionAlgorithm_stepwise.BackColor = SystemColors.Control;
			this._OptionAlgorithm_stepwise.Cursor = Cursors.Default;
			this._OptionAlgorithm_stepwise.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this._OptionAlgorithm_stepwise.ForeColor = SystemColors.ControlText;
			this._OptionAlgorithm_stepwise.Location = new Point(200, 40);
			this._OptionAlgorithm_stepwise.Name = reqs.StringTable.Get(119206);
			this._OptionAlgorithm_stepwise.RightToLeft = RightToLeft.No;
			this._OptionAlgorithm_stepwise.Size = new Size(144, 17);
			this._OptionAlgorithm_stepwise.TabIndex = 1;
			this._OptionAlgorithm_stepwise.Tag = reqs.StringTable.Get(119257);
			this._OptionAlgorithm_stepwise.Text = reqs.StringTable.Get(119276);
			this._OptionAlgorithm_allsubsets.BackColor = SystemColors.Control;
			this._OptionAlgorithm_allsubsets.Cursor = Cursors.Default;
			this._OptionAlgorithm_allsubsets.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this._OptionAlgorithm_allsubsets.ForeColor = SystemColors.ControlText;
			this._OptionAlgorithm_allsubsets.Location = new Point(16, 40);
			this._OptionAlgorithm_allsubsets.Name = reqs.StringTable.Get(119295);
			this._OptionAlgorithm_allsubsets.RightToLeft = RightToLeft.No;
			this._OptionAlgorithm_allsubsets.Size = new Size(160, 17);
			this._OptionAlgorithm_allsubsets.TabIndex = 4;
			this._OptionAlgorithm_allsubsets.Tag = reqs.StringTable.Get(119350);
			this._OptionAlgorithm_allsubsets.Text = reqs.StringTable.Get(119369);
			this._OptionAlgorithm_backward.BackColor = SystemColors.Control;
			this._OptionAlgorithm_backward.Cursor = Cursors.Default;
			this._OptionAlgorithm_backward.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this._OptionAlgorithm_backward.ForeColor = SystemColors.ControlText;
			this._OptionAlgorithm_backward.Location = new Point(200, 64);
			this._OptionAlgorithm_backward.Name = reqs.StringTable.Get(119394);
			this._OptionAlgorithm_backward.RightToLeft = RightToLeft.No;
			this._OptionAlgorithm_backward.Size = new Size(144, 17);
			this._OptionAlgorithm_backward.TabIndex = 2;
			this._OptionAlgorithm_backward.Tag = reqs.StringTable.Get(119445);
			this._OptionAlgorithm_backward.Text = reqs.StringTable.Get(119464);
			this._OptionAlgorithm_forward.BackColor = SystemColors.Control;
			this._OptionAlgorithm_forward.Checked = true;
			this._OptionAlgorithm_forward.Cursor = Cursors.Default;
			this._OptionAlgorithm_forward.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this._OptionAlgorithm_forward.ForeColor = SystemColors.ControlText;
			this._OptionAlgorithm_forward.Location = new Point(16, 64);
			this._OptionAlgorithm_forward.Name = reqs.StringTable.Get(119483);
			this._OptionAlgorithm_forward.RightToLeft = RightToLeft.No;
			this._OptionAlgorithm_forward.Size = new Size(160, 17);
			this._OptionAlgorithm_forward.TabIndex = 0;
			this._OptionAlgorithm_forward.TabStop = true;
			this._OptionAlgorithm_forward.Tag = reqs.StringTable.Get(119532);
			this._OptionAlgorithm_forward.Text = reqs.StringTable.Get(119551);
			this.chkNull4.BackColor = SystemColors.Control;
			this.chkNull4.Cursor = Cursors.Default;
			this.chkNull4.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.chkNull4.ForeColor = SystemColors.ControlText;
			this.chkNull4.Location = new Point(64, 248);
			this.chkNull4.Name = reqs.StringTable.Get(119568);
			this.chkNull4.RightToLeft = RightToLeft.No;
			this.chkNull4.Size = new Size(217, 17);
			this.chkNull4.TabIndex = 15;
			this.chkNull4.Tag = reqs.StringTable.Get(119585);
			this.chkNull4.Text = reqs.StringTable.Get(119604);
			this.chkNull3.BackColor = SystemColors.Control;
			this.chkNull3.Cursor = Cursors.Default;
			this.chkNull3.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.chkNull3.ForeColor = SystemColors.ControlText;
			this.chkNull3.Location = new Point(64, 232);
			this.chkNull3.Name = reqs.StringTable.Get(119619);
			this.chkNull3.RightToLeft = RightToLeft.No;
			this.chkNull3.Size = new Size(217, 17);
			this.chkNull3.TabIndex = 14;
			this.chkNull3.Tag = reqs.StringTable.Get(119636);
			this.chkNull3.Text = reqs.StringTable.Get(119655);
			this.chkNull2.BackColor = SystemColors.Control;
			this.chkNull2.Cursor = Cursors.Default;
			this.chkNull2.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.chkNull2.ForeColor = SystemColors.ControlText;
			this.chkNull2.Location = new Point(64, 216);
			this.chkNull2.Name = reqs.StringTable.Get(119670);
			this.chkNull2.RightToLeft = RightToLeft.No;
			this.chkNull2.Size = new Size(217, 17);
			this.chkNull2.TabIndex = 13;
			this.chkNull2.Tag = reqs.StringTable.Get(119687);
			this.chkNull2.Text = reqs.StringTable.Get(119706);
			this.chkNull1.BackColor = SystemColors.Control;
			this.chkNull1.Cursor = Cursors.Default;
			this.chkNull1.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.chkNull1.ForeColor = SystemColors.ControlText;
			this.chkNull1.Location = new Point(64, 200);
			this.chkNull1.Name = reqs.StringTable.Get(119721);
			this.chkNull1.RightToLeft = RightToLeft.No;
			this.chkNull1.Size = new Size(217, 17);
			this.chkNull1.TabIndex = 12;
			this.chkNull1.Tag = reqs.StringTable.Get(119738);
			this.chkNull1.Text = reqs.StringTable.Get(119757);
			this.chkSaturated.BackColor = SystemColors.Control;
			this.chkSaturated.Cursor = Cursors.Default;
			this.chkSaturated.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.chkSaturated.ForeColor = SystemColors.ControlText;
			this.chkSaturated.Location = new Point(64, 184);
			this.chkSaturated.Name = reqs.StringTable.Get(119772);
			this.chkSaturated.RightToLeft = RightToLeft.No;
			this.chkSaturated.Size = new Size(217, 17);
			this.chkSaturated.TabIndex = 11;
			this.chkSaturated.Tag = reqs.StringTable.Get(119797);
			this.chkSaturated.Text = reqs.StringTable.Get(119816);
			this.Label4.BackColor = SystemColors.Control;
			this.Label4.Cursor = Cursors.Default;
			this.Label4.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.Label4.ForeColor = SystemColors.ControlText;
			this.Label4.Location = new Point(16, 168);
			this.Label4.Name = reqs.StringTable.Get(2625);
			this.Label4.RightToLeft = RightToLeft.No;
			this.Label4.Size = new Size(312, 17);
			this.Label4.TabIndex = 31;
			this.Label4.Tag = reqs.StringTable.Get(119837);
			this.Label4.Text = reqs.StringTable.Get(119854);
			this.Label3.BackColor = SystemColors.Control;
			this.Label3.Cursor = Cursors.Default;
			this.Label3.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.Label3.ForeColor = SystemColors.ControlText;
			this.Label3.Location = new Point(56, 136);
			this.Label3.Name = reqs.StringTable.Get(2612);
			this.Label3.RightToLeft = RightToLeft.No;
			this.Label3.Size = new Size(288, 17);
			this.Label3.TabIndex = 8;
			this.Label3.Tag = reqs.StringTable.Get(119887);
			this.Label3.Text = reqs.StringTable.Get(119904);
			this.Label2.BackColor = SystemColors.Control;
			this.Label2.Cursor = Cursors.Default;
			this.Label2.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.Label2.ForeColor = SystemColors.ControlText;
			this.Label2.Location = new Point(56, 112);
			this.Label2.Name = reqs.StringTable.Get(2599);
			this.Label2.RightToLeft = RightToLeft.No;
			this.Label2.Size = new Size(288, 17);
			this.Label2.TabIndex = 5;
			this.Label2.Tag = reqs.StringTable.Get(119971);
			this.Label2.Text = reqs.StringTable.Get(119988);
			this.chkShowNull.BackColor = SystemColors.Control;
			this.chkShowNull.Cursor = Cursors.Default;
			this.chkShowNull.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.chkShowNull.ForeColor = SystemColors.ControlText;
			this.chkShowNull.Location = new Point(8, 96);
			this.chkShowNull.Name = reqs.StringTable.Get(120073);
			this.chkShowNull.RightToLeft = RightToLeft.No;
			this.chkShowNull.Size = new Size(145, 33);
			this.chkShowNull.TabIndex = 18;
			this.chkShowNull.Tag = reqs.StringTable.Get(120096);
			this.chkShowNull.Text = reqs.StringTable.Get(120115);
			this.chkShowSaturated.BackColor = SystemColors.Control;
			this.chkShowSaturated.Cursor = Cursors.Default;
			this.chkShowSaturated.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.chkShowSaturated.ForeColor = SystemColors.ControlText;
			this.chkShowSaturated.Location = new Point(8, 64);
			this.chkShowSaturated.Name = reqs.StringTable.Get(120150);
			this.chkShowSaturated.RightToLeft = RightToLeft.No;
			this.chkShowSaturated.Size = new Size(145, 33);
			this.chkShowSaturated.TabIndex = 17;
			this.chkShowSaturated.Tag = reqs.StringTable.Get(120183);
			this.chkShowSaturated.Text = reqs.StringTable.Get(120202);
			this.List1.BackColor = SystemColors.Window;
			this.List1.Cursor = Cursors.Default;
			this.List1.Font = new Font(reqs.StringTable.Get(6284), 7.5f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.List1.ForeColor = SystemColors.WindowText;
			this.List1.Location = new Point(160, 24);
			this.List1.Name = reqs.StringTable.Get(44478);
			this.List1.RightToLeft = RightToLeft.No;
			this.List1.Size = new Size(184, 102);
			this.List1.TabIndex = 21;
			this.List1.Tag = reqs.StringTable.Get(120245);
			this.chkKeepOnTop.BackColor = SystemColors.Control;
			this.chkKeepOnTop.Cursor = Cursors.Default;
			this.chkKeepOnTop.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.chkKeepOnTop.ForeColor = SystemColors.ControlText;
			this.chkKeepOnTop.Location = new Point(8, 128);
			this.chkKeepOnTop.Name = reqs.StringTable.Get(120264);
			this.chkKeepOnTop.RightToLeft = RightToLeft.No;
			this.chkKeepOnTop.Size = new Size(145, 33);
			this.chkKeepOnTop.TabIndex = 19;
			this.chkKeepOnTop.Tag = reqs.StringTable.Get(120289);
			this.chkKeepOnTop.Text = reqs.StringTable.Get(120308);
			this.chkIgnore.BackColor = SystemColors.Control;
			this.chkIgnore.Cursor = Cursors.Default;
			this.chkIgnore.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.chkIgnore.ForeColor = SystemColors.ControlText;
			this.chkIgnore.Location = new Point(8, 24);
			this.chkIgnore.Name = reqs.StringTable.Get(120333);
			this.chkIgnore.RightToLeft = RightToLeft.No;
			this.chkIgnore.Size = new Size(145, 33);
			this.chkIgnore.TabIndex = 16;
			this.chkIgnore.Tag = reqs.StringTable.Get(120352);
			this.chkIgnore.Text = reqs.StringTable.Get(120371);
			this.Frame2.BackColor = SystemColors.Control;
			this.Frame2.Controls.Add(this._optionAIC_raw);
			this.Frame2.Controls.Add(this._optionAIC_zero_based);
			this.Frame2.Controls.Add(this._optionAIC_max1);
			this.Frame2.Controls.Add(this._optionAIC_sum1);
			this.Frame2.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.Frame2.ForeColor = SystemColors.ControlText;
			this.Frame2.Location = new Point(8, 176);
			this.Frame2.Name = reqs.StringTable.Get(8134);
			this.Frame2.RightToLeft = RightToLeft.No;
			this.Frame2.Size = new Size(336, 89);
			this.Frame2.TabIndex = 30;
			this.Frame2.TabStop = false;
			this.Frame2.Tag = reqs.StringTable.Get(26216);
			this.Frame2.Text = reqs.StringTable.Get(120450);
			this._optionAIC_raw.BackColor = SystemColors.Control;
			this._optionAIC_raw.Cursor = Cursors.Default;
			this._optionAIC_raw.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this._optionAIC_raw.ForeColor = SystemColors.ControlText;
			this._optionAIC_raw.Location = new Point(16, 16);
			this._optionAIC_raw.Name = reqs.StringTable.Get(120477);
			this._optionAIC_raw.RightToLeft = RightToLeft.No;
			this._optionAIC_raw.Size = new Size(281, 17);
			this._optionAIC_raw.TabIndex = 22;
			this._optionAIC_raw.TabStop = true;
			this._optionAIC_raw.Tag = reqs.StringTable.Get(120506);
			this._optionAIC_raw.Text = reqs.StringTable.Get(120525);
			this._optionAIC_zero_based.BackColor = SystemColors.Control;
			this._optionAIC_zero_based.Cursor = Cursors.Default;
			this._optionAIC_zero_based.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this._optionAIC_zero_based.ForeColor = SystemColors.ControlText;
			this._optionAIC_zero_based.Location = new Point(16, 32);
			this._optionAIC_zero_based.Name = reqs.StringTable.Get(120534);
			this._optionAIC_zero_based.RightToLeft = RightToLeft.No;
			this._optionAIC_zero_based.Size = new Size(281, 17);
			this._optionAIC_zero_based.TabIndex = 23;
			this._optionAIC_zero_based.TabStop = true;
			this._optionAIC_zero_based.Tag = reqs.StringTable.Get(120577);
			this._optionAIC_zero_based.Text = reqs.StringTable.Get(120596);
			this._optionAIC_max1.BackColor = SystemColors.Control;
			this._optionAIC_max1.Cursor = Cursors.Default;
			this._optionAIC_max1.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this._optionAIC_max1.ForeColor = SystemColors.ControlText;
			this._optionAIC_max1.Location = new Point(16, 48);
			this._optionAIC_max1.Name = reqs.StringTable.Get(120639);
			this._optionAIC_max1.RightToLeft = RightToLeft.No;
			this._optionAIC_max1.Size = new Size(281, 17);
			this._optionAIC_max1.TabIndex = 24;
			this._optionAIC_max1.TabStop = true;
			this._optionAIC_max1.Tag = reqs.StringTable.Get(120670);
			this._optionAIC_max1.Text = reqs.StringTable.Get(120689);
			this._optionAIC_sum1.BackColor = SystemColors.Control;
			this._optionAIC_sum1.Cursor = Cursors.Default;
			this._optionAIC_sum1.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this._optionAIC_sum1.ForeColor = SystemColors.ControlText;
			this._optionAIC_sum1.Location = new Point(16, 64);
			this._optionAIC_sum1.Name = reqs.StringTable.Get(120772);
			this._optionAIC_sum1.RightToLeft = RightToLeft.No;
			this._optionAIC_sum1.Size = new Size(281, 17);
			this._optionAIC_sum1.TabIndex = 25;
			this._optionAIC_sum1.TabStop = true;
			this._optionAIC_sum1.Tag = reqs.StringTable.Get(120803);
			this._optionAIC_sum1.Text = reqs.StringTable.Get(120822);
			this.Label1.BackColor = SystemColors.Control;
			this.Label1.Cursor = Cursors.Default;
			this.Label1.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.Label1.ForeColor = SystemColors.ControlText;
			this.Label1.Location = new Point(168, 8);
			this.Label1.Name = reqs.StringTable.Get(2586);
			this.Label1.RightToLeft = RightToLeft.No;
			this.Label1.Size = new Size(168, 17);
			this.Label1.TabIndex = 20;
			this.Label1.Tag = reqs.StringTable.Get(120905);
			this.Label1.Text = reqs.StringTable.Get(120922);
			this.Label1.TextAlign = ContentAlignment.TopCenter;
			this.TabControl1.Controls.Add(this.TabPage2);
			this.TabControl1.Controls.Add(this.TabPage3);
			this.TabControl1.Controls.Add(this.TabPageColors);
			this.TabControl1.Location = new Point(8, 8);
			this.TabControl1.Name = reqs.StringTable.Get(6485);
			this.TabControl1.SelectedIndex = 0;
			this.TabControl1.Size = new Size(360, 312);
			this.TabControl1.TabIndex = 28;
			this.TabPage2.Controls.Add(this.cmdReset);
			this.TabPage2.Controls.Add(this.Label1);
			this.TabPage2.Controls.Add(this.chkShowNull);
			this.TabPage2.Controls.Add(this.chkShowSaturated);
			this.TabPage2.Controls.Add(this.List1);
			this.TabPage2.Controls.Add(this.chkKeepOnTop);
			this.TabPage2.Controls.Add(this.chkIgnore);
			this.TabPage2.Controls.Add(this.Frame2);
			this.TabPage2.Location = new Point(4, 23);
			this.TabPage2.Name = reqs.StringTable.Get(120939);
			this.TabPage2.Size = new Size(352, 285);
			this.TabPage2.TabIndex = 0;
			this.TabPage2.Tag = reqs.StringTable.Get(120974);
			this.TabPage2.Text = reqs.StringTable.Get(120991);
			this.TabPage3.Controls.Add(this.NumericUpDownNBest);
			this.TabPage3.Controls.Add(this.NumericUpDownMaxOptional);
			this.TabPage3.Controls.Add(this.chkNull4);
			this.TabPage3.Controls.Add(this.chkNull3);
			this.TabPage3.Controls.Add(this.chkNull2);
			this.TabPage3.Controls.Add(this.chkNull1);
			this.TabPage3.Controls.Add(this.chkSaturated);
			this.TabPage3.Controls.Add(this.Label4);
			this.TabPage3.Controls.Add(this.Label3);
			this.TabPage3.Controls.Add(this.Label2);
			this.TabPage3.Controls.Add(this._OptionAlgorithm_annealing);
			this.TabPage3.Controls.Add(this._OptionAlgorithm_stepwise);
			this.TabPage3.Controls.Add(this._OptionAlgorithm_allsubsets);
			this.TabPage3.Controls.Add(this._OptionAlgorithm_backward);
			this.TabPage3.Controls.Add(this._OptionAlgorithm_forward);
			this.TabPage3.Controls.Add(this.LabelCount);
			this.TabPage3.Location = new Point(4, 23);
			this.TabPage3.Name = reqs.StringTable.Get(121022);
			this.TabPage3.Size = new Size(352, 285);
			this.TabPage3.TabIndex = 1;
			this.TabPage3.Tag = reqs.StringTable.Get(121049);
			this.TabPage3.Text = reqs.StringTable.Get(121066);
			this.NumericUpDownNBest.Location = new Point(16, 135);
			this.NumericUpDownNBest.Name = reqs.StringTable.Get(121089);
			this.NumericUpDownNBest.Size = new Size(40, 20);
			this.NumericUpDownNBest.TabIndex = 35;
			this.NumericUpDownMaxOptional.Location = new Point(16, 111);
			this.NumericUpDownMaxOptional.Name = reqs.StringTable.Get(121126);
			this.NumericUpDownMaxOptional.Size = new Size(40, 20);
			this.NumericUpDownMaxOptional.TabIndex = 34;
			this.TabPageColors.Controls.Add(this.cmdFont);
			this.TabPageColors.Controls.Add(this.cmdLineColor);
			this.TabPageColors.Controls.Add(this.cmdForecolor);
			this.TabPageColors.Controls.Add(this.cmdBackcolor);
			this.TabPageColors.Location = new Point(4, 23);
			this.TabPageColors.Name = reqs.StringTable.Get(121175);
			this.TabPageColors.Size = new Size(352, 285);
			this.TabPageColors.TabIndex = 2;
			this.TabPageColors.Tag = reqs.StringTable.Get(121202);
			this.TabPageColors.Text = reqs.StringTable.Get(121219);
			this.AutoScaleBaseSize = new Size(5, 13);
			this.BackColor = SystemColors.Control;
			base.ClientSize = new Size(466, 328);
			base.Controls.Add(this.TabControl1);
			this.Cursor = Cursors.Default;
			this.Font = new Font(reqs.StringTable.Get(6284), 8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.HelpButton = true;
			this.KeyPreview = true;
			this.Location = new Point(2, 17);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = reqs.StringTable.Get(121240);
			this.RightToLeft = RightToLeft.No;
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterScreen;
			this.Tag = reqs.StringTable.Get(121261);
			this.Text = reqs.StringTable.Get(121274);
			this.Frame2.ResumeLayout(false);
			this.TabControl1.ResumeLayout(false);
			this.TabPage2.ResumeLayout(false);
			this.TabPage3.ResumeLayout(false);
			this.NumericUpDownNBest.EndInit();
			this.NumericUpDownMaxOptional.EndInit();
			this.TabPageColors.ResumeLayout(false);
			base.ResumeLayout(false);
			this.chkIgnore.CheckStateChanged += new EventHandler(this.chkIgnore_CheckStateChanged);
			this.chkKeepOnTop.CheckStateChanged += new EventHandler(this.chkKeepOnTop_CheckStateChanged);
			this.cmdFont.Click += new EventHandler(this.cmdFont_Click);
			this.cmdForecolor.Click += new EventHandler(this.cmdForecolor_Click);
			this.chkNull1.CheckStateChanged += new EventHandler(this.chkNull1_CheckStateChanged);
			this.chkNull2.CheckStateChanged += new EventHandler(this.chkNull2_CheckStateChanged);
			this.chkNull3.CheckStateChanged += new EventHandler(this.chkNull3_CheckStateChanged);
			this.chkNull4.CheckStateChanged += new EventHandler(this.chkNull4_CheckStateChanged);
			this.chkSaturated.CheckStateChanged += new EventHandler(this.chkSaturated_CheckStateChanged);
			this.chkShowNull.CheckStateChanged += new EventHandler(this.chkShowNull_CheckStateChanged);
			this.chkShowSaturated.CheckStateChanged += new EventHandler(this.chkShowSaturated_CheckStateChanged);
			this.cmdBackcolor.Click += new EventHandler(this.cmdBackcolor_Click);
			this.cmdLineColor.Click += new EventHandler(this.cmdLineColor_Click);
			this.cmdReset.Click += new EventHandler(this.cmdReset_Click);
			this.Activated += new EventHandler(this.frmOptions_Activated);
			this.Load += new EventHandler(this.frmOptions_Load);
			this.Closing += new CancelEventHandler(this.frmOptions_Closing);
			this.NumericUpDownMaxOptional.ValueChanged += new EventHandler(this.NumericUpDownMaxOptional_ValueChanged);
			this.NumericUpDownNBest.ValueChanged += new EventHandler(this.NumericUpDownNBest_ValueChanged);
			this.List1.Enter += new EventHandler(this.List1_Enter);
			this.List1.ItemCheck += new ItemCheckEventHandler(this.List1_ItemCheck);
			this._optionAIC_zero_based.CheckedChanged += new EventHandler(this.optionAIC_CheckedChanged);
			this._optionAIC_raw.CheckedChanged += new EventHandler(this.optionAIC_CheckedChanged);
			this._optionAIC_max1.CheckedChanged += new EventHandler(this.optionAIC_CheckedChanged);
			this._optionAIC_sum1.CheckedChanged += new EventHandler(this.optionAIC_CheckedChanged);
			this._OptionAlgorithm_forward.CheckedChanged += new EventHandler(this.OptionAlgorithm_CheckedChanged);
			this._OptionAlgorithm_backward.CheckedChanged += new EventHandler(this.OptionAlgorithm_CheckedChanged);
			this._OptionAlgorithm_allsubsets.CheckedChanged += new EventHandler(this.OptionAlgorithm_CheckedChanged);
			this._OptionAlgorithm_stepwise.CheckedChanged += new EventHandler(this.OptionAlgorithm_CheckedChanged);
			this._OptionAlgorithm_annealing.CheckedChanged += new EventHandler(this.OptionAlgorithm_CheckedChanged);
			this.TimerCountArrows.Tick += new EventHandler(this.TimerCountArrows_Tick);
			this.KeyUp += new KeyEventHandler(this.frmOptions_KeyUp);
		}

		private void chkIgnore_CheckStateChanged(object sender, EventArgs e)
		{
			try
			{
				if (!this.IgnoreEvents())
				{
					ssglobal.Globals.IgnoreState = this.chkIgnore.CheckState;
					ssglobal.Globals.IgnoreStateAlt = this.chkIgnore.CheckState;
					// Both ignore keys receive the same state here, though LoadSettings reads them
					// separately with Checked as the default.
					ssglobal.Globals.RegSettings.SaveSetting_Renamed(reqs.StringTable.Get(121289), reqs.StringTable.Get(121324), Convert.ToString(ssglobal.Globals.IgnoreState));
					ssglobal.Globals.RegSettings.SaveSetting_Renamed(reqs.StringTable.Get(121289), reqs.StringTable.Get(121349), Convert.ToString(ssglobal.Globals.IgnoreStateAlt));
					// The search grid's sort column and the plot both depend on the ignore state,
					// so both are rebuilt once it is stored.
					frmSpecSearch.DefInstance.MakeSortingColumn();
					frmPlot.DefInstance.UpdatePlot();
				}
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}

		private void chkKeepOnTop_CheckStateChanged(object sender, EventArgs e)
		{
			try
			{
				if (!this.IgnoreEvents())
				{
					ssglobal.Globals.KeepOnTopState = this.chkKeepOnTop.CheckState;
					ssglobal.Globals.RegSettings.SaveSetting_Renamed(reqs.StringTable.Get(121289), reqs.StringTable.Get(121374), Convert.ToString(ssglobal.Globals.KeepOnTopState));
					// Only the Checked state sets TopMost; Indeterminate counts as off.
					frmSpecSearch.DefInstance.TopMost = (ssglobal.Globals.KeepOnTopState == CheckState.Checked);
					ssglobal.Helpers.ApplyTopMost(this);
				}
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}

		/// <summary>
		/// Maps the scaling radio buttons to the stored AICScaling code: raw 0, zero-based 1, max-1
		/// 2, sum-1 3; -1 when none is checked. The first true flag wins.
		/// </summary>
		private short GetAICOption(bool raw, bool zeroBased, bool max1, bool sum1)
		{
			short result;
			if (raw)
			{
				result = 0;
			}
			else if (zeroBased)
			{
				result = 1;
			}
			else if (max1)
			{
				result = 2;
			}
			else if (sum1)
			{
				result = 3;
			}
			else
			{
				result = -1;
			}
			return result;
		}

		private void HideForm()
		{
			try
			{
				base.Hide();
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}

		/// <summary>
		/// Only delegates the font change to the search window; nothing is stored by this form.
		/// </summary>
		private void cmdFont_Click(object sender, EventArgs e)
		{
			if (!this.IgnoreEvents())
			{
				try
				{
					frmSpecSearch.DefInstance.ChangeFonts();
				}
				catch (Exception ex)
				{
					GEHandlerModule.GEHandler(ex);
				}
			}
		}

		private void cmdForecolor_Click(object sender, EventArgs e)
		{
			if (!this.IgnoreEvents())
			{
				try
				{
					// The colour is applied even if the dialog is cancelled; the dialog then
					// returns its preset colour, so the grid colour stays unchanged. Any error is
					// swallowed.
					frmSpecSearch.DefInstance.ColorDialog1.Color = frmSpecSearch.DefInstance.Grid1.ForeColor;
					DialogResult dialogResult = frmSpecSearch.DefInstance.ColorDialog1.ShowDialog();
					frmSpecSearch.DefInstance.Grid1.ForeColor = frmSpecSearch.DefInstance.ColorDialog1.Color;
				}
				catch (Exception)
				{
				}
			}
		}

		/// <summary>
		/// Runs the search window's three AIC steps in the order recalculate, rescale, relabel;
		/// optionAIC_CheckedChanged calls it once the new scaling code is in Globals.AICScaling.
		/// </summary>
		private void RefreshAIC()
		{
			frmSpecSearch.DefInstance.RecalculateRawAIC();
			frmSpecSearch.DefInstance.RescaleAIC();
			frmSpecSearch.DefInstance.LabelAICColumns();
		}

		private void chkNull1_CheckStateChanged(object sender, EventArgs e)
		{
			if (!this.IgnoreEvents())
			{
				try
				{
					// The CheckState is stored as its integer, so Unchecked is saved as "0",
					// Checked as "1" and Indeterminate as "2"; LoadSettings reads the same key
					// back as a number and casts it.
					ssglobal.Globals.RegSettings.SaveSetting_Renamed(reqs.StringTable.Get(121393), reqs.StringTable.Get(118031), ((int)this.chkNull1.CheckState).ToString());
				}
				catch (Exception ex)
				{
					GEHandlerModule.GEHandler(ex);
				}
			}
		}

		private void chkNull2_CheckStateChanged(object sender, EventArgs e)
		{
			if (!this.IgnoreEvents())
			{
				try
				{
					ssglobal.Globals.RegSettings.SaveSetting_Renamed(reqs.StringTable.Get(121393), reqs.StringTable.Get(118049), ((int)this.chkNull2.CheckState).ToString());
				}
				catch (Exception ex)
				{
					GEHandlerModule.GEHandler(ex);
				}
			}
		}

		private void chkNull3_CheckStateChanged(object sender, EventArgs e)
		{
			if (!this.IgnoreEvents())
			{
				try
				{
					ssglobal.Globals.RegSettings.SaveSetting_Renamed(reqs.StringTable.Get(121393), reqs.StringTable.Get(118060), ((int)this.chkNull3.CheckState).ToString());
				}
				catch (Exception ex)
				{
					GEHandlerModule.GEHandler(ex);
				}
			}
		}

		private void chkNull4_CheckStateChanged(object sender, EventArgs e)
		{
			if (!this.IgnoreEvents())
			{
				try
				{
					ssglobal.Globals.RegSettings.SaveSetting_Renamed(reqs.StringTable.Get(121393), reqs.StringTable.Get(118080), ((int)this.chkNull4.CheckState).ToString());
				}
				catch (Exception ex)
				{
					GEHandlerModule.GEHandler(ex);
				}
			}
		}

		private void chkSaturated_CheckStateChanged(object sender, EventArgs e)
		{
			if (!this.IgnoreEvents())
			{
				try
				{
					// The key passes through MakeKey here, as it does in LoadSettings and
					// SaveNullModelSettings, so all three address the same setting.
					ssglobal.Globals.RegSettings.SaveSetting_Renamed(reqs.StringTable.Get(121393), ssglobal.Globals.MakeKey(reqs.StringTable.Get(121444)), ((int)this.chkSaturated.CheckState).ToString());
				}
				catch (Exception ex)
				{
					GEHandlerModule.GEHandler(ex);
				}
			}
		}

		private void chkShowNull_CheckStateChanged(object sender, EventArgs e)
		{
			if (!this.IgnoreEvents())
			{
				try
				{
					// The new state is saved before the models are re-sorted, so the stored value
					// survives a failure in ResortModels or UpdatePlot.
					ssglobal.Globals.RegSettings.SaveSettingD(reqs.StringTable.Get(121393), reqs.StringTable.Get(121463), Convert.ToDouble(this.chkShowNull.CheckState));
					// The busy cursor and redraw lock cover the re-sort and plot update, which can
					// touch many rows.
					ssglobal.BusyCursor busyCursor = new ssglobal.BusyCursor();
					ssglobal.RedrawLock redrawLock = new ssglobal.RedrawLock();
					try
					{
						ssglobal.Helpers.ResortModels(frmSpecSearch.DefInstance.LatestSortCol);
						frmPlot.DefInstance.UpdatePlot();
					}
					finally
					{
						// The lock and busy cursor are released whether or not re-sorting or
						// plotting succeeds.
						redrawLock.Dispose();
						busyCursor.Dispose();
					}
				}
				catch (Exception ex)
				{
					GEHandlerModule.GEHandler(ex);
				}
			}
		}

		private void chkShowSaturated_CheckStateChanged(object sender, EventArgs e)
		{
			if (!this.IgnoreEvents())
			{
				try
				{
					ssglobal.BusyCursor busyCursor = new ssglobal.BusyCursor();
					ssglobal.RedrawLock redrawLock = new ssglobal.RedrawLock();
					try
					{
						ssglobal.Helpers.ResortModels(frmSpecSearch.DefInstance.LatestSortCol);
					}
					finally
					{
						redrawLock.Dispose();
						busyCursor.Dispose();
					}
					frmPlot.DefInstance.UpdatePlot();
					// Here the state is saved last, so a failure while re-sorting or plotting
					// leaves the previous value stored.
					ssglobal.Globals.RegSettings.SaveSettingD(reqs.StringTable.Get(121393), reqs.StringTable.Get(121480), Convert.ToDouble(this.chkShowSaturated.CheckState));
				}
				catch (Exception ex)
				{
					GEHandlerModule.GEHandler(ex);
				}
			}
		}

		private void cmdBackcolor_Click(object sender, EventArgs e)
		{
			try
			{
				// The dialog opens on the grid's current background colour.
				frmSpecSearch.DefInstance.ColorDialog1.Color = frmSpecSearch.DefInstance.Grid1.BackColor;
				DialogResult dialogResult = frmSpecSearch.DefInstance.ColorDialog1.ShowDialog();
				frmSpecSearch.DefInstance.Grid1.BackColor = frmSpecSearch.DefInstance.ColorDialog1.Color;
				// The empty area below the rows takes the background colour too, so the grid
				// appears as one block.
				frmSpecSearch.DefInstance.Grid1.Styles.EmptyArea.BackColor = frmSpecSearch.DefInstance.ColorDialog1.Color;
			}
			catch (Exception)
			{
			}
		}

		/// <summary>
		/// Opens the search window's colour dialog, then redraws the diagram so a new line colour
		/// shows at once.
		/// </summary>
		private void cmdLineColor_Click(object sender, EventArgs e)
		{
			frmSpecSearch.DefInstance.ShowColorDialog();
			Pd.DiagramRedrawDiagram();
		}

		/// <summary>
		/// Algorithm codes 0 to 4 map to forward, backward, all subsets, stepwise and annealing;
		/// any other code leaves the radios unchanged. Once the form is loaded, checking a radio
		/// here runs OptionAlgorithm_CheckedChanged, which saves and recounts.
		/// </summary>
		private void ShowAlgorithmOption()
		{
			switch (ssglobal.Globals.Algorithm)
			{
			case 0:
				this._OptionAlgorithm_forward.Checked = true;
				break;
			case 1:
				this._OptionAlgorithm_backward.Checked = true;
				break;
			case 2:
				this._OptionAlgorithm_allsubsets.Checked = true;
				break;
			case 3:
				this._OptionAlgorithm_stepwise.Checked = true;
				break;
			case 4:
				this._OptionAlgorithm_annealing.Checked = true;
				break;
			}
		}

		/// <summary>
		/// Restores defaults by setting controls, so each control's change handler saves its own
		/// value; nothing here writes the registry directly. Values equal to the current state
		/// raise no change event and are not rewritten.
		/// </summary>
		private void cmdReset_Click(object sender, EventArgs e)
		{
			try
			{
				ssglobal.BusyCursor busyCursor = new ssglobal.BusyCursor();
				ssglobal.RedrawLock redrawLock = new ssglobal.RedrawLock();
				// Setting the global before ShowAlgorithmOption makes the radio change save 2; if
				// all subsets was already checked, no event fires and the stored value is not
				// touched.
				ssglobal.Globals.Algorithm = 2;
				this.ShowAlgorithmOption();
				// Each assignment that changes a state runs that control's handler, which stores
				// it; chkIgnore, for example, also rebuilds the sort column and plot.
				this.chkIgnore.CheckState = CheckState.Checked;
				this.chkShowSaturated.CheckState = CheckState.Checked;
				this.chkShowNull.CheckState = CheckState.Unchecked;
				this.chkKeepOnTop.CheckState = CheckState.Checked;
				this._optionAIC_zero_based.Checked = true;
				// Columns 7 and 13 are hidden by default; all others are shown.
				this.SetListItem(1, true);
				this.SetListItem(2, true);
				this.SetListItem(3, true);
				this.SetListItem(4, true);
				this.SetListItem(5, true);
				this.SetListItem(6, true);
				this.SetListItem(7, false);
				this.SetListItem(8, true);
				this.SetListItem(9, true);
				this.SetListItem(10, true);
				this.SetListItem(11, true);
				this.SetListItem(12, true);
				this.SetListItem(13, false);
				// Defaults: no limit value of 0 for the optional count and 10 best models, both
				// inside the 0 to 10 range Load sets.
				this.NumericUpDownMaxOptional.Value = decimal.Zero;
				this.NumericUpDownNBest.Value = new decimal(10);
				this.chkSaturated.CheckState = CheckState.Checked;
				this.chkNull1.CheckState = CheckState.Checked;
				this.chkNull2.CheckState = CheckState.Checked;
				this.chkNull3.CheckState = CheckState.Checked;
				this.chkNull4.CheckState = CheckState.Checked;
				// The colour scheme is reset in the globals, then the search window reapplies its
				// colour from Globals.MagicColor.
				ssglobal.Globals.ColorScheme = 3;
				frmSpecSearch.DefInstance.SetMagicColor(ssglobal.Globals.MagicColor);
				redrawLock.Dispose();
				busyCursor.Dispose();
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}

		/// <summary>
		/// Takes a 1-based column number and clears the selection so no item is left highlighted.
		/// </summary>
		private void SetListItem(int index, bool isChecked)
		{
			// The checked block makes index - 1 throw on overflow instead of wrapping; column 1
			// maps to list item 0.
			checked
			{
				this.List1.SetItemChecked(index - 1, isChecked);
				// Clearing the selection leaves the checked states alone.
				this.List1.SelectedIndex = -1;
			}
		}

		/// <summary>
		/// Each time the form becomes active, the selection is cleared and the search window
		/// recounts the optional arrows without those changes being saved; this is also where
		/// suppressEvents, left set by Load, is first cleared.
		/// </summary>
		private void frmOptions_Activated(object sender, EventArgs e)
		{
			try
			{
				// The flag must be cleared afterwards; if CountTheOptionalArrows throws, the catch
				// leaves suppressEvents true and every handler stays silent until the next
				// successful activation.
				this.suppressEvents = true;
				this.List1.SelectedIndex = -1;
				frmSpecSearch.DefInstance.CountTheOptionalArrows();
				this.suppressEvents = false;
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}

		/// <summary>
		/// Returns true while any handler should do nothing; an unexpected error also yields true,
		/// so a failure here never leads to a save.
		/// </summary>
		private bool IgnoreEvents()
		{
			bool result;
			try
			{
				// Handlers act only after Load has finished and outside a suppressed block; until
				// then, programmatic changes to controls must not be persisted or propagate to the
				// search and plot windows.
				result = (this.suppressEvents || !this.formLoaded);
			}
			catch (Exception)
			{
				result = true;
			}
			return result;
		}

		/// <summary>
		/// Runs from the constructor, before Load, so formLoaded is still false and every change
		/// handler triggered by setting controls here returns early instead of writing the value
		/// straight back to the registry.
		/// </summary>
		private void LoadSettings()
		{
			// Only the location is changed, moving the tab control to the top left of the client
			// area.
			this.TabControl1.SetBounds(0, 0, 0, 0, BoundsSpecified.Location);
			// Sizes the form so its client area exactly fits the tab control placed at the origin,
			// keeping the border and title bar sizes the window already has.
			this.Width = checked(this.TabControl1.Width + this.Width - this.ClientRectangle.Width);
			this.Height = checked(this.TabControl1.Height + this.Height - this.ClientRectangle.Height);
			this.TabControl1.SelectedIndex = 0;
			// The default passed in is Checked as a number, 1; the stored number is truncated to
			// int and cast back to CheckState, and the checked cast throws on a value outside the
			// int range.
			ssglobal.Globals.IgnoreState = (CheckState)checked((int)ssglobal.Globals.RegSettings.GetSettingD(reqs.StringTable.Get(121289), reqs.StringTable.Get(121324), Convert.ToDouble(CheckState.Checked)));
			ssglobal.Globals.IgnoreStateAlt = (CheckState)checked((int)ssglobal.Globals.RegSettings.GetSettingD(reqs.StringTable.Get(121289), reqs.StringTable.Get(121349), Convert.ToDouble(CheckState.Checked)));
			// The change handler returns early here, because formLoaded is still false.
			this.chkIgnore.CheckState = ssglobal.Globals.IgnoreState;
			this.chkShowSaturated.CheckState = (CheckState)checked((int)ssglobal.Globals.RegSettings.GetSettingD(reqs.StringTable.Get(121393), reqs.StringTable.Get(121480), Convert.ToDouble(CheckState.Checked)));
			this.chkShowNull.CheckState = (CheckState)checked((int)ssglobal.Globals.RegSettings.GetSettingD(reqs.StringTable.Get(121393), reqs.StringTable.Get(121463), Convert.ToDouble(CheckState.Unchecked)));
			ssglobal.Globals.KeepOnTopState = (CheckState)checked((int)ssglobal.Globals.RegSettings.GetSettingD(reqs.StringTable.Get(121289), reqs.StringTable.Get(121374), Convert.ToDouble(CheckState.Checked)));
			this.chkKeepOnTop.CheckState = ssglobal.Globals.KeepOnTopState;
			// Defaults to 1 (zero-based) when no value is stored; a code outside 0 to 3 leaves
			// every scaling button unchecked.
			ssglobal.Globals.AICScaling = Convert.ToInt16(ssglobal.Globals.RegSettings.GetSetting_Renamed(reqs.StringTable.Get(121289), reqs.StringTable.Get(121507), Convert.ToString((short)1)));
			switch (ssglobal.Globals.AICScaling)
			{
			case 0:
				this._optionAIC_raw.Checked = true;
				break;
			case 1:
				this._optionAIC_zero_based.Checked = true;
				break;
			case 2:
				this._optionAIC_max1.Checked = true;
				break;
			case 3:
				this._optionAIC_sum1.Checked = true;
				break;
			}
			// The annealing choice is hidden, but a stored algorithm of 4 still checks it through
			// ShowAlgorithmOption.
			this._OptionAlgorithm_annealing.Visible = false;
			// The stored text must parse as a whole number, or Convert.ToInt32 throws.
			ssglobal.Globals.MaxOptional = Convert.ToInt32(ssglobal.Globals.RegSettings.GetSetting_Renamed(reqs.StringTable.Get(121289), reqs.StringTable.Get(121526), 0.ToString()));
			// The spinner still has its default 0 to 100 range at this point, so a stored value
			// outside it makes this assignment throw.
			this.NumericUpDownMaxOptional.Value = (decimal)ssglobal.Globals.MaxOptional;
			// Default algorithm is 2, all subsets, matching the reset.
			ssglobal.Globals.Algorithm = Convert.ToInt32(ssglobal.Globals.RegSettings.GetSetting_Renamed(reqs.StringTable.Get(121289), reqs.StringTable.Get(121549), Convert.ToString(2)));
			this.ShowAlgorithmOption();
			// The default of 10 best models matches the value cmdReset restores.
			ssglobal.Globals.NBest = Convert.ToInt32(ssglobal.Globals.RegSettings.GetSetting_Renamed(reqs.StringTable.Get(121289), reqs.StringTable.Get(121568), Convert.ToString(10)));
			this.NumericUpDownNBest.Value = (decimal)ssglobal.Globals.NBest;
			this.chkSaturated.CheckState = (CheckState)checked((int)ssglobal.Globals.RegSettings.GetSettingD(reqs.StringTable.Get(121393), ssglobal.Globals.MakeKey(reqs.StringTable.Get(121444)), Convert.ToDouble(CheckState.Checked)));
			this.chkNull1.CheckState = (CheckState)checked((int)ssglobal.Globals.RegSettings.GetSettingD(reqs.StringTable.Get(121393), reqs.StringTable.Get(118031), Convert.ToDouble(CheckState.Checked)));
			this.chkNull2.CheckState = (CheckState)checked((int)ssglobal.Globals.RegSettings.GetSettingD(reqs.StringTable.Get(121393), reqs.StringTable.Get(118049), Convert.ToDouble(CheckState.Checked)));
			this.chkNull3.CheckState = (CheckState)checked((int)ssglobal.Globals.RegSettings.GetSettingD(reqs.StringTable.Get(121393), reqs.StringTable.Get(118060), Convert.ToDouble(CheckState.Checked)));
			this.chkNull4.CheckState = (CheckState)checked((int)ssglobal.Globals.RegSettings.GetSettingD(reqs.StringTable.Get(121393), reqs.StringTable.Get(118080), Convert.ToDouble(CheckState.Checked)));
		}

		private void frmOptions_Load(object sender, EventArgs e)
		{
			try
			{
				// The flag is not cleared in Load; it stays set until frmOptions_Activated runs
				// and clears it.
				this.suppressEvents = true;
				// Localization changes control texts; with events suppressed, none of those
				// changes are saved.
				ClassLibrary1.Rr.LocalizeControls(this);
				checked
				{
					int i;
					// Column visibility is indexed from 1 while the list is indexed from 0, so
					// column i maps to item i - 1; the list must hold at least 13 items or
					// SetItemChecked throws and the rest of the loop is skipped.
					for (i = 1; i <= 13; i++)
					{
						this.List1.SetItemChecked(i - 1, ssglobal.Globals.Columns[i].Visible);
					}
				}
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
			// Both ranges are set after the registry values were loaded; the default NumericUpDown
			// range of 0 to 100 accepted them, so a stored value above 10 makes these Maximum
			// assignments clamp Value down to 10.
			this.NumericUpDownMaxOptional.Minimum = decimal.Zero;
			this.NumericUpDownMaxOptional.Maximum = new decimal(10);
			this.NumericUpDownNBest.Minimum = decimal.Zero;
			this.NumericUpDownNBest.Maximum = new decimal(10);
			// Help requests from the form and its controls go to frmOptions_HelpRequested.
			HelpHelper.AddHelpRequestedHandlers(this, new HelpEventHandler(this.frmOptions_HelpRequested));
			// Set last so the clamping and list restore above happen while handlers still ignore
			// events.
			this.formLoaded = true;
		}

		private void frmOptions_Closing(object sender, CancelEventArgs e)
		{
			try
			{
				// Closing is cancelled so the single shared instance survives; the form is only
				// hidden, and DefInstance keeps returning the same object with its settings.
				e.Cancel = true;
				this.MakeInvisible();
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}

		/// <summary>
		/// Used by Closing and by Escape; the tool looked up through Globals.GetTool is unchecked
		/// before the form hides, and the form itself stays alive.
		/// </summary>
		public void MakeInvisible()
		{
			ssglobal.Globals.GetTool(reqs.StringTable.Get(121579)).Checked = false;
			base.Hide();
		}

		private void NumericUpDownMaxOptional_ValueChanged(object sender, EventArgs e)
		{
			try
			{
				if (!this.IgnoreEvents())
				{
					decimal value = this.NumericUpDownMaxOptional.Value;
					// The spinner has no decimal places by default, so the value converts to a
					// whole number without rounding.
					ssglobal.Globals.MaxOptional = Convert.ToInt32(value);
					ssglobal.Globals.RegSettings.SaveSetting_Renamed(reqs.StringTable.Get(121289), reqs.StringTable.Get(121526), Convert.ToString(ssglobal.Globals.MaxOptional));
					// The optional limit changes the projected model count, so the search window
					// recounts at once.
					frmSpecSearch.DefInstance.CountTheOptionalArrows();
				}
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}

		/// <summary>
		/// Fills LabelCount with the number of models the current settings would fit; the label is
		/// cleared first, so an algorithm code outside 0 to 4 leaves it empty.
		/// </summary>
		public void ShowProjectedNModels()
		{
			this.LabelCount.Text = "";
			// The projection uses the current spinner value, which may not yet be saved to the
			// globals.
			int num = frmSpecSearch.DefInstance.GetProjectedNModels(Convert.ToInt32(this.NumericUpDownMaxOptional.Value));
			switch (ssglobal.Globals.Algorithm)
			{
			case 0:
			case 1:
			case 2:
				// Algorithms 0 to 2 share one message pair and 3 has its own; the singular message
				// is used when exactly one model is projected.
				if (num == 1)
				{
					this.LabelCount.Text = ClassLibrary1.Rr.Xr(reqs.StringTable.Get(121602));
				}
				else
				{
					this.LabelCount.Text = ClassLibrary1.Rr.XrMacro(reqs.StringTable.Get(121659), num.ToString(reqs.StringTable.Get(121720)));
				}
				break;
			case 3:
				if (num == 1)
				{
					this.LabelCount.Text = ClassLibrary1.Rr.Xr(reqs.StringTable.Get(121731));
				}
				else
				{
					this.LabelCount.Text = ClassLibrary1.Rr.XrMacro(reqs.StringTable.Get(121806), num.ToString());
				}
				break;
			// No projection is shown for annealing.
			case 4:
				this.LabelCount.Text = "";
				break;
			}
		}

		/// <summary>
		/// Unlike MaxOptional, the best-model count triggers no recount; it is only stored in the
		/// globals and the registry.
		/// </summary>
		private void NumericUpDownNBest_ValueChanged(object sender, EventArgs e)
		{
			if (!this.IgnoreEvents())
			{
				try
				{
					decimal value = this.NumericUpDownNBest.Value;
					ssglobal.Globals.NBest = Convert.ToInt32(value);
					ssglobal.Globals.RegSettings.SaveSetting_Renamed(reqs.StringTable.Get(121289), reqs.StringTable.Get(121568), Convert.ToString(ssglobal.Globals.NBest));
				}
				catch (Exception ex)
				{
					GEHandlerModule.GEHandler(ex);
				}
			}
		}

		/// <summary>
		/// Ignored during load and activation, so the selection that Activated clears is not set
		/// again at once.
		/// </summary>
		private void List1_Enter(object sender, EventArgs e)
		{
			if (!this.IgnoreEvents())
			{
				try
				{
					// Entering the list with nothing selected highlights the first item so the
					// keyboard has a focus target.
					if (this.List1.SelectedIndex == -1)
					{
						this.List1.SelectedIndex = 0;
					}
				}
				catch (Exception)
				{
				}
			}
		}

		private void List1_ItemCheck(object sender, ItemCheckEventArgs e)
		{
			try
			{
				if (!this.IgnoreEvents())
				{
					checked
					{
						// Column numbers are 1-based; the last list item is saved under its own
						// key, every other item under a prefix plus its number, e.g. item index 4
						// is saved as the prefix followed by "5".
						int num = e.Index + 1;
						// ItemCheck fires before the check state changes, so the new state must be
						// read from e.NewValue, not from the list.
						ssglobal.Globals.Columns[num].Visible = (e.NewValue == CheckState.Checked);
						// With 13 items, index 12 gives num 13 and uses the separate key; indexes
						// 0 to 11 use the numbered keys.
						if (num == this.List1.Items.Count)
						{
							ssglobal.Globals.RegSettings.SaveSettingB(reqs.StringTable.Get(121289), reqs.StringTable.Get(121885), e.NewValue == CheckState.Checked);
						}
						else
						{
							ssglobal.Globals.RegSettings.SaveSettingB(reqs.StringTable.Get(121289), reqs.StringTable.Get(121902) + num.ToString(), e.NewValue == CheckState.Checked);
						}
						// Globals.Columns already holds the new state when the search window
						// re-shows its columns, even though the list itself has not yet changed.
						frmSpecSearch.DefInstance.ShowColumns();
					}
				}
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}

		private void optionAIC_CheckedChanged(object sender, EventArgs e)
		{
			if (!this.IgnoreEvents())
			{
				// The same handler serves all four scaling buttons, so the sender tells which one
				// changed.
				RadioButton radioButton = (RadioButton)sender;
				// Switching a radio group raises CheckedChanged on both the old and new button;
				// only the newly checked one saves, so each switch writes once.
				if (radioButton.Checked)
				{
					try
					{
						// The code is rebuilt from all four buttons rather than the sender; with
						// zero-based checked and the others clear, it yields 1.
						ssglobal.Globals.AICScaling = this.GetAICOption(this._optionAIC_raw.Checked, this._optionAIC_zero_based.Checked, this._optionAIC_max1.Checked, this._optionAIC_sum1.Checked);
						ssglobal.Globals.RegSettings.SaveSetting_Renamed(reqs.StringTable.Get(121289), reqs.StringTable.Get(121507), Convert.ToString(ssglobal.Globals.AICScaling));
						this.RefreshAIC();
					}
					catch (Exception ex)
					{
						GEHandlerModule.GEHandler(ex);
					}
				}
			}
		}

		/// <summary>
		/// Saves the saturated and four null-model check states together as integer CheckState
		/// values, the same format LoadSettings reads.
		/// </summary>
		private void SaveNullModelSettings(short index)
		{
			try
			{
				// Nothing is written while the form is loading or events are suppressed, the same
				// rule as the single-box handlers.
				if (!this.IgnoreEvents())
				{
					ssglobal.Globals.RegSettings.SaveSetting_Renamed(reqs.StringTable.Get(121393), ssglobal.Globals.MakeKey(reqs.StringTable.Get(121444)), ((int)this.chkSaturated.CheckState).ToString());
					ssglobal.Globals.RegSettings.SaveSetting_Renamed(reqs.StringTable.Get(121393), reqs.StringTable.Get(118031), ((int)this.chkNull1.CheckState).ToString());
					ssglobal.Globals.RegSettings.SaveSetting_Renamed(reqs.StringTable.Get(121393), reqs.StringTable.Get(118049), ((int)this.chkNull2.CheckState).ToString());
					ssglobal.Globals.RegSettings.SaveSetting_Renamed(reqs.StringTable.Get(121393), reqs.StringTable.Get(118060), ((int)this.chkNull3.CheckState).ToString());
					ssglobal.Globals.RegSettings.SaveSetting_Renamed(reqs.StringTable.Get(121393), reqs.StringTable.Get(118080), ((int)this.chkNull4.CheckState).ToString());
				}
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}

		/// <summary>
		/// Runs the tick handler at once, which only stops the timer.
		/// </summary>
		public void FireTimer()
		{
			this.TimerCountArrows_Tick(this.TimerCountArrows, new EventArgs());
		}

		/// <summary>
		/// Disabling first restarts the countdown, so repeated calls delay the tick until 2 seconds
		/// after the last call.
		/// </summary>
		public void StartTimer()
		{
			this.TimerCountArrows.Enabled = false;
			this.TimerCountArrows.Interval = 2000;
			this.TimerCountArrows.Enabled = true;
		}

		private void OptionAlgorithm_CheckedChanged(object sender, EventArgs e)
		{
			if (!this.IgnoreEvents())
			{
				RadioButton radioButton = (RadioButton)sender;
				if (radioButton.Checked)
				{
					try
					{
						// The sender is matched by reference against the five radios; the matching
						// code is then saved whatever it was before.
						if (sender == this._OptionAlgorithm_forward)
						{
							ssglobal.Globals.Algorithm = 0;
						}
						else if (sender == this._OptionAlgorithm_backward)
						{
							ssglobal.Globals.Algorithm = 1;
						}
						else if (sender == this._OptionAlgorithm_allsubsets)
						{
							ssglobal.Globals.Algorithm = 2;
						}
						else if (sender == this._OptionAlgorithm_stepwise)
						{
							ssglobal.Globals.Algorithm = 3;
						}
						else if (sender == this._OptionAlgorithm_annealing)
						{
							ssglobal.Globals.Algorithm = 4;
						}
						ssglobal.Globals.RegSettings.SaveSetting_Renamed(reqs.StringTable.Get(121289), reqs.StringTable.Get(121549), Convert.ToString(ssglobal.Globals.Algorithm));
						// The projected model count depends on the algorithm, so the search window
						// recounts after each change.
						frmSpecSearch.DefInstance.CountTheOptionalArrows();
						// The model-count limit and best-model count apply only to the all-subsets
						// search, so their inputs and labels are enabled only for it.
						bool allSubsets = this._OptionAlgorithm_allsubsets.Checked;
						this.NumericUpDownMaxOptional.Enabled = allSubsets;
						this.NumericUpDownNBest.Enabled = allSubsets;
						this.Label2.Enabled = allSubsets;
						this.Label3.Enabled = allSubsets;
					}
					catch (Exception ex)
					{
						GEHandlerModule.GEHandler(ex);
					}
				}
			}
		}

		private void TimerCountArrows_Tick(object sender, EventArgs e)
		{
			try
			{
				// The tick only stops the timer; it does not repeat.
				this.TimerCountArrows.Enabled = false;
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}

		/// <summary>
		/// Returns ToolTip1, built in InitializeComponent, which holds the tips set on LabelCount
		/// and cmdReset.
		/// </summary>
		public ToolTip GetTooltipProvider()
		{
			return this.ToolTip1;
		}

		/// <summary>
		/// KeyPreview is set in InitializeComponent, so the form receives key releases before the
		/// focused control does.
		/// </summary>
		private void frmOptions_KeyUp(object sender, KeyEventArgs e)
		{
			try
			{
				// Help keys route through the selected tab so help matches the visible page;
				// Escape hides the form like closing it.
				ClassLibrary1.HelpHelper.KeyUpHelpGEHandler(this.TabControl1.SelectedTab, reqs.StringTable.Get(53557), e);
				if (e.KeyCode == Keys.Escape)
				{
					this.MakeInvisible();
				}
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}

		/// <summary>
		/// Registered in frmOptions_Load; uses the same help key as the F-key path in
		/// frmOptions_KeyUp.
		/// </summary>
		private void frmOptions_HelpRequested(object sender, HelpEventArgs hlpevent)
		{
			ClassLibrary1.HelpHelper.HandleHelpRequestedGEHandler(reqs.StringTable.Get(53557), sender, hlpevent);
		}
	}
}
