// Stand-in for the C1FlexGrid grid control: the Rows and Cols collections. Fixed rows and
// columns are ordinary DataGridView rows and columns that are frozen, drawn in the Fixed style
// and never edited; Frozen adds scrolling-proof rows or columns below or beside them.
using System;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    public class RowCollection
    {
        private readonly C1FlexGrid grid;
        private int fixedCount = 1, frozenCount, pending;

        internal RowCollection(C1FlexGrid grid) { this.grid = grid; }

        /// <summary>All rows, fixed ones included (with AllowAddNew, the new-row line too).</summary>
        public int Count
        {
            get { return grid.ColumnCount == 0 ? pending : grid.GridRows.Count; }
            set
            {
                pending = value;
                // With no columns, the rows are only counted and not made, so indexing them fails
                // until columns are added; C1FlexGrid keeps real rows even when it has no columns.
                if (grid.ColumnCount == 0) return;
                var rows = grid.GridRows;
                int last = rows.Count - (grid.AllowUserToAddRows ? 1 : 0);
                int target = value - (grid.AllowUserToAddRows ? 1 : 0);
                if (target > last && last == rows.Count) rows.Add(target - last);
                else if (target > last) rows.Insert(last, target - last);
                for (int i = last - 1; i >= Math.Max(target, 0); i--) rows.RemoveAt(i);
                ApplyFrozen();
            }
        }

        /// <summary>Rows set while the grid has no columns appear once it has some again.</summary>
        internal void Remember() { pending = grid.GridRows.Count; }

        internal void RestorePending()
        {
            if (pending > grid.GridRows.Count) Count = pending;
        }

        public int Fixed
        {
            get { return fixedCount; }
            set { fixedCount = value; ApplyFrozen(); grid.Invalidate(); }
        }

        public int Frozen
        {
            get { return frozenCount; }
            set { frozenCount = value; ApplyFrozen(); }
        }

        internal void ApplyFrozen()
        {
            int n = Math.Min(fixedCount + frozenCount, grid.GridRows.Count);
            for (int i = 0; i < n; i++) grid.GridRows[i].Frozen = true;
            if (n < grid.GridRows.Count) grid.GridRows[n].Frozen = false;
        }

        public int DefaultSize
        {
            get { return grid.RowTemplate.Height; }
            set
            {
                grid.RowTemplate.Height = value;
                // Every row takes the new height here, including rows given their own height; in
                // C1FlexGrid only rows left at the default size follow DefaultSize.
                foreach (DataGridViewRow r in grid.GridRows) r.Height = value;
            }
        }

        public Row this[int index] => Row.Of(grid, grid.GridRows[index]);

        internal Row Of(DataGridViewRow r) => Row.Of(grid, r);

        public Row Add()
        {
            Count = Count + 1;
            return this[Count - 1 - (grid.AllowUserToAddRows ? 1 : 0)];
        }

        public Row Insert(int index)
        {
            grid.GridRows.Insert(index, 1);
            pending = grid.GridRows.Count;
            ApplyFrozen();
            return this[index];
        }

        public void Remove(int index)
        {
            grid.GridRows.RemoveAt(index);
            pending = grid.GridRows.Count;
            ApplyFrozen();
        }
    }

    public class Row
    {
        private readonly C1FlexGrid grid;
        private DataGridViewRow row;
        private bool allowEditing = true;
        private object[] values = new object[0];
        private CellStyle[] cellStyles = new CellStyle[0];
        internal readonly CellStyle Own = new CellStyle("");

        private Row(C1FlexGrid grid, DataGridViewRow row)
        {
            this.grid = grid;
            this.row = row;
        }

        /// <summary>Puts this row's contents on the DataGridView row r.</summary>
        internal void Bind(DataGridViewRow r)
        {
            row = r;
            r.Tag = this;
        }

        internal static Row Of(C1FlexGrid grid, DataGridViewRow r)
        {
            var wrapper = r.Tag as Row;
            if (wrapper == null) r.Tag = wrapper = new Row(grid, r);
            return wrapper;
        }

        public int Index => row.Index;

        internal object Value(int col) => col < values.Length ? values[col] : null;
        internal CellStyle CellStyle(int col) => col < cellStyles.Length ? cellStyles[col] : null;

        internal void SetValue(int col, object value)
        {
            if (col >= grid.ColumnCount) throw new ArgumentOutOfRangeException(nameof(col));
            if (col >= values.Length) Array.Resize(ref values, grid.ColumnCount);
            values[col] = value;
        }

        internal void SetCellStyle(int col, CellStyle style)
        {
            if (col >= grid.ColumnCount) throw new ArgumentOutOfRangeException(nameof(col));
            if (col >= cellStyles.Length) Array.Resize(ref cellStyles, grid.ColumnCount);
            cellStyles[col] = style;
        }

        /// <summary>Drops the cells beyond the grid's columns, or all of them.</summary>
        internal void ClearCells(int fromCol = 0)
        {
            if (fromCol < values.Length) Array.Resize(ref values, fromCol);
            if (fromCol < cellStyles.Length) Array.Resize(ref cellStyles, fromCol);
        }

        public bool Visible
        {
            get { return row.Visible; }
            set
            {
                if (!value && grid.CurrentCell != null && grid.CurrentCell.RowIndex == row.Index) grid.SetCursor(null);
                row.Visible = value;
            }
        }

        public bool AllowEditing
        {
            get { return allowEditing; }
            set { allowEditing = value; }
        }

        public bool Selected
        {
            get { return row.Selected; }
            set { row.Selected = value; }
        }

        public CellStyle Style
        {
            get { return styleOf; }
            set { styleOf = value; grid.InvalidateRow(row.Index); }
        }
        private CellStyle styleOf;

        public TextAlignEnum TextAlign
        {
            get { return Own.TextAlign; }
            set { Own.TextAlign = value; grid.InvalidateRow(row.Index); }
        }

        /// <summary>Moves this row to position index, shifting the rows between.</summary>
        public void Move(int index)
        {
            var rows = grid.GridRows;
            if (index < 0 || index >= rows.Count || index == row.Index) return;
            int col = grid.Col;
            bool current = grid.Row == row.Index;
            grid.SetCursor(null);
            rows.RemoveAt(row.Index);
            rows.Insert(index, row);
            if (current && col >= 0) grid.Select(index, col);
        }
    }

    public class ColumnCollection
    {
        private readonly C1FlexGrid grid;
        private int fixedCount = 1, frozenCount;

        internal ColumnCollection(C1FlexGrid grid) { this.grid = grid; }

        /// <summary>
        /// Changing this resizes no existing column in this stub; it affects only columns added
        /// later and widths set to -1. In C1FlexGrid, columns left at the default width follow
        /// DefaultSize.
        /// </summary>
        public int DefaultSize { get; set; } = 85;

        public int Count
        {
            get { return grid.ColumnCount; }
            set
            {
                grid.FinishEditing(true);
                while (grid.ColumnCount < value)
                {
                    var c = new DataGridViewTextBoxColumn { SortMode = DataGridViewColumnSortMode.NotSortable, MinimumWidth = 2, Width = DefaultSize };
                    grid.Columns.Add(c);
                }
                if (value == 0) grid.Rows.Remember();
                if (value < grid.ColumnCount) grid.CurrentCell = null;
                if (value < grid.ColumnCount)
                    foreach (DataGridViewRow r in grid.GridRows) Row.Of(grid, r).ClearCells(value);
                while (grid.ColumnCount > value) grid.Columns.RemoveAt(grid.ColumnCount - 1);
                if (value > 0) grid.Rows.RestorePending();
                ApplyFrozen();
                ApplyExtendLastCol();
            }
        }

        public int Fixed
        {
            get { return fixedCount; }
            set { fixedCount = value; ApplyFrozen(); grid.Invalidate(); }
        }

        public int Frozen
        {
            get { return frozenCount; }
            set { frozenCount = value; ApplyFrozen(); }
        }

        private void ApplyFrozen()
        {
            int n = Math.Min(fixedCount + frozenCount, grid.ColumnCount);
            for (int i = 0; i < grid.ColumnCount; i++) grid.Columns[i].Frozen = i < n;
        }

        internal void ApplyExtendLastCol()
        {
            int last = -1;
            for (int i = 0; i < grid.ColumnCount; i++)
            {
                grid.Columns[i].AutoSizeMode = DataGridViewAutoSizeColumnMode.None;
                if (grid.Columns[i].Visible) last = i;
            }
            if (grid.ExtendLastCol && last >= 0 && !grid.Columns[last].Frozen) grid.Columns[last].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
        }

        public Column this[int index] => Column.Of(grid, grid.Columns[index]);
    }

    public class Column
    {
        private readonly C1FlexGrid grid;
        private readonly DataGridViewColumn col;
        private bool allowEditing = true;
        private CellStyle style;
        internal readonly CellStyle Own = new CellStyle("");

        private Column(C1FlexGrid grid, DataGridViewColumn col)
        {
            this.grid = grid;
            this.col = col;
        }

        internal static Column Of(C1FlexGrid grid, DataGridViewColumn c)
        {
            var wrapper = c.Tag as Column;
            if (wrapper == null) c.Tag = wrapper = new Column(grid, c);
            return wrapper;
        }

        public int Index => col.Index;

        /// <summary>Width in pixels; -1 sets the grid's default width.</summary>
        public int Width
        {
            get { return col.Width; }
            set { col.Width = Math.Max(col.MinimumWidth, value < 0 ? grid.Cols.DefaultSize : value); }
        }

        public bool Visible
        {
            get { return col.Visible; }
            set
            {
                if (!value && grid.CurrentCell != null && grid.CurrentCell.ColumnIndex == col.Index) grid.SetCursor(null);
                col.Visible = value;
                grid.Cols.ApplyExtendLastCol();
            }
        }

        public bool AllowEditing
        {
            get { return allowEditing; }
            set { allowEditing = value; }
        }

        public CellStyle Style
        {
            get { return style; }
            set { style = value; grid.InvalidateColumn(col.Index); }
        }

        public TextAlignEnum TextAlign
        {
            get { return Own.TextAlign; }
            set { Own.TextAlign = value; grid.InvalidateColumn(col.Index); }
        }

        public string Format
        {
            get { return Own.Format; }
            set { Own.Format = value; grid.InvalidateColumn(col.Index); }
        }
    }
}
