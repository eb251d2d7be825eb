using System;
using System.Windows;
using System.Windows.Media;
using System.Windows.Shapes;
namespace Zenrara
{
  /// <summary>
  /// Base for arrow shapes: the end points are dependency properties that trigger a new layout, and
  /// the arrowhead size and style are static, so they are shared by every arrow.
  /// </summary>
  public abstract class CArrow : Shape
  {
    // Parameter X1: x position of the source point
    // Parameter Y1: y position of the source point
    // Parameter X2: x position of the tip of the arrow
    // Parameter Y2: y position of the tip of the arrow
    public double X1
    {
      get { return Convert.ToDouble(this.GetValue(X1Property)); }
      set { this.SetValue(X1Property, value); }
    }
    public double Y1
    {
      get { return Convert.ToDouble(this.GetValue(Y1Property)); }
      set { this.SetValue(Y1Property, value); }
    }
    public double X2
    {
      get { return Convert.ToDouble(this.GetValue(X2Property)); }
      set { this.SetValue(X2Property, value); }
    }
    public double Y2
    {
      get { return Convert.ToDouble(this.GetValue(Y2Property)); }
      set { this.SetValue(Y2Property, value); }
    }

    /// <summary>
    /// AffectsMeasure makes WPF measure the shape again whenever an end point changes.
    /// </summary>
    private static readonly DependencyProperty X1Property = DependencyProperty.Register("X1", typeof(double), typeof(CArrow),
        new FrameworkPropertyMetadata((double).0, FrameworkPropertyMetadataOptions.AffectsMeasure));
    private static readonly DependencyProperty Y1Property = DependencyProperty.Register("Y1", typeof(double), typeof(CArrow),
        new FrameworkPropertyMetadata((double).0, FrameworkPropertyMetadataOptions.AffectsMeasure));
    private static readonly DependencyProperty X2Property = DependencyProperty.Register("X2", typeof(double), typeof(CArrow),
        new FrameworkPropertyMetadata((double)0, FrameworkPropertyMetadataOptions.AffectsMeasure));
    private static readonly DependencyProperty Y2Property = DependencyProperty.Register("Y2", typeof(double), typeof(CArrow),
        new FrameworkPropertyMetadata((double)0, FrameworkPropertyMetadataOptions.AffectsMeasure));

    /// <summary>
    /// Static, so changing these from a script changes every arrow drawn afterwards.
    /// </summary>
    private static double mArrowHeadWidth = 10.0f;
    private static double mArrowHeadLength = 20.0f;
    private static bool mArrowHeadsArefilled = true;

    public static double ArrowHeadWidth { get { return mArrowHeadWidth; } set { mArrowHeadWidth = value; } }
    public static double ArrowHeadLength { get { return mArrowHeadLength; } set { mArrowHeadLength = value; } }
    public static bool ArrowHeadsAreFilled { get { return mArrowHeadsArefilled; } set { mArrowHeadsArefilled = value; } }

    /// <summary>
    /// ArrowHeadLength and ArrowHeadwidth are public parameters used in ZENRARA scripts Arrow.cs and
    /// ArrowHorizontal.cs:   CArrow.ArrowHeadLength, CArrow.ArrowHeadWidth.
    /// </summary>
    /// <param name="ArrowHeadLength">The length of the arrowhead, 20 is default.</param>
    /// <param name="ArrowHeadwidth">The width of the arrowhead, 10 is default.</param>
    /// <returns></returns>
    public PathFigure ArrowHeadPathFigure(double ArrowHeadLength, double ArrowHeadwidth)
    {
      PathFigure p = new PathFigure();
      // Check for bool choice of arrowhead styles: mArrowHeadsArefilled 
      if (mArrowHeadsArefilled)
      {
        // Three stroked segments close the triangle back at the tip, so it can be filled.
        p.Segments.Add(new LineSegment(new Point(-ArrowHeadLength, -ArrowHeadwidth / 2), true));
        p.Segments.Add(new LineSegment(new Point(-ArrowHeadLength, ArrowHeadwidth / 2), true));
        p.Segments.Add(new LineSegment(new Point(0, 0), true));
      }
      else
      {
        p.Segments.Add(new LineSegment(new Point(-ArrowHeadLength, -ArrowHeadwidth / 2), true));
        // The unstroked return to the tip leaves an open V with only the two sides drawn.
        p.Segments.Add(new LineSegment(new Point(0, 0), false));
        p.Segments.Add(new LineSegment(new Point(-ArrowHeadLength, ArrowHeadwidth / 2), true));
      }
      p.StartPoint = new Point(0, 0);
      return p;
    }

    /// <summary>
    /// Method Pp_angle finds the angle of the line from (x0,y0) to (x1,y1)
    /// </summary>
    /// <param name="x0"></param>
    /// <param name="y0"></param>
    /// <param name="X1"></param>
    /// <param name="Y1"></param>
    /// <returns></returns>
    protected double Pp_angle(double x0, double y0, double X1, double Y1)
    {
      double angleDeg;
      double dx = X1 - x0;
      double dy = -(Y1 - y0);
      double ratio = dy / dx;
      // dx = 0 with dy ≠ 0 gives an infinite ratio, which Atan alone can't place. Straight down on
      // screen (Y1 > y0) then ends as 1.5708 + 3.1416 ≈ 4.712.
      if (double.IsInfinity(ratio))
      {
        if (Y1 > y0)
        {
          angleDeg = 1.570795;
        }
        else
        {
          angleDeg = -1.570795;
        }
      }
      else
      {
        angleDeg = Math.Atan(dy / dx);
      }
      // Atan only covers -π/2 to π/2, so lines pointing left get π added to reach the correct
      // half-plane.
      double result = (dx > 0) ? angleDeg : angleDeg + 3.14159;
      // Negative results are wrapped into the positive range, for example -0.785 becomes about
      // 5.498.
      if (result < 0)
      { result += 6.2832; }

      return result;
    }

    protected double Degrees(double radians)
    {
      return (radians * 360 / (2 * Math.PI));
    }
  }
}
