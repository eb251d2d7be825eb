/*
 * Handles zooming and the magnifier loupe for the canvas view, and answers WPF's CanExecute
 * queries for the window's routed commands. Zooming resizes OuterViewBox, which scales Canvas1
 * inside MyScrollViewer, and then scrolls so that a chosen canvas point sits in the middle of the
 * viewport; Wpf_zoom_page returns the box to automatic size. The loupe is a VisualBrush on
 * LoupeEllipse that paints OuterViewBox. Mouse moves shift the brush's viewbox, and wheel turns
 * resize it, with the magnification kept in MODULE2.LoupeMagnification. When the loupe is hidden,
 * the wheel changes the zoom instead. Each CanExecute handler reads the Enabled flag of one
 * ADRAW.zbutton entry through IsCommandEnabled, so that table decides whether each bound command
 * may run.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Shapes;

namespace Zenrara
{
    public partial class Wpf_Mform : Window
    {
        /// <summary>
        /// readonly fixes only the reference, so code can still change the list's five strings
        /// through it.
        /// </summary>
        readonly List<string> suggestions = new List<string> { "abc1", "abc2", "xyzu1", "xyzu23", "xyzu234" };
        bool EventsSubscribed = false;
        bool hasPendingParseData = true;
        bool SuppressSyntaxUIUpdateOnce = false;
        /// <summary>
        /// These three start with no earlier value: a null summary, the undefined parser type, and
        /// group -1. They keep those values until other code stores one.
        /// </summary>
        PDESummary[] CopyPathDiagramToSyntax_PreviousPDESummary = null;
        TestLexer.ParserTypeEnum CopyPathDiagramToSyntax_PreviousParserType = TestLexer.ParserTypeEnum.undefined;
        int CopyPathDiagramToSyntax_previousCurrentGroup = -1;
        bool editor_ViewSelectionChanged_Busy = false;
        internal string InitialView = "pathdiagram";
        TabItem TabControlView_SelectionChanged_PreviousTabItem = null;
        bool SuppressMouseMove = false;
        PrintDialog thePrintDialog = null;
        /// <summary>
        /// The path is built once per window by appending the file name straight onto whatever
        /// ZenraraTemp returns, so that string must end with a separator for the file to land
        /// inside the folder.
        /// </summary>
        readonly string XpsDocumentScratchFile = ClassLibrary1.GetPaths.ZenraraTemp() + "PathDiagrams.xps";
        /// <summary>
        /// Both brushes are read from SystemColors once, when the window is constructed.
        /// </summary>
        readonly SolidColorBrush BrushFocused = SystemColors.ControlDarkDarkBrush;
        readonly SolidColorBrush BrushUnfocused = SystemColors.ControlBrush;

        public Wpf_Mform()
        {
            // The license is registered before InitializeComponent, so registration is already
            // done when the XAML-declared controls are created.
            string licensee = "Sample Licensee Ltd";
            string licenseKey = "YOUR-ACTIPRO-LICENSE-KEY";
            ActiproSoftware.Products.ActiproLicenseManager.RegisterLicense(licensee, licenseKey);
            InitializeComponent();
            // LoupeEllipse's fill must be a VisualBrush, or this cast throws. Pointing its Visual
            // at OuterViewBox makes the loupe paint the same scaled content that the scroll viewer
            // shows.
            VisualBrush theVisualBrush = (VisualBrush)this.LoupeEllipse.Fill;
            theVisualBrush.Visual = this.OuterViewBox;
            // From here on, TheCanvas refers to the XAML canvas Canvas1.
            TheCanvas = Canvas1;
            // An empty property name makes the list box sort its items by their own values, in
            // ascending order, rather than by one of their properties.
            ListboxAmwFiles.Items.SortDescriptions.Add(new System.ComponentModel.SortDescription("", System.ComponentModel.ListSortDirection.Ascending));
            // Subscription runs last, after InitializeComponent has created the named controls
            // that the handlers touch.
            SubscribeToEvents();
        }

        /// <summary>
        /// Writes a heading line and then the scroll viewer's and OuterViewBox's height measures to
        /// the console. OuterViewBox.Height prints NaN while the box is auto-sized, for example
        /// after Wpf_zoom_page.
        /// </summary>
        private void Owo_ShowHeights(string message)
        {
            System.Console.WriteLine("------- " + message + " ----------");
            System.Console.WriteLine("ScrollableHeight " + this.MyScrollViewer.ScrollableHeight.ToString());
            System.Console.WriteLine("ExtentHeight " + this.MyScrollViewer.ExtentHeight.ToString());
            System.Console.WriteLine("ActualHeight " + this.MyScrollViewer.ActualHeight.ToString());
            System.Console.WriteLine("ViewportHeight " + this.MyScrollViewer.ViewportHeight.ToString());
            System.Console.WriteLine("MyViewBox.height " + OuterViewBox.Height.ToString());
            System.Console.WriteLine("MyViewBox.ActualHeight " + this.OuterViewBox.ActualHeight.ToString());
        }

        /// <summary>
        /// Zooms and scrolls so that the canvas rectangle (x1,y1)-(x2,y2) fills the viewport along
        /// its limiting side, keeping the canvas aspect ratio. Worked example: canvas 1000x800,
        /// viewport 500x400 and rectangle (100,100)-(300,200) give a box of 2500x2000 scrolled to
        /// offsets (250,175).
        /// </summary>
        public void Wpf_ZoomToRectangle(double x1, double y1, double x2, double y2)
        {
            // The rectangle in units of Canvas is (x1,y1)-(x2,y2)

            if ((Math.Abs(x2 - x1) < 10.0) || (Math.Abs(y2 - y1) < 10.0))
            {
                // A rectangle narrower or shorter than 10 canvas units leaves the zoom unchanged.
                // This also keeps the divisions below away from near-zero widths and heights.
                return;
            }

            // The layout is refreshed first, so ViewportWidth and ViewportHeight match the current
            // window size before they are used.
            this.MyScrollViewer.UpdateLayout();

            // Each scale factor says how many rectangle widths or heights fit across the canvas.
            // In the example, 1000/200 gives scale_x 5, and 800/100 gives scale_y 8.
            double scale_x = this.Canvas1.Width / (x2 - x1);
            double scale_y = this.Canvas1.Height / (y2 - y1);

            // Compares aspect ratios to find the limiting side. The viewport gives 400/500 = 0.8
            // and the rectangle gives 100/200 = 0.5, so the rectangle is relatively wider and its
            // width must fill the viewport.
            if ((this.MyScrollViewer.ViewportHeight / this.MyScrollViewer.ViewportWidth) >
                ((y2-y1)/(x2 - x1)))
            {
                // Width case: the box width is 500*5 = 2500, and the height keeps the canvas ratio
                // at 2500*800/1000 = 2000. The 200-unit-wide rectangle then spans 2500*200/1000 =
                // 500 pixels, exactly the viewport width.
                this.OuterViewBox.Width = this.MyScrollViewer.ViewportWidth * scale_x;
                this.OuterViewBox.Height = this.OuterViewBox.Width * Canvas1.Height / Canvas1.Width;
            }
            else
            {
                // The height case mirrors the width case: the rectangle's height fills the
                // viewport, and the width follows from the canvas ratio.
                this.OuterViewBox.Height = this.MyScrollViewer.ViewportHeight * scale_y;
                this.OuterViewBox.Width = this.OuterViewBox.Height * Canvas1.Width / Canvas1.Height;
            }
            this.MyScrollViewer.UpdateLayout();   /* Forcing the layout to be updated may seem
              like an unnecessary step but the value for the MyScrollViewer.ViewportWidth cannot
              be obtained without updating the layout. */
            

            MyScrollViewer.ScrollToHorizontalOffset(
                OuterViewBox.Width * ((x1 + x2) / 2.0 / Canvas1.Width) - 0.5 * MyScrollViewer.ViewportWidth);
            // Together with the horizontal call above, this places the rectangle's centre at the
            // viewport's centre. With the example numbers, horizontal = 2500*(200/1000) - 250 =
            // 250 and vertical = 2000*150/800 - 200 = 175.
            MyScrollViewer.ScrollToVerticalOffset(
                OuterViewBox.Height * ((y1 + y2) / 2.0) / Canvas1.Height - 0.5 * MyScrollViewer.ViewportHeight);
        }
        /// <summary>
        /// Setting Width and Height to NaN means Auto in WPF, so the box stops forcing a size and
        /// fits its container again. The layout update applies that change at once.
        /// </summary>
        public void Wpf_zoom_page()
        {
            this.OuterViewBox.Height = System.Double.NaN;
            this.OuterViewBox.Width = System.Double.NaN;
            this.MyScrollViewer.UpdateLayout();
        }
        /// <summary>
        /// Returns false when the zbutton table is null. The catch also turns any exception from
        /// the lookup, such as an index past the end of the table or a null entry, into false, so
        /// the CanExecute handlers below never throw from here.
        /// </summary>
        private bool IsCommandEnabled(ADRAW.Cmd aCmd)
        {
            if (ADRAW.zbutton == null) return false;
            try
            {
                // The enum value is used directly as the table index, so each ADRAW.Cmd value must
                // equal the position of its entry in zbutton.
                return ADRAW.zbutton[(int)aCmd].Enabled;
            }
            catch(Exception)
            {
                return false;
            }
        }
        internal bool wpfSystemShutdownWasAttempted = false;
        bool Wpf_Mform_BeenHere = false;
        /// <summary>
        /// Keeps the loupe over the pointer: it centres both the brush's viewbox and the loupe
        /// canvas on the mouse position measured in MyScrollViewer.
        /// </summary>
        private void MyScrollViewer_PreviewMouseMove(object sender, MouseEventArgs e)
        {
            // The pointer is tracked only while the loupe is shown.
            if (LoupeCanvas.IsVisible == false) return;
            VisualBrush theVisualBrush = (VisualBrush)this.LoupeEllipse.Fill;
            Point PositionOnOuterWindow = e.GetPosition(MyScrollViewer);
            Rect theViewbox = theVisualBrush.Viewbox;
            // Half sizes are used so the viewbox is centred rather than anchored at its corner.
            double w = 0.5 * theViewbox.Width;
            double h = 0.5 * theViewbox.Height;
            // For example, a 40x40 viewbox with the pointer at (200,150) gets X 180 and Y 130.
            // Rect is a struct, so the changed copy must be assigned back to the brush below to
            // take effect.
            theViewbox.X = PositionOnOuterWindow.X - w;
            theViewbox.Y = PositionOnOuterWindow.Y - h;
            theVisualBrush.Viewbox = theViewbox;
            // This centres the loupe canvas on the pointer. For example, an ellipse 120 wide with
            // the pointer at X 200 gives a left edge of 140.
            Canvas.SetLeft(this.LoupeCanvas, PositionOnOuterWindow.X - 0.5 * LoupeEllipse.Width);
            Canvas.SetTop(this.LoupeCanvas, PositionOnOuterWindow.Y - 0.5 * LoupeEllipse.Height);
        }
        /// <summary>
        /// Sizes the loupe's viewbox from the current magnification and re-centres it on the
        /// pointer. Callers run it after MODULE2.LoupeMagnification changes. It does nothing while
        /// LoupeEllipse is null.
        /// </summary>
        internal void ZoomChanged0()
        {
            if (LoupeEllipse != null)      // LoupeEllipse is a NamedObject within the XAML
            {
                // The viewbox side is the ellipse height divided by the magnification. An ellipse
                // 120 high at magnification 3 shows a 40x40 patch, which the ellipse draws three
                // times larger.
                double d = LoupeEllipse.Height / MODULE2.LoupeMagnification;
                VisualBrush theVisualBrush = (VisualBrush)this.LoupeEllipse.Fill;
                Rect theViewbox = theVisualBrush.Viewbox;
                theViewbox.Width = d;
                theViewbox.Height = d;
                // There are no event args here, so the pointer is read through Mouse, relative to
                // MyScrollViewer as in the move handler. Both methods therefore place the viewbox
                // by the same rule.
                Point PositionOnOuterWindow = Mouse.GetPosition(this.MyScrollViewer);
                double w = 0.5 * theViewbox.Width;
                double h = 0.5 * theViewbox.Height;
                theViewbox.X = PositionOnOuterWindow.X - w;
                theViewbox.Y = PositionOnOuterWindow.Y - h;
                theVisualBrush.Viewbox = theViewbox;
            }
        }
        /// <summary>
        /// This is a tunneling preview handler, so it sees the wheel before the scroll viewer does.
        /// The loupe's visibility decides whether the wheel changes loupe magnification or diagram
        /// zoom.
        /// </summary>
        private void Canvas1_PreviewMouseWheel(object sender, MouseWheelEventArgs e)
        {
            if (LoupeCanvas.IsVisible)
            {
                MouseWheelLoupe(sender, e);
            }
            else
            {
                MouseWheelZoom(sender, e);
            }
        }
        /// <summary>
        /// Turns one wheel event into one zoom step through MODULE2.Zoom_factor. Only the sign of
        /// Delta is used, so each event counts as a single step whatever its size.
        /// </summary>
        private void MouseWheelZoom(object sender, MouseWheelEventArgs e)
        {
            try
            {
                // Each step changes the zoom by about 3 percent: wheel up passes 1/0.97 ≈ 1.031,
                // and wheel down passes 0.97. One step up followed by one step down therefore
                // returns roughly to the starting zoom.
                float a = 0.97f;
                if (e.Delta > 0)
                {
                    MODULE2.Zoom_factor(1.0f / a);
                }
                else
                {
                    MODULE2.Zoom_factor(a);
                }

                // Marking the preview event handled stops the scroll viewer's own wheel scrolling.
                // If the zoom call throws, this line is skipped and the default scrolling still
                // happens.
                e.Handled = true;
            }
            catch (Exception exc)
            {
                // Exceptions go to the shared handler rather than escaping the event.
                ClassLibrary1.GEHandlerModule.GEHandler(exc);
            }
        }
        /// <summary>
        /// Changes loupe magnification by one step per wheel event, keeps it between 1 and 10, and
        /// then redraws the loupe through ZoomChanged0.
        /// </summary>
        private void MouseWheelLoupe(object sender, MouseWheelEventArgs e)
        {
            try
            {
                // Each step multiplies or divides the magnification by 1.1, so steps up and down
                // cancel each other.
                double c = 1.1;
                if (e.Delta > 0)
                {
                    MODULE2.LoupeMagnification *= c;
                }
                else
                {
                    MODULE2.LoupeMagnification /= c;
                }
                // The magnification is clamped to the range 1 to 10. For example, 9.5*1.1 = 10.45
                // becomes 10, and 1.05/1.1 ≈ 0.95 becomes 1.
                if (MODULE2.LoupeMagnification < 1.0) MODULE2.LoupeMagnification = 1.0;
                if (MODULE2.LoupeMagnification > 10.0) MODULE2.LoupeMagnification = 10.0;
                // Recomputes the viewbox so the new magnification shows at once, before the mouse
                // moves again.
                this.ZoomChanged0();

                e.Handled = true;
            }
            catch (Exception exc)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(exc);
            }
        }
        /// <summary>
        /// Sets nothing, so e.CanExecute keeps its default of false and e.Handled stays false.
        /// </summary>
        private void CommandBinding_CanExecute(object sender, System.Windows.Input.CanExecuteRoutedEventArgs e)
        {
        }
        /// <summary>
        /// Each handler from here on answers WPF's CanExecute query for one routed command by
        /// reading one ADRAW.Cmd entry. Changes to an entry's Enabled flag show up the next time
        /// WPF queries.
        /// </summary>
        private void Cmd002_Unobserved_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Unobserved);
        }
        /// <summary>
        /// Reads the Path entry, not an entry named Arrow.
        /// </summary>
        private void Cmd003_Arrow_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Path);
        }
        private void Cmd004_Covar_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Covar);
        }
        private void Cmd005_Erase_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Erase_c);
        }
        private void Cmd006_Title_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Title);
        }
        /// <summary>
        /// Reads the CalculateEstimates entry.
        /// </summary>
        private void Cmd007_Zenrara_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.CalculateEstimates);
        }
        private void Cmd008_Zoom_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Zoom);
        }
        private void Cmd009_Move_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Move);
        }
        private void Cmd010_Copy_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Copy);
        }
        /// <summary>
        /// Reads Select_c, the entry name used for Select.
        /// </summary>
        private void Cmd014_Select_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Select_c);
        }
        private void Cmd020_SpaceH_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.SpaceH);
        }
        private void Cmd021_SpaceV_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.SpaceV);
        }
        private void Cmd022_Toggle_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Toggle);
        }
        private void Cmd023_MoveP_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.MoveP);
        }
        /// <summary>
        /// Reads the Shape entry.
        /// </summary>
        private void Cmd024_CShape_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Shape);
        }
        /// <summary>
        /// Reads the Magnifier entry.
        /// </summary>
        private void Cmd025_Loupe_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Magnifier);
        }
        private void Cmd030_Scroll_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Scroll);
        }
        private void Cmd031_ZoomIn_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.ZoomIn);
        }
        private void Cmd032_ZoomOut_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.ZoomOut);
        }
        private void Cmd033_ZoomPage_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.ZoomPage);
        }
        private void Cmd037_PageFit_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.PageFit);
        }
        private void Cmd038_NewFile_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.NewFile);
        }
        private void Cmd039_OldFile_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.OldFile);
        }
        private void Cmd040_SaveFile_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.SaveFile);
        }
        private void Cmd041_SaveFileAs_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.SaveFileAs);
        }
        private void Cmd042_ViewOut_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.ViewOutput);
        }
        private void Cmd043_DataFile_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.DataFile);
        }
        private void Cmd044_Print_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Print);
        }
        private void Cmd045_PSetup_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.PSetup);
        }
        /// <summary>
        /// Reads Exit_c, the entry name used for Exit.
        /// </summary>
        private void Cmd046_Exit_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Exit_c);
        }
        private void Cmd051_Undo_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Undo);
        }
        private void Cmd052_Redo_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Redo);
        }
        private void Cmd053_ClipB_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Clipboard);
        }
        private void Cmd054_Square_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Square);
        }
        private void Cmd055_Golden_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Golden);
        }
        private void Cmd056_Arrange_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Arrange);
        }
        private void Cmd057_Help_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Help);
        }
        private void Cmd058_About_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.About);
        }
        private void Cmd059_WhatIs_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.WhatIs);
        }
        private void Cmd060_FullScreen_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.FullScreen);
        }
        private void Cmd066_Pretty_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Pretty);
        }
        private void Cmd067_SelectA_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.SelectAll);
        }
        private void Cmd068_Deselect_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.DeselectAll);
        }
        private void Cmd070_Backup_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Backup);
        }
        private void Cmd071_Lab_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Lab);
        }
        private void Cmd072_Outline_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Outline);
        }
        /// <summary>
        /// Reads the PreserveSymmetries entry.
        /// </summary>
        private void Cmd074_Smart_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.PreserveSymmetries);
        }
        private void Cmd075_Rotate_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Rotate);
        }
        private void Cmd076_Reflect_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Reflect);
        }
        private void Cmd077_Indicator_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Indicator);
        }
        private void Cmd078_Unique_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Unique);
        }
        private void Cmd079_Df_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Df);
        }
        private void Cmd080_Link_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Link);
        }
        private void Cmd083_Refresh_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Refresh);
        }
        private void Cmd085_PropObject_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.PropObject);
        }
        private void Cmd086_PropDrag_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.PropDrag);
        }
        private void Cmd087_PropInterface_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.PropInterface);
        }
        private void Cmd088_PropAnalysis_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.PropAnalysis);
        }
        private void Cmd089_ListModelVariables_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.ListModelVariables);
        }
        private void Cmd090_ListDataVariables_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.ListDataVariables);
        }
        private void Cmd091_ListParameters_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.ListParameters);
        }
        private void Cmd092_Matrix_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Matrix);
        }
        private void Cmd093_ManageModels_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.ManageModels);
        }
        private void Cmd094_ManageGroups_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.ManageGroups);
        }
        private void Cmd095_NewWithTemplate_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.NewWithTemplate);
        }
        private void Cmd096_SaveTemplate_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.SaveTemplate);
        }
        private void Cmd098_Stop_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Stop_c);
        }
        private void Cmd101_Observed_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Observed);
        }
        private void Cmd102_ListFont_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.ListFont);
        }
        private void Cmd103_OnTheWeb_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.OnTheWeb);
        }
        private void Cmd104_FileManager_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.FileManager);
        }
        private void Cmd105_Plugins_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Plugins);
        }
        /// <summary>
        /// Reads the ProgramEditor entry.
        /// </summary>
        private void Cmd106_BasicEditor_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.ProgramEditor);
        }
        private void Cmd107_SpecificationSearch_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.SpecificationSearch);
        }
        private void Cmd108_MultipleGroupAnalysis_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.MultipleGroupAnalysis);
        }
        private void Cmd109_SeedManager_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.SeedManager);
        }
        private void Cmd110_Bayesian_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Bayesian);
        }
        private void Cmd111_Imputation_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Imputation);
        }
        private void Cmd112_DataRecode_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.DataRecode);
        }
        /// <summary>
        /// The only handler that does work before its lookup.
        /// </summary>
        private void Cmd113_Paste_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // Runs on every query before the lookup, so whatever it changes in the Paste entry is
            // seen by this same query. Because WPF queries CanExecute often, this call runs often
            // too.
            MODULE2.EnableDisablePaste();
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.Paste);
        }
        private void Cmd114_WriteProgram_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.WriteProgram);
        }
        private void Cmd115_BrowsePathDiagrams_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.BrowsePathDiagrams);
        }
        private void Cmd116_ViewApiLog_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.ViewApiLog);
        }
        private void Cmd117_DSeparation_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.DSeparation);
        }
        private void Cmd118_ExportDAGitty_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.ExportDAGitty);
        }
        private void Cmd119_ExportLavaan_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.ExportLavaan);
        }
        private void Cmd120_ExportOpenMx_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.ExportOpenMx);
        }
        private void Cmd121_FileExplorer_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.FileExplorer);
        }

        /// <summary>
        /// As with every handler here, an ADRAW.Cmd value whose index has no zbutton entry yields
        /// false through the catch in IsCommandEnabled.
        /// </summary>
        private void Cmd122_ExportStan_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.ExportStan);
        }

        private void Cmd123_VersionCommit_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.VersionCommit);
        }

        private void Cmd124_VersionsView_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.VersionsView);
        }

        /// <summary>
        /// The spare-command handlers follow the same pattern and report whatever Enabled flag
        /// their entries hold.
        /// </summary>
        private void Cmd125_SpareCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.SpareCommand);
        }

        private void Cmd126_SpareCommand2_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.SpareCommand2);
        }

        private void Cmd127_SpareCommand3_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.SpareCommand3);
        }

        /// <summary>
        /// Last of the handlers; a new command needs both an ADRAW.Cmd value whose number matches
        /// its zbutton position and a handler like these.
        /// </summary>
        private void Cmd128_SpareCommand4_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = IsCommandEnabled(ADRAW.Cmd.SpareCommand4);
        }
    }
}
