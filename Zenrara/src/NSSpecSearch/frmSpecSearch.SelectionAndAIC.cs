/*
 * Handles the spec-search results grid: fonts and focus, opening a model's path diagram from a
 * grid row, and highlighting and rescaling the AIC-type fit columns. A double-click maps the
 * clicked row to a model code, selects that row, and trims the path diagram to the optional
 * parameters that model includes. HighlightBestRawAIC stores each column's best raw value in
 * bestAIC. RescaleAIC then turns those columns into differences from that best value, or into
 * normalised weights, so the highlighting has to run before the rescaling.
 */
using C1.Win.C1FlexGrid;
using Infragistics.Win.UltraWinToolbars;
using Microsoft.VisualBasic;
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Zenrara.NSSpecSearch
{
    public partial class FrmSpecSearch
    {

        /// <summary>
        /// Each step has its own empty catch, so a failure to send the form back still lets the
        /// grid try to take focus.
        /// </summary>
        public void RestoreFocus()
        {
            try
            {
                this.SendToBack();
            }
            catch
            {
            }
            try
            {
                this.Grid1.Focus();
            }
            catch
            {
            }
        }

        public void ChangeFonts()
        {
            // The dialog opens on the current grid font, and the grid takes whatever font the
            // dialog holds once it closes; the column widths and the label picture then follow the
            // new size.
            DefInstance.gridFontDialog.Font = this.Grid1.Font;
            DialogResult ans = DefInstance.gridFontDialog.ShowDialog();
            Grid1.Font = DefInstance.gridFontDialog.Font;

            Grid1.AutoSizeCols();
            UpdateLabelFont();

        }

        private void UpdateLabelFont()
        {

            try
            {
                // Grid redraw is suppressed while the labels are rebuilt and released by the
                // Dispose call at the end of the try block.
                var unSer = new CRedrawSuppress();
                var rowCount = Grid1.Rows.Count - 1;
                var colCount = Grid1.Cols.Count - 1;
                var ff1 = Picture1.Font;
                var ff = ff1;
                // The picture box takes the grid's font name and point size but keeps its own
                // bold, italic, strikeout, underline and character set before the column labels
                // are redrawn.
                Picture1.Font = new Font(this.Grid1.Font.Name, this.Grid1.Font.SizeInPoints, ClassLibrary1.Su.GetFontStyle(ff.Bold, ff.Italic, ff.Strikeout, ff.Underline), GraphicsUnit.Point, ff.GdiCharSet);
                LabelColumns();
                unSer.Dispose();
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        private void Grid1_CellDoubleClick(object sender, EventArgs e)
        {
            try
            {
                HandleGridCellDoubleClick();
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }

        }

        private void Grid1_KeyPress(object sender, KeyPressEventArgs e)
        {

        }

        private void HandleGridCellDoubleClick()
        {

            // Double-clicks are ignored while a search is running. Row 0 is the header row, so
            // only data rows open a diagram.
            if (DoingSearch)
            {
            }
            else if (Grid1.Row > 0 && Grid1.Row < Grid1.Rows.Count)
                ShowTrimmedModel1(TrickyModelIndex(Grid1.Row));
        }

        public void ShowTrimmedModel1(int ModelCode)
        {
            ShowTrimmedModel0(ModelCode);
        }

        private void SelectModel(int ModelCode)
        {
            int nr = 0;

            string key;
            // Model code 0 is matched by the saturated-model name, and any other code by its
            // decimal text, against the model column.
            if (ModelCode == 0)
                key = ModSpecSearch.NAME_SATURATED;
            else
                key = ModelCode.ToString();

            // The first matching row becomes the current row. If no row matches, the current row
            // is left unchanged.
            for (nr = 0; nr < Grid1.Rows.Count; nr++)
            {
                if (System.Convert.ToString(Grid1[nr, (int)EnumFitMeasure.colModel] != null ? Grid1[nr, (int)EnumFitMeasure.colModel] : null) == key)
                {
                    Grid1.Row = nr;
                    break;
                }
            }
        }

        public void ShowTrimmedModel0(int ModelCode)
        {
            bool[] mask = default;
            SelectModel(ModelCode);
            // Codes below 1 have no stored subset, so only a system-modal message naming the model
            // is shown and the diagram is left untouched.
            if (ModelCode < 1)
            {
                string x = ClassLibrary1.Rr.XrMacro("11531_The path diagram for the %1 model can't be displayed.", ModSpecSearch.MacroIDFromTrickyModelIndex(ModelCode));
                var ans = Interaction.MsgBox(x, Constants.vbSystemModal);
            }
            else
            {
                // The model's packed subset becomes a boolean mask with one entry per optional
                // parameter, which the loop below reads from index 1 onwards.
                ModSpecSearch.UnpackPackedSubsetToBoolean(ModSpecSearch.NOptional, ref mask, BranchBound.Exhaustive[ModelCode].y_PackedSubset);
                int ii = 0;
                DisplayInputDisableOutput();

                ii = 0;
                var myEnumerator = Pd.PDElements.GetEnumerator();
                while (myEnumerator.MoveNext())
                {
                    var myObj = (PDElement)myEnumerator.Current;
                    // Only optional paths and covariances are counted, in diagram element order.
                    // Their running count ii starts at 1 and indexes the mask, so this order must
                    // match the one that numbered the optional parameters.
                    if (myObj.IsPath() | myObj.IsCovariance())
                    {
                        if (ModSpecSearch.SpecSearch.IsOptionalTrueOrFalse(myObj))
                        {
                            ii += 1;
                            if (mask[ii])
                            {
                                // A parameter the model includes is left free with an empty value
                                // and shown. A parameter it excludes is fixed to 0 and hidden in
                                // both picture and parameter display.
                                myObj.Value1 = "";
                                myObj.InvisiblePicture = false;
                                myObj.InvisibleParameters = false;
                            }
                            else
                            {
                                myObj.Value1 = 0.ToString();
                                myObj.InvisiblePicture = true;
                                myObj.InvisibleParameters = true;
                            }
                        }
                    }
                }

                // With estimates shown, the matching graphics model is selected first if there is
                // more than one, then estimates are recalculated and displayed. Otherwise the old
                // output is invalidated and only the trimmed diagram is redrawn.
                if (ModSpecSearch.StateButton("toolShowEstimates").Checked)
                {
                    if (BranchBound.gNGraphicsModels > 1) Pd.ModelSelect(BranchBound.gGraphicsModels[BranchBound.Exhaustive[ModelCode].GraphicsModelNumber].Name);
                    Pd.AnalyzeCalculateEstimates();
                    Pd.DisplayOutputPD();
                }
                else
                {
                    Pd.InvalidateOutput();
                    Pd.DiagramRedrawDiagram();
                }
            }
        }

        // find the best aic's in a column and highlight them
        private void HighlightBestInColumnAIC(int colNr, bool doShowOrDoHighlight, bool IgnoreRescaled)
        {
            int iRow = 0;
            int nRows = Grid1.Rows.Count - 1;
            double tmpBestAIC = default, iAIC = default;

            // After the sort, the first row holding a double is taken as the best value and stored
            // in bestAIC, which RescaleRawAIC later subtracts. If no row holds a double, nothing
            // is stored or highlighted.
            SortByColumn(colNr);

            for (iRow = 1; iRow <= nRows; iRow++)
            {
                if (Grid1[iRow, colNr] is double)
                {
                    tmpBestAIC = System.Convert.ToDouble(Grid1[iRow, colNr]);
                    bestAIC[colNr] = tmpBestAIC;
                    break;
                }
            }
            // The loop continues from the best row and highlights each following row whose value
            // is about equal to it, so ties all get the style. It stops at the first row that
            // differs, which relies on the sort having grouped equal values together.
            for (iRow = iRow; iRow <= nRows; iRow++)
            {
                iAIC = System.Convert.ToDouble(Grid1[iRow, colNr]);
                if (ModSpecSearch.AboutEqual(iAIC, tmpBestAIC))
                {
                    Grid1.SetCellStyle(iRow, colNr, Grid1.Styles["bestincolumn"]);
                }
                else
                    break;
            }
        }

        /// <summary>
        /// Every non-empty data cell becomes its distance from the column's stored best value. For
        /// example, with a best of 100, a value of 103.2 becomes 3.2 and the best row becomes 0.
        /// </summary>
        private void RescaleRawAIC(int colNr)
        {
            int row;
            int rowCount = Grid1.Rows.Count - 1;
            try
            {
                for (row = 1; row <= rowCount; row++)
                {
                    if (!string.IsNullOrEmpty(System.Convert.ToString(Grid1[row, colNr] != null ? Grid1[row, colNr] : null)))
                    {
                        Grid1[row, colNr] = System.Convert.ToDouble(Grid1[row, colNr]) - bestAIC[colNr];
                    }
                }
            }
            catch
            {
                // Any conversion failure replaces the column's eligible cells with "0", including
                // any cells already rescaled.
                fillZero(colNr);
            }
        }

        private void dRescale(int colNr)
        {
            int row;
            double newWeight;
            double sumWeights = 0;
            double actualWeight = 0;
            try
            {
                RescaleRawAIC(colNr);
                int rowCount = Grid1.Rows.Count - 1;
                sumWeights = 0;
                //calculate the sum of the weights
                for (row = 1; row <= rowCount; row++)
                {
                    if (!string.IsNullOrEmpty(System.Convert.ToString(Grid1[row, colNr] != null ? Grid1[row, colNr] : null)))
                    {
                        if (string.IsNullOrEmpty(System.Convert.ToString(Grid1[row, colSorting] != null ? Grid1[row, colSorting] : null))) // Sorting0
                        {
                            // Each eligible difference d becomes exp(-d/2), and rows with text in
                            // the sorting column are blanked. For example, differences 0 and 2
                            // give 1 and about 0.368.
                            actualWeight = System.Math.Exp(-0.5 * System.Convert.ToDouble(Grid1[row, colNr]));
                            newWeight = actualWeight;
                            // In max mode the divisor is the largest weight, otherwise it is their
                            // sum. For example, weights 1 and 0.368 normalise to 1 and 0.368 by
                            // max, or to about 0.731 and 0.269 by sum.
                            if (ModSpecSearch.EffectiveOptionAIC() == ModSpecSearch.OPTIONAIC_WEIGHTMAX)
                            {
                                if (newWeight > sumWeights)
                                    sumWeights = newWeight;
                            }
                            else
                                sumWeights = sumWeights + newWeight;
                            Grid1[row, colNr] = newWeight;
                        }
                        else
                            Grid1[row, colNr] = "";
                    }
                }
                //give back the new weight
                if (sumWeights > 0)
                {
                    row = 1;
                    while (row <= rowCount)
                    {
                        if (!string.IsNullOrEmpty(System.Convert.ToString(Grid1[row, colNr] != null ? Grid1[row, colNr] : null)))
                        {
                            if (string.IsNullOrEmpty(System.Convert.ToString(Grid1[row, colSorting] != null ? Grid1[row, colSorting] : null))) // Sorting0
                            {
                                Grid1[row, colNr] = System.Convert.ToDouble(Grid1[row, colNr]) / sumWeights;
                            }
                        }
                        row = row + 1;
                    }
                }
            }
            catch
            {
                fillZero(colNr);
            }
        }

        private void fillZero(int colNr)
        {
            int iRow;
            int nRows = Grid1.Rows.Count - 1;
            for (iRow = 1; iRow <= nRows; iRow++)
            {
                // Only non-empty cells in rows whose sorting column is empty are set to the text
                // "0"; blank cells and the other rows keep their contents.
                if (!string.IsNullOrEmpty(System.Convert.ToString(Grid1[iRow, colNr] != null ? Grid1[iRow, colNr] : null)))
                {
                    if (string.IsNullOrEmpty(System.Convert.ToString(Grid1[iRow, colSorting] != null ? Grid1[iRow, colSorting] : null)))
                    {
                        Grid1[iRow, colNr] = "0";
                    }
                }
            }
        }

        public void RescaleAIC()
        {

            // Zero-based mode keeps differences from the best value, while both weight modes
            // convert the columns to weights. Any other option leaves the columns as they are.
            // Both rely on bestAIC having been filled by HighlightBestInColumnAIC beforehand.
            if (ModSpecSearch.EffectiveOptionAIC() == ModSpecSearch.OPTIONAIC_ZEROBASED)
            {
                RescaleRawAIC(7); //AIC
                RescaleRawAIC(9); //BIC
                RescaleRawAIC(8); //SBC
            }
            else if (ModSpecSearch.EffectiveOptionAIC() == ModSpecSearch.OPTIONAIC_WEIGHTSUM ||
                      ModSpecSearch.EffectiveOptionAIC() == ModSpecSearch.OPTIONAIC_WEIGHTMAX)
            {
                dRescale(7); //AIC
                dRescale(8); //SBC
                dRescale(9); //BIC
            }
        }

        public void HighlightBestRawAIC()
        {
            // Redraw stays suppressed across the three sorts and highlights and is released only
            // after the option is restored.
            var unSer = new CRedrawSuppress();
            short oldMultMethod = ModSpecSearch.Default_OptionAIC;
            // The option is forced to raw while the raw columns are highlighted and restored
            // afterwards, so the sorts done while highlighting see raw values.
            ModSpecSearch.Default_OptionAIC = ModSpecSearch.OPTIONAIC_RAW;
            HighlightBestInColumnAIC(8, true, true); //BCC
            HighlightBestInColumnAIC(7, true, true); // AIC
            HighlightBestInColumnAIC(9, true, true); //BIC
            ModSpecSearch.Default_OptionAIC = oldMultMethod;
            unSer.Dispose();
        }
    }
}
