namespace Zenrara.NSSpecSearch
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Windows.Forms;
    using C1.Win.C1FlexGrid;
    using Infragistics.Win;
    using Infragistics.Win.UltraWinToolbars;
    using ClassLibrary1;
    using Zenrara;
    public partial class FrmSpecSearch : System.Windows.Forms.Form, ClassLibrary1.Rr.IZenraraForm
    {
        internal enum EnumFitMeasure
        {
            
            colModel = 1,
            
            colModelName = 2,
            
            colParams = 3,
            
            colDF = 4,
            
            colCMin = 5,
            
            colDifference = 6,
            
            colAIC = 7,
            
            colBCC = 8,
            
            colBIC = 9,
            
            colRatio = 10,
            
            colP = 11,
            
            colNote = 12,
            
            colDerived = 13,
        }
        
        internal enum DisplayKind
        {
            Kind0,
            Kind1,
            Kind2,
        }
        
        private void Grid1_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            
            try
            {
                double value = 0d;
                int num = 0;
                string tipText = "";
                num = Grid1.MouseCol;
                int row = Grid1.MouseRow;
                try
                {
                    switch (num)
                    {
                        case (int)EnumFitMeasure.colModel:
                        case (int)EnumFitMeasure.colModelName:
                        case (int)EnumFitMeasure.colParams:
                        case (int)EnumFitMeasure.colDF:
                        case (int)EnumFitMeasure.colNote:
                            break;
                        default:
                            if (num > 0)
                            {
                                if (Grid1.MouseRow > 0)
                                {
                                    object cellValue = this.Grid1[row, num];
                                    if (cellValue is double)
                                    {
                                        object cellValue2 = this.Grid1[row, num];
                                        double converted = Convert.ToDouble(cellValue2);
                                        value = converted;
                                        tipText = value.ToString();
                                    }
                                }
                            }
                            break;
                    }
                }
                catch
                {
                }
                finally
                {
                    ToolTip1.SetToolTip(Grid1, tipText);
                }
            }
            catch (Exception ex)
            {
                Exception ex2 = ex;
                GEHandlerModule.GEHandler(ex2);
            }
        }
        
        private void SetGridHelpTag()
        {
            
            try
            {
                int num = Grid1.MouseCol;
                int num3;
                if (num > 0)
                {
                    int num2 = num;
                    C1FlexGrid flexGrid = Grid1;
                    int num4 = flexGrid.Cols.Count;
                    num3 = ((num2 < num4) ? 1 : 0);
                }
                else
                {
                    num3 = 0;
                }
                if (num3 != 0)
                {
                    int num5 = num;
                    C1FlexGrid flexGrid = Grid1;
                    string locText = LocPrtText.GetLocText(130064);
                    string str = Convert.ToString(ModSpecSearch.ColumnInfo[num].HelpID);
                    flexGrid.Tag = locText + str;
                    switch (num5)
                    {
                        case (int)EnumFitMeasure.colAIC:
                        case (int)EnumFitMeasure.colBCC:
                        case (int)EnumFitMeasure.colBIC:
                            Grid1.Tag = LocPrtText.GetLocText(130064) + Convert.ToString(checked(ModSpecSearch.ColumnInfo[num].HelpID + ModSpecSearch.EffectiveOptionAIC()));
                            break;
                    }
                }
                else
                {
                    C1FlexGrid grid = Grid1;
                    grid.Tag = LocPrtText.GetLocText(130069);
                }
            }
            catch (Exception ex)
            {
                Exception ex2 = ex;
                GEHandlerModule.GEHandler(ex2);
            }
        }
        
        private void Grid1_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            
            try
            {
                SortOnHeaderClick();
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }
        
        private void SortOnHeaderClick()
        {
            int col = Grid1.MouseCol;
            int num = col;
            int row = Grid1.MouseRow;
            if (row == 0)
            {
                CHourGlass waitCursor = new CHourGlass();
                CRedrawSuppress redrawSuspender = new CRedrawSuppress();
                SortByColumn(num);
                LatestSortCol = num;
                ShortOrLongList(0);
                CheckForBestOnly();
                redrawSuspender.Dispose();
                waitCursor.Restore();
            }
        }
        
        public void DisplayInputDisableOutput()
        {
            Pd.DisplayInputPD();
            Pd.InvalidateOutput();
        }
        
        private void Grid1_RowColChange(object sender, System.EventArgs e)
        {
            
            try
            {
                int row = Grid1.Row;
                if (row != lastRow)
                {
                    lastRow = Grid1.Row;
                }
                if (Grid1.Col != lastCol)
                {
                    int num = Grid1.Col;
                    lastCol = num;
                }
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }
        
        public int IthVisibleRow(int i)
        {
            int visibleCount = 0;
            for (int i2 = 1; i2 < Grid1.Rows.Count; i2++)
            {
                if (Grid1.Rows[i2].Visible)
                {
                    visibleCount = checked(visibleCount + 1);
                    if (visibleCount == i)
                    {
                        return i2;
                    }
                }
            }
            return 0;
        }
        
        public int TrickyModelIndex(int RowNumber)
        {
            int result;
            try
            {
                result = Convert.ToInt32(this.Grid1[RowNumber, Convert.ToInt32(EnumFitMeasure.colModel)]);
            }
            catch
            {
                result = 0;
            }
            if (result == 0)
            {
                string text = this.Grid1[RowNumber, Convert.ToInt32(EnumFitMeasure.colModel)].ToString().ToLower();
                if (text != ModSpecSearch.NAME_SATURATED.ToLower())
                {
                    if (text == ModSpecSearch.NAME_NULL1.ToLower())
                    {
                        result = -1;
                    }
                    else if (text == ModSpecSearch.NAME_NULL2.ToLower())
                    {
                        result = -2;
                    }
                    else if (text == ModSpecSearch.NAME_NULL3.ToLower())
                    {
                        result = -3;
                    }
                    else if (text == ModSpecSearch.NAME_NULL4.ToLower())
                    {
                        result = -4;
                    }
                }
            }
            return result;
        }
        
        private void Grid1_BeforeSort(object sender, SortColEventArgs e)
        {
            e.Handled = true;
            CHourGlass waitCursor = new CHourGlass();
            CRedrawSuppress redrawSuspender = new CRedrawSuppress();
            SortByColumn(e.Col);
            LatestSortCol = e.Col;
            ShortOrLongList(0);
            CheckForBestOnly();
            redrawSuspender.Dispose();
            waitCursor.Restore();
        }
        
        public System.Windows.Forms.ToolTip GetTooltipProvider()
        {
            ToolTip toolTip1 = ToolTip1;
            return toolTip1;
        }
        
        private void SuspendToolShortcuts(bool suspend)
        {
            int index = 0;
            RootToolsCollection tools = UBar1.Tools;
            if (suspend)
            {
                if (menuItemCount == 0)
                {
                    int toolCount = tools.Count;
                    menuItemCount = toolCount;
                    menuShortcuts = new Shortcut[menuItemCount];
                    index = 0;
                    while (index < menuItemCount)
                    {
                        menuShortcuts[index] = tools[index].SharedProps.Shortcut;
                        checked
                        {
                            index++;
                        }
                    }
                }
                index = 0;
                while (index < menuItemCount)
                {
                    tools[index].SharedProps.Shortcut = Shortcut.None;
                    checked
                    {
                        index++;
                    }
                }
            }
            else
            {
                bool flag = menuItemCount > 0;
                if (flag)
                {
                    index = 0;
                    while (index < menuItemCount)
                    {
                        tools[index].SharedProps.Shortcut = menuShortcuts[index];
                        checked
                        {
                            index++;
                        }
                    }
                }
            }
        }
        
        private bool ShowHelpForToolUnderCursor()
        {
            ToolBase toolBase = UBar1.ToolFromPoint(System.Windows.Forms.Cursor.Position);
            ToolBase toolBase2 = toolBase;
            bool result;
            if (toolBase2 != null)
            {
                HelpHelper.ShowByContextID((toolBase2.SharedProps.Tag != null) ? Convert.ToString(toolBase2.SharedProps.Tag) : null);
                BringToFront();
                result = true;
            }
            else
            {
                result = false;
            }
            return result;
        }
        
        private void frmSpecSearch_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            SetGridHelpTag();
            bool flag = ShowHelpForToolUnderCursor();
            if (flag)
            {
                e.Handled = true;
            }
            else
            {
                HelpHelper.KeyUpHelpGEHandler(this, LocPrtText.GetLocText(130076), e);
            }
        }
        
        private void frmSpecSearch_Deactivate(object sender, System.EventArgs e)
        {
            SuspendToolShortcuts(true);
        }
    }
}
