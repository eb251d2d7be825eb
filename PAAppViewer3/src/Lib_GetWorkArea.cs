/*
 * Reads the working area of the display that contains screen point (0,0) and passes its edges back
 * through ref parameters. The width and height helpers each run a full query and return one value
 * from it.
 */
using System.Drawing;
using System.Windows.Forms;

namespace PAAppViewer3
{
    internal static class Lib_GetWorkArea
    {
        /// <summary>
        /// Fixed at the origin, so every query targets the display that holds the point (0,0).
        /// </summary>
        private static Point GetWorkArea_aPoint = new System.Drawing.Point(0, 0);
        public static void GetWorkArea(ref int Left_Renamed, ref int Top, ref int Width, ref int Height)
        {
            Rectangle aRect = Screen.GetWorkingArea(GetWorkArea_aPoint);

            Left_Renamed = aRect.Left;
            Top = aRect.Top;
            Width = aRect.Width;
            Height = aRect.Height;
        }

        public static int WorkAreaWidth()
        {
            int Left_Renamed = 0;
            int Top = 0;
            int Width = 0;
            int Height = 0;

            GetWorkArea(ref Left_Renamed, ref Top, ref Width, ref Height);
            return Width;
        }

        public static int WorkAreaHeight()
        {
            int Left_Renamed = 0;
            int Top = 0;
            int Width = 0;
            int Height = 0;

            GetWorkArea(ref Left_Renamed, ref Top, ref Width, ref Height);
            return Height;
        }
    }
}
