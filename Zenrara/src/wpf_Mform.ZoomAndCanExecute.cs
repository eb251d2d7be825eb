/*
 * Handles zoom and the magnifier for the window's scrollable drawing, and decides which commands
 * are enabled. Mouse-wheel input does one of two things: if the loupe is visible it changes the
 * loupe's magnification, otherwise it zooms the drawing. A zoom picks a rectangle in drawingcanvas
 * units, resizes viewbox in proportion to that rectangle, and then scrolls so the rectangle's
 * centre sits in the middle of the viewport. Setting the viewbox size back to NaN restores
 * auto-fit, which the zoom checks treat as the whole-page state. Every CanExecute handler goes
 * through wpf_cmd_enabled, which reads the Enable flag in ContextMenu_cmds.
 */
using ClassLibrary1;
using System;
using System.IO;
using System.IO.Compression;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Shapes;
using System.Windows.Threading;
//-----
using static ClassLibrary1.GEHandlerModule;
using static Zenrara.FArrange;
using static Zenrara.FShape;
using static Zenrara.FDataViewEditor;
using static Zenrara.FExportStan;
using static Zenrara.FFile;
using static Zenrara.FMain;
using static Zenrara.FRunLd;
using static Zenrara.FSeeD;
using static Zenrara.FSelect;
using static Zenrara.FSrvZenrara;
using static Zenrara.FOutView;
using static Zenrara.FOutViewSub;
using static Zenrara.MCompile;
using static Zenrara.MModule;
using static Zenrara.MsubEdit;
using static Zenrara.MsubEditRoutedEventHandlers;
using static Zenrara.MsubEditRoutedEventHandlersB;
using static Zenrara.MsubFile;
using static Zenrara.MSubGeneral;
using static Zenrara.MsubRunAm;
using static Zenrara.MsubRunZenrara;
using static Zenrara.MSubSupplement;
using static Zenrara.MsubText;
using static Zenrara.MSubView;
using static Zenrara.MsubWinMain;
using static Zenrara.MWpf;
using static Zenrara.MWpfEngine;

namespace Zenrara {
    /// <summary>
    /// Interaction logic for wpf_Mform.xaml
    /// </summary>
    public partial class wpf_Mform : Window {

        // 最初(コンストラクタ)で一度だけzoom_page()を呼べば、描画とサイズ取得を後で行うことができる
        void wpf_Mform_zoom_page(double zoomFactor) {
            // Layout must be current before the viewport size and the translated corner points can
            // be read.
            scroll.UpdateLayout();

            // The corners start as the viewport's own top-left (0,0) and bottom-right corners, in
            // the coordinates of scroll.
            double x1 = 0;
            double y1 = 0;
            double x2 = x1 + scroll.ViewportWidth;
            double y2 = y1 + scroll.ViewportHeight;

            // get point of scroll
            Point p1 = scroll.TranslatePoint(new Point(x1, y1), drawingcanvas);
            // After translation, p1 and p2 bound the part of the canvas that is visible now, in
            // canvas units.
            Point p2 = scroll.TranslatePoint(new Point(x2, y2), drawingcanvas);

            double _x1 = p1.X;
            double _x2 = p2.X;
            double _y1 = p1.Y;
            double _y2 = p2.Y;

            // 描画領域の描画、論理幅論理高さ取得のため
            scroll.UpdateLayout();

            // Despite the names, w and h are the centre point of the visible region, not its width
            // and height.
            double w = (_x1 + _x2) / 2;
            double h = (_y1 + _y2) / 2;
            // Each half-extent is divided by zoomFactor around that centre. For example, visible x
            // 0..1000 with factor 2 gives centre 500 and new x 250..750, so half as much canvas
            // fills the viewport.
            double zx1 = w - (w - _x1) / zoomFactor;
            double zy1 = h - (h - _y1) / zoomFactor;
            double zx2 = w + (_x2 - w) / zoomFactor;
            double zy2 = h + (_y2 - h) / zoomFactor;

            // 論理倍率が1より大きいとき(zoom in)
            if (1 < zoomFactor) {
                // 拡大時のズーム、canvasのに対する比率が小さすぎる時エラー
                if (zx2 - zx1 < 100) return;
                // When zooming in, the zoom is refused if the new region would be under 100 canvas
                // units on either side.
                if (zy2 - zy1 < 100) return;
            }
            //論理倍率が1以下のとき(zoom out)
            else {
                // 縮小時のズーム、viewportに対する比率が大きすぎるとき
                if (zx2 - zx1 > 4000) return;
                // A factor of 1 or less counts as zoom out, which is refused once the region would
                // exceed 4000 units on either side.
                if (zy2 - zy1 > 4000) return;
            }

            // ズーム前とズーム後のどちらか一方だけがcanvas全体を覆う時には、画面全体表示にする
            if (!isViewBoxZoneFit() && (isCoverCanvas(_x1, _y1, _x2, _y2) ^ isCoverCanvas(zx1, zy1, zx2, zy2))) {
                // This branch runs only when the view is already resized and exactly one of the
                // two regions covers the canvas. Crossing that boundary snaps to auto-fit instead
                // of zooming to a rectangle partly outside the canvas.
                wpf_zoom_page();
            }
            else {
                // Both regions cover the canvas, or neither does, or the view is already auto-fit,
                // so the zoom goes straight to the computed rectangle.
                wpf_ZoomToRectangle(zx1, zy1, zx2, zy2);
                scroll.UpdateLayout();
            }
        }

        /// <summary>
        /// Returns true only when both viewbox dimensions are NaN, the auto-fit state set by
        /// wpf_zoom_page(). Any explicit size, even on one axis only, counts as zoomed.
        /// </summary>
        bool isViewBoxZoneFit() {
            if (double.IsNaN(viewbox.Height) && double.IsNaN(viewbox.Width)) {
                return true;
            }
            return false;
        }

        // 指定範囲がcanvas全体を覆うか
        bool isCoverCanvas(double x1, double y1, double x2, double y2) {
            // The rectangle must reach the canvas origin and extend to at least its Width and
            // Height; touching the edges counts as covering.
            return x1 <= 0 && y1 <= 0 && drawingcanvas.Width <= x2 && drawingcanvas.Height <= y2;
        }

        //-----
        public void wpf_ZoomToRectangle(double x1, double y1, double x2, double y2)
        {
            // Rectangles under 10 units on either axis are ignored, whatever the corner order.
            // This also keeps the divisions below from using a near-zero size.
            if (Math.Abs(x2 - x1) < 10 || Math.Abs(y2 - y1) < 10) return;
            
            scroll.UpdateLayout();

            //fx, fy は、拡大係数, double fx, fy, fm;
            var fx = drawingcanvas.Width / (x2 - x1);
            // fx and fy are how many times the rectangle's width and height fit into the canvas.
            var fy = drawingcanvas.Height / (y2 - y1);

            double fm = 0;
            // 縦と横のどちらが短いか判断, 
            if (scroll.ViewportHeight / scroll.ViewportWidth > (y2 - y1) / (x2 - x1)) {
                fm = fx;

                viewbox.Width = scroll.ViewportWidth * fx;     // 縮尺調整
                viewbox.Height = viewbox.Width * drawingcanvas.Height / drawingcanvas.Width;
            }
            else {
                fm = fy;

                // When height is the limiting side, the viewbox is scaled so the rectangle's
                // height fills the viewport.
                viewbox.Height = scroll.ViewportHeight * fy;   // 縮尺調整
                viewbox.Width = viewbox.Height * drawingcanvas.Width / drawingcanvas.Height;
            }

            // ----- 座標指定からスクロール位置指定した場合の補正 -----
            scroll.UpdateLayout();

            // The rectangle's centre, as a fraction of canvas size, is mapped into viewbox pixels,
            // then half the viewport is subtracted. In the example above, a rectangle centred at
            // (1000,500) gives offsets 3200*0.5-400 = 1200 and 1600*0.5-300 = 500. The earlier
            // UpdateLayout is needed so the scroll extent already reflects the new viewbox size.
            scroll.ScrollToHorizontalOffset(viewbox.Width * (((x1 + x2) / 2.0) / drawingcanvas.Width) - 0.5 * scroll.ViewportWidth);
            scroll.ScrollToVerticalOffset(viewbox.Height * (((y1 + y2) / 2.0) / drawingcanvas.Height) - 0.5 * scroll.ViewportHeight);
        }
        /// <summary>
        /// Writes the scroll and viewbox height metrics to the console under the label s; it
        /// changes no state.
        /// </summary>
        private void wpf_zoom_page(string s) {
            Console.WriteLine($"{s}");
            Console.WriteLine($"scroll.ScrollableHeight {scroll.ScrollableHeight.ToString()}");

            Console.WriteLine($"scroll.ExtentHeight  {scroll.ExtentHeight.ToString()}");

            Console.WriteLine($"scroll.ActualHeight {scroll.ActualHeight.ToString()}");
            Console.WriteLine($"scroll.ViewportHeight, {scroll.ViewportHeight.ToString()}");

            Console.WriteLine($"viewbox.Height {viewbox.Height.ToString()}");
            Console.WriteLine($"viewbox.ActualHeight {viewbox.ActualHeight.ToString()}");
        }

        /// <summary>
        /// NaN on both sides hands sizing back to layout, so the drawing fits the viewport.
        /// isViewBoxZoneFit then reports true.
        /// </summary>
        public void wpf_zoom_page() {
            viewbox.Height = double.NaN;
            viewbox.Width = double.NaN;
            scroll.UpdateLayout();
        }

        // ----------------------------------------

        private void MyScrollViewer_PreviewMouseMove(object sender, MouseEventArgs e) { // ouvrir dans outview からコピー, mouse move
            // Nothing happens unless the loupe is showing, so ordinary mouse moves cost nothing.
            if (!canvasLoupe.IsVisible) return;

            var brush = (VisualBrush)ellipse.Fill;
            var point = e.GetPosition(scroll);
            // This local Rect shadows the viewbox field. Rect is a value type, so the edited copy
            // must be assigned back to brush.Viewbox for the change to take effect.
            var viewbox = brush.Viewbox;

            // The brush's viewbox size is left unchanged here; only wpf_ellipse_redraw resizes it.
            // Halving it centres the sampled area on the pointer.
            var wid = viewbox.Width / 2.0;     // 常にviewbox.Width / 2.0, Loup_Factor/2
            var hig = viewbox.Height / 2.0;

            viewbox.X = point.X - wid;
            viewbox.Y = point.Y - hig;

            brush.Viewbox = viewbox;
            // The loupe canvas is placed so the ellipse's centre sits under the pointer.
            Canvas.SetLeft(canvasLoupe, point.X - ellipse.Width / 2.0);         // Canvasのスクロール量
            Canvas.SetTop(canvasLoupe, point.Y - ellipse.Height / 2.0);
        }

        #region rrr

        internal void wpf_ellipse_redraw() { // rrr
            if (ellipse == null) return;
            // The sampled square's side is the ellipse height divided by the magnification. For
            // example, a 200-unit ellipse at scale 2 samples a 100-unit square, which is shown at
            // double size.
            var square = ellipse.Height / wpf_loupe_ScaleX;
            var brus = (VisualBrush)ellipse.Fill;
            var rect = brus.Viewbox;  // コピーはRectで返る
            rect.Width = square;
            rect.Height = square;

            // Mouse.GetPosition is used because this method has no event arguments. Other callers,
            // such as the loupe wheel handler, can redraw without a mouse move.
            var point = Mouse.GetPosition(scroll); // スクロール前の全体図上のそれぞれの座標が取得できる（WPFでは基本的に左上から測る）

            rect.X = point.X - rect.Width / 2.0;
            rect.Y = point.Y - rect.Height / 2.0;

            brus.Viewbox = rect;
        }
        #endregion

        //ズーム
        private void Canvas1_PreviewMouseWheel(object sender, MouseWheelEventArgs e) {
            // The wheel has two uses: it changes the loupe's strength while the loupe is visible
            // and zooms the drawing otherwise.
            if (canvasLoupe.IsVisible) MouseWheelLoupe(sender, e);
            else MouseWheelZoom(sender, e);
        }

        // zoom
        private void MouseWheelZoom(object sender, MouseWheelEventArgs e) {
            try {
                float loupe_ScaleC = 0.97F;
                // A positive delta passes 1/0.97 (about 1.031). A zero or negative delta passes
                // 0.97, so each notch changes the scale by roughly 3 percent.
                if (e.Delta > 0) {
                    wpf_zoom_scale(1f / loupe_ScaleC);
                }
                else {
                    wpf_zoom_scale(loupe_ScaleC);
                }
                // Marking the event handled stops the ScrollViewer from also scrolling on the same
                // wheel notch.
                e.Handled = true;
            } catch (Exception ex) { GEHandler(ex); };
        }

        // loupe zoom
        private void MouseWheelLoupe(object sender, MouseWheelEventArgs e) {
            try {
                double loupe_ScaleC = 1.1;
                if (e.Delta > 0) {
                    // The loupe scale is multiplied or divided by 1.1 per notch, then kept within
                    // 1 to 10. For example, 9.5 * 1.1 = 10.45 becomes 10.
                    wpf_loupe_ScaleX = wpf_loupe_ScaleX * loupe_ScaleC;
                }
                else {
                    wpf_loupe_ScaleX = wpf_loupe_ScaleX / loupe_ScaleC;
                }
                if (wpf_loupe_ScaleX < 1.0) wpf_loupe_ScaleX = 1.0;
                if (10.0 < wpf_loupe_ScaleX) wpf_loupe_ScaleX = 10.0;
                // The loupe is redrawn at once, so the new scale shows without waiting for a mouse
                // move.
                wpf_ellipse_redraw();
                e.Handled = true;
            } catch (Exception ex) { GEHandler(ex); };
        }

        #region rw

        private void CommandBinding_CanExecute(object sender, CanExecuteRoutedEventArgs e) {

        }

        // ----------------------------------------

        // メニューの表示、非表示判断 - WPF
        private bool wpf_cmd_enabled(Cmd cmd) { // Model Cmd 時のみ

            // With no command table yet, every command reports disabled.
            if (ContextMenu_cmds == null) return false;
            try {
                // The Cmd enum's integer value is used directly as the index into
                // ContextMenu_cmds. An index outside the table, or any other failure, falls to the
                // catch and yields false instead of throwing out of CanExecute.
                return ContextMenu_cmds[(int)(cmd)].Enable;
            }
            catch (Exception) {
                return false;
            }
        }

        // ----------------------------------------
        // コマンド可能かを判断してメニューの表示非表示を行う - WPF

        private void Cmd002_Unobserved_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            // Each handler below passes one Cmd member to wpf_cmd_enabled. The enum member, not
            // the handler's number or name, decides which table entry is read.
            e.CanExecute = wpf_cmd_enabled(Cmd.Unobserved);
        }
        private void Cmd003_Arrow_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            // This Arrow handler reads the Cmd.Path entry.
            e.CanExecute = wpf_cmd_enabled(Cmd.Path);
        }
        private void Cmd004_Covar_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.Covar);
        }
        private void Cmd005_Erase_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.Erase_c);
        }
        private void Cmd006_Title_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.Title);
        }
        private void Cmd007_Zenrara_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            // This handler reads Cmd.CalculateEstimates.
            e.CanExecute = wpf_cmd_enabled(Cmd.CalculateEstimates);
        }
        private void Cmd008_Zoom_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.Zoom);
        }
        private void Cmd009_Move_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.Move);
        }
        private void Cmd010_Copy_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.Copy);
        }
        private void Cmd014_Select_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.Select_c);
        }
        private void Cmd020_SpaceH_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.SpaceH);
        }
        private void Cmd021_SpaceV_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.SpaceV);
        }
        private void Cmd022_Toggle_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.Toggle);
        }
        private void Cmd023_MoveP_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.MoveP);
        }
        private void Cmd024_CShape_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            // CShape reads the Cmd.Shape entry.
            e.CanExecute = wpf_cmd_enabled(Cmd.Shape);
        }
        private void Cmd025_Loupe_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            // The loupe command's state comes from Cmd.Magnifier.
            e.CanExecute = wpf_cmd_enabled(Cmd.Magnifier);
        }
        private void Cmd030_Scroll_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.Scroll);
        }
        private void Cmd031_ZoomIn_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.ZoomIn);
        }
        private void Cmd032_ZoomOut_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.ZoomOut);
        }
        private void Cmd033_ZoomPage_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.ZoomPage);
        }
        private void Cmd037_PageFit_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.PageFit);
        }
        private void Cmd038_NewFile_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.NewFile);
        }
        private void Cmd039_OldFile_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.OldFile);
        }
        private void Cmd040_SaveFile_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.SaveFile);
        }
        private void Cmd041_SaveFileAs_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.SaveFileAs);
        }
        private void Cmd042_ViewOut_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            // ViewOut reads the Cmd.ViewOutput entry.
            e.CanExecute = wpf_cmd_enabled(Cmd.ViewOutput);
        }
        private void Cmd043_DataFile_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.DataFile);
        }
        private void Cmd044_Print_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.Print);
        }
        private void Cmd045_PSetup_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.PSetup);
        }
        private void Cmd046_Exit_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.Exit_c);
        }
        private void Cmd051_Undo_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.Undo);
        }
        private void Cmd052_Redo_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.Redo);
        }
        private void Cmd053_ClipB_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            // ClipB reads Cmd.Clipboard.
            e.CanExecute = wpf_cmd_enabled(Cmd.Clipboard);
        }
        private void Cmd054_Square_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.Square);
        }
        private void Cmd055_Golden_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.Golden);
        }
        private void Cmd056_Arrange_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.Arrange);
        }
        private void Cmd057_Help_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.Help);
        }
        private void Cmd058_About_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.About);
        }
        private void Cmd059_WhatIs_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.WhatIs);
        }
        private void Cmd060_FullScreen_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.FullScreen);
        }
        private void Cmd066_Pretty_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.Pretty);
        }
        private void Cmd067_SelectA_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.SelectAll);
        }
        private void Cmd068_Deselect_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = wpf_cmd_enabled(Cmd.DeselectAll);
        }
        private void Cmd070_Backup_CanExecute(object sender, CanExecuteRoutedEventArgs e) {
            // Backup follows the same lookup; a missing table entry leaves it disabled.
            e.CanExecute = wpf_cmd_enabled(Cmd.Backup);
        }
        #endregion
    }
}
