using C1.Win.C1FlexGrid;
using System;
using System.Diagnostics;

namespace Zenrara.NSBayes
{
    class CVSGridSuper
    {
        private C1FlexGrid vvss;
        private int NHeadingRows;

        /// <summary>
        /// This must be called after Init, because it styles column 1 of heading rows 1 through k.
        /// </summary>
        public void SetNHeadingRows(int k)
        {
            NHeadingRows = k;
            for (int i = 1; i <= NHeadingRows; i++)
            {
                vvss.SetCellStyle(i, 1, vvss.Styles["leftalign"]);
            }
        }

        public void Init(C1FlexGrid xvs)
        {
            vvss = xvs;
        }

        public void MakeFormat(string Before, string After)
        {
            // When there are no decimal places, the format is the integer part alone, with no
            // trailing point, so two places gives "0.00".
            string s1 = string.IsNullOrEmpty(After) ? Before
                : Before + "." + After;

            vvss.Styles.Normal.Format = s1;
        }

        public void UpdateDecimalPlaces()
        {
            SetDecimalPlacesToDefault();
            FitAllColumns();
        }

        private void SetDecimalPlacesToDefault()
        {
            MakeFormat("0", new string('0', PImputerMC.FrmPosterior.Persist.DecimalPlaces));
        }

        public void FitAllColumns()
        {
            try
            {
                // An exception from auto-sizing is only traced, so a failed resize leaves the grid
                // as it was rather than stopping the caller.
                vvss.AutoSizeCols();
            } catch (Exception)
            {
                Trace.WriteLine("Exception: FitAllColumns");
            }
        }

        public void AutoSizeRows()
        {
            try
            {
                vvss.AutoSizeRows();
            } catch (Exception)
            {
                Trace.WriteLine("Exception: FitAllColumns");
            }
        }

        /// <summary>
        /// Getting the proper fit for all cells doesn't work, because the headings above
        /// the statistics have different lengths than the statistics.  This is handled
        /// by making the headings invisible temporarily, and then putting them back later.
        /// </summary>
        public void FitColumns(int CC1, int CC2)
        {
            SetDecimalPlacesToDefault();

            CellRange cr;

            // Hide the headings so that the columns are fitted to the statistics:
            for (int r = 1; r <= NHeadingRows; r++)
            {
                // The heading rows must be hidden before AutoSizeCols is called and shown again
                // afterwards. Otherwise their widths, not the statistics, decide the column
                // widths.
                vvss.Rows[r].Visible = false;
            }
            try
            {
                vvss.AutoSizeCols(); // Note: is busted 
                                     // unless you make the headings invisible, 
                                     // as above.
            } catch (Exception)
            {
                Trace.WriteLine("exception: FitColumns");
            };

            for (int r = 1; r <= NHeadingRows; r++)
            {
                vvss.Rows[r].Visible = true;
            }

            // Columns CC1 through CC2 are right-aligned from row 1 to the last row, including the
            // heading rows. The next step then puts the heading cells in column 1 back to left
            // alignment.
            cr = vvss.GetCellRange(1, CC1, vvss.Rows.Count - 1, CC2);
            cr.Style = vvss.Styles["rightalign"];

            cr = vvss.GetCellRange(1, 1, NHeadingRows, 1);
            cr.Style = vvss.Styles["leftalign"];
        }
    }
}
