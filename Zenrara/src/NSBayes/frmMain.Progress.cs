/*
 * Runs the main form's close and load steps and keeps its progress labels and bottom-toolbar tools
 * current during sampling. Closing either tears down child windows or cancels the close, depending
 * on a form flag, and loading resets the shared parameter-block array and registers the form.
 * UpdateProgressText writes the sample range into two labels through ConvertTimeToString, then
 * refreshes plots and the auxiliary window. UpdateBarShowRateAndTimeRemaining works out a rate
 * from the tick and sample counts it keeps in two form fields between calls.
 */
namespace Zenrara.NSBayes
{
	using CyveTia;
	using Infragistics.Win;
	using Infragistics.Win.UltraWinToolbars;
	using Microsoft.VisualBasic;
	using System;
	using System.ComponentModel;
	using System.Windows.Forms;

	public partial class frmMain : Form
	{
		/// <summary>
		/// When the flag is false the close is cancelled and nothing is torn down. When it is true
		/// the shutdown flag is set before any child window closes. Exceptions go to the general
		/// handler, leaving Cancel unchanged.
		/// </summary>
		private void _Base_Closing(object eventSender, CancelEventArgs eventArgs)
		{
			frmMain frmMain = this;
			checked
			{
				try
				{
					if (frmMain.c11ac8aa53faa7144e9e3c54ae86aa0bf)
					{
						BayesGlobals.ShuttingDown = true;
						Form form = frmMain.FindForm("frmSQLQuery");
						if (form != null)
						{
							((CyveTia.frmScript)form).ForceClose();
						}
						// The two named windows get their own close calls before the loop below
						// closes the remaining owned forms.
						Form form2 = frmMain.FindForm("frmScriptingWindow");
						if (form2 != null)
						{
							((frmScriptingWindow)form2).ModuleCloseForm();
						}
						Form[] ownedForms = OwnedForms;
						Form[] array = ownedForms;
						foreach (Form form4 in array)
						{
							form4.Close();
						}
						if (AuxiliaryWindow.IsOpen())
						{
							AuxiliaryWindow.Instance.Dispose();
						}
					}
					else
					{
						eventArgs.Cancel = true;
					}
				}
				catch (Exception ex)
				{
					ClassLibrary1.GEHandlerModule.GEHandler(ex);
				}
			}
		}

		private void _Base_Load(object eventSender, EventArgs eventArgs)
		{
			try
			{
				// ResetConvergenceIndicators reads PB from index 1 to NumParameters, so this
				// one-element array leaves index 0 as its only slot.
				BayesGlobals.PB = new NSBayesPublicBlock5[1];
				frmMain frm = this;
				BayesGlobals.Options.AddFormToList(frm, Name);
			}
			catch (Exception ex)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
			finally
			{
				// Wait cursors are released even when loading throws.
				CursorHelper.ReleaseWaitCursors();
			}
		}

		internal void ShowPanel1Time()
		{
			ShowFullBarTitleTime(c73680b8d8f64128eaa9437ad012baae4, BayesGlobals.Options.BurnIn, BayesGlobals.iCurrentResultsSample);
		}

		private void ShowFullBarTitleTime(Label PanelControl, int iStartAt, int ATime)
		{
			ShowFullBarTitle(PanelControl, ConvertTimeToString(iStartAt, ATime));
		}

		private void ShowFullBarTitle(Label PanelControl, string NewCaption)
		{
			PanelControl.Text = NewCaption;
			PanelControl.Refresh();
		}

		/// <summary>
		/// Splits ATime at the burn-in. With iStartAt 1000 and ATime 2500 the text is
		/// "1,000-1,500". With ATime 600 it is "600-0". A round suffix is added only from round 2
		/// onward.
		/// </summary>
		private string ConvertTimeToString(int iStartAt, int ATime)
		{
			int num = 0;
			int num2 = 0;
			checked
			{
				string text;
				string result;
				if (ATime > iStartAt)
				{
					num = iStartAt;
					num2 = ATime - num;
				}
				else
				{
					num = ATime;
					num2 = 0;
				}
				text = FormatSampleCount(num) + "-" + FormatSampleCount(num2);
				if (BayesGlobals.MCMCRoundNumber > 1)
				{
					result = text + Resources.Round + Convert.ToString(BayesGlobals.MCMCRoundNumber);
				}
				else
				{
					result = text;
				}
				return result;
			}
		}

		private string FormatSampleCount(int ACount)
		{
			// For example, 1234567 becomes "1,234,567".
			return (ACount == 0) ? "0" : Strings.Format(ACount, "###,###,###,###,##0");
		}

		private void SetTagIt2(ToolBase ASourceCode, string ANewCaption)
		{
			SharedProps sharedProps = ((ToolBase)ASourceCode).SharedProps;
			((ToolPropsBase)sharedProps).Caption = ANewCaption;
		}

		internal void UpdateBarShowRateAndTimeRemaining()
		{
			int CurrentTimer = 0;
			int num = 0;
			int num2 = 0;
			string right = null;
			bool shown = false;
			try
			{
				checked
				{
					// The first call seeds the previous tick 100 ms ahead, so its elapsed time
					// comes out negative, no rate is shown, and the captions are cleared.
					if (c5a80d74e1f644fc3463f5edeff768df6 == 0)
					{
						c5a80d74e1f644fc3463f5edeff768df6 = BayesGlobals.GetTickCount() + 100;
					}
					num2 = BayesGlobals.iCurrentResultsSample - cc84b729b309eebaae44abd015ac2c803;
					cc84b729b309eebaae44abd015ac2c803 = BayesGlobals.iCurrentResultsSample;
					CurrentTimer = BayesGlobals.GetTickCount();
					num = CurrentTimer - c5a80d74e1f644fc3463f5edeff768df6;
					c5a80d74e1f644fc3463f5edeff768df6 = CurrentTimer;
					// Samples per second from the deltas since the last call: 500 samples over 250
					// ms gives 2000. A zero interval gives an infinite or undefined double, which
					// Convert.ToInt32 rejects. In this checked block, 1000*num2 overflows for very
					// large deltas. Both exceptions land in the empty catch.
					int num3 = Convert.ToInt32((double)(1000 * num2) / (double)num);
					if (num3 > 0 && !((double)num < 0.5))
					{
						BayesGlobals.GetLabelTool("GetIterationsPerSecond").SharedProps.Visible = true;
						BayesGlobals.GetLabelTool("RootMSE").SharedProps.Visible = true;
						// The RootMSC label is shown only while the Hamiltonian sampler is
						// selected.
						BayesGlobals.GetLabelTool("RootMSC").SharedProps.Visible = SamplerSelection.CurrentSampler() == AnalysisOptions.SamplerKind.HamiltonianR;
						UltraToolbar bottomToolbar = c5ec2c1bf6469e0fd2774c65ae0a90dfd;
						int arg = num3;
						SetTagIt2(bottomToolbar.Tools["GetIterationsPerSecond"], arg.ToString());
						// Left empty when both term counts are zero, otherwise shown in short
						// scientific form such as "1.23e-04".
						right = ((BayesGlobals.lRootMSETerms1 + BayesGlobals.lRootMSETerms2 == 0L) ? "" : BayesGlobals.RootMSE().ToString("0.##e-00"));
						SetTagIt2(c5ec2c1bf6469e0fd2774c65ae0a90dfd.Tools["RootMSE"], right);
						right = ((BayesGlobals.iRootMSCTerms1 + BayesGlobals.iRootMSCTerms2 == 0) ? "" : BayesGlobals.RootMSC().ToString("0.##e-00"));
						SetTagIt2(c5ec2c1bf6469e0fd2774c65ae0a90dfd.Tools["RootMSC"], right);
						MarkovChains.UpdateUIWhileProcessing();
						shown = true;
					}
				}
			}
			catch
			{
			}
			// Any failure or non-positive rate ends here, blanking all three captions.
			if (!shown)
			{
				SetTagIt2(c5ec2c1bf6469e0fd2774c65ae0a90dfd.Tools["GetIterationsPerSecond"], "");
				SetTagIt2(c5ec2c1bf6469e0fd2774c65ae0a90dfd.Tools["RootMSE"], "");
				SetTagIt2(c5ec2c1bf6469e0fd2774c65ae0a90dfd.Tools["RootMSC"], "");
			}
		}

		internal bool UpdateProgressText()
		{
			checked
			{
				bool result = default(bool);
				result = false;
				BayesGlobals.MainForm.ShowPanel1Time();
				// Stores the sample shown in this update.
				BayesGlobals.iLastProgressSample = BayesGlobals.iCurrentResultsSample;
				if (BayesGlobals.iLastProgressSample == 0)
				{
					ShowFullBarTitle(c8868390326c81993d1111721789391f9, ConvertTimeToString(0, 0));
				}
				else
				{
					// Input is yielded only once sampling has produced a sample. Its result
					// becomes this method's return value, which stays false otherwise.
					result = YieldToUserInput();
					ShowFullBarTitleTime(c8868390326c81993d1111721789391f9, BayesGlobals.Options.BurnIn, BayesGlobals.iLastProgressSample);
				}
				// Garbage collection and the plot refresh run on every call, including the
				// zero-sample case.
				BayesGlobals.GCCollect();
				UpdateAuxiliaryDisplays();
				return result;
			}
		}

		internal void UpdateAuxiliaryDisplays()
		{
			RefreshPlots();
			if (AuxiliaryWindow.IsOpen())
			{
				AuxiliaryWindow.Instance.UpdateDisplay();
			}
		}

		internal void ResetConvergenceIndicators()
		{
			// Parameters are indexed from 1, so PB needs at least NumParameters+1 elements here.
			for (int i = 1; i <= BayesGlobals.NumParameters; i = checked(i + 1))
			{
				BayesGlobals.PB[i].ConvergenceStatistic = -1.0;
			}
			ShowUndecided();
			((ToolPropsBase)c7f6458dd7028bc23fa905bf2fc5f7d7c.SharedProps).Caption = "";
		}

		/// <summary>
		/// The same image goes to both the small and large appearance, so the tool looks the same
		/// at either size.
		/// </summary>
		private void ShowUndecided()
		{
			ToolAppearances appearancesSmall = ((ToolPropsBase)cdb2be371ccd01de6ee5a5f19c09aff7b.SharedProps).AppearancesSmall;
			appearancesSmall.Appearance.Image = PictureUndecided.Image;
			ToolAppearances appearancesLarge = ((ToolPropsBase)cdb2be371ccd01de6ee5a5f19c09aff7b.SharedProps).AppearancesLarge;
			appearancesLarge.Appearance.Image = PictureUndecided.Image;
		}

		/// <summary>
		/// The counterpart of ShowUndecided, setting both sizes to the happy picture.
		/// </summary>
		private void ShowHappy()
		{
			AppearanceBase appearanceSmall = ((ToolPropsBase)cdb2be371ccd01de6ee5a5f19c09aff7b.SharedProps).AppearancesSmall.Appearance;
			appearanceSmall.Image = PictureHappy.Image;
			ToolAppearances appearancesLarge = ((ToolPropsBase)cdb2be371ccd01de6ee5a5f19c09aff7b.SharedProps).AppearancesLarge;
			appearancesLarge.Appearance.Image = PictureHappy.Image;
		}
	}
}
