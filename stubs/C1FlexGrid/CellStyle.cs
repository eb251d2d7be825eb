// Stand-in for the C1FlexGrid grid control: cell styles and cell ranges. A style sets only what
// is assigned to it; the rest comes from the style it was based on, then from the cell's row,
// column and the grid's Normal (or Fixed) style.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    public class CellStyle
    {
        private Color? backColor, foreColor;
        private Font font;
        private TextAlignEnum? textAlign;
        private string format;
        private bool? wordWrap;
        internal CellStyleCollection Owner;
        internal CellStyle Base;

        internal CellStyle(string name)
        {
            Name = name;
            Border = new CellBorder(this);
        }

        public string Name { get; }
        public CellBorder Border { get; }

        private T? Find<T>(Func<CellStyle, T?> pick) where T : struct
        {
            for (CellStyle s = this; s != null; s = s.Base)
                if (pick(s).HasValue) return pick(s);
            return null;
        }

        private T FindRef<T>(Func<CellStyle, T> pick) where T : class
        {
            for (CellStyle s = this; s != null; s = s.Base)
                if (pick(s) != null) return pick(s);
            return null;
        }

        private CellStyle Fallback => Owner != null && this != Owner.Normal ? Owner.Normal : null;

        public Color BackColor
        {
            get { return Find(s => s.backColor) ?? Fallback?.BackColor ?? Owner?.Grid.BackColor ?? SystemColors.Window; }
            set { backColor = value; Changed(); }
        }

        public Color ForeColor
        {
            get { return Find(s => s.foreColor) ?? Fallback?.ForeColor ?? Owner?.Grid.ForeColor ?? SystemColors.WindowText; }
            set { foreColor = value; Changed(); }
        }

        public Font Font
        {
            get { return FindRef(s => s.font) ?? Fallback?.Font ?? Owner?.Grid.Font ?? Control.DefaultFont; }
            set { font = value; Changed(); }
        }

        public TextAlignEnum TextAlign
        {
            // Any style that sets no alignment gives LeftCenter in this stub, while C1FlexGrid's
            // default alignment is GeneralCenter, which puts numbers on the right and text on the
            // left.
            get { return TextAlignOrNull ?? TextAlignEnum.LeftCenter; }
            set { textAlign = value; Changed(); }
        }

        internal TextAlignEnum? TextAlignOrNull => Find(s => s.textAlign) ?? Fallback?.TextAlignOrNull;

        public string Format
        {
            get { return FindRef(s => s.format) ?? Fallback?.Format; }
            set { format = value; Changed(); }
        }

        public bool WordWrap
        {
            get { return Find(s => s.wordWrap) ?? Fallback?.WordWrap ?? false; }
            set { wordWrap = value; Changed(); }
        }

        internal void Changed() => Owner?.StyleChanged(this);

        /// <summary>One style holding, for each setting, the first layer that sets it.</summary>
        internal static CellStyle Compose(IList<CellStyle> layers, Control grid)
        {
            var r = new CellStyle("");
            foreach (CellStyle s in layers)
            {
                r.backColor = r.backColor ?? s.Find(x => x.backColor);
                r.foreColor = r.foreColor ?? s.Find(x => x.foreColor);
                r.font = r.font ?? s.FindRef(x => x.font);
                r.textAlign = r.textAlign ?? s.Find(x => x.textAlign);
                r.format = r.format ?? s.FindRef(x => x.format);
                r.wordWrap = r.wordWrap ?? s.Find(x => x.wordWrap);
            }
            r.backColor = r.backColor ?? grid.BackColor;
            r.foreColor = r.foreColor ?? grid.ForeColor;
            r.font = r.font ?? grid.Font;
            return r;
        }

        internal static DataGridViewContentAlignment ToContentAlignment(TextAlignEnum a)
        {
            switch (a)
            {
                case TextAlignEnum.CenterCenter: return DataGridViewContentAlignment.MiddleCenter;
                case TextAlignEnum.RightCenter: return DataGridViewContentAlignment.MiddleRight;
                default: return DataGridViewContentAlignment.MiddleLeft;
            }
        }
    }

    public class CellBorder
    {
        private readonly CellStyle owner;
        private BorderStyleEnum style = BorderStyleEnum.Flat;
        private BorderDirEnum direction = BorderDirEnum.Both;

        internal CellBorder(CellStyle owner) { this.owner = owner; }

        public BorderStyleEnum Style
        {
            get { return style; }
            set { style = value; owner.Changed(); }
        }

        public BorderDirEnum Direction
        {
            get { return direction; }
            set { direction = value; owner.Changed(); }
        }
    }

    public class CellStyleCollection
    {
        private readonly Dictionary<string, CellStyle> byName = new Dictionary<string, CellStyle>(StringComparer.OrdinalIgnoreCase);
        internal readonly C1FlexGrid Grid;

        internal CellStyleCollection(C1FlexGrid grid)
        {
            Grid = grid;
            Normal = Add("Normal");
            Fixed = Add("Fixed");
            Fixed.BackColor = SystemColors.Control;
            Fixed.ForeColor = SystemColors.ControlText;
            Highlight = Add("Highlight");
            Highlight.BackColor = SystemColors.Highlight;
            Highlight.ForeColor = SystemColors.HighlightText;
            Editor = Add("Editor");
            EmptyArea = Add("EmptyArea");
        }

        public CellStyle Normal { get; }
        public CellStyle Fixed { get; }
        public CellStyle Highlight { get; }
        public CellStyle Editor { get; }
        public CellStyle EmptyArea { get; }

        public CellStyle this[string name]
        {
            get
            {
                CellStyle s;
                return byName.TryGetValue(name, out s) ? s : null;
            }
        }

        public CellStyle Add(string name) => Add(name, (CellStyle)null);

        public CellStyle Add(string name, string basedOn) => Add(name, this[basedOn]);

        public CellStyle Add(string name, CellStyle basedOn)
        {
            var s = new CellStyle(name) { Owner = this, Base = basedOn };
            byName[name] = s;
            return s;
        }

        internal void StyleChanged(CellStyle s)
        {
            // Only the Normal style's border reaches the grid here, and a Double border shows as a
            // single line; in C1FlexGrid every style's border is drawn on its own cells, and a
            // Double border is drawn double.
            if (s == Normal)
                Grid.CellBorderStyle = s.Border.Style == BorderStyleEnum.None ? DataGridViewCellBorderStyle.None : DataGridViewCellBorderStyle.Single;
            if (s == EmptyArea) Grid.BackgroundColor = s.BackColor;
            Grid.Invalidate();
        }
    }

    /// <summary>A block of cells: (r1, c1) is where it starts, (r2, c2) where it ends.</summary>
    public class CellRange
    {
        private readonly C1FlexGrid grid;
        public int r1, c1, r2, c2;

        /// <summary>An empty range; selecting it clears the selection.</summary>
        public CellRange() { r1 = c1 = r2 = c2 = -1; }

        internal CellRange(C1FlexGrid grid, int r1, int c1, int r2, int c2)
        {
            this.grid = grid;
            this.r1 = r1; this.c1 = c1; this.r2 = r2; this.c2 = c2;
        }

        public int TopRow => Math.Min(r1, r2);
        public int BottomRow => Math.Max(r1, r2);
        public int LeftCol => Math.Min(c1, c2);
        public int RightCol => Math.Max(c1, c2);
        public bool IsSingleCell => r1 == r2 && c1 == c2;
        public bool IsValid => grid != null && r1 >= 0 && c1 >= 0 && BottomRow < grid.Rows.Count && RightCol < grid.Cols.Count;

        private IEnumerable<Point> Cells()
        {
            if (!IsValid) yield break;
            for (int r = TopRow; r <= BottomRow; r++)
                for (int c = LeftCol; c <= RightCol; c++)
                    yield return new Point(c, r);
        }

        /// <summary>The style of the first cell; setting it styles every cell in the range.</summary>
        public CellStyle Style
        {
            get { return IsValid ? grid.GetCellStyle(TopRow, LeftCol) : null; }
            set { foreach (Point p in Cells()) grid.SetCellStyle(p.Y, p.X, value); }
        }

        /// <summary>A style of this range's own, so that settings made on it show only here.</summary>
        public CellStyle StyleDisplay
        {
            get
            {
                if (!IsValid) return null;
                CellStyle own = Style;
                // C1FlexGrid's StyleDisplay only reads the style that the top-left cell is drawn
                // with, and StyleNew is what makes a style for the range alone; this stub's
                // StyleDisplay does the latter and assigns that new style to every cell of the
                // range.
                if (own == null || own.Name.Length > 0) // a named style is shared: make this range its own
                {
                    own = new CellStyle("") { Owner = grid.Styles, Base = own };
                    Style = own;
                }
                return own;
            }
        }

        /// <summary>The cells as text, columns split by ClipSeparators[0] and rows by ClipSeparators[1].</summary>
        public string Clip
        {
            get
            {
                if (!IsValid) return "";
                char colSep = grid.ClipSeparators[0], rowSep = grid.ClipSeparators[1];
                var sb = new StringBuilder();
                for (int r = TopRow; r <= BottomRow; r++)
                {
                    if (!grid.Rows[r].Visible) continue;
                    if (sb.Length > 0) sb.Append(rowSep);
                    bool first = true;
                    for (int c = LeftCol; c <= RightCol; c++)
                    {
                        if (!grid.Cols[c].Visible) continue;
                        if (!first) sb.Append(colSep);
                        sb.Append(grid.GetDataDisplay(r, c));
                        first = false;
                    }
                }
                return sb.ToString();
            }
            set
            {
                if (!IsValid) return;
                char colSep = grid.ClipSeparators[0], rowSep = grid.ClipSeparators[1];
                string[] lines = (value ?? "").Replace("\r\n", rowSep.ToString()).TrimEnd(rowSep, '\r', '\n').Split(rowSep);
                for (int i = 0; i < lines.Length && TopRow + i < grid.Rows.Count; i++)
                {
                    string[] items = lines[i].Split(colSep);
                    for (int j = 0; j < items.Length && LeftCol + j < grid.Cols.Count; j++)
                        grid[TopRow + i, LeftCol + j] = items[j];
                }
            }
        }
    }
}
