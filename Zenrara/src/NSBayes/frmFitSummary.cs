/*
 * Shows a fixed-size window with a posterior predictive p value and a panel holding DIC and
 * effective-number-of-parameters values. Refresh calls the main form's DoFitSummary. Close only
 * hides the window. The Test methods read the value labels back and click Close from code.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using ClassLibrary1;
namespace Zenrara.NSBayes
{
	public class FrmFitSummary : Form
	{
		private System.ComponentModel.IContainer components;
		public FrmFitSummary()
		{
			InitializeComponent();
		}
		protected override void Dispose(bool disposing)
		{
			if (disposing) {
				if ((components != null)) {
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}
		internal Label LabelPPP;
		internal Label Label1;
		internal Button btnRefresh;
		internal Button btnClose;
		internal Panel PanelDIC;
		internal Label Label3;
		internal Label Label2;
		internal Label LabelDIC;
		internal Label LabelEffectiveNumberOfParameters;
		internal Label LabelDiagnosticMessage;
		[DebuggerStepThrough()]
		private void InitializeComponent()
		{
			LabelPPP = new System.Windows.Forms.Label();
			Label1 = new System.Windows.Forms.Label();
			btnRefresh = new System.Windows.Forms.Button();
			btnClose = new System.Windows.Forms.Button();
			PanelDIC = new System.Windows.Forms.Panel();
			Label3 = new System.Windows.Forms.Label();
			Label2 = new System.Windows.Forms.Label();
			LabelDIC = new System.Windows.Forms.Label();
			LabelEffectiveNumberOfParameters = new System.Windows.Forms.Label();
			LabelDiagnosticMessage = new System.Windows.Forms.Label();
			PanelDIC.SuspendLayout();
			SuspendLayout();
			//
			//LabelPPP
			//
			LabelPPP.Location = new Point(53, 28);
			LabelPPP.Name = "LabelPPP";
			LabelPPP.Size = new Size(84, 20);
			LabelPPP.TabIndex = 0;
			LabelPPP.Text = "PPP value";
			//
			//Label1
			//
			Label1.Location = new Point(33, 7);
			Label1.Name = "Label1";
			Label1.Size = new Size(194, 20);
			Label1.TabIndex = 1;
			Label1.Tag = "/0/12099/";
			Label1.Text = "Posterior predictive p";
			//
			//btnRefresh
			//
			btnRefresh.Location = new Point(40, 173);
			btnRefresh.Name = "btnRefresh";
			btnRefresh.Size = new Size(80, 28);
			btnRefresh.TabIndex = 6;
			btnRefresh.Tag = "/0/11789/";
			btnRefresh.Text = "&Refresh";
			//
			//btnClose
			//
			btnClose.Location = new Point(140, 173);
			btnClose.Name = "btnClose";
			btnClose.Size = new Size(80, 28);
			btnClose.TabIndex = 7;
			btnClose.Tag = "3142/0//";
			btnClose.Text = "&Close";
			//
			//PanelDIC
			//
			PanelDIC.BackColor = Color.FromArgb(192, 255, 255);
			PanelDIC.Controls.Add(Label3);
			PanelDIC.Controls.Add(Label2);
			PanelDIC.Controls.Add(LabelDIC);
			PanelDIC.Controls.Add(LabelEffectiveNumberOfParameters);
			PanelDIC.Location = new Point(27, 49);
			PanelDIC.Name = "PanelDIC";
			PanelDIC.Size = new Size(206, 97);
			PanelDIC.TabIndex = 8;
			//
			//Label3
			//
			Label3.BackColor = SystemColors.Control;
			Label3.Location = new Point(7, 7);
			Label3.Name = "Label3";
			Label3.Size = new Size(83, 20);
			Label3.TabIndex = 9;
			Label3.Tag = "/0/12100/";
			Label3.Text = "DIC";
			//
			//Label2
			//
			Label2.BackColor = SystemColors.Control;
			Label2.Location = new Point(7, 55);
			Label2.Name = "Label2";
			Label2.Size = new Size(186, 20);
			Label2.TabIndex = 8;
			Label2.Tag = "/0/12101/";
			Label2.Text = "Effective number of parameters";
			//
			//LabelDIC
			//
			LabelDIC.BackColor = SystemColors.Control;
			LabelDIC.Location = new Point(27, 28);
			LabelDIC.Name = "LabelDIC";
			LabelDIC.Size = new Size(83, 20);
			LabelDIC.TabIndex = 7;
			LabelDIC.Text = "DIC value";
			//
			//LabelEffectiveNumberOfParameters
			//
			LabelEffectiveNumberOfParameters.BackColor = SystemColors.Control;
			LabelEffectiveNumberOfParameters.Location = new Point(27, 76);
			LabelEffectiveNumberOfParameters.Name = "LabelEffectiveNumberOfParameters";
			LabelEffectiveNumberOfParameters.Size = new Size(83, 20);
			LabelEffectiveNumberOfParameters.TabIndex = 6;
			LabelEffectiveNumberOfParameters.Text = "ENN value";
			//
			//LabelDiagnosticMessage
			//
			LabelDiagnosticMessage.Location = new Point(167, 153);
			LabelDiagnosticMessage.Name = "LabelDiagnosticMessage";
			LabelDiagnosticMessage.Size = new Size(60, 19);
			LabelDiagnosticMessage.TabIndex = 9;
			LabelDiagnosticMessage.Tag = "see-LabelDIC";
			LabelDiagnosticMessage.Text = "Diagnostic";
			//
			//frmFitSummary
			//
			AutoScaleBaseSize = new Size(5, 13);
			ClientSize = new Size(259, 209);
			Controls.Add(LabelDiagnosticMessage);
			Controls.Add(PanelDIC);
			Controls.Add(btnClose);
			Controls.Add(btnRefresh);
			Controls.Add(Label1);
			Controls.Add(LabelPPP);
			FormBorderStyle = FormBorderStyle.FixedSingle;
			KeyPreview = true;
			Name = "frmFitSummary";
			Text = "frmFitSummary";
			PanelDIC.ResumeLayout(false);
			ResumeLayout(false);
			Load += FrmFitSummary_Load;
			btnRefresh.Click += BtnRefresh_Click;
			btnClose.Click += BtnClose_Click;
			KeyUp += FrmFitSummary_KeyUp;
		}
		private void FrmFitSummary_Load(object sender, EventArgs e)
		{
			PanelDIC.BackColor = BackColor;
			// The diagnostic label is stretched over the panel's exact bounds. It was added to
			// Controls first, so it sits above the panel and covers it.
			LabelDiagnosticMessage.Location = PanelDIC.Location;
			LabelDiagnosticMessage.Size = PanelDIC.Size;
			Rr.LocalizeControls(this);
			Text = Rr.Xr("12005_Fit Measures");
		}
		private void BtnRefresh_Click(object sender, EventArgs e)
		{
			Module1.gMainForm.DoFitSummary();
		}
		private void BtnClose_Click(object sender, EventArgs e)
		{
			// Hiding instead of closing keeps the instance undisposed, so its label texts stay
			// readable afterwards.
			Hide();
		}
		public string TestGetPPP()
		{
			return LabelPPP.Text;
		}
		public string TestGetDic()
		{
			return LabelDIC.Text;
		}
		public string TestGetEffectiveNumberOfParameters()
		{
			return LabelEffectiveNumberOfParameters.Text;
		}
		public void TestCloseButton()
		{
			btnClose.PerformClick();
		}
		private void FrmFitSummary_KeyUp(object sender, KeyEventArgs e)
		{
			try {
				// KeyPreview routes key releases from any child control here. Any exception is
				// handed to the shared handler rather than escaping the event.
				HelpHelper.KeyUpHelpGEHandler(this, "ba-fit-", e);
			} catch (Exception ex) {
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}
	}
}
