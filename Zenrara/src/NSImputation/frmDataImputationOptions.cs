/*
 * Edits the three shared imputation options in AF.Options.ImputationOptions (NObservations, RMax
 * and TuningParameter). DefInstance creates a single form lazily. Its owner calls Init to copy the
 * stored options into the fields, then shows the form modally. Once Load has run, each field is
 * range-checked as its text changes. OK checks all three fields again, parses them, stores them
 * through SetOptions and hides the form. Cancel only hides it, so nothing is stored and the next
 * Init overwrites the edited text.
 */
using System;
using System.Windows.Forms;
using ClassLibrary1;
using System.Drawing;

namespace Zenrara.NSImputation
{
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public class frmDataImputationOptions : System.Windows.Forms.Form
	{
		// Form overrides dispose to clean up the component list.
		protected override void Dispose( bool Disposing )
		{
			if (Disposing) {
				// components owns the ToolTip and ErrorProvider1, so disposing it releases both.
				if ((components != null)) {
					components.Dispose();
				}
			}
			base.Dispose(Disposing);
		}
				
		public System.Windows.Forms.ToolTip ToolTip1;
		public System.Windows.Forms.Button cmdCancel;
		public System.Windows.Forms.Button cmdOK;
		public System.Windows.Forms.Label LabelNObservations;
		internal System.Windows.Forms.Label LabelRmax;
		/// <summary>
		/// Holds one range message per text box; an empty message removes that box's icon.
		/// </summary>
		internal System.Windows.Forms.ErrorProvider ErrorProvider1;
		internal System.Windows.Forms.Label LabelTuning;
		public System.Windows.Forms.TextBox TextBoxNObservations;
		public System.Windows.Forms.TextBox TextBoxRmax;
		public System.Windows.Forms.TextBox textBoxTuning;
		private System.ComponentModel.IContainer components; //NOTE: Required by the Windows Form Designer
			
		
		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		[System.Diagnostics.DebuggerStepThrough()]private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.cmdCancel = new System.Windows.Forms.Button();
			this.cmdOK = new System.Windows.Forms.Button();
			this.LabelNObservations = new System.Windows.Forms.Label();
			this.TextBoxNObservations = new System.Windows.Forms.TextBox();
			this.TextBoxRmax = new System.Windows.Forms.TextBox();
			this.LabelRmax = new System.Windows.Forms.Label();
			this.ErrorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
			this.textBoxTuning = new System.Windows.Forms.TextBox();
			this.LabelTuning = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)this.ErrorProvider1).BeginInit();
			this.SuspendLayout();
			//
			//cmdCancel
			//
			this.cmdCancel.BackColor = System.Drawing.SystemColors.Control;
			this.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default;
			this.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.cmdCancel.Font = new System.Drawing.Font(A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(6284), 7.125F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Convert.ToByte(0));
			this.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText;
			this.cmdCancel.Location = new System.Drawing.Point(142, 120);
			this.cmdCancel.Name = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(54191);
			this.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.cmdCancel.Size = new System.Drawing.Size(83, 25);
			this.cmdCancel.TabIndex = 7;
			this.cmdCancel.Tag = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(18846);
			this.cmdCancel.Text = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(18861);
			this.cmdCancel.UseVisualStyleBackColor = false;
			//
			//cmdOK
			//
			this.cmdOK.BackColor = System.Drawing.SystemColors.Control;
			this.cmdOK.Cursor = System.Windows.Forms.Cursors.Default;
			this.cmdOK.Font = new System.Drawing.Font(A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(6284), 7.125F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Convert.ToByte(0));
			this.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText;
			this.cmdOK.Location = new System.Drawing.Point(25, 120);
			this.cmdOK.Name = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(54227);
			this.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.cmdOK.Size = new System.Drawing.Size(83, 25);
			this.cmdOK.TabIndex = 6;
			this.cmdOK.Tag = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(18799);
			this.cmdOK.Text = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(18814);
			this.cmdOK.UseVisualStyleBackColor = false;
			//
			//LabelNObservations
			//
			this.LabelNObservations.BackColor = System.Drawing.SystemColors.Control;
			this.LabelNObservations.Cursor = System.Windows.Forms.Cursors.Default;
			this.LabelNObservations.Font = new System.Drawing.Font(A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(6284), 7.125F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Convert.ToByte(0));
			this.LabelNObservations.ForeColor = System.Drawing.SystemColors.ControlText;
			this.LabelNObservations.Location = new System.Drawing.Point(72, 8);
			this.LabelNObservations.Name = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(145995);
			this.LabelNObservations.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.LabelNObservations.Size = new System.Drawing.Size(161, 17);
			this.LabelNObservations.TabIndex = 0;
			this.LabelNObservations.Tag = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(146032);
			this.LabelNObservations.Text = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(146047);
			//
			//TextBoxNObservations
			//
			this.TextBoxNObservations.Location = new System.Drawing.Point(8, 6);
			this.TextBoxNObservations.Name = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(146094);
			this.TextBoxNObservations.Size = new System.Drawing.Size(48, 20);
			this.TextBoxNObservations.TabIndex = 1;
			this.TextBoxNObservations.Tag = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(146135);
			this.TextBoxNObservations.Text = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(146094);
			//
			//TextBoxRmax
			//
			this.TextBoxRmax.Location = new System.Drawing.Point(8, 43);
			this.TextBoxRmax.Name = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(146180);
			this.TextBoxRmax.Size = new System.Drawing.Size(48, 20);
			this.TextBoxRmax.TabIndex = 3;
			this.TextBoxRmax.Tag = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(146203);
			this.TextBoxRmax.Text = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(115252);
			//
			//LabelRmax
			//
			this.LabelRmax.Location = new System.Drawing.Point(72, 43);
			this.LabelRmax.Name = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(146230);
			this.LabelRmax.Size = new System.Drawing.Size(168, 24);
			this.LabelRmax.TabIndex = 2;
			this.LabelRmax.Tag = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(146249);
			this.LabelRmax.Text = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(146264);
			this.LabelRmax.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			//
			//ErrorProvider1
			//
			this.ErrorProvider1.ContainerControl = this;
			//
			//textBoxTuning
			//
			this.textBoxTuning.Location = new System.Drawing.Point(8, 80);
			this.textBoxTuning.Name = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(146313);
			this.textBoxTuning.Size = new System.Drawing.Size(48, 20);
			this.textBoxTuning.TabIndex = 5;
			this.textBoxTuning.Tag = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(146340);
			this.textBoxTuning.Text = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(115252);
			//
			//LabelTuning
			//
			this.LabelTuning.Location = new System.Drawing.Point(72, 79);
			this.LabelTuning.Name = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(146371);
			this.LabelTuning.Size = new System.Drawing.Size(168, 24);
			this.LabelTuning.TabIndex = 4;
			this.LabelTuning.Tag = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(146394);
			this.LabelTuning.Text = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(146409);
			this.LabelTuning.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			//
			//frmDataImputationOptions
			//
			this.AcceptButton = this.cmdOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.BackColor = System.Drawing.SystemColors.Control;
			this.CancelButton = this.cmdCancel;
			this.ClientSize = new System.Drawing.Size(250, 165);
			this.ControlBox = false;
			this.Controls.Add(this.LabelTuning);
			this.Controls.Add(this.textBoxTuning);
			this.Controls.Add(this.TextBoxRmax);
			this.Controls.Add(this.TextBoxNObservations);
			this.Controls.Add(this.LabelRmax);
			this.Controls.Add(this.cmdCancel);
			this.Controls.Add(this.cmdOK);
			this.Controls.Add(this.LabelNObservations);
			this.Cursor = System.Windows.Forms.Cursors.Default;
			this.Font = new System.Drawing.Font(A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(6284), 7.125F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Convert.ToByte(0));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.KeyPreview = true;
			this.Location = new System.Drawing.Point(3, 18);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(146444);
			this.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Tag = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(146493);
			this.Text = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(121274);
			((System.ComponentModel.ISupportInitialize)this.ErrorProvider1).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
			this.cmdCancel.Click += new System.EventHandler(cmdCancel_Click);
			this.cmdOK.Click += new System.EventHandler(cmdOK_Click);
			this.Load += new System.EventHandler(frmDataImputationOptions_Load);
			this.TextBoxNObservations.TextChanged += new System.EventHandler(TextBoxNObservations_TextChanged);
			this.TextBoxRmax.TextChanged += new System.EventHandler(TextBoxRmax_TextChanged);
			this.textBoxTuning.TextChanged += new System.EventHandler(textBoxTuning_TextChanged);
			this.KeyUp += new System.Windows.Forms.KeyEventHandler(frmDataImputationOptions_KeyUp);
		}
		
		#region Default Instance
		
		private static frmDataImputationOptions m_vb6FormDefInstance;
		private static bool m_InitializingDefInstance;
		
		public static frmDataImputationOptions DefInstance {
			get 
			{ 
				// A disposed form is replaced, so callers of DefInstance never get a disposed
				// instance.
				if ((m_vb6FormDefInstance == null) || m_vb6FormDefInstance.IsDisposed) {
					// The flag tells the constructor that it runs from here, so the new form
					// registers itself as the default instance.
					m_InitializingDefInstance = true;
					m_vb6FormDefInstance = new frmDataImputationOptions();
					m_InitializingDefInstance = false;
				}
					
				return m_vb6FormDefInstance;
			}
			// Assigning null makes the next get build a fresh form.
			set 
			{
				m_vb6FormDefInstance = value;
			}
		}
		
		#endregion
		
		public frmDataImputationOptions()
		{
			// Only the first form created while no default instance exists can register itself.
			// Any later new() stays a separate form.
			if ((m_vb6FormDefInstance == null)) {
				if (m_InitializingDefInstance) {
					m_vb6FormDefInstance = this;
				} else {
					// If the assembly has no entry point, EntryPoint is null. The exception that
					// follows is swallowed, so no default instance is set.
					try {
						//For the start-up form, the first instance created is the default instance.
						if (System.Reflection.Assembly.GetExecutingAssembly().EntryPoint.DeclaringType == this.GetType()) {
							m_vb6FormDefInstance = this;
						}
					} catch {
						//The application is in start-up mode
					}
				}
			}
			//This call is required by the Windows Form Designer
			this.InitializeComponent();
		}
		
		/// <summary>
		/// Set once by Load and never cleared. Because the form is hidden rather than closed, later
		/// showings validate each text change at once.
		/// </summary>
		bool isLoaded= false;
		
		private void cmdCancel_Click(System.Object eventSender, System.EventArgs eventArgs)
		{
			try {
			// The form is hidden, not closed, so the default instance and its field text stay
			// alive for the next showing.
			this.Hide();
			} catch (Exception ex) {
			GEHandlerModule.GEHandler(ex);
			}
		 
		}
		
		private void cmdOK_Click(System.Object eventSender, System.EventArgs eventArgs)
		{
			try {
			// The three fields are validated again here, so OK with a field flagged by
			// ErrorProvider1 keeps the form open and stores nothing; valid fields are then parsed
			// and stored.
			if (!ValidateNObservations(TextBoxNObservations) | !ValidateRmax(TextBoxRmax) | !ValidateTuning(textBoxTuning)) {
				// The non-short-circuit | runs all three validators, so every bad field has its
				// icon before the return, not only the first.
				return;
			}
			// The parses cannot fail here, because each validator already parsed the same text the
			// same way.
			this.SetOptions(
			int.Parse(TextBoxNObservations.Text), 
			double.Parse(TextBoxRmax.Text), 
			double.Parse(textBoxTuning.Text)
			);
			this.Hide();
			} catch (Exception ex) {
			GEHandlerModule.GEHandler(ex);
			}
		 
		}
		
		public void SetOptions(int NObservations, double RMax, double TuningParameter)
		{
			try {
			// These locals keep their values for every call; they are not taken from the
			// arguments.
			const int StartPositionGrid = 0;
			bool nResultsChanged = false;
			
			AF.Options.ImputationOptions.NObservations = NObservations;
			AF.Options.ImputationOptions.RMax = RMax;
			AF.Options.ImputationOptions.TuningParameter = TuningParameter;
			
			
			// Every call resets both start positions to 0 and both change flags to false, whatever
			// the three values are.
			AF.Options.ImputationOptions.StartPositionGrid = StartPositionGrid;
			AF.Options.ImputationOptions.StartPositionRaster = StartPositionGrid;
			
			AF.Options.ImputationOptions.nResultsChanged = nResultsChanged;
			AF.Options.ImputationOptions.OuterFilesChanged = nResultsChanged;
			} catch (Exception ex) {
			GEHandlerModule.GEHandler(ex);
			}
		 
		}
		
	
		public void Init()
		{
			// Fills the fields from the shared options; if called after Load, each assignment runs
			// its validator.
			this.TextBoxNObservations.Text = Convert.ToString(AF.Options.ImputationOptions.NObservations);
			this.TextBoxRmax.Text = Convert.ToString(AF.Options.ImputationOptions.RMax);
			this.textBoxTuning.Text = Convert.ToString(AF.Options.ImputationOptions.TuningParameter);
		}
		
		private void EnableTextBox(TextBox textBox, bool enabled)
		{
			// Disabled fields take the Control background so they look inactive; enabled ones go
			// back to Window.
			textBox.Enabled = enabled;
			if (enabled) {
				textBox.BackColor = System.Drawing.SystemColors.Window;
			} else {
				textBox.BackColor = System.Drawing.SystemColors.Control;
			}
		}
		
		private void frmDataImputationOptions_Load(System.Object eventSender, System.EventArgs eventArgs)
		{
			Rr.LocalizeControls(this);
			   isLoaded = true; 
		 
		}
		
		private void TextBoxNObservations_TextChanged(System.Object eventSender, System.EventArgs eventArgs)
		{
			// TextChanged fires while InitializeComponent and Init assign the starting text; until
			// Load has run, validation is skipped so no error icon shows on the designer defaults.
			if (!isLoaded) {
				return;
			}
			try {
				ValidateNObservations(TextBoxNObservations);
			} catch (Exception ex) {
				GEHandlerModule.GEHandler(ex);
			}
		}
		
		private bool ValidateNObservations(TextBox textBox)
		{
			const int Min = 100;
			const int Max = 30000;
			// The message is built on every call, even for valid text, so both failure paths share
			// it.
			string Parameters = Rr.XrMacro2(A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(143114), Min.ToString(), Max.ToString());
			
			// The error is cleared first, so a field that becomes valid loses its icon; every
			// failure path below sets it again.
			ErrorProvider1.SetError(textBox, "");
			int i;
			try {
				// int.Parse rejects "10000.0" and "1e4", so these get flagged even though their
				// value is in range.
				i = int.Parse(textBox.Text);
				// Both bounds are inclusive: 100 and 30000 pass, 99 and 30001 are flagged.
				if (i < Min || i > Max) {
					ErrorProvider1.SetError(textBox, Parameters);
					return false;
				}
			} catch (Exception) {
				
				// A parse failure (empty text, letters, or a value past the int range) gets the
				// same range message as an out-of-range number.
				ErrorProvider1.SetError(textBox, Parameters);
				return false;
			}
			return true;
		}
		
		private void TextBoxRmax_TextChanged(System.Object eventSender, System.EventArgs eventArgs)
		{
			if (!isLoaded) {
				return;
			}
			try {
				ValidateRmax(TextBoxRmax);
			} catch (Exception ex) {
				GEHandlerModule.GEHandler(ex);
			}
		}
		
		private void textBoxTuning_TextChanged(System.Object eventSender, System.EventArgs eventArgs)
		{
			if (!isLoaded) {
				return;
			}
			try {
				ValidateTuning(textBoxTuning);
			} catch (Exception ex) {
				GEHandlerModule.GEHandler(ex);
			}
		}
		
		private bool ValidateRmax(TextBox textBox)
		{
			const int Min = 0;
			const int Max = 1;
			// The message template is filled with "0" and "1", the same template ValidateTuning
			// fills with its own bounds.
			string Parameters = Rr.XrMacro2(A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(146508), Min.ToString(), Max.ToString());
			
			ErrorProvider1.SetError(textBox, "");
			double fValue;
			try {
				// The decimal separator follows the current culture, so in a locale that uses a
				// comma, "0.1" may fail to parse and be flagged.
				fValue = double.Parse(textBox.Text);
				// The int bounds are widened to double, so 0 and 1 pass while 1.0001 and -0.1 are
				// flagged.
				if (fValue < Min || fValue > Max) {
					ErrorProvider1.SetError(textBox, Parameters);
					return false;
				}
			} catch (Exception) {
				
				ErrorProvider1.SetError(textBox, Parameters);
				return false;
			}
			return true;
		}
		
		private bool ValidateTuning(TextBox textBox)
		{
			const int Min = 0;
			const int Max = 10;
			string Parameters = Rr.XrMacro2(A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(146508), Min.ToString(), Max.ToString());
			
			ErrorProvider1.SetError(textBox, "");
			double fValue;
			try {
				// A failed parse here gets the same message as an out-of-range value, as it does
				// in the other two validators.
				fValue = double.Parse(textBox.Text);
				// The same comparison with 0 and 10, both inclusive.
				if (fValue < Min || fValue > Max) {
					ErrorProvider1.SetError(textBox, Parameters);
					return false;
				}
			} catch (Exception) {
				
				ErrorProvider1.SetError(textBox, Parameters);
				return false;
			}
			return true;
		}
		
		private void frmDataImputationOptions_KeyUp(System.Object eventSender, System.Windows.Forms.KeyEventArgs eventArgs)
		{
			// KeyPreview is set in InitializeComponent, so this handler sees key releases made in
			// any field, not only those on the form itself.
			HelpHelper.KeyUpHelpGEHandler(this, A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(146638), eventArgs);
		
		}
	}
	
}
