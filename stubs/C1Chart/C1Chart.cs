// Stand-in for the C1Chart chart control (C1.Win.C1Chart), which no registry here serves.
// Written from the program's callers: a control that draws the XY series of its first chart
// group (lines and symbols) on two axes with ticks, and converts between pixels and data units.
// The designers' PropBag layout strings are kept as given.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;

namespace C1.Win.C1Chart
{
    public class C1Chart : Control, System.ComponentModel.ISupportInitialize
    {
        public C1Chart()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint, true);
            BackColor = SystemColors.Window;
            ChartGroups = new ChartGroupsCollection(this);
            ChartArea = new Area(this);
        }

        /// <summary>The designers' layout string; kept as given.</summary>
        public string PropBag { get; set; }

        public void BeginInit() { }
        public void EndInit() => Invalidate();

        public ChartGroupsCollection ChartGroups { get; }
        public Area ChartArea { get; }

        internal IEnumerable<ChartDataSeries> AllSeries => ChartGroups[0].ChartData.SeriesList.Items;

        // ---- layout: the plot rectangle inside a drawing rectangle ----

        internal Rectangle PlotRect(Rectangle bounds)
        {
            int h = Font.Height;
            int labelWidth = Math.Max(TextRenderer.MeasureText(Label(ChartArea.AxisY.Min, ChartArea.AxisY), Font).Width,
                TextRenderer.MeasureText(Label(ChartArea.AxisY.Max, ChartArea.AxisY), Font).Width);
            int left = bounds.Left + labelWidth + (string.IsNullOrEmpty(ChartArea.AxisY.Text) ? 0 : h) + 10;
            int bottom = bounds.Bottom - h - (string.IsNullOrEmpty(ChartArea.AxisX.Text) ? 0 : h) - 10;
            int top = bounds.Top + h / 2 + 5, right = bounds.Right - 15;
            return Rectangle.FromLTRB(left, top, Math.Max(left + 1, right), Math.Max(top + 1, bottom));
        }

        private static string Label(double v, Axis axis)
        {
            double step = axis.TickStep();
            int decimals = step >= 1 ? 0 : Math.Min(10, (int)Math.Ceiling(-Math.Log10(step)));
            return v.ToString("F" + decimals, CultureInfo.CurrentCulture);
        }

        internal PointF ToPixel(Rectangle plot, double x, double y)
        {
            Axis ax = ChartArea.AxisX, ay = ChartArea.AxisY;
            double fx = ax.Max == ax.Min ? 0.5 : (x - ax.Min) / (ax.Max - ax.Min);
            double fy = ay.Max == ay.Min ? 0.5 : (y - ay.Min) / (ay.Max - ay.Min);
            return new PointF((float)(plot.Left + fx * plot.Width), (float)(plot.Bottom - fy * plot.Height));
        }

        // ---- drawing ----

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Draw(e.Graphics, ClientRectangle);
        }

        /// <summary>Draws the chart into rect of any surface (screen, printer, image).</summary>
        public void Draw(Graphics g, Rectangle rect)
        {
            using (var back = new SolidBrush(BackColor)) g.FillRectangle(back, rect);
            Rectangle plot = PlotRect(rect);
            var old = g.SmoothingMode;
            g.SmoothingMode = SmoothingMode.AntiAlias;
            using (var text = new SolidBrush(ForeColor))
            using (var grid = new Pen(Color.FromArgb(40, ForeColor)))
            {
                DrawTicks(g, plot, ChartArea.AxisX, true, text, grid);
                DrawTicks(g, plot, ChartArea.AxisY, false, text, grid);
                g.DrawRectangle(Pens.Gray, plot);
                if (!string.IsNullOrEmpty(ChartArea.AxisX.Text))
                {
                    SizeF s = g.MeasureString(ChartArea.AxisX.Text, Font);
                    g.DrawString(ChartArea.AxisX.Text, Font, text, plot.Left + (plot.Width - s.Width) / 2, rect.Bottom - s.Height - 2);
                }
                if (!string.IsNullOrEmpty(ChartArea.AxisY.Text))
                {
                    SizeF s = g.MeasureString(ChartArea.AxisY.Text, Font);
                    var state = g.Save();
                    g.TranslateTransform(rect.Left + 2, plot.Top + (plot.Height + s.Width) / 2);
                    g.RotateTransform(-90);
                    g.DrawString(ChartArea.AxisY.Text, Font, text, 0, 0);
                    g.Restore(state);
                }
            }
            var clip = g.Clip;
            g.SetClip(plot);
            foreach (ChartDataSeries s in AllSeries) s.Draw(g, plot);
            g.Clip = clip;
            g.SmoothingMode = old;
        }

        private void DrawTicks(Graphics g, Rectangle plot, Axis axis, bool horizontal, Brush text, Pen grid)
        {
            double step = axis.TickStep();
            if (step <= 0 || double.IsNaN(step) || double.IsInfinity(step)) return;
            for (double v = Math.Ceiling(axis.Min / step) * step; v <= axis.Max + step * 1e-9; v += step)
            {
                string label = Label(Math.Abs(v) < step * 1e-9 ? 0 : v, axis);
                SizeF s = g.MeasureString(label, Font);
                if (horizontal)
                {
                    float x = ToPixel(plot, v, ChartArea.AxisY.Min).X;
                    g.DrawLine(grid, x, plot.Top, x, plot.Bottom);
                    g.DrawString(label, Font, text, x - s.Width / 2, plot.Bottom + 3);
                }
                else
                {
                    float y = ToPixel(plot, ChartArea.AxisX.Min, v).Y;
                    g.DrawLine(grid, plot.Left, y, plot.Right, y);
                    g.DrawString(label, Font, text, plot.Left - s.Width - 3, y - s.Height / 2);
                }
            }
        }

        /// <summary>Puts a picture of the chart on the clipboard (as a bitmap; no metafiles here).</summary>
        public void SaveImage(ImageFormat format)
        {
            // The format argument is ignored in this stub: a bitmap the size of the client area
            // goes to the clipboard whatever format is asked, unlike C1Chart, which copies the
            // picture in the given format.
            using (var bmp = new Bitmap(Math.Max(1, ClientSize.Width), Math.Max(1, ClientSize.Height)))
            {
                using (Graphics g = Graphics.FromImage(bmp)) Draw(g, new Rectangle(Point.Empty, bmp.Size));
                Clipboard.SetImage(bmp);
            }
        }
    }

    public class ChartGroupsCollection
    {
        private readonly ChartGroup[] groups;

        internal ChartGroupsCollection(C1Chart chart) { groups = new[] { new ChartGroup(chart) }; }

        /// <summary>The chart groups; the program uses the first only.</summary>
        public ChartGroup this[int index] => groups[index];
    }

    public class ChartGroup
    {
        private readonly C1Chart chart;

        internal ChartGroup(C1Chart chart)
        {
            this.chart = chart;
            ChartData = new ChartData(chart);
        }

        public ChartData ChartData { get; }

        /// <summary>Pixel position (client coordinates) to data values.</summary>
        public void CoordToDataCoord(int x, int y, ref double dataX, ref double dataY)
        {
            Rectangle plot = chart.PlotRect(chart.ClientRectangle);
            Axis ax = chart.ChartArea.AxisX, ay = chart.ChartArea.AxisY;
            dataX = ax.Min + (x - plot.Left) * (ax.Max - ax.Min) / plot.Width;
            dataY = ay.Min + (plot.Bottom - y) * (ay.Max - ay.Min) / plot.Height;
        }

        /// <summary>Data values to a pixel position (client coordinates).</summary>
        public void DataCoordToCoord(double dataX, double dataY, ref int x, ref int y)
        {
            PointF p = chart.ToPixel(chart.PlotRect(chart.ClientRectangle), dataX, dataY);
            x = (int)Math.Round(p.X);
            y = (int)Math.Round(p.Y);
        }
    }

    public class ChartData
    {
        internal ChartData(C1Chart chart) { SeriesList = new ChartDataSeriesCollection(chart); }

        public ChartDataSeriesCollection SeriesList { get; }
    }

    public class ChartDataSeriesCollection
    {
        private static readonly Color[] Palette = { Color.Blue, Color.Red, Color.Green, Color.DarkOrange, Color.Purple };
        private readonly C1Chart chart;
        internal readonly List<ChartDataSeries> Items = new List<ChartDataSeries>();

        internal ChartDataSeriesCollection(C1Chart chart) { this.chart = chart; }

        public ChartDataSeries this[int index] => Items[index];

        public ChartDataSeries AddNewSeries()
        {
            var s = new ChartDataSeries(chart, Palette[Items.Count % Palette.Length]);
            Items.Add(s);
            chart.Invalidate();
            return s;
        }

        public void Clear()
        {
            Items.Clear();
            chart.Invalidate();
        }
    }

    public class ChartDataSeries
    {
        private readonly C1Chart chart;

        internal ChartDataSeries(C1Chart chart, Color color)
        {
            this.chart = chart;
            X = new ChartDataArray(chart);
            Y = new ChartDataArray(chart);
            LineStyle = new LineStyle(chart, color);
            SymbolStyle = new SymbolStyle(chart, color);
        }

        public ChartDataArray X { get; }
        public ChartDataArray Y { get; }
        public LineStyle LineStyle { get; }
        public SymbolStyle SymbolStyle { get; }

        /// <summary>The number of points: as many as both X and Y hold.</summary>
        public int Length => Math.Min(X.Length, Y.Length);

        public double MinX => X.Numbers(Length).DefaultIfEmpty(0).Min();
        public double MaxX => X.Numbers(Length).DefaultIfEmpty(0).Max();
        public double MinY => Y.Numbers(Length).DefaultIfEmpty(0).Min();
        public double MaxY => Y.Numbers(Length).DefaultIfEmpty(0).Max();

        internal IEnumerable<PointF> Points(Rectangle plot)
        {
            for (int i = 0; i < Length; i++)
            {
                double x, y;
                if (ChartDataArray.TryNumber(X[i], out x) && ChartDataArray.TryNumber(Y[i], out y)) yield return chart.ToPixel(plot, x, y);
            }
        }

        internal void Draw(Graphics g, Rectangle plot)
        {
            PointF[] pts = Points(plot).ToArray();
            if (LineStyle.Pattern != LinePatternEnum.None && pts.Length > 1)
                using (var pen = new Pen(LineStyle.Color, LineStyle.Thickness)) g.DrawLines(pen, pts);
            if (SymbolStyle.Shape == SymbolShapeEnum.None) return;
            float half = SymbolStyle.Size / 2f;
            using (var brush = new SolidBrush(SymbolStyle.Color))
                foreach (PointF p in pts) g.FillRectangle(brush, p.X - half, p.Y - half, SymbolStyle.Size, SymbolStyle.Size);
        }
    }

    /// <summary>The X or Y values of a series.</summary>
    public class ChartDataArray
    {
        private readonly C1Chart chart;
        private object[] values = new object[0];

        internal ChartDataArray(C1Chart chart) { this.chart = chart; }

        public int Length
        {
            get { return values.Length; }
            set
            {
                Array.Resize(ref values, value);
                chart.Invalidate();
            }
        }

        public object this[int index]
        {
            get { return values[index]; }
            set { values[index] = value; chart.Invalidate(); }
        }

        public void CopyDataIn(object data)
        {
            values = data is Array ? ((Array)data).Cast<object>().ToArray() : new object[0];
            chart.Invalidate();
        }

        internal IEnumerable<double> Numbers(int count)
        {
            double d;
            for (int i = 0; i < count && i < values.Length; i++)
                if (TryNumber(values[i], out d)) yield return d;
        }

        internal static bool TryNumber(object v, out double d)
        {
            d = 0;
            if (v == null || v is string) return false;
            try { d = Convert.ToDouble(v, CultureInfo.InvariantCulture); }
            catch (Exception) { return false; }
            return !double.IsNaN(d) && !double.IsInfinity(d);
        }
    }

    public class LineStyle
    {
        private readonly C1Chart chart;
        private LinePatternEnum pattern = LinePatternEnum.Solid;
        private Color color;

        internal LineStyle(C1Chart chart, Color color) { this.chart = chart; this.color = color; }

        public LinePatternEnum Pattern { get { return pattern; } set { pattern = value; chart.Invalidate(); } }
        public Color Color { get { return color; } set { color = value; chart.Invalidate(); } }
        /// <summary>
        /// Fixed at one pixel in this stub, whereas C1Chart's LineStyle has a Thickness that can be
        /// set.
        /// </summary>
        internal float Thickness => 1f;
    }

    public class SymbolStyle
    {
        private readonly C1Chart chart;
        private SymbolShapeEnum shape = SymbolShapeEnum.Box;
        private Color color;
        private int size = 5;

        internal SymbolStyle(C1Chart chart, Color color) { this.chart = chart; this.color = color; }

        public SymbolShapeEnum Shape { get { return shape; } set { shape = value; chart.Invalidate(); } }
        public Color Color { get { return color; } set { color = value; chart.Invalidate(); } }
        public int Size { get { return size; } set { size = value; chart.Invalidate(); } }
    }

    public class Area
    {
        internal Area(C1Chart chart)
        {
            AxisX = new Axis(chart, true);
            AxisY = new Axis(chart, false);
        }

        public Axis AxisX { get; }
        public Axis AxisY { get; }
    }

    /// <summary>An axis: its title and range; without SetMinMax the range fits the data.</summary>
    public class Axis
    {
        private readonly C1Chart chart;
        private readonly bool isX;
        private string text;
        private double? min, max;

        internal Axis(C1Chart chart, bool isX) { this.chart = chart; this.isX = isX; }

        public string Text { get { return text; } set { text = value; chart.Invalidate(); } }

        public double Min => min ?? DataRange().Item1;
        public double Max => max ?? DataRange().Item2;

        public void SetMinMax(double newMin, double newMax)
        {
            min = newMin;
            max = newMax;
            chart.Invalidate();
        }

        private Tuple<double, double> DataRange()
        {
            var all = chart.AllSeries.Where(s => s.Length > 0).ToList();
            if (all.Count == 0) return Tuple.Create(0.0, 1.0);
            double lo = all.Min(s => isX ? s.MinX : s.MinY), hi = all.Max(s => isX ? s.MaxX : s.MaxY);
            return lo == hi ? Tuple.Create(lo - 1, hi + 1) : Tuple.Create(lo, hi);
        }

        /// <summary>A round step (1, 2 or 5 times a power of ten) giving about five ticks.</summary>
        internal double TickStep()
        {
            double range = Math.Abs(Max - Min);
            if (range <= 0 || double.IsNaN(range) || double.IsInfinity(range)) return 1;
            double raw = range / 5, power = Math.Pow(10, Math.Floor(Math.Log10(raw))), f = raw / power;
            return (f < 1.5 ? 1 : f < 3.5 ? 2 : f < 7.5 ? 5 : 10) * power;
        }
    }

    public enum LinePatternEnum { Solid, None }
    public enum SymbolShapeEnum { Box, None }
}
