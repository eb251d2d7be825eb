// Stand-in for the C1FlexGrid grid control: event arguments, handlers and the settings' values
// that the program uses.
using System;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    public class RowColEventArgs : EventArgs
    {
        public RowColEventArgs(int row, int col) { Row = row; Col = col; }
        public int Row { get; }
        public int Col { get; }
        public bool Cancel { get; set; }
    }

    public delegate void RowColEventHandler(object sender, RowColEventArgs e);

    public class ValidateEditEventArgs : RowColEventArgs
    {
        public ValidateEditEventArgs(int row, int col) : base(row, col) { }
    }

    public delegate void ValidateEditEventHandler(object sender, ValidateEditEventArgs e);

    public class RangeEventArgs : EventArgs
    {
        public RangeEventArgs(CellRange newRange) { NewRange = newRange; }
        public CellRange NewRange { get; }
    }

    public delegate void RangeEventHandler(object sender, RangeEventArgs e);

    public class SortColEventArgs : EventArgs
    {
        public SortColEventArgs(int col) { Col = col; }
        public int Col { get; }
        public bool Cancel { get; set; }
        /// <summary>Set by a handler that sorted the grid itself.</summary>
        public bool Handled { get; set; }
    }

    public delegate void SortColEventHandler(object sender, SortColEventArgs e);

    public class BeforeMouseDownEventArgs : MouseEventArgs
    {
        public BeforeMouseDownEventArgs(MouseButtons button, int clicks, int x, int y, int delta) : base(button, clicks, x, y, delta) { }
        public bool Cancel { get; set; }
    }

    public delegate void BeforeMouseDownEventHandler(object sender, BeforeMouseDownEventArgs e);

    public enum AllowSortingEnum { None, SingleColumn }
    public enum AllowDraggingEnum { None, Rows }
    public enum AllowResizingEnum { None, Columns }
    public enum AllowMergingEnum { None, Spill }
    public enum DragModeEnum { Manual, AutomaticCopy, AutomaticMove }
    public enum FocusRectEnum { None, Solid }
    public enum HighLightEnum { Always, Never }
    public enum SelectionModeEnum { Cell, CellRange, Row, ListBox }
    /// <summary>
    /// This stub has three alignments only, while C1FlexGrid's enum also has top, bottom and
    /// General alignments; its default for cells, GeneralCenter, is not here.
    /// </summary>
    public enum TextAlignEnum { LeftCenter, CenterCenter, RightCenter }
    public enum BorderStyleEnum { None, Flat, Double }
    public enum BorderDirEnum { Both }
    public enum ShowSortPositionEnum { None }
    public enum SortFlags { Ascending = 1, Descending = 2 }

    [Flags]
    public enum PrintGridFlags { None = 0, ShowPageSetupDialog = 1, ShowPreviewDialog = 2, ShowPrintDialog = 4 }
}

namespace C1.Win.C1FlexGrid.Util.BaseControls
{
    public enum BorderStyleEnum { None, Fixed3D, XpThemes }
}
