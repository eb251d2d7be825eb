using System;

using System.ComponentModel;
using System.Drawing;

using System.Windows.Forms;

using Microsoft.VisualBasic;

using Infragistics.Win.UltraWinToolbars;

using ClassLibrary1;

using static System.Math;
using static System.String;

namespace Zenrara.NSSpecSearch
{
	public partial class frmSpecSearch : Form, Rr.IZenraraForm
	{
		private void frmSpecSearch_FormClosing(object sender, CancelEventArgs e)
		{
			try
			{
				// Closing is refused while a search is running.
				if (DoingSearch)
				{
					e.Cancel = true;
				}
				else if (Is_AskToSave_CheckToCancel())
				{
					e.Cancel = true;
				}
				else
				{
					// Grid font and colours are stored only when the close actually goes ahead.
					settings.SaveSetting_Renamed("SpecificationSearch", "GridFont", FontToString(Grid1.Font));

					Color foreColor = Grid1.ForeColor;
					settings.SaveSetting_Renamed("SpecificationSearch", "GridForeColor", foreColor.ToArgb().ToString());

					foreColor = Grid1.BackColor;
					settings.SaveSetting_Renamed("SpecificationSearch", "GridBackColor", foreColor.ToArgb().ToString());
					Rr.LastOpenForm.Dispose();
					e.Cancel = false;
				}
			}
			catch
			{
			}
		}
		private void AddButton(string ToolToRepair, string BitWid)
		{
			UltraToolbarsManager Bar = UBar1;

			ToolBase button = Bar.Tools[ToolToRepair];
			Bar.Tools[ToolToRepair].SharedProps.Caption = Rr.Xr(BitWid);
			// The tag is the text before the first underscore, so every button here gets "Nonlin."
			// as its tag. The caption is looked up with the full key, e.g. "Nonlin._200_4".
			Bar.Tools[ToolToRepair].SharedProps.Tag = BitWid.Split('_')[0];
		}
		private void AddTheButtons()
		{
			AddButton("ADD_LIN", "Nonlin._1");
			AddButton("ADD_SQR", "Nonlin._2");
			AddButton("ADD_CUBE", "Nonlin._3");
			AddButton("ADD_4TH_POWER", "Nonlin._4");
			AddButton("ADD_5TH_POWER", "Nonlin._5");
			AddButton("ADD_6TH_POWER", "Nonlin._6");
			AddButton("ADD_7TH_POWER", "Nonlin._7");
			AddButton("ADD_8TH_POWER", "Nonlin._8");
			AddButton("ADD_9TH_POWER", "Nonlin._9");
			AddButton("ADD_SINE", "Nonlin._21");
			AddButton("ADD_COSINE", "Nonlin._22");
			AddButton("ADD_H3", "Nonlin._23");
			AddButton("ADD_H4", "Nonlin._24");
			AddButton("ADD_H5", "Nonlin._25");
			AddButton("ADD_H6", "Nonlin._26");
			AddButton("ADD_H7", "Nonlin._27");
			AddButton("ADD_H8", "Nonlin._28");
			AddButton("ADD_H9", "Nonlin._29");
			AddButton("ADD_H10", "Nonlin._30");
			AddButton("ADD_EXP", "Nonlin._11");
			AddButton("ADD_EXP2", "Nonlin._12");
			AddButton("ADD_EXP3", "Nonlin._13");
			AddButton("ADD_SQRT", "Nonlin._31");
			AddButton("ADD_LEXISDIV", "Nonlin._32");
			AddButton("ADD_LOCALIZE", "Nonlin._200_4");
			AddButton("ADD_LOCALIZE6", "Nonlin._200_6");
		}


		public void FitMeasuresInit()
		{
			// Slot 0 is left empty so that each enum value cast to int indexes its own entry.
			// Entries 1..13 must cover every column passed to MakeFitChoice, or the lookup fails.
			AV = new AV_66[14];
			int i = 0;
			for (i = 1; i <= 13; i++)
			{
				AV[i] = new AV_66();
			}

			MakeFitChoice(ModelSpecificOrStandard.colModel, Rr.Xr("Model"), Rr.Xr("SCALED ERROR"), 11500);
			MakeFitChoice(ModelSpecificOrStandard.colParams, Rr.Xr("Parameters"), Rr.Xr("SECONDS"), 11502);
			MakeFitChoice(ModelSpecificOrStandard.colDF, Rr.Xr("DF Remaining"), Rr.Xr("Params"), 11504);
			MakeFitChoice(ModelSpecificOrStandard.colGofit, "G" + Rr.Xr("ofit"), "G" + Options.xr("ofit"), 11506);
			MakeFitChoice(ModelSpecificOrStandard.colAIC, Zenrara.Measure.Model.AIC_S.Name, "AIC", 11508);
			MakeFitChoice(ModelSpecificOrStandard.colBIC, "BIC", "BIC", 11510);
			MakeFitChoice(ModelSpecificOrStandard.colAIC_C, "AIC_C", "AIC_C", 11512);
			// H_QIC and Hidden Layers start hidden until the user's saved choice says otherwise.
			MakeFitChoice(ModelSpecificOrStandard.colH_QIC, "H_QIC", "H_QIC", 11516, false);
			MakeFitChoice(ModelSpecificOrStandard.colChaosIndex, "Chaos Index", "Chaos Index", 11520);
			MakeFitChoice(ModelSpecificOrStandard.colCPUSeconds, "CPU (secs)", "Seconds", 11524);
			MakeFitChoice(ModelSpecificOrStandard.colIterations, "Iterations", "Iterations", 11526);
			MakeFitChoice(ModelSpecificOrStandard.colIterating, "Iterating", "Iterating", 11528);
			MakeFitChoice(ModelSpecificOrStandard.colHiddenLayers, "Hidden Layers", "Hidden Layers", 11529, false);

			Options.List1.Items.Clear();

			// List item k shows AV[k + 1], so list order follows the column index order.
			for (i = 1; i <= 13; i++)
			{
				Options.List1.Items.Add(AV[i].ListCaption);
			}
			Options.List1.SelectedIndex = 0;
		}

		internal void MakeFitChoice(ModelSpecificOrStandard ColModelStandard, string GridColCaption, string ListCaption, int helpID, bool bVisible = true)
		{
			// The saved key is "VisibleFits" plus the enum member's name, so renaming a member
			// drops its saved visibility. bVisible applies only when nothing has been saved.
			AV[(int)ColModelStandard].Visible = settings.GetSettingB("SpecificationSearch", "VisibleFits" + ColModelStandard.ToString(), bVisible);
			AV[(int)ColModelStandard].GridCaption = GridColCaption;

			AV[(int)ColModelStandard].ListCaption = ListCaption;
			AV[(int)ColModelStandard].HelpID_App = helpID;
			VMS[(int)ColModelStandard].GridCaption = GridColCaption;
			VMS[(int)ColModelStandard].HelpID_App = helpID;
		}
		private bool Is_AskToSave_CheckToCancel()
		{
			bool bCancelIt = false;
			bCancelIt = false;
			// When the engine holds error messages, the form closes without offering to save.
			if (!IsNullOrWhiteSpace(SpecSearchEngine.ErrorMessages)  )
			{
				return bCancelIt;
			}

			MsgBoxResult response = default(MsgBoxResult);
			bool bIsChanged = false;
			// Row 0 is the header row (ListInit leaves Count at 1), so more than one row means at
			// least one result exists.
			if (Rr.LastOpenForm.ResultsAreChangedOrInvalid() && Grid1.Rows.Count > 1)
			{
				switch (DefInstance.AskSaveOrNot_YesNo_or_Cancel)
				{
					case AskSave_YesNo_Cancel.modePromptToSave:
						response = Rr.XrMsgBox("Save current results changes first?",
							MsgBoxStyle.OkCancel | MsgBoxStyle.AbortRetryIgnore | MsgBoxStyle.SystemModal);
						break;
					case AskSave_YesNo_Cancel.modePromptToSave_promptYes:
						response = MsgBoxResult.Yes;
						break;
					case AskSave_YesNo_Cancel.modePromptToSave_promptNo:
						response = MsgBoxResult.No;
						break;
				}

				if (response == MsgBoxResult.Yes)
				{
					// The form drops TopMost and hides so the save dialog is not covered. TopMost
					// is then restored from the option checkbox rather than from its earlier
					// value.
					TopMost = false;
					Hide();
					ShowOrHideAll(true);
					if (DefInstance.AskSaveOrNot_YesNo_or_Cancel == AskSave_YesNo_Cancel.modePromptToSave_promptYes)
					{
						// In the auto-yes mode the results are saved under their current file
						// name.
						bIsChanged = Pd.FileSaveAs(DefInstance.CurrentResultsFileIsWhat);
					}
					else
					{
						bIsChanged = Pd.FileSaveAs();
					}
					Show();
					TopMost = Options.cmbTopmost.CheckState == CheckState.Checked;

					if (bIsChanged)
					{
						// A completed save keeps the form open, so a further close is needed.
						bCancelIt = true; // so the user has to click again on the X to leave. Else they already have saved the file.
					}
				}
				else if (response == MsgBoxResult.Cancel)
				{
					// Cancel keeps the form open. Any other response closes it without saving.
					bCancelIt = true;

				}
			}

			return bCancelIt;
		}
		public void ListInit()
		{
			Grid1.Rows.Count = 1;
			ColumnLabelBold(-1);
		}


		public void SetDecimalPlacesToDefault(int C1, int C2)
		{
			MakeFormat(C1, C2, "#,##0.", new string('0', DecimalPlaces));
			// Model, Params and DF are whole-number columns, and these lines override any decimal
			// format MakeFormat gave them within C1..C2.
			Grid1.Cols[Convert.ToInt32(ModelSpecificOrStandard.colModel)].Format = "#,##0.".ToString();
			Grid1.Cols[Convert.ToInt32(ModelSpecificOrStandard.colParams)].Format = "#,##0.".ToString();
			Grid1.Cols[Convert.ToInt32(ModelSpecificOrStandard.colDF)].Format = "#,##0.".ToString();
		}

		public void MakeFormat(int C1, int C2, string Before, string After = "")
		{
			int i = 0;
			string format = null;
			// With no After text, Before is used as the whole format.
			if (string.IsNullOrEmpty(After))
			{
				format = Before;
			}
			else
			{
				string empty = Before;
				format = empty + "." + After;
			}

			// The range is inclusive. When C2 < C1, no column is changed.
			for (i = C1; i <= C2; i = checked(i + 1))
			{
				Grid1.Cols[i].Format = format;
			}
		}

		public void CheckForBestOnly()
		{
			StateButtonTool buttonTool = GetBarTool("VIEW_BEST_ONLY");
			if (buttonTool.Checked)
			{
				ShortOrLongList(1);
			}
			else
			{
				ShortOrLongList(2);
			}
		}
	}
}
