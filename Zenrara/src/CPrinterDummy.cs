/*
 * Models a page for drawing: it keeps an orientation, pushes orientation changes to an optional
 * print queue's job ticket, and resizes the WPF drawing canvas to match. Page size in inches comes
 * from ADRAW. PrinterPixelWidth and PrinterPixelHeight read the queue's media capabilities and
 * return the shorter and the longer side, respectively. They fall back to Letter values 8.5 and 11
 * when there is no queue or a reading fails. A failure at the queue is logged and never thrown, so
 * callers always get a value or a completed orientation change.
 */
using System;

namespace Zenrara
{
    class CPrinterDummy
    {
        /// <summary>
        /// Set to Portrait at construction; the setter compares against it, so only a real change
        /// reaches the print ticket and the canvas.
        /// </summary>
        private PageOrientation m_Orientation;
        /// <summary>
        /// May be null; then an orientation change only resizes the canvas, and both size methods
        /// return their defaults.
        /// </summary>
        private System.Printing.PrintQueue thePrinterDummyPrintQueue;

        private void Class_Initialize_Renamed(System.Printing.PrintQueue aPrintQueue)
        {
            thePrinterDummyPrintQueue = aPrintQueue;
            m_Orientation = PageOrientation.Portrait;
        }

        public float ScaleTop
        {
            // Hardcoded
            get { return 0f; }
        }

        public float ScaleLeft
        {
            // Hardcoded
            get { return 0f; }
        }

        /// <summary>
        /// Comes from ADRAW's target page, not from the queue, and is the same in either
        /// orientation.
        /// </summary>
        public double ScaleWidthInInches
        {
            get { return ADRAW.TargetPageWidthWithDefault(); }
        }

        public double ScaleHeightInInches
        {
            get { return ADRAW.TargetPageHeightWithDefault(); }
        }

        public PageOrientation Orientation
        {
            get
            {
                return m_Orientation;
            }
            set
            {
                // Assigning the current orientation again leaves both the print ticket and the
                // canvas untouched.
                if (value == m_Orientation)
                {
                    return;
                }

                if (thePrinterDummyPrintQueue != null)
                {
                    if (value == PageOrientation.Portrait)
                    {
                        // If this fails the error is only logged; the new value is still stored
                        // and the canvas still resized below.
                        try
                        {
                            thePrinterDummyPrintQueue.CurrentJobSettings.CurrentPrintTicket.PageOrientation =
                                    System.Printing.PageOrientation.Portrait;
                        }
                        catch (System.Exception)
                        {
                            ClassLibrary1.LogWriter.WriteLog("Failed to set page orientation to Portrait.");
                        }
                    }
                    else
                    {
                        // Every value other than Portrait ends here, so only Landscape can reach
                        // it.
                        try
                        {
                            thePrinterDummyPrintQueue.CurrentJobSettings.CurrentPrintTicket.PageOrientation =
                                    System.Printing.PageOrientation.Landscape;
                        }
                        catch (System.Exception)
                        {
                            ClassLibrary1.LogWriter.WriteLog("Failed to set page orientation to Landscape.");
                        }
                    }
                }

                m_Orientation = value;

                // Make sure Canvas1 is consistent with this new Orientation, in Wpf.
                if (m_Orientation == PageOrientation.Portrait)
                {
                    ADRAW.mf_wpf.Canvas1.Width = MODULE2.PixelsFromInches(ADRAW.TargetPageWidthWithDefault());
                    ADRAW.mf_wpf.Canvas1.Height = MODULE2.PixelsFromInches(ADRAW.TargetPageHeightWithDefault());
                }
                else
                {
                    ADRAW.mf_wpf.Canvas1.Width = MODULE2.PixelsFromInches(ADRAW.TargetPageHeightWithDefault());
                    ADRAW.mf_wpf.Canvas1.Height = MODULE2.PixelsFromInches(ADRAW.TargetPageWidthWithDefault());
                }
            }
        }

        /// <summary>
        /// Values 1 and 2 match the constants named in the trailing comments.
        /// </summary>
        public enum PageOrientation
        {
            Portrait = 1, // vbPRORPortrait
            Landscape = 2, // vbPRORLandscape
        }

        public CPrinterDummy(System.Printing.PrintQueue aPrintQueue)
        {
            Class_Initialize_Renamed(aPrintQueue);
        }

        /// <summary>
        /// Gives the shorter media side, so the answer is the same whichever way the queue orients
        /// the page; for 816 by 1056 it returns 816.
        /// </summary>
        internal double PrinterPixelWidth()
        {
            if (thePrinterDummyPrintQueue == null)
            {
                // Default: Letter width.
                return 8.5;
            }

            // Each side is read by its own capabilities call and try, so each failure is logged
            // separately; a single failure is enough to force the 8.5 fallback.
            double? aWidth = null;
            try
            {
                aWidth = thePrinterDummyPrintQueue.GetPrintCapabilities().OrientedPageMediaWidth;
            }
            catch (System.Exception)
            {
                ClassLibrary1.LogWriter.WriteLog("Failed to obtain OrientedPageMediaWidth.");
            }

            double? aHeight = null;
            try
            {
                aHeight = thePrinterDummyPrintQueue.GetPrintCapabilities().OrientedPageMediaHeight;
            }
            catch (System.Exception)
            {
                ClassLibrary1.LogWriter.WriteLog("Failed to obtain OrientedPageMediaHeight.");
            }

            if (null == aWidth || null == aHeight)
            {
                return 8.5;
            }

            // With equal sides aHeight is returned, which is the same number.
            if (aHeight > aWidth)   // Return the smaller dimension. 
            {
                return System.Convert.ToDouble(aWidth);
            }
            else
            {
                return System.Convert.ToDouble(aHeight);
            }
        }

        // Get the larger of OrientedPageMediaHeight, and OrientedPageMediaWidth
        internal double PrinterPixelHeight()
        {
            if (thePrinterDummyPrintQueue == null)
            {
                // By definition.
                return 11;
            }

            double? aWidth = null;
            try
            {
                aWidth = thePrinterDummyPrintQueue.GetPrintCapabilities().OrientedPageMediaWidth;
            }
            catch (System.Exception)
            {
                ClassLibrary1.LogWriter.WriteLog("Failed to obtain OrientedPageMediaWidth.");
            }

            double? aHeight = null;
            try
            {
                aHeight = thePrinterDummyPrintQueue.GetPrintCapabilities().OrientedPageMediaHeight;
            }
            catch (System.Exception)
            {
                ClassLibrary1.LogWriter.WriteLog("Failed to obtain OrientedPageMediaHeight.");
            }

            if (null == aWidth || null == aHeight)
            {
                return 11;
            }

            if (aHeight > aWidth)   // Return larger dimension.
            {
                return System.Convert.ToDouble(aHeight);
            }
            else
            {
                return System.Convert.ToDouble(aWidth);
            }
        }
    }
}
