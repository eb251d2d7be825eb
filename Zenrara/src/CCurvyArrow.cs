using System.Windows;
using System.Windows.Media;

namespace Zenrara
{
    /// <summary>
    /// A covariance's picture: a curve from (X1, Y1) to (X2, Y2) through two inner points, with a
    /// head at each end while ShowArrowHeads is set.
    /// </summary>
    public class CCurvyArrow : CArrow
    {
        /// <summary>Shared by every covariance; the settings keep it (Slings).</summary>
        public static bool ShowArrowHeads { get; set; } = true;

        private Point control1;
        private Point control2;

        /// <summary>Sets the ends and the two inner points of the curve.</summary>
        public void SetCurve(double x1, double y1, double c1x, double c1y, double c2x, double c2y, double x2, double y2)
        {
            control1 = new Point(c1x, c1y);
            control2 = new Point(c2x, c2y);
            X1 = x1;
            Y1 = y1;
            X2 = x2;
            Y2 = y2;
            InvalidateMeasure();
            InvalidateVisual();
        }

        internal Point Control1
        {
            get { return control1; }
        }

        internal Point Control2
        {
            get { return control2; }
        }

        protected override Geometry DefiningGeometry
        {
            get
            {
                var geometry = new PathGeometry();
                var curve = new PathFigure { StartPoint = new Point(X1, Y1), IsFilled = false };
                curve.Segments.Add(new BezierSegment(control1, control2, new Point(X2, Y2), true));
                geometry.Figures.Add(curve);
                if (ShowArrowHeads)
                {
                    // A curve that does not bend leaves its ends along the line between them.
                    Point into2 = control2 == new Point(X2, Y2) ? new Point(X1, Y1) : control2;
                    Point into1 = control1 == new Point(X1, Y1) ? new Point(X2, Y2) : control1;
                    geometry.Figures.Add(CStraightArrow.ArrowHeadAt(this, X2, Y2, X2 - into2.X, Y2 - into2.Y));
                    geometry.Figures.Add(CStraightArrow.ArrowHeadAt(this, X1, Y1, X1 - into1.X, Y1 - into1.Y));
                }
                return geometry;
            }
        }
    }
}
