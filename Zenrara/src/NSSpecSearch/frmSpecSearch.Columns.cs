using System;
using System.Linq;
using System.Data;
using System.Windows.Forms;
using ClassLibrary1;
using C1.Win.C1FlexGrid;
using System.ComponentModel;

namespace Zenrara.NSSpecSearch
{
	public partial class FrmSpecSearch : System.Windows.Forms.Form, ClassLibrary1.Rr.IZenraraForm
	{

		//Listbox LongList or ShortList
		public void ShortOrLongList(int ShortList)
		{
			// The work runs only when the mode changes. Passing the current mode again leaves the
			// rows as they are.
			if (ShortList != shortListMode)
			{
				CRedrawSuppress TheSuspender = new CRedrawSuppress();
				shortListMode = ShortList;
				// Mode 0 is stored but shows no rows and does not touch the menu check.
				if (ShortList == 0)
				{
				}
				else if (ShortList == 1)
				{
					ShowShortList();
				}
				else
				{
					ShowLongList();
				}
				TheSuspender.Dispose();
			}
			if (ShortList != 0)
			{
				ModSpecSearch.StateButton("toolShortList").Checked = ShortList == 1;
			}
		}

		public void ShowLongList()
		{
			int i = 0;
			int j = 0;

			// All rows are shown and the last sort is repeated.
			j = checked(Grid1.Rows.Count - 1);
			while (j >= 1)
			{
				Grid1.Rows[j].Visible = true;
				j = checked(j - 1);
			}
			SortByColumn(LatestSortCol);
		}

		//' Shorten the longlist as follows:
		//'   (1) Re-sort, then by the number of model parameters.
		//'   (2) Leave only the first row for each number of parameters.
		//'   (3) Put back the rows that have been provisionally eliminated, if they were
		//'       actually closer than the differencing interval to the last behind them
		//'       that has been left, which immediately sorted ahead of them.
		public void ShowShortList()
		{
			CReformatter TheHelper = new CReformatter();

			int NumLines = 0;
			int RowNum = 0;
			int LastInSeries = 0;
			int[] ParamNumbers = null;

			NumLines = Grid1.Rows.Count;
			// With only the header row there are no models to list, so the plot charts are hidden
			// as well.
			if (NumLines < 2)
			{
				FrmPlot.DefInstance.chart1Scatter.Visible = false;
				FrmPlot.DefInstance.chart1BestFit.Visible = false;
				FrmPlot.DefInstance.chart1Scree.Visible = false;
				TheHelper.Dispose();
				return;
			}

			// Grid sorts are stable, so the sorts run from the least to the most significant key.
			// The rows end up grouped by parameter count, ordered by colSorting within each group
			// and by column 5 within equal colSorting values.
			SortByColumn(5);
			SortByColumn(colSorting);
			SortByColumn(3); //Number of parameters

			// Sized NumLines + 1 and indexed from 1, so row numbers map straight onto array slots.
			// Slot 0 is unused because row 0 is the header.
			ParamNumbers = new int[checked(NumLines + 1)];
			RowNum = 1;
			while (RowNum < NumLines)
			{
				ParamNumbers[RowNum] = Convert.ToInt32(Grid1[RowNum, ColIndex(EnumFitMeasure.colParams)]);
				RowNum = checked(RowNum + 1);
			}

			//Make all rows invisible
			RowNum = checked(NumLines - 1);
			while (RowNum >= 1)
			{
				Grid1.Rows[RowNum].Visible = false;
				RowNum = checked(RowNum - 1);
			}

			//Make rows visible in which the number of parameters differs from the row above,
			//and the rows following them whose CMIN is within 0.001 of theirs.

			RowNum = checked(NumLines - 1);
			// Walk upward from the last row so each row is compared with the row above it. A row
			// that starts a new parameter count is the first, and best, of its group after the
			// sorts above. Row 1 has no row above, so the loop stops at 2 and row 1 is shown
			// separately below.
			while (RowNum >= 2)
			{
				if (ParamNumbers[RowNum] != ParamNumbers[checked(RowNum - 1)])
				{
					Grid1.Rows[RowNum].Visible = true;
					if (!string.IsNullOrWhiteSpace(Convert.ToString(Grid1[RowNum, ColIndex(EnumFitMeasure.colCMin)])))
					{
						// Reveal the rows that directly follow a group leader while their CMIN
						// stays within 0.001 of the leader's. For example, a leader with CMIN
						// 12.3400 keeps a following row with CMIN 12.3405, and the scan stops at
						// the first row that differs by 0.001 or more. This can cross into the
						// next parameter group if CMIN values happen to match.
						LastInSeries = checked(RowNum + 1);
						while (LastInSeries < NumLines)
						{
							if (Math.Abs(Convert.ToDouble(Grid1[LastInSeries, ColIndex(EnumFitMeasure.colCMin)]) - Convert.ToDouble(Grid1[RowNum, ColIndex(EnumFitMeasure.colCMin)])) < 0.001)
							{
								Grid1.Rows[LastInSeries].Visible = true;
							}
							else
							{
								break;
							}
							LastInSeries = checked(LastInSeries + 1);
						}
					}
				}
				RowNum = checked(RowNum - 1);
			}

			Grid1.Rows[1].Visible = true; //the best one
			TheHelper.Dispose();
		}

		//Re-set according to the Model Specification
		public void MakeSortingColumn()
		{
			CRedrawSuppress TheSuspender = new CRedrawSuppress();
			CReformatter TheHelper = new CReformatter();

			int i = 0;
			int j = 0;
			int NumLines = 0;
			string S = null;

			//Number of data rows (header row which says sorting column not included)
			NumLines = checked(Grid1.Rows.Count - 1);
			if (NumLines < 1)
			{
				TheHelper.Dispose();
				TheSuspender.Dispose();
				return;
			}
			j = 1;
			while (j <= NumLines)
			{
				S = Grid1[j, ColIndex(EnumFitMeasure.colNote)] != null
					? Convert.ToString(Grid1[j, ColIndex(EnumFitMeasure.colNote)])
					: "";
				// Blank notes and the iteration-limit, unidentified and minimization-failed notes are
				// copied unchanged. Only the inadmissible and unstable notes are cleared or reduced,
				// depending on the two ignore options. colSorting sorts ascending after
				// the primary key, so a cleared note moves the row ahead of rows that still carry
				// a note.
				if (!string.IsNullOrEmpty(S))
				{
					if (!string.Equals(S, BranchBound.S_ITERATIONLIMIT, StringComparison.OrdinalIgnoreCase))
					{
						if (!string.Equals(S, BranchBound.S_UNIDENTIFIED, StringComparison.OrdinalIgnoreCase))
						{
							if (!string.Equals(S, BranchBound.S_MINIMIZATIONFAILED, StringComparison.OrdinalIgnoreCase))
							{
								if (string.Equals(S, BranchBound.S_INADMISSIBLE, StringComparison.OrdinalIgnoreCase)
									 && ModSpecSearch.DefaultIgnoreAdmiss == CheckState.Checked)
								{
									S = "";
								}
								else if (string.Equals(S, BranchBound.S_UNSTABLE, StringComparison.OrdinalIgnoreCase)
									 && ModSpecSearch.DefaultIgnoreStable == CheckState.Checked)
								{
									S = "";
								}
								else if (string.Equals(S, BranchBound.S_INADMISSIBLE + " " + BranchBound.S_UNSTABLE, StringComparison.OrdinalIgnoreCase))
								{
									if (ModSpecSearch.DefaultIgnoreAdmiss == CheckState.Checked
										 && ModSpecSearch.DefaultIgnoreStable == CheckState.Checked)
									{
										S = "";
									}
									else if (ModSpecSearch.DefaultIgnoreAdmiss == CheckState.Checked)
									{
										// With inadmissibility ignored, only the unstable part of
										// the combined note remains.
										S = BranchBound.S_UNSTABLE;
									}
									else if (ModSpecSearch.DefaultIgnoreStable == CheckState.Checked)
									{
										// With instability ignored, only the inadmissible part
										// remains.
										S = BranchBound.S_INADMISSIBLE;
									}
								}
							}
						}
					}
				}
				Grid1[j, colSorting] = S;
				j = checked(j + 1);
			}

			//Recalculate the Differences in AIC/BIC/BCC
			i = LatestSortCol;
			RecalculateRawAIC();
			HighlightBestRawAIC();
			RescaleAIC();

			// -1 means no column has been sorted yet, so sorting falls back to column 1.
			if (i == -1)
			{
				i = 1;
			}
			SortByColumn(i);
			LabelAICColumns();
			CheckForBestOnly();
			TheHelper.Dispose();
			TheSuspender.Dispose();
		}

		//Sort on current column
		//Use current rows and columns.
		public void SortByColumn(int col)
		{
			int v = 0;

			if (col < 0)
			{
				return;
			}

			v = checked(Grid1.Rows.Count - 1);
			if (v < 1)
			{
				return;
			}

			CRedrawSuppress TheSuspender = new CRedrawSuppress();

			// Columns 8, 7 and 9 follow the within-subject option: options 2 and 3 sort them
			// descending. Column 11 always sorts descending. Any other column not listed sorts
			// ascending only when its header equals the best-fit label. Apart from columns 1, 2,
			// 12, colSorting, 3 and 4, a stable sort on colSorting follows, so colSorting becomes
			// the primary key and the chosen column orders rows within it.
			if (col == 12 || col == colSorting || col == 1 || col == 2)
			{
				Grid1.Sort(SortFlags.Ascending, col);
			}
			else if (col == 8 || col == 7 || col == 9)
			{
				if (ModSpecSearch.EffectiveOptionAIC() == ModSpecSearch.OPTIONAIC_WEIGHTSUM
					 || ModSpecSearch.EffectiveOptionAIC() == ModSpecSearch.OPTIONAIC_WEIGHTMAX)
				{
					Grid1.Sort(SortFlags.Descending, col);
				}
				else
				{
					Grid1.Sort(SortFlags.Ascending, col);
				}
				Grid1.Sort(SortFlags.Ascending, colSorting);
			}
			else if (col == 5 || col == 6 || col == 10)
			{
				Grid1.Sort(SortFlags.Ascending, col);
				Grid1.Sort(SortFlags.Ascending, colSorting);
			}
			else if (col == 11)
			{
				Grid1.Sort(SortFlags.Descending, col);
				Grid1.Sort(SortFlags.Ascending, colSorting);
			}
			else if (col == 4 || col == 3)
			{
				// Columns 3 and 4 both sort by the parameter count.
				Grid1.Sort(SortFlags.Ascending, Convert.ToInt32(EnumFitMeasure.colParams));
			}
			else
			{
				if (Convert.ToString(Grid1[0, col]) == ModSpecSearch.NAME_RMSEA)
				{
					Grid1.Sort(SortFlags.Ascending, col);
				}
				else
				{
					Grid1.Sort(SortFlags.Descending, col);
				}
				Grid1.Sort(SortFlags.Ascending, colSorting);
			}
			Grid1.TopRow = 1;
			Grid1.Select(0, 0);
			ColumnLabelBold(col);
			Grid1.Refresh();
			TheSuspender.Dispose();
		}

		public void ColumnLabelBold(int col)
		{
			// This must be set before LabelColumns runs, because MakePicture reads it to pick
			// which header is bold.
			LatestSortCol = col;
			LabelColumns(); //Make the column name (in row 0) appear bold
		}

		private void ResizeArrays()
		{
			// The grid has 14 columns. Column 0 and the sorting column 13 are hidden.
			bestAIC = new double[14];
			Grid1.Cols.Count = 14;
			Grid1.Cols[0].Visible = false;
			colSorting = 13;
			Grid1.Cols[colSorting].Visible = false;
		}

		private void SetupTheGrid()
		{
			LabelColumns();
			ShowColumns();
			Grid1.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
			Grid1.Styles.Normal.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Flat;
			Grid1.Styles.Normal.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Both;
		}

		public void LabelAICColumns()
		{
			CReformatter TheHelper = new CReformatter();

			string s = ModSpecSearch.AICSubscript();

			ModSpecSearch.ColumnInfo[7].NameY = s;
			ModSpecSearch.ColumnInfo[8].NameY = s;
			ModSpecSearch.ColumnInfo[9].NameY = s;
			MakePicture(ColIndex(EnumFitMeasure.colAIC));
			MakePicture(ColIndex(EnumFitMeasure.colBCC));
			MakePicture(ColIndex(EnumFitMeasure.colBIC));
			TheHelper.Dispose();
		}

		public void MakePicture(int col)
		{
			//Make the picture that appears within cell(0, col).
			//In cell (0, col), concatenate MyArray(col).Label 
			//and MyArray(col).Suffix.

			//If this is the column by which the longlist is sorted, 
			//then make the label bold.

			bool Bold= false;
			string s = null;
			string S = null;

			s = ModSpecSearch.ColumnInfo[col].NameX;
			S = ModSpecSearch.ColumnInfo[col].NameY;

			Bold = col == LatestSortCol;

			if (!string.IsNullOrEmpty(S))
			{
				// "<br>" places the suffix on a second line of the header cell.
				Grid1[0, col] = s + "<br>" + S;
			}
			else
			{
				Grid1[0, col] = s;
			}

			if (Bold)
			{
				Grid1.SetCellStyle(0, col, Grid1.Styles["Header"]);
			}
		}

		public void LabelColumns()
		{
			// Reset every header to the Fixed style first, so only the current sort column ends up
			// bold.
			Grid1.GetCellRange(0, 1, 0, checked(Grid1.Cols.Count - 1)).Style = Grid1.Styles["Fixed"];

            MakePicture(ColIndex(EnumFitMeasure.colModel));
            MakePicture(ColIndex(EnumFitMeasure.colModelName));
            MakePicture(ColIndex(EnumFitMeasure.colParams));
            MakePicture(ColIndex(EnumFitMeasure.colCMin));
            MakePicture(ColIndex(EnumFitMeasure.colDF));
            MakePicture(ColIndex(EnumFitMeasure.colP));
			LabelAICColumns();
            MakePicture(ColIndex(EnumFitMeasure.colDifference));
            MakePicture(ColIndex(EnumFitMeasure.colRatio));
            MakePicture(ColIndex(EnumFitMeasure.colNote));
			int j = 0;
			// Extra columns from 13 onward, including colSorting, are labelled by position.
			j = 13;
			while (j < Grid1.Cols.Count)
			{
				MakePicture(j);
				j = checked(j + 1);
			}
		}

		internal int ColIndex(EnumFitMeasure col)
		{
			int i = (int)col;
			return i;
		}

		public void ShowColumns()
		{
			short i = 0;

			// Columns 0 and 13 are skipped because they stay hidden.
			for (i = 1; i < 13; i++)
				Grid1.Cols[i].Visible = CConfigSpecSearch.ConfigSpecSearch.ColumnVisibility[i - 1];
			ModSpecSearch.HideModelNameWhenOneGroup();
		}

	}
}
