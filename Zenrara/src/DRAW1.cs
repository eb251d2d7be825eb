/*
 * Static drawing helpers, most of them plain arithmetic on plane coordinates: format strings for a
 * count of decimal places, unit direction vectors, the foot of a perpendicular from a point to a
 * line, the angle between two elements' origins, linear rescaling, and stepping a point backwards
 * or sideways along a direction. Portland reads the printer page origin and size, writes the page
 * edges and centre into ADRAW, and resizes the WPF view box and canvas to match. Make_p_lastb
 * copies ADRAW.LastButton and switches the cursor taken from ADRAW.pbut_curse.
 */
using System;
using System.Windows.Threading;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using System.Windows.Controls;
using System.Windows;
using System.Printing;
using ClassLibrary1;
using System.Runtime.InteropServices;

namespace Zenrara
{
    static class DRAW1
    {
        [DllImport("winmm.dll", EntryPoint = "PlaySoundA", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        private static extern int PlaySound(string lpszName, int hModule, int dwFlags);

        public static string Format_string_fun(int ndp)
        {
            string format_string;
            // With ndp 0 the format has no decimal point; otherwise exactly ndp zeros follow the
            // point, so ndp 3 gives "##########.000" and values print with three decimals.
            if (ndp == 0)
                format_string = "#########0";
            else
                format_string = "##########." + new string('0', ndp);
            return format_string;
        }


        public static bool Invalid_arc(double LRadius, double x0, double y0, double X1, double Y1, double x3, double y3, double force_bound)
        {
            return false;
        }


        public static void Make_dir_cosines(double X, double Y, ref double dcosx, ref double dcosy)
        {
            try
            {
                // Dividing each component by the vector's length gives a unit vector pointing the
                // same way: (3, 4) has length 5 and yields (0.6, 0.8).
                double L = Math.Sqrt(X * X + Y * Y);
                dcosx = X / L;
                dcosy = Y / L;
            }
            catch
            {
                dcosx = 0.707;
                dcosy = 0.707;
            }
        }

        public static void Make_p_lastb()
        {
            // Records the button now active and, outside help mode, sets the cursor stored in
            // pbut_curse for that button.
            ADRAW.p_lastb = ADRAW.LastButton;
            if (!ADRAW.bhelp)
            {
                Module1e.Newcursor(ADRAW.pbut_curse[(int)ADRAW.p_lastb]);
            }
        }

        public static void Point_to_line(ref double xline, ref double yline, ref double distance, double X, double Y, double X1,
                                       double Y1, double X2, double Y2)
        {
            try
            {
                double dy = Y2 - Y1;
                double dx = X2 - X1;
                // The line is written as a function of whichever coordinate changes more, so the
                // slope stays within -1..1; the formula then gives the foot of the perpendicular
                // from (X, Y). Example: line (0,0)-(2,1) has slope 0.5 and offset 0, and point
                // (0,5) projects to (2,1) at distance about 4.47.
                if (Math.Abs(dy) < Math.Abs(dx))
                {
                    double slope = dy / dx;
                    double offset = Y1 - slope * X1;
                    xline = (slope * Y + X - slope * offset) / (slope * slope + 1);
                    yline = slope * xline + offset;
                }
                else
                {
                    double slope = dx / dy;
                    double offset = X1 - slope * Y1;
                    yline = (slope * X + Y - slope * offset) / (slope * slope + 1);
                    xline = slope * yline + offset;
                }
                // The distance is to the foot on the unbounded line; it is not clamped to the
                // segment between the two points.
                distance = Math.Sqrt(Math.Pow((Y - yline), 2) + Math.Pow((X - xline), 2));
            }
            catch
            {
                distance = 0.0;
            }

        }

        public static void Portland(bool ZoomInAnyCase)
        {
            double new_page_top  = MODULE2.gPrinterDummy.ScaleTop;
            double new_page_left = MODULE2.gPrinterDummy.ScaleLeft;
            double new_page_bottom = new_page_top + ADRAW.TargetPageHeightWithDefault();
            double new_page_right = new_page_left + ADRAW.TargetPageWidthWithDefault();

            // True when the caller forces it or any of the four page edges differs from the stored
            // one, so an unchanged page skips the resize.
            if (ZoomInAnyCase || !(new_page_top == ADRAW.page_top && new_page_bottom == ADRAW.page_bottom && new_page_left == ADRAW.page_left) || !(new_page_right == ADRAW.page_right))
            {
                ADRAW.page_top = new_page_top;
                ADRAW.page_left = new_page_left;
                ADRAW.page_bottom = new_page_bottom;
                ADRAW.page_right = new_page_right;
                ADRAW.xcent = ADRAW.GetPageCenterX();
                ADRAW.ycent = ADRAW.GetPageCenterY();
                // The view box takes the page size in page units, and the canvas gets the same
                // size passed through MODULE2.PixelsFromInches before the zoom is reapplied.
                ADRAW.mf_wpf.InnerViewBox.Height = ADRAW.page_bottom - ADRAW.page_top;
                ADRAW.mf_wpf.InnerViewBox.Width = ADRAW.page_right - ADRAW.page_left;
                ADRAW.mf_wpf.Canvas1.Height = MODULE2.PixelsFromInches(ADRAW.mf_wpf.InnerViewBox.Height);
                ADRAW.mf_wpf.Canvas1.Width = MODULE2.PixelsFromInches(ADRAW.mf_wpf.InnerViewBox.Width);
                ADRAW.mf_wpf.Canvas1.Margin = new Thickness(MODULE2.PixelsFromInches(0));
                ADRAW.mf_wpf.Wpf_zoom_page();
            }
        }

        public static void Show_help(int hcode)
        {
            MODULE2.gContextHelper.ShowByContextID(hcode.ToString());
        }

        public static double Subposition(double vp, double oldlow, double oldhigh, double newlow, double newhigh)
        {
            // Maps vp linearly from oldlow..oldhigh onto newlow..newhigh: vp 5 mapped from 0..10
            // onto 100..200 gives 150.
            return newlow + (newhigh - newlow) * (vp - oldlow) / (oldhigh - oldlow);
        }

        public static double Th_angle(PDElement th1, PDElement th2)
        {
            double Xs = th1.OriginX;
            double Ys = th1.OriginY;
            double Xt = th2.OriginX;
            double Yt = th2.OriginY;
            try
            {
                // Atan only covers -pi/2..pi/2, so about pi is added when th2 lies left of th1;
                // results run from about -pi/2 to 3pi/2. Example: origins (0,0) and (-1,-1) give
                // 0.785 + 3.14159 = 3.927.
                double di_angle = (Yt - Ys) / (Xt - Xs);
                double Th_angle = Math.Atan(di_angle);
                if (Xt < Xs)
                {
                    Th_angle = 3.14159 + Th_angle;
                }
                return Th_angle;
            }
            catch (System.DivideByZeroException)
            {
                if (Yt > Ys)
                    return (1.570795);
                else
                    return (-1.570795);
            }
        }
        

        public static void WalkLeft(double dcosx, double dcosy, double dist, ref double X, ref double Y)
        {
            // Steps dist units against the direction (dcosx, dcosy).
            X = X - dcosx * dist;
            Y = Y - dcosy * dist;
        }

        /// <summary>
        /// This is used to compute a rotated displacement along one side of a perpendicular line.
        /// </summary>
        public static void WalkIn(double dcosx, double dcosy, double dist, ref double X, ref double Y)
        {
            // Steps along (dcosy, -dcosx), the direction turned a quarter turn: direction (1, 0)
            // with dist 2 moves (X, Y) to (X, Y - 2).
            X = X + dcosy * dist;
            Y = Y - dcosx * dist;
        }
    }	
}
