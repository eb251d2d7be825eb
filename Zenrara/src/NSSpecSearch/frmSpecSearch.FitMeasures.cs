/*
 * Controls the spec-search window's closing, its table of fit-measure columns, grid number formats
 * and the short/long list choice. A close is refused while a search runs or when the save prompt
 * asks to stay. Otherwise the grid's font and colours are written to the configuration and the
 * search object is disposed. FitMeasuresInit fills ModSpecSearch.FitMeasures and ColumnInfo with
 * captions and help IDs and lists the long captions in the options dialog.
 */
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
	public partial class FrmSpecSearch : Form, Rr.IZenraraForm
	{
		private void frmSpecSearch_FormClosing(object sender, CancelEventArgs e)
		{
			try
			{
				// A running search blocks closing outright, before any save prompt.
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
					// Settings are saved only on the path where the close goes ahead, so a
					// cancelled close writes nothing.
					CConfigSpecSearch.ConfigSpecSearch.Font = FontToString(Grid1.Font);

					Color foreColor = Grid1.ForeColor;
					CConfigSpecSearch.ConfigSpecSearch.ForeColor = foreColor.ToArgb();

					foreColor = Grid1.BackColor;
					CConfigSpecSearch.ConfigSpecSearch.BackColor = foreColor.ToArgb();
					CConfigSpecSearch.ConfigSpecSearch.WriteConfiguration();
					ModSpecSearch.SpecSearch.Dispose();
					e.Cancel = false;
				}
			}
			catch
			{
			}
		}
		public void FitMeasuresInit()
		{
			// Fourteen slots are allocated but only indexes 1 to 13 are filled, so index 0 stays
			// null and each enum value used below must fall in 1 to 13.
			ModSpecSearch.FitMeasures = new CFitMeasure[14];
			int i = 0;
			for (i = 1; i <= 13; i++)
			{
				ModSpecSearch.FitMeasures[i] = new CFitMeasure();
			}

			MakeFitChoice(EnumFitMeasure.colModel, Rr.Xr("Model"), Rr.Xr("Model number"), 11500);
			MakeFitChoice(EnumFitMeasure.colModelName, Rr.Xr("Name"), Rr.Xr("Model name"), 11502);
			MakeFitChoice(EnumFitMeasure.colParams, Rr.Xr("Params"), Rr.Xr("Params"), 11504);
			MakeFitChoice(EnumFitMeasure.colDF, "df", "df", 11506);
			MakeFitChoice(EnumFitMeasure.colCMin, "C", "C", 11508);
			MakeFitChoice(EnumFitMeasure.colDifference, "C - df", "C - df", 11510);
			MakeFitChoice(EnumFitMeasure.colAIC, "AIC", "AIC", 11512);
			MakeFitChoice(EnumFitMeasure.colBCC, "BCC", "BCC", 11516);
			MakeFitChoice(EnumFitMeasure.colBIC, "BIC", "BIC", 11520);
			MakeFitChoice(EnumFitMeasure.colRatio, "C / df", "C / df", 11524);
			MakeFitChoice(EnumFitMeasure.colP, "p", "p", 11526);
			MakeFitChoice(EnumFitMeasure.colNote, Rr.Xr("Notes"), Rr.Xr("Notes"), 11528);
			MakeFitChoice(EnumFitMeasure.colDerived, "", Rr.Xr("Derived fit indices"), 11529);

			// Clearing first keeps a repeated call from adding the thirteen captions twice.
			FrmOptions.DefInstance.List1.Items.Clear();

			// List item k shows entry k + 1, so list order follows the column index order.
			for (i = 1; i <= 13; i++)
			{
				FrmOptions.DefInstance.List1.Items.Add(ModSpecSearch.FitMeasures[i].LongName);
			}
			// Index 0 is valid because thirteen items were just added.
			FrmOptions.DefInstance.List1.SelectedIndex = 0;
		}

		internal void MakeFitChoice(EnumFitMeasure ColModelStandard, string GridColCaption, string ListCaption, int helpID)
		{
			// The enum value cast to int is the array index, so ColumnInfo must already hold an
			// entry at the same index.
			ModSpecSearch.FitMeasures[(int)ColModelStandard].ShortName = GridColCaption;
			ModSpecSearch.FitMeasures[(int)ColModelStandard].LongName = ListCaption;
			ModSpecSearch.FitMeasures[(int)ColModelStandard].HelpID = helpID;
			ModSpecSearch.ColumnInfo[(int)ColModelStandard].NameX = GridColCaption;
			ModSpecSearch.ColumnInfo[(int)ColModelStandard].HelpID = helpID;
		}
		private bool Is_AskToSave_CheckToCancel()
		{
			bool bCancelIt = false;
			bCancelIt = false;
			MsgBoxResult response = default(MsgBoxResult);
			bool bIsChanged = false;
			// Only grids with rows beyond the first are checked, so after ListInit sets the count
			// to 1 the close is never held up.
			if (ModSpecSearch.SpecSearch.ResultsAreChangedOrInvalid() && Grid1.Rows.Count > 1)
			{
				// Any other HowClosed value leaves response at its default, which matches neither
				// Yes nor Cancel, so the close goes ahead.
				switch (DefInstance.HowClosed)
				{
					case HowClosedEnum.PromptToSave:
						response = Rr.XrMsgBox("Save current results changes first?",
							MsgBoxStyle.OkCancel | MsgBoxStyle.AbortRetryIgnore | MsgBoxStyle.SystemModal);
						break;
					case HowClosedEnum.ProgrammaticallyWithSave:
						response = MsgBoxResult.Yes;
						break;
					case HowClosedEnum.ProgramaticallyWithoutSave:
						response = MsgBoxResult.No;
						break;
				}

				if (response == MsgBoxResult.Yes)
				{
					// TopMost is dropped and the form hidden while the save runs, then restored
					// from the configuration afterwards.
					TopMost = false;
					Hide();
					ShowOrHideAll(true);
					if (DefInstance.HowClosed == HowClosedEnum.ProgrammaticallyWithSave)
					{
						bIsChanged = Pd.FileSaveAs(DefInstance.FileNameForSaveAs);
					}
					else
					{
						bIsChanged = Pd.FileSaveAs();
					}
					Show();
					TopMost = CConfigSpecSearch.ConfigSpecSearch.KeepOnTop;

					if (bIsChanged)
					{
						bCancelIt = true; // so the user has to click again on the X to leave. Else they already have saved the file.
					}
				}
				else if (response == MsgBoxResult.Cancel)
				{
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
			// With DecimalPlaces of 0 the new string is empty, so MakeFormat applies Before alone.
			MakeFormat(C1, C2, "#,##0.", new string('0', CConfigSpecSearch.ConfigSpecSearch.DecimalPlaces));
			// These run after MakeFormat so the model, params and df columns end up with this
			// format even when they lie inside C1 to C2.
			Grid1.Cols[Convert.ToInt32(EnumFitMeasure.colModel)].Format = "#,##0.".ToString();
			Grid1.Cols[Convert.ToInt32(EnumFitMeasure.colParams)].Format = "#,##0.".ToString();
			Grid1.Cols[Convert.ToInt32(EnumFitMeasure.colDF)].Format = "#,##0.".ToString();
		}

		public void MakeFormat(int C1, int C2, string Before, string After = "")
		{
			int i = 0;
			string format = null;
			if (string.IsNullOrEmpty(After))
			{
				format = Before;
			}
			else
			{
				string empty = Before;
				format = empty + "." + After;
			}

			// The range is inclusive; if C1 is greater than C2 no column is changed.
			for (i = C1; i <= C2; i = checked(i + 1))
			{
				Grid1.Cols[i].Format = format;
			}
		}

		public void CheckForBestOnly()
		{
			StateButtonTool buttonTool = ModSpecSearch.StateButton("toolShortList");
			// A checked toolbar button selects mode 1, otherwise mode 2.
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
