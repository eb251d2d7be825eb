using System;
using System.Windows;
using System.Windows.Media;

namespace Zenrara
{
    /// <summary>
    /// A path's picture: a straight line from (X1, Y1) to (X2, Y2) with an arrow head at (X2, Y2).
    /// </summary>
    public class CStraightArrow : CArrow
    {
        protected override Geometry DefiningGeometry
        {
            get
            {
                var geometry = new PathGeometry();
                var line = new PathFigure { StartPoint = new Point(X1, Y1), IsFilled = false };
                line.Segments.Add(new LineSegment(new Point(X2, Y2), true));
                geometry.Figures.Add(line);
                geometry.Figures.Add(ArrowHeadAt(this, X2, Y2, X2 - X1, Y2 - Y1));
                return geometry;
            }
        }

        /// <summary>The head with its tip at (x, y), pointing along (dx, dy).</summary>
        internal static PathFigure ArrowHeadAt(CArrow arrow, double x, double y, double dx, double dy)
        {
            PathFigure head = arrow.ArrowHeadPathFigure(ArrowHeadLength, ArrowHeadWidth);
            head.IsFilled = ArrowHeadsAreFilled;
            double angle = Math.Atan2(dy, dx);
            double cos = Math.Cos(angle);
            double sin = Math.Sin(angle);
            head.StartPoint = Place(head.StartPoint, x, y, cos, sin);
            foreach (PathSegment segment in head.Segments)
            {
                if (segment is LineSegment lineSegment)
                {
                    lineSegment.Point = Place(lineSegment.Point, x, y, cos, sin);
                }
            }
            return head;
        }

        private static Point Place(Point p, double x, double y, double cos, double sin)
        {
            return new Point(x + p.X * cos - p.Y * sin, y + p.X * sin + p.Y * cos);
        }
    }
}
