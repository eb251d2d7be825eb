/*
 * Shows a strip of thumbnails, one per .amw file in the path-diagram folder, and lets the user
 * pick and open one. Each thumbnail is drawn by reading its file into the shared ADRAW object
 * collection while the main window's drawing canvas is pointed at a new thumbnail canvas and then
 * pointed back. Selection is kept in SelectedGrid and moved by mouse clicks and the Left and Right
 * keys; Enter or a double-click opens the selected file. CreateThumbnails stows the current model
 * group first and shows it again afterward, because reading thumbnails replaces the shared drawing
 * objects.
 */
using System;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Interop;
using ClassLibrary1;

namespace Zenrara
{
    /// <summary>
    /// Interaction logic for WindowPDBrowser.xaml
    /// </summary>
    public partial class WindowPDBrowser : Window
    {
        /// <summary>
        /// Margin for each thumbnail cell; the first AddCanvas call replaces it with 5 on every
        /// side.
        /// </summary>
        Thickness AddCanvas_theMargin = new Thickness(5, 5, 5, 0);
        bool AddCanvas_beenHere = false;
        GridLengthConverter AddCanvas_glc;
        /// <summary>
        /// Builds a thumbnail cell and appends it to TheStackPanel. Row 0 (star height) holds
        /// Border, Viewbox and Canvas, so the page-sized canvas is scaled to fit, and row 1 (22 px)
        /// holds the label. Border must be child 0 and TextBlock child 1, because LabelFromGrid,
        /// SetSelectedThumbnail and OpenAmwFile fetch them by index.
        /// </summary>
        Canvas AddCanvas(double theHeight, double theWidth, string theLabel)
        {
            if (!AddCanvas_beenHere)
            {
                AddCanvas_beenHere = true;
                AddCanvas_glc = new GridLengthConverter();
                AddCanvas_theMargin = new Thickness(5);
            }
            // A transparent background, unlike a null one, lets hit testing report the grid itself
            // for clicks over its empty area.
            Grid newGrid = new Grid()
            {
                Background = Brushes.Transparent,
            };
            RowDefinition R1 = new RowDefinition();
            RowDefinition R2 = new RowDefinition();
            R1.Height = (GridLength)AddCanvas_glc.ConvertFrom("*");
            R2.Height = (GridLength)AddCanvas_glc.ConvertFrom(22);
            newGrid.RowDefinitions.Add(R1);
            newGrid.RowDefinitions.Add(R2);
            newGrid.Margin = AddCanvas_theMargin;

            Viewbox vb = new Viewbox();

            Border b = new Border();
         
            newGrid.Children.Add(b);
            Grid.SetRow(b, 0);
            b.Child = vb;


            TextBlock tb = new TextBlock()
            {
                Text = theLabel,
                HorizontalAlignment = System.Windows.HorizontalAlignment.Center
            };
            newGrid.Children.Add(tb);
            Grid.SetRow(tb, 1);


            // Sized to the page in pixels, so the Viewbox scales the whole page down to the cell.
            Canvas c = new Canvas
            {
                Width = theWidth,
                Height = theHeight,
                Background = Brushes.Beige
            };


            vb.Child = c;

            TheStackPanel.Children.Add(newGrid);

            return c;
        }

        /// <summary>
        /// Currently highlighted cell; null until SetSelectedThumbnail first runs.
        /// </summary>
        Grid SelectedGrid = null;
        public WindowPDBrowser()
        {
            InitializeComponent();
        }

        public void CreateThumbnails()
        {

            // The group is shown again in finally, so the model is restored even when thumbnail
            // creation throws.
            MODULE1.Stow_current_group();
            try
            {
                CreateThumbnails0();

            }
            finally
            {
                GRAPHOUT.ShowCurrentModelGroup();
            }
        }

        public void CreateThumbnails0()
        {
            string[] thePaths;
            // Only the folder's top level is searched. A failing file gets an error message naming
            // it, and the loop moves on to the rest.
            thePaths = Directory.GetFiles(CPDViewerPath.GetValue(), "*.amw", SearchOption.TopDirectoryOnly);
            int errorFlag;
            foreach (string p in thePaths)
            {
                try
                {
                    errorFlag = CreateThumbnail(p);
                }
                catch (Exception)
                {
                    errorFlag = 1;
                }
                if (errorFlag != 0)
                {
                    Su.ErrorMsgBox(Rr.XrMacro("11309_An error occurred while attempting to display a thumbnail for the file, %1.", Path.GetFileName(p)));
                }
            }
        }

        void SelectInitialThumbnail()
        {
            // Selects the cell whose label equals the open model's file name, ignoring case, else
            // the first cell; with no cells nothing is selected.
            string theMethodFileName = Path.GetFileNameWithoutExtension(LD.CDbfile.TheAmwFileName);
            theMethodFileName = theMethodFileName.ToLower();
            foreach (Grid aGrid in TheStackPanel.Children)
            {
                if (LabelFromGrid(aGrid).ToLower() == theMethodFileName)
                {
                    SetSelectedThumbnail(aGrid);
                    return;
                }
            }
            if (TheStackPanel.Children.Count > 0)
                SetSelectedThumbnail((Grid)TheStackPanel.Children[0]);
        }

        string LabelFromGrid(Grid aGrid)
        {
            TextBlock tb = (TextBlock)aGrid.Children[1];
            return tb.Text;
        }




        /// <summary>
        /// Returns 0 on success and 1 if the file cannot be opened or drawing fails; once opened,
        /// the reader is closed in finally on every path.
        /// </summary>
        public int CreateThumbnail(string fileName)
        {
            CZenraraStreamReader zenraraReader;
            try
            {
                zenraraReader = new CZenraraStreamReader(fileName);
            }
            catch (Exception)
            {
                return 1;
            }
            try
            {
                return CreateThumbnail0(fileName, zenraraReader);
            }
            catch (Exception)
            {
                return 1;
            }
            finally
            {
                if (zenraraReader != null)
                {
                    zenraraReader.DoClose();
                }
            }
        }
        /// <summary>
        /// Reads header lines up to the "!@!ob" marker, then an object count and that many objects,
        /// drawing them onto a new thumbnail canvas. Reaching the end of the file before the marker
        /// returns 1 before any cell is added.
        /// </summary>
        public int CreateThumbnail0(string path, CZenraraStreamReader zenraraReader)
        {

            // Starts from an empty object collection so objects from the previous file are not
            // drawn again.
            ADRAW.Objects = null;
            ADRAW.Objects = new PDElementCollection();
            ADRAW.NObjects = 0;

            double thePageHeight = 0.0;
            double thePageWidth = 0.0;
            bool theLandscape = false;
            string s;
            int k;
            double d;
            int q;
            while (true)
            {
                if (zenraraReader.AtEof())
                {
                    return 1;
                }
                s = zenraraReader.DoLineInput();
                // Text after the first '=' is parsed as inches and converted to pixels; a zero
                // value leaves the size unset.
                if (s.StartsWith("page_height"))
                {
                    k = s.IndexOf("=");
                    d = double.Parse(s.Substring(k + 1));
                    if (d != 0.0)
                        thePageHeight = MODULE2.PixelsFromInches(d);
                }
                else if (s.StartsWith("page_width"))
                {
                    q = s.IndexOf("=");
                    d = double.Parse(s.Substring(q + 1));
                    if (d != 0.0)
                        thePageWidth = MODULE2.PixelsFromInches(d);
                }
                else if (s.StartsWith("GraphicsOrientation"))
                {
                    int ix;
                    string theOrientation;
                    ix = s.IndexOf("=");
                    theOrientation = s.Substring(ix + 1).Trim();
                    // Only the value "2" counts as landscape.
                    theLandscape = theOrientation == "2";
                }
                else if (s == "!@!at")
                {
                    Module1e.SetObjectAttributeMap(zenraraReader);
                }
                else if (s == "!@!ve" || s == "!@!version")
                {
                    ADRAW.VersionFromFile = zenraraReader.InputInteger();
                }
                // Separate from the chain above; the marker line ends header reading.
                if (s == "!@!ob")
                {
                    break;
                }
            }

            // If either dimension is missing, both fall back to the defaults: 11 inches high and
            // Module1e.PageWidthDefault wide.
            if (thePageHeight == 0.0 || thePageWidth == 0.0)
            {
                thePageHeight = MODULE2.PixelsFromInches(11);
                thePageWidth = MODULE2.PixelsFromInches(Module1e.PageWidthDefault);
            }

            // Landscape swaps the two, so the default page becomes default-width high and 11
            // inches wide.
            if (theLandscape)
            {
                ////// A Kludge to get landscape drawing right
                double t;
                t = thePageHeight;
                thePageHeight = thePageWidth;
                thePageWidth = t;
            }
            // Number of objects stored after the marker; the loop below reads exactly this many.
            int QQ = zenraraReader.InputInteger();

            Canvas theCanvas = AddCanvas(thePageHeight, thePageWidth, Path.GetFileNameWithoutExtension(path));
            // Objects read below draw onto TheCanvas, so it points at the thumbnail until finally
            // restores Canvas1.
            ADRAW.mf_wpf.TheCanvas = theCanvas;
            try
            {
                for (int k1 = 1; k1 <= QQ; k1++)
                {
                    // A true result means the object could not be read. The canvas is emptied, but
                    // its cell stays in the panel with its label.
                    if (Module1e.Read_object_from_file(zenraraReader) == true)
                    {
                        theCanvas.Children.Clear();
                        return 1;
                    }
                }


                Module1e.ReorderObjectsIfNecessary();
                MODULE2.DoUpdateQQThatWasPostponed();
                UIUpdateSuppressor.ForceUpdates();

            }
            catch (Exception)
            {
                theCanvas.Children.Clear();
                return 1;
            }
            finally
            {
                ADRAW.mf_wpf.TheCanvas = ADRAW.mf_wpf.Canvas1;
            }
            return 0;
        }

        /// <summary>
        /// Clears the old cell's border and gives the new one a 3-pixel blue border with a -3
        /// margin, so the border sits outside the content without changing the cell's size, then
        /// brings the cell into view.
        /// </summary>
        void SetSelectedThumbnail(Grid theGrid)
        {
            Border theBorder;
            if (SelectedGrid != null)
            {
                theBorder = (Border)SelectedGrid.Children[0];
                theBorder.Margin = new Thickness(0);
                theBorder.BorderThickness = new Thickness(0);
            }

            SelectedGrid = theGrid;
            theBorder = (Border)SelectedGrid.Children[0];
            theBorder.Margin = new Thickness(-3);
            theBorder.BorderThickness = new Thickness(3);
            theBorder.BorderBrush = Brushes.Blue;
            SelectedGrid.BringIntoView();
        }

        private void WindowPDBrowser_KeyUp(object sender, KeyEventArgs e)
        {
            // F1 shows this window's context help and marks the key handled.
            if (e.Key == Key.F1)
            {
                MODULE2.gContextHelper.ShowByContextID("4100");
                e.Handled = true;
            }
        }

        private void WindowPDBrowser_Loaded(object sender, RoutedEventArgs e)
        {
            Rr.LocalizeControlsOnWindow(this);
            Title = Rr.Xr("4100_Browse Path Diagrams");
            SelectInitialThumbnail();
        }


        private void WindowPDBrowser_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            OpenAmwFile();
        }

        /// <summary>
        /// Rebuilds the path from the folder, the cell's label and ".amw"; this works because the
        /// label is the file name without its extension. Does nothing when no cell is selected.
        /// </summary>
        void OpenAmwFile()
        {
            if (SelectedGrid != null)
            {
                TextBlock tb = (TextBlock)SelectedGrid.Children[1];
                ADRAW.mf_wpf.OpenAmwFile(Su.Append_separator(CPDViewerPath.GetValue()) + tb.Text + ".amw");
            }

        }


        /// <summary>
        /// Receives the result from HitTestCallback, which cannot return it directly; reset before
        /// each test.
        /// </summary>
        Grid TheHitGrid = null;
        Grid GetGridUnderMouse(Point mousePosition)
        {
            TheHitGrid = null;
            HitTestResultCallback callBack =
               new HitTestResultCallback(HitTestCallback);

            // Perform the hit test against a given portion of the visual object tree.
            VisualTreeHelper.HitTest(TheStackPanel, null, callBack,
                    new PointHitTestParameters(mousePosition));
            return TheHitGrid;
        }
        /// <summary>
        /// The first hit visual that is itself a Grid stops the search; hits on other visuals are
        /// passed over and the search goes on.
        /// </summary>
        private HitTestResultBehavior HitTestCallback(HitTestResult result)
        {

            // Retrieve the results of the hit test.
            TheHitGrid = result.VisualHit as Grid;

            if (TheHitGrid != null)
                return HitTestResultBehavior.Stop;
            else
                return HitTestResultBehavior.Continue;
        }

        /// <summary>
        /// Clicks that hit no Grid leave the selection unchanged.
        /// </summary>
        private void TheStackPanel_PreviewMouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            Grid theGrid;
            theGrid = GetGridUnderMouse(e.GetPosition(TheStackPanel));
            if (theGrid != null)
            {
                SetSelectedThumbnail(theGrid);
            }
        }

        /// <summary>
        /// Returns the position of the selected cell in TheStackPanel, or -1 when none is selected.
        /// </summary>
        int IndexOfGrid(Grid aGrid)
        {
            for(int k = 0; k < TheStackPanel.Children.Count; k++ )
            {
                if (TheStackPanel.Children[k] == SelectedGrid)
                    return k;
            }
            return -1;
        }

        /// <summary>
        /// Enter opens the selected file. Right and Left move the selection one cell, and the key
        /// is marked handled only when the selection moves, so at either end the key passes on.
        /// </summary>
        private void WindowPDBrowser_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Return)
            {
                e.Handled = true;
                OpenAmwFile();
                return;
            }

            if (e.Key == Key.Right)
            {

                int ix;
                ix = IndexOfGrid(SelectedGrid);
                if (ix != -1)
                {
                    if (ix < TheStackPanel.Children.Count - 1)
                    {
                        SetSelectedThumbnail((Grid)(TheStackPanel.Children[ix + 1]));
                        e.Handled = true;
                    }

                }
                return;
            }
            if (e.Key == Key.Left)
            {
                int ix;
                ix = IndexOfGrid(SelectedGrid);
                if (ix != -1)
                {
                    if (ix > 0)
                    {
                        SetSelectedThumbnail((Grid)(TheStackPanel.Children[ix - 1]));
                        e.Handled = true;
                    }
                }
                return;
            }
        }
    }
}
