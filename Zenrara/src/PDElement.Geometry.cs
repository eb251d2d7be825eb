using System;

namespace Zenrara
{
    /// <summary>
    /// Positions around a variable's outline run from 0 to 1 clockwise on the screen: a rectangle
    /// starts at its top left corner (top side 0..0.25, right 0.25..0.5, bottom 0.5..0.75, left
    /// 0.75..1), an ellipse at its rightmost point. A covariance is a curve that leaves its ends at
    /// the angle phi to the line between them and bends by Curvature times that line's length.
    /// </summary>
    public partial class PDElement
    {
        #region Outline of a variable

        private double HalfWidth
        {
            get { return Math.Abs(TermXField - OriginXField); }
        }

        private double HalfHeight
        {
            get { return Math.Abs(TermYField - OriginYField); }
        }

        /// <summary>A variable's name area: its width and height.</summary>
        public double NameWidth
        {
            get { return TextExtent(NameOrLabelText(), NameFontSizeField, NameFontBoldField != 0).Width; }
        }

        public double NameHeight
        {
            get { return TextExtent(NameOrLabelText(), NameFontSizeField, NameFontBoldField != 0).Height; }
        }

        /// <summary>The point at position p (0..1) around the outline; the centre for other objects.</summary>
        public void Vposition_to_coordinates(double p, ref double x, ref double y)
        {
            double a = HalfWidth;
            double b = HalfHeight;
            double cx = OriginXField;
            double cy = OriginYField;
            p -= Math.Floor(p);
            if (o_type == Pd.PDElementType.o_type_rect)
            {
                int side = Math.Min(3, (int)(p * 4));
                double f = p * 4 - side;
                switch (side)
                {
                    case 0: x = cx - a + 2 * a * f; y = cy - b; break;
                    case 1: x = cx + a; y = cy - b + 2 * b * f; break;
                    case 2: x = cx + a - 2 * a * f; y = cy + b; break;
                    default: x = cx - a; y = cy + b - 2 * b * f; break;
                }
            }
            else if (o_type == Pd.PDElementType.o_type_ellipse)
            {
                double theta = 2 * Math.PI * p;
                x = cx + a * Math.Cos(theta);
                y = cy + b * Math.Sin(theta);
            }
            else
            {
                x = GetCenterX();
                y = GetCenterY();
            }
        }

        /// <summary>The position (0..1) of the outline point in the direction of (x, y) from the centre.</summary>
        public double Coordinates_to_vposition(double x, double y)
        {
            double a = Math.Max(HalfWidth, 1e-9);
            double b = Math.Max(HalfHeight, 1e-9);
            double dx = x - OriginXField;
            double dy = y - OriginYField;
            double p;
            if (o_type == Pd.PDElementType.o_type_ellipse)
            {
                p = Math.Atan2(dy / b, dx / a) / (2 * Math.PI);
            }
            else
            {
                double xout = 0;
                double yout = 0;
                Rect_point(ref xout, ref yout, x, y);
                double fx = (xout - (OriginXField - a)) / (2 * a);
                double fy = (yout - (OriginYField - b)) / (2 * b);
                if (Math.Abs(dy) / b >= Math.Abs(dx) / a)
                {
                    p = dy < 0 ? fx / 4 : 0.5 + (1 - fx) / 4;
                }
                else
                {
                    p = dx > 0 ? 0.25 + fy / 4 : 0.75 + (1 - fy) / 4;
                }
            }
            p -= Math.Floor(p);
            return p;
        }

        /// <summary>
        /// The point of the rectangle's outline on the line from its centre to (x, y). Returns the
        /// region of (x, y) around the rectangle, clockwise from the top left: 1 above left, 2
        /// above, 3 above right, 4 right, 5 below right, 6 below, 7 below left, 8 left.
        /// </summary>
        public int Rect_point(ref double xout, ref double yout, double x, double y)
        {
            double a = Math.Max(HalfWidth, 1e-9);
            double b = Math.Max(HalfHeight, 1e-9);
            double dx = x - OriginXField;
            double dy = y - OriginYField;
            double scale = Math.Max(Math.Abs(dx) / a, Math.Abs(dy) / b);
            if (scale == 0)
            {
                xout = OriginXField;
                yout = OriginYField - b;
                return 2;
            }
            xout = OriginXField + dx / scale;
            yout = OriginYField + dy / scale;
            int column = dx < -a ? 0 : (dx > a ? 2 : 1);
            int row = dy < -b ? 0 : (dy > b ? 2 : 1);
            if (row == 1 && column == 1)
            {
                if (Math.Abs(dy) / b >= Math.Abs(dx) / a)
                {
                    row = dy < 0 ? 0 : 2;
                }
                else
                {
                    column = dx > 0 ? 2 : 0;
                }
            }
            int[,] region = { { 1, 2, 3 }, { 8, 0, 4 }, { 7, 6, 5 } };
            return region[row, column];
        }

        /// <summary>The point of the ellipse on the line from its centre to (x, y).</summary>
        public void Ellipse_point(ref double xout, ref double yout, double x, double y)
        {
            double a = Math.Max(HalfWidth, 1e-9);
            double b = Math.Max(HalfHeight, 1e-9);
            double dx = x - OriginXField;
            double dy = y - OriginYField;
            double scale = Math.Sqrt((dx / a) * (dx / a) + (dy / b) * (dy / b));
            if (scale == 0)
            {
                xout = OriginXField + a;
                yout = OriginYField;
                return;
            }
            xout = OriginXField + dx / scale;
            yout = OriginYField + dy / scale;
        }

        /// <summary>The outline point of a variable toward (x, y).</summary>
        public void Object_point(ref double xout, ref double yout, double x, double y)
        {
            if (o_type == Pd.PDElementType.o_type_ellipse)
            {
                Ellipse_point(ref xout, ref yout, x, y);
            }
            else
            {
                Rect_point(ref xout, ref yout, x, y);
            }
        }

        /// <summary>
        /// Where a band drawn from (X1, Y1) to (X2, Y2), which ends over this rectangle, meets it:
        /// the outline point facing the band's start.
        /// </summary>
        public void Rect_arbitrary_point(ref double xout, ref double yout, double X1, double Y1, double X2, double Y2)
        {
            Rect_point(ref xout, ref yout, X1, Y1);
        }

        public void Ellipse_arbitrary_point(ref double xout, ref double yout, double X1, double Y1, double X2, double Y2)
        {
            Ellipse_point(ref xout, ref yout, X1, Y1);
        }

        /// <summary>
        /// Keeps Term to the lower right of Origin and both snapped; a variable's shape is set by
        /// its centre and half size, so a Term dragged past Origin is mirrored back.
        /// </summary>
        public void Normalize_object()
        {
            if (!IsVariable())
            {
                return;
            }
            double originX = OriginXField;
            double originY = OriginYField;
            double termX = TermXField;
            double termY = TermYField;
            Module1e.Normalize_coordinates(ref originX, ref originY, ref termX, ref termY);
            SetOrigin(originX, originY);
            SetTerm(termX, termY);
        }

        #endregion

        #region Arrows

        /// <summary>Puts a path's ends at its positions on the two variables.</summary>
        public void PositionAPath(PDElement from, PDElement to)
        {
            double x = 0;
            double y = 0;
            from.Vposition_to_coordinates(position1Field, ref x, ref y);
            OriginXField = x;
            OriginYField = y;
            to.Vposition_to_coordinates(position2Field, ref x, ref y);
            TermXField = x;
            TermYField = y;
        }

        public void PositionACovariance(PDElement from, PDElement to)
        {
            PositionAPath(from, to);
        }

        public void PositionACovariance()
        {
            PositionACovariance(Variable1, Variable2);
        }

        public void PositionAnArrow()
        {
            PositionAPath(Variable1, Variable2);
        }

        /// <summary>Moves the ends of the arrows attached to this variable to its outline and redraws them.</summary>
        public void RepositionConnectedArrows()
        {
            foreach (PDElement arrow in ADRAW.Objects)
            {
                if (arrow.Isarrow() && (arrow.Obj1 == MyIndex || arrow.Obj2 == MyIndex))
                {
                    arrow.PositionAnArrow();
                    arrow.UpdateUIVariableLocation();
                }
            }
        }

        /// <summary>A new covariance takes the band's ends, from (x1, y1) to (x2, y2).</summary>
        public void Initialize_covar(double x1, double y1, double x2, double y2)
        {
            OriginXField = x1;
            OriginYField = y1;
            TermXField = x2;
            TermYField = y2;
        }

        /// <summary>
        /// Puts the second end where the first end's mirror image lies, across the line halfway
        /// between the two variables, so the covariance looks the same from both sides. When the
        /// band was drawn backwards, the first end is fitted to the second.
        /// </summary>
        public void Symmetrize_covariances(bool backwards)
        {
            PDElement v1 = Variable1;
            PDElement v2 = Variable2;
            PDElement fixedVariable = backwards ? v2 : v1;
            PDElement movingVariable = backwards ? v1 : v2;
            double fixedPosition = backwards ? position2Field : position1Field;
            double px = 0;
            double py = 0;
            fixedVariable.Vposition_to_coordinates(fixedPosition, ref px, ref py);
            double ux = movingVariable.OriginXField - fixedVariable.OriginXField;
            double uy = movingVariable.OriginYField - fixedVariable.OriginYField;
            double length = Math.Sqrt(ux * ux + uy * uy);
            if (length == 0)
            {
                return;
            }
            ux /= length;
            uy /= length;
            // Reflect the point across the perpendicular bisector of the two centres.
            double mx = (fixedVariable.OriginXField + movingVariable.OriginXField) / 2;
            double my = (fixedVariable.OriginYField + movingVariable.OriginYField) / 2;
            double along = (px - mx) * ux + (py - my) * uy;
            double rx = px - 2 * along * ux;
            double ry = py - 2 * along * uy;
            // The mirror point lies on the moving variable's outline when the two are the same size;
            // otherwise its direction from that variable's centre is taken.
            double mirrored = movingVariable.Coordinates_to_vposition(rx, ry);
            if (backwards)
            {
                position1Field = mirrored;
            }
            else
            {
                position2Field = mirrored;
            }
        }

        /// <summary>Turns the covariance over, so that it bends to the other side.</summary>
        public void Reverse_sense()
        {
            phi = -phi;
            UpdateUICovariance();
        }

        private void ChordOfArrow(out double mx, out double my, out double ux, out double uy, out double length)
        {
            double dx = TermXField - OriginXField;
            double dy = TermYField - OriginYField;
            length = Math.Sqrt(dx * dx + dy * dy);
            mx = (OriginXField + TermXField) / 2;
            my = (OriginYField + TermYField) / 2;
            if (length == 0)
            {
                ux = 1;
                uy = 0;
            }
            else
            {
                ux = dx / length;
                uy = dy / length;
            }
        }

        /// <summary>
        /// The two inner points of the covariance's curve (a cubic Bezier curve from Origin to Term).
        /// </summary>
        internal void CovarianceControlPoints(out double c1x, out double c1y, out double c2x, out double c2y)
        {
            ChordOfArrow(out _, out _, out double ux, out double uy, out double length);
            double d = curvatureField * length;
            double cos = Math.Cos(phi);
            double sin = Math.Sin(phi);
            c1x = OriginXField + d * (ux * cos - uy * sin);
            c1y = OriginYField + d * (ux * sin + uy * cos);
            c2x = TermXField + d * (-ux * cos - uy * sin);
            c2y = TermYField + d * (ux * sin - uy * cos);
        }

        /// <summary>The point at t (0..1) along an arrow: the straight line of a path, the curve of a covariance.</summary>
        internal void PointAlongArrow(double t, out double x, out double y)
        {
            if (IsCovariance())
            {
                CovarianceControlPoints(out double c1x, out double c1y, out double c2x, out double c2y);
                double s = 1 - t;
                x = s * s * s * OriginXField + 3 * s * s * t * c1x + 3 * s * t * t * c2x + t * t * t * TermXField;
                y = s * s * s * OriginYField + 3 * s * s * t * c1y + 3 * s * t * t * c2y + t * t * t * TermYField;
            }
            else
            {
                x = OriginXField + t * (TermXField - OriginXField);
                y = OriginYField + t * (TermYField - OriginYField);
            }
        }

        /// <summary>
        /// Greater than 0 when (x, y) lies on the other side of the covariance than the one it bends
        /// to.
        /// </summary>
        public double PositiveAngle(double x, double y)
        {
            ChordOfArrow(out double mx, out double my, out double ux, out double uy, out _);
            double side = (x - mx) * -uy + (y - my) * ux;
            return -Math.Sign(Math.Sin(phi)) * side;
        }

        /// <summary>
        /// Bends the covariance through (x, y): the angle of a circular arc through its ends and
        /// that point, and the curvature that puts the middle of the curve there. The shape is
        /// kept in ADRAW.global_phi and global_curvature for the next covariance.
        /// </summary>
        public void Three_point(double x, double y)
        {
            ChordOfArrow(out double mx, out double my, out double ux, out double uy, out double length);
            if (length == 0)
            {
                return;
            }
            double h = (x - mx) * -uy + (y - my) * ux;
            if (Math.Abs(h) < 1e-6)
            {
                ADRAW.global_phi = phi;
                ADRAW.global_curvature = 0;
            }
            else
            {
                double newPhi = Math.Sign(h) * 2 * Math.Atan(2 * Math.Abs(h) / length);
                ADRAW.global_phi = newPhi;
                ADRAW.global_curvature = Math.Abs(h) / (0.75 * Math.Abs(Math.Sin(newPhi)) * length);
            }
            phi = ADRAW.global_phi;
            curvatureField = ADRAW.global_curvature;
            UpdateUICovariance();
        }

        /// <summary>
        /// The angle (radians, -pi..pi) between the ellipse's outward normal at position p and the
        /// direction in which a covariance to (out_x, out_y) would leave the ellipse there, with the
        /// current covariance angle. Zero where the covariance leaves straight out. fromCovar: the
        /// ellipse is the covariance's first end.
        /// </summary>
        public double Ellipse_cov_angle(double out_x, double out_y, double p, bool fromCovar)
        {
            double bx = 0;
            double by = 0;
            Vposition_to_coordinates(p, ref bx, ref by);
            double dx = out_x - bx;
            double dy = out_y - by;
            double length = Math.Sqrt(dx * dx + dy * dy);
            if (length == 0)
            {
                return 0;
            }
            dx /= length;
            dy /= length;
            double angle = fromCovar ? ADRAW.global_phi : -ADRAW.global_phi;
            double tx = dx * Math.Cos(angle) - dy * Math.Sin(angle);
            double ty = dx * Math.Sin(angle) + dy * Math.Cos(angle);
            double theta = 2 * Math.PI * p;
            double nx = Math.Cos(theta) / Math.Max(HalfWidth, 1e-9);
            double ny = Math.Sin(theta) / Math.Max(HalfHeight, 1e-9);
            return Math.Atan2(nx * ty - ny * tx, nx * tx + ny * ty);
        }

        /// <summary>
        /// Where a covariance's parameters go: (xA, yA) is the point on the curve at
        /// ParameterPosition, (xB, yB) the corner of a text of the given width and height set beside
        /// it on the side the curve bends to.
        /// </summary>
        public void GetValueCoordinatesCovar(int textWidth, int textHeight, int unused, ref double xA, ref double yA, ref double xB, ref double yB)
        {
            PointAlongArrow(ParameterPositionField, out xA, out yA);
            ChordOfArrow(out _, out _, out double ux, out double uy, out _);
            double side = Math.Sign(Math.Sin(phi));
            xB = xA + side * -uy * textWidth / 2 - textWidth / 2.0;
            yB = yA + side * ux * textHeight / 2 - textHeight / 2.0;
        }

        /// <summary>Where the parameters would go for a pointer at (x, y): a fraction along an arrow, a position around a variable.</summary>
        public double Value_position_from_mouse(double x, double y)
        {
            if (IsPath())
            {
                ChordOfArrow(out _, out _, out double ux, out double uy, out double length);
                return length == 0 ? 0 : ((x - OriginXField) * ux + (y - OriginYField) * uy) / length;
            }
            if (IsCovariance())
            {
                double best = 0;
                double bestDistance = double.MaxValue;
                for (int i = 0; i <= 100; i++)
                {
                    double t = i / 100.0;
                    PointAlongArrow(t, out double px, out double py);
                    double distance = (px - x) * (px - x) + (py - y) * (py - y);
                    if (distance < bestDistance)
                    {
                        bestDistance = distance;
                        best = t;
                    }
                }
                return best;
            }
            if (IsVariable())
            {
                return Coordinates_to_vposition(x, y);
            }
            return ParameterPositionField;
        }

        #endregion
    }
}
