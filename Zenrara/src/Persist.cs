/*
 * Holds default ellipse and box sizes in static fields shared by all callers. Init copies them
 * from CConfig.ConfigZenrara, and SaveAll writes them back, so edits reach the config only on
 * SaveAll. Until Init runs, the fields read as zero.
 */
using System;
using System.Linq;

namespace Zenrara
{
    class Persist
    {
        const string STR_ELLIPSEWIDTH = "EllipseWidth";
        const string STR_ELLIPSEHEIGHT = "EllipseHeight";
        const string STR_BOXWIDTH = "BoxWidth";
        const string STR_BOXHEIGHT = "BoxHeight";

        // Default Ellipse Styles
        static double m_EllipseWidth;
        static double m_EllipseHeight;
        static double m_BoxWidth;
        static double m_BoxHeight;

        public static void Init()
        {
            // Init assigns the fields directly, bypassing the setters' minimum, so config values
            // below it stay until a setter runs.
            m_EllipseWidth = CConfig.ConfigZenrara.EllipseWidth;   // SOURCE OF ALL THESE = CConfig.ConfigZenrara;
            m_EllipseHeight = CConfig.ConfigZenrara.EllipseHeight;
            m_BoxWidth = CConfig.ConfigZenrara.BoxWidth;
            m_BoxHeight = CConfig.ConfigZenrara.BoxHeight;
        }

        public static void SaveAll()
        {
            // Ellipse and Box Defaults
            CConfig.ConfigZenrara.EllipseWidth = m_EllipseWidth;
            CConfig.ConfigZenrara.EllipseHeight = m_EllipseHeight;
            CConfig.ConfigZenrara.BoxWidth = m_BoxWidth;
            CConfig.ConfigZenrara.BoxHeight = m_BoxHeight;
        }

        public static double EllipseWidth
        {
            get { return m_EllipseWidth; }
            // Clamps to at least PixelsFromInches(0.15); assigning 0 or a negative stores that
            // minimum, and the three setters below clamp the same way.
            set { m_EllipseWidth = System.Math.Max(value, MODULE2.PixelsFromInches(0.15)); }
        }

        public static double EllipseHeight
        {
            get { return m_EllipseHeight; }
            set { m_EllipseHeight = System.Math.Max(value, MODULE2.PixelsFromInches(0.15)); }
        }

        public static double BoxWidth
        {
            get { return m_BoxWidth; }
            set { m_BoxWidth = System.Math.Max(value, MODULE2.PixelsFromInches(0.15)); }
        }

        public static double BoxHeight
        {
            get { return m_BoxHeight; }
            set { m_BoxHeight = System.Math.Max(value, MODULE2.PixelsFromInches(0.15)); }
        }
    }
}
