/*
 * Builds, places and restyles the WPF elements that show one diagram object, and keeps them in
 * step with the object's fields. AddUI creates only the visuals that are missing, puts them on the
 * canvas and tags them with the object. The Changed handlers and the public Update methods then
 * rewrite text, fonts, brushes and positions from the fields, and most return at once while
 * updates are suppressed. Text is measured before it is placed, so name and parameter placement
 * depends on the fonts set just before it. Set_object_picture fills Value1 with the chosen
 * parameter style's label pattern.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Effects;
using System.Windows.Shapes;

namespace Zenrara
{
    /// <summary>
    /// The WPF visuals of a diagram object on ADRAW.mf_wpf.TheCanvas: its picture (rectangle,
    /// ellipse, arrow, or the text of a caption), a variable's name, and its parameters. Each
    /// visual carries the object in DrawingCanvas.Pde. Nothing is drawn while a
    /// UIUpdateSuppressor is open.
    /// </summary>
    public partial class PDElement
    {
        /// <summary>
        /// NonSerialized keeps the WPF elements out of a serialized object, so after
        /// deserialization these fields hold null until AddUI builds new visuals.
        /// </summary>
        [NonSerialized]
        private FrameworkElement uiPicture;
        [NonSerialized]
        private TextBlock uiNameOrLabel;
        [NonSerialized]
        private TextBlock uiParameters;

        /// <summary>The glow of a variable that an arrow being drawn would end at.</summary>
        public static readonly Effect EffectOkAsTarget = CreateEffectOkAsTarget();

        private static Effect CreateEffectOkAsTarget()
        {
            // ShadowDepth 0 centres the shadow under the element, so it shows as an even halo.
            // Freezing makes the brush immutable, which lets this single static instance be
            // applied to many elements.
            var glow = new DropShadowEffect { Color = Colors.LimeGreen, ShadowDepth = 0, BlurRadius = 14, Opacity = 1 };
            glow.Freeze();
            return glow;
        }

        public FrameworkElement UIPicture
        {
            get { return uiPicture; }
            set { uiPicture = value; }
        }

        public TextBlock UINameOrLabel
        {
            get { return uiNameOrLabel; }
            set { uiNameOrLabel = value; }
        }

        public TextBlock UIParameters
        {
            get { return uiParameters; }
            set { uiParameters = value; }
        }

        /// <summary>
        /// The source's element instances are shared, not duplicated, so both objects now refer to
        /// the same visuals. Their DrawingCanvas.Pde tag still names the source until
        /// LinkMyVisualRepresentationsToMe is called on this object.
        /// </summary>
        private void CopyVisualReferences(PDElement source)
        {
            uiPicture = source.uiPicture;
            uiNameOrLabel = source.uiNameOrLabel;
            uiParameters = source.uiParameters;
        }

        /// <summary>Forgets the visuals, without taking them off the canvas (they belong to another object).</summary>
        public void ZeroTheVisualRepresentationReferences()
        {
            uiPicture = null;
            uiNameOrLabel = null;
            uiParameters = null;
        }

        public void LinkMyVisualRepresentationsToMe()
        {
            // Tagging each existing visual lets code that starts from a visual reach this object
            // through DrawingCanvas.Pde.
            if (uiPicture != null) DrawingCanvas.SetPde(uiPicture, this);
            if (uiNameOrLabel != null) DrawingCanvas.SetPde(uiNameOrLabel, this);
            if (uiParameters != null) DrawingCanvas.SetPde(uiParameters, this);
        }

        /// <summary>Creates the visuals the object lacks and puts them on the canvas.</summary>
        public void AddUI()
        {
            Canvas canvas = ADRAW.mf_wpf.TheCanvas;
            // An existing picture is kept as it is. An o_type outside these five cases leaves the
            // picture null, and AddToCanvas then skips it.
            if (uiPicture == null)
            {
                switch (o_type)
                {
                    case Pd.PDElementType.o_type_rect:
                        uiPicture = new Rectangle();
                        break;
                    case Pd.PDElementType.o_type_ellipse:
                        uiPicture = new Ellipse();
                        break;
                    case Pd.PDElementType.o_type_path:
                        uiPicture = new CStraightArrow();
                        break;
                    case Pd.PDElementType.o_type_covar:
                        uiPicture = new CCurvyArrow();
                        break;
                    case Pd.PDElementType.o_type_title:
                        uiPicture = new TextBlock();
                        break;
                }
                if (uiPicture != null)
                {
                    // A variable's picture goes at 1, a caption at 2 and anything else, such as an
                    // arrow, at 0. Arrows therefore pass under variables, and names and parameters
                    // (also 2) draw on top.
                    Panel.SetZIndex(uiPicture, IsVariable() ? 1 : (IsCaption() ? 2 : 0));
                }
            }
            // Only variables get a separate name block, and variables and arrows get a parameter
            // block. A caption has neither, because its text is the picture itself.
            if (IsVariable() && uiNameOrLabel == null)
            {
                uiNameOrLabel = new TextBlock { TextAlignment = TextAlignment.Center, TextWrapping = TextWrapping.Wrap };
                Panel.SetZIndex(uiNameOrLabel, 2);
            }
            if ((IsVariable() || Isarrow()) && uiParameters == null)
            {
                uiParameters = new TextBlock();
                Panel.SetZIndex(uiParameters, 2);
            }
            // AddToCanvas skips null visuals and visuals that already have a parent, so calling
            // AddUI again does not try to add an element twice, which WPF refuses.
            AddToCanvas(canvas, uiPicture);
            AddToCanvas(canvas, uiNameOrLabel);
            AddToCanvas(canvas, uiParameters);
            // Tagging runs after creation so new visuals carry this object too.
            LinkMyVisualRepresentationsToMe();
        }

        private static void AddToCanvas(Canvas canvas, UIElement visual)
        {
            // A missing canvas leaves the visuals unattached; a later AddUI can still add them.
            if (visual != null && canvas != null && VisualTreeHelper.GetParent(visual) == null)
            {
                canvas.Children.Add(visual);
            }
        }

        internal void RemoveVisualsFromCanvas()
        {
            RemoveFromParent(uiPicture);
            RemoveFromParent(uiNameOrLabel);
            RemoveFromParent(uiParameters);
        }

        private static void RemoveFromParent(UIElement visual)
        {
            // The visual is removed from whatever Panel holds it. A visual whose parent is not a
            // Panel stays where it is.
            if (visual != null && VisualTreeHelper.GetParent(visual) is Panel parent)
            {
                parent.Children.Remove(visual);
            }
        }

        #region Redrawing

        /// <summary>Redraws every part of the object.</summary>
        public void UpdateUI()
        {
            // A null picture means AddUI has not built one, or the object's type has none. Nothing
            // is redrawn then.
            if (UIUpdateSuppressor.SuppressUpdates || uiPicture == null)
            {
                return;
            }
            // Name text and fonts are set before UpdateUIVariableLocation measures the name.
            // Highlighting runs last because it overrides the stroke, and the arrow fill, that
            // UpdateUIAppearance has just set.
            UpdateUIAppearance();
            UpdateUINameOrLabel();
            UpdateUIVariableLocation();
            UpdateUIParameters();
            UpdateUIHighlightedOrSelected();
        }

        private void LocationChanged()
        {
            if (UIUpdateSuppressor.SuppressUpdates)
            {
                return;
            }
            UpdateUIVariableLocation();
            // A moved variable also moves the ends of its arrows, but only while it is in the
            // diagram.
            if (IsVariable() && IsInDiagram())
            {
                RepositionConnectedArrows();
            }
        }

        private void ArrowEndsChanged()
        {
            if (UIUpdateSuppressor.SuppressUpdates)
            {
                return;
            }
            if (Isarrow() && IsInDiagram())
            {
                // The arrow's end coordinates are refreshed first; the line, curve and parameter
                // placement below read them.
                PositionAnArrow();
            }
            UpdateUIVariableLocation();
        }

        private void TextChanged()
        {
            if (UIUpdateSuppressor.SuppressUpdates)
            {
                return;
            }
            UpdateUINameOrLabel();
            UpdateUIVariableLocation();
        }

        private void ParametersChanged()
        {
            // No suppression check here; UpdateUIParameters makes its own.
            UpdateUIParameters();
        }

        private void AppearanceChanged()
        {
            // The null check matters because UpdateUIAppearance uses uiPicture without testing it.
            if (UIUpdateSuppressor.SuppressUpdates || uiPicture == null)
            {
                return;
            }
            UpdateUIAppearance();
            UpdateUIHighlightedOrSelected();
        }

        /// <summary>Places the picture, the name and the parameters where the object's geometry says.</summary>
        public void UpdateUIVariableLocation()
        {
            if (UIUpdateSuppressor.SuppressUpdates || uiPicture == null)
            {
                return;
            }
            // Covariance curves are handled by UpdateUICovariance, which also places the
            // parameters.
            switch (uiPicture)
            {
                case CCurvyArrow curve:
                    UpdateUICovariance();
                    break;
                case CStraightArrow line:
                    line.X1 = OriginXField;
                    line.Y1 = OriginYField;
                    line.X2 = TermXField;
                    line.Y2 = TermYField;
                    break;
                case TextBlock caption:
                    PlaceCaption(caption);
                    break;
                default:
                    // Rectangles and ellipses are sized around the origin as centre. With origin
                    // (100, 50), HalfWidth 40 and HalfHeight 20, the box's top-left is (60, 30)
                    // and its size 80 × 40.
                    Canvas.SetLeft(uiPicture, OriginXField - HalfWidth);
                    Canvas.SetTop(uiPicture, OriginYField - HalfHeight);
                    uiPicture.Width = 2 * HalfWidth;
                    uiPicture.Height = 2 * HalfHeight;
                    break;
            }
            if (uiNameOrLabel != null)
            {
                // The name wraps within the picture's width; at least 1 keeps the width positive
                // when HalfWidth is 0. The measured height centres the block: with height 30 and
                // origin y 50, its top is 35.
                uiNameOrLabel.Width = Math.Max(2 * HalfWidth, 1);
                uiNameOrLabel.Measure(new Size(uiNameOrLabel.Width, double.PositiveInfinity));
                Canvas.SetLeft(uiNameOrLabel, OriginXField - HalfWidth);
                Canvas.SetTop(uiNameOrLabel, OriginYField - uiNameOrLabel.DesiredSize.Height / 2);
            }
            PlaceParameters();
        }

        /// <summary>Redraws a covariance's curve.</summary>
        public void UpdateUICovariance()
        {
            if (UIUpdateSuppressor.SuppressUpdates || !(uiPicture is CCurvyArrow curve))
            {
                return;
            }
            // The curve runs from origin to end through two control points that
            // CovarianceControlPoints derives.
            CovarianceControlPoints(out double c1x, out double c1y, out double c2x, out double c2y);
            curve.SetCurve(OriginXField, OriginYField, c1x, c1y, c2x, c2y, TermXField, TermYField);
            // Parameters follow the new curve at once, since their spot along it depends on its
            // shape.
            PlaceParameters();
        }

        /// <summary>Fill, outline and pen of the picture.</summary>
        private void UpdateUIAppearance()
        {
            // Only Shapes get a pen and fill, so a caption's TextBlock is skipped. A variable gets
            // a gradient, radial when FillLinearOrRadialField is 1. Other shapes get a solid fill
            // in the border colour.
            if (uiPicture is Shape shape)
            {
                shape.StrokeThickness = PenThickness();
                if (IsVariable())
                {
                    shape.Fill = GradientBrush(FillColorField, FillColor2Field, FillAngleField, FillLinearOrRadialField == 1);
                }
                else
                {
                    shape.Fill = new SolidColorBrush(Module1_wpf.WindowsMediaColorFromString(BorderColorField));
                }
            }
            // global_display_all overrides every Invisible flag. Hidden elements stay on the
            // canvas and keep their layout slot.
            bool showPicture = ADRAW.global_display_all || !InvisiblePictureField;
            uiPicture.Visibility = showPicture ? Visibility.Visible : Visibility.Hidden;
            if (uiNameOrLabel != null)
            {
                uiNameOrLabel.Visibility = ADRAW.global_display_all || !InvisibleNameField ? Visibility.Visible : Visibility.Hidden;
            }
            if (uiParameters != null)
            {
                uiParameters.Visibility = ADRAW.global_display_all || !InvisibleParametersField ? Visibility.Visible : Visibility.Hidden;
            }
        }

        /// <summary>
        /// The outline in the highlight colour while the pointer is on the object or its properties
        /// are shown, in the selection colour while it is selected, else in its own colours.
        /// </summary>
        public void UpdateUIHighlightedOrSelected()
        {
            if (UIUpdateSuppressor.SuppressUpdates || uiPicture == null)
            {
                return;
            }
            Brush outline;
            // Pointer highlight or inspection wins over selection, and selection wins over the
            // object's own colours.
            if (IsHighlightedField || UnderInspectionField)
            {
                outline = new SolidColorBrush(Module1_wpf.WindowsMediaColorFromString(ADRAW.jcolors[(int)ADRAW.JColorsEnum.Highlighted]));
            }
            else if (IsSelectedField)
            {
                outline = new SolidColorBrush(Module1_wpf.WindowsMediaColorFromString(ADRAW.jcolors[(int)ADRAW.JColorsEnum.Selected]));
            }
            else if (IsVariable())
            {
                outline = GradientBrush(BorderColorField, BorderColor2Field, BorderAngleField, false);
            }
            else if (IsCaption())
            {
                // A caption's outline brush is its text colour, applied below as Foreground.
                outline = new SolidColorBrush(Module1_wpf.WindowsMediaColorFromString(NameColorField));
            }
            else
            {
                outline = new SolidColorBrush(Module1_wpf.WindowsMediaColorFromString(BorderColorField));
            }
            if (uiPicture is Shape shape)
            {
                shape.Stroke = outline;
                if (Isarrow())
                {
                    // An arrow is filled with the same brush as its stroke, so a highlighted or
                    // selected arrow takes that colour throughout.
                    shape.Fill = outline;
                }
            }
            else if (uiPicture is TextBlock caption)
            {
                caption.Foreground = outline;
            }
        }

        /// <summary>The pen width of the outline and arrows.</summary>
        public void UpdateUIPenWidth()
        {
            if (UIUpdateSuppressor.SuppressUpdates || !(uiPicture is Shape shape))
            {
                return;
            }
            shape.StrokeThickness = PenThickness();
        }

        private double PenThickness()
        {
            // A pen width of 0 or less falls back to the printer pen width.
            return PenwidthField > 0 ? PenwidthField : ADRAW.PrinterPenPixels;
        }

        /// <summary>A variable's name (or label) and a caption's text.</summary>
        public void UpdateUINameOrLabel()
        {
            if (UIUpdateSuppressor.SuppressUpdates)
            {
                return;
            }
            if (uiNameOrLabel != null)
            {
                uiNameOrLabel.Text = NameOrLabelText();
                SetFont(uiNameOrLabel, CTypefaces.FontFamilyNameOrLabel, NameFontSizeField, NameFontBoldField, NameFontItalicField);
                uiNameOrLabel.Foreground = new SolidColorBrush(Module1_wpf.WindowsMediaColorFromString(NameColorField));
            }
            // A caption is placed again because new text or fonts change its measured size, and
            // its colour is restored because the Foreground is set only in
            // UpdateUIHighlightedOrSelected.
            if (uiPicture is TextBlock caption)
            {
                caption.Text = CaptionText();
                SetFont(caption, CTypefaces.FontFamilyCaption, NameFontSizeField, NameFontBoldField, NameFontItalicField);
                PlaceCaption(caption);
                UpdateUIHighlightedOrSelected();
            }
        }

        /// <summary>The parameters' text, font, colour and place.</summary>
        public void UpdateUIParameters()
        {
            if (UIUpdateSuppressor.SuppressUpdates || uiParameters == null)
            {
                return;
            }
            uiParameters.Text = ParametersText();
            SetFont(uiParameters, CTypefaces.FontFamilyParameterValues, ParameterFontSizeField, ParameterFontBoldField, ParameterFontItalicField);
            uiParameters.Foreground = new SolidColorBrush(Module1_wpf.WindowsMediaColorFromString(ParameterColorField));
            PlaceParameters();
        }

        /// <summary>The arrow heads take the width set for printing (ADRAW.PrinterAheadPixels); every arrow is redrawn.</summary>
        public static void UpdateUIAHeadWidth()
        {
            // Head length is always twice the width: 5 gives 10. These values are set even while
            // updates are suppressed; only the redraw is skipped.
            CArrow.ArrowHeadWidth = ADRAW.PrinterAheadPixels;
            CArrow.ArrowHeadLength = 2 * ADRAW.PrinterAheadPixels;
            if (UIUpdateSuppressor.SuppressUpdates)
            {
                return;
            }
            foreach (PDElement pde in ADRAW.Objects)
            {
                if (pde.uiPicture is CArrow arrow)
                {
                    arrow.InvalidateMeasure();
                    arrow.InvalidateVisual();
                }
            }
        }

        #endregion

        #region Text and placement

        private string NameOrLabelText()
        {
            // The long label is used only when labels are switched on and the label has visible
            // characters; otherwise the name is shown.
            return ADRAW.bDisplayVariableLabels && !string.IsNullOrWhiteSpace(LongLabelField) ? LongLabelField : NameOrCaptionField;
        }

        /// <summary>
        /// A caption's text; while an output diagram is shown, with its macros (\group, \model,
        /// \format, the fit values, dates and file names) filled in as in the syntax view.
        /// </summary>
        private string CaptionText()
        {
            string text = NameOrCaptionField;
            if (!GRAPHOUT.ShowingOutputPD())
            {
                return text;
            }
            // The lower-case copy goes by ref with the text, so each replacement keeps both in
            // step. Group and format numbers are 1-based, hence the -1.
            string lower = text.ToLower();
            Draw3.ReplaceSpecificTextMacro(ref text, ref lower, @"\group", ADRAW.cmf.MFGroupList.ItemString(ADRAW.gCurrentGroup - 1), "");
            Draw3.ReplaceSpecificTextMacro(ref text, ref lower, @"\format", CConfig.ConfigZenrara.ParameterStyles[ADRAW.gCurrentStyle - 1].Name, "");
            // Model macros are replaced only when a model is current (number above 0).
            if (ADRAW.gCurrentModel > 0)
            {
                Draw3.ReplaceSpecificTextMacro(ref text, ref lower, @"\model", Module1e.Remove_ok(ADRAW.cmf.MFmodelList.ItemString(ADRAW.gCurrentModel - 1)), "");
                try
                {
                    Draw3.ReplaceTextMacrosThatRequireFittingModel(ref text, ADRAW.amp[ADRAW.gCurrentModel].found_macros);
                }
                catch (Exception)
                {
                    // A macro without a fitted value stays as written.
                }
            }
            // The lower-case copy is rebuilt because the fitted-value replacement updates only the
            // text.
            lower = text.ToLower();
            Draw3.ReplaceTextMacrosThatDoNotRequireFittingModel(ref text, ref lower);
            return text;
        }

        /// <summary>An arrow's parameter; a variable's mean or intercept and its variance.</summary>
        private string ParametersText()
        {
            // An arrow, or a variable without Value2, shows Value1 alone; a variable without
            // Value1 shows Value2. Otherwise Value2 comes first: with "0" and "1.2", and "," as
            // separator, the text is "0, 1.2".
            if (!IsVariable() || string.IsNullOrEmpty(Value2Field))
            {
                return Value1Field;
            }
            if (string.IsNullOrEmpty(Value1Field))
            {
                return Value2Field;
            }
            return Value2Field + Module1c.ParameterFormatListSeparator() + " " + Value1Field;
        }

        private void PlaceCaption(TextBlock caption)
        {
            // Unbounded measuring gives the caption's natural width on one line (apart from
            // explicit breaks).
            caption.Measure(new Size(double.PositiveInfinity, double.PositiveInfinity));
            double width = caption.DesiredSize.Width;
            double left;
            // The origin marks the left edge, the right edge or the centre. With width 60 and
            // origin x 100, left is 100, 40 or 70.
            switch (TitlePositionField)
            {
                case TitlePositionEnum.Left:
                    left = OriginXField;
                    break;
                case TitlePositionEnum.Right:
                    left = OriginXField - width;
                    break;
                default:
                    left = OriginXField - width / 2;
                    break;
            }
            Canvas.SetLeft(caption, left);
            Canvas.SetTop(caption, OriginYField - caption.DesiredSize.Height / 2);
        }

        /// <summary>
        /// A variable's parameters sit outside its outline at ParameterPosition; an arrow's beside it
        /// at ParameterPosition along it, turned with the arrow when ParameterOrientation is not 0.
        /// </summary>
        private void PlaceParameters()
        {
            if (uiParameters == null)
            {
                return;
            }
            uiParameters.Measure(new Size(double.PositiveInfinity, double.PositiveInfinity));
            double w = uiParameters.DesiredSize.Width;
            double h = uiParameters.DesiredSize.Height;
            double cx;
            double cy;
            double angle = 0;
            if (IsVariable())
            {
                double ax = 0;
                double ay = 0;
                // The anchor point on the variable comes from ParameterPosition. Its offset from
                // the centre is scaled by the half sizes, and 1e-9 keeps the division finite for a
                // zero size.
                Vposition_to_coordinates(ParameterPositionField, ref ax, ref ay);
                double nx = (ax - OriginXField) / Math.Max(HalfWidth, 1e-9);
                double ny = (ay - OriginYField) / Math.Max(HalfHeight, 1e-9);
                // Dividing by the larger component moves the direction onto a unit square. An
                // anchor straight right gives (1, 0), so the label's left edge sits 2 pixels right
                // of the anchor. An anchor at the centre gives n = 0, and the label is centred on
                // it.
                double n = Math.Max(Math.Abs(nx), Math.Abs(ny));
                if (n > 0)
                {
                    nx /= n;
                    ny /= n;
                }
                cx = ax + nx * (w / 2 + 2);
                cy = ay + ny * (h / 2 + 2);
            }
            else
            {
                // The arrow's direction is estimated from points 0.01 either side, clamped to 0..1
                // at the ends. A zero-length estimate falls back to horizontal.
                PointAlongArrow(ParameterPositionField, out double px, out double py);
                PointAlongArrow(Math.Min(1, ParameterPositionField + 0.01), out double qx, out double qy);
                PointAlongArrow(Math.Max(0, ParameterPositionField - 0.01), out double rx, out double ry);
                double dx = qx - rx;
                double dy = qy - ry;
                double length = Math.Sqrt(dx * dx + dy * dy);
                if (length == 0)
                {
                    dx = 1;
                    dy = 0;
                    length = 1;
                }
                dx /= length;
                dy /= length;
                // For a covariance whose phi has a negative sine, the label goes to the other side
                // of the curve.
                double side = IsCovariance() && Math.Sin(phi) < 0 ? -1 : 1;
                // An unrotated label is pushed out by its half-box measured along the arrow's
                // normal, plus 2 pixels. A horizontal arrow (dx 1, dy 0) gives h/2 + 2, putting
                // the label above the line. A vertical arrow gives w/2 + 2. A rotated label lies
                // along the arrow, so only h/2 counts.
                double offset = (ParameterOrientationField == 0 ? Math.Abs(-dy * w / 2) + Math.Abs(dx * h / 2) : h / 2) + 2;
                cx = px + side * dy * offset;
                cy = py - side * dx * offset;
                if (ParameterOrientationField != 0)
                {
                    // The text turns to the arrow's angle in degrees; a negative orientation adds
                    // 180 to turn it the other way.
                    angle = Math.Atan2(dy, dx) * 180 / Math.PI + (ParameterOrientationField < 0 ? 180 : 0);
                }
            }
            Canvas.SetLeft(uiParameters, cx - w / 2);
            Canvas.SetTop(uiParameters, cy - h / 2);
            // Rotating about the centre keeps the centre at (cx, cy).
            uiParameters.RenderTransformOrigin = new Point(0.5, 0.5);
            uiParameters.RenderTransform = angle == 0 ? Transform.Identity : new RotateTransform(angle);
        }

        /// <summary>Sizes in the file are in points.</summary>
        private static void SetFont(TextBlock text, FontFamily family, float points, int bold, int italic)
        {
            text.FontFamily = family ?? new FontFamily("Arial");
            // Points become WPF units of 1/96 inch: 12 pt gives 16.
            text.FontSize = MODULE1.Ttfloor(points) * 96.0 / 72.0;
            text.FontWeight = bold != 0 ? FontWeights.Bold : FontWeights.Normal;
            text.FontStyle = italic != 0 ? FontStyles.Italic : FontStyles.Normal;
        }

        /// <summary>
        /// Uses the name/label family with the given size and weight, never italic; unbounded
        /// measuring gives the text's size on one line.
        /// </summary>
        private static Size TextExtent(string text, float points, bool bold)
        {
            var measure = new TextBlock { Text = text ?? "" };
            SetFont(measure, CTypefaces.FontFamilyNameOrLabel, points, bold ? 1 : 0, 0);
            measure.Measure(new Size(double.PositiveInfinity, double.PositiveInfinity));
            return measure.DesiredSize;
        }

        /// <summary>From color to color2 along angle (degrees), or from the centre outwards.</summary>
        private static Brush GradientBrush(string color, string color2, double angle, bool radial)
        {
            Color c1 = Module1_wpf.WindowsMediaColorFromString(color);
            Color c2 = Module1_wpf.WindowsMediaColorFromString(color2);
            if (radial)
            {
                // The radial brush has the first colour at the centre and the second at the rim.
                return new RadialGradientBrush(c1, c2);
            }
            return new LinearGradientBrush(c1, c2, angle);
        }

        #endregion

        #region Output diagram

        /// <summary>
        /// Before estimates are filled in, puts this object's label pattern of the parameter format
        /// into Value1 (the format's row for its kind, or the object's own format for that row),
        /// and clears Value2.
        /// </summary>
        public void Set_object_picture(int formatNumber)
        {
            // Captions and format numbers outside 1..count leave Value1 and Value2 unchanged. The
            // number is 1-based.
            if (IsCaption() || formatNumber < 1 || formatNumber > CConfig.ConfigZenrara.ParameterStyles.Count)
            {
                return;
            }
            ADRAW.Styletype style = CConfig.ConfigZenrara.ParameterStyles[formatNumber - 1];
            bool means = ADRAW.AnalysisPropertiesForm.IsEstimatingMeans();
            string rowName;
            string pattern;
            if (IsPath())
            {
                rowName = ADRAW.s_paths;
                pattern = style.Paths;
            }
            else if (IsCovariance())
            {
                rowName = ADRAW.s_covariances;
                pattern = style.Covariances;
            }
            else if (IsExogenousVariable())
            {
                rowName = means ? ADRAW.s_exogenous_means : ADRAW.s_exogenous_nomeans;
                pattern = means ? style.exogenous_means : style.exogenous_nomeans;
            }
            else
            {
                rowName = means ? ADRAW.s_endogenous_means : ADRAW.s_endogenous_nomeans;
                pattern = means ? style.endogenous_means : style.endogenous_nomeans;
            }
            string own = AlternateFormat(style.Name, rowName);
            Value2 = "";
            // The object's own format wins over the style's pattern, and if both are missing
            // Value1 becomes empty.
            Value1 = own ?? pattern ?? "";
        }

        /// <summary>The object's own format for a style and row, or null.</summary>
        private string AlternateFormat(string styleName, string rowName)
        {
            if (string.IsNullOrEmpty(AlternateParameterFormats) || string.IsNullOrEmpty(ADRAW.style_delimiter))
            {
                return null;
            }
            // AlternateParameterFormats is read as flat triples: style name, row name, pattern.
            // The style name is matched ignoring case and the row name exactly. The first match
            // wins, and an incomplete trailing triple is ignored.
            string[] fields = AlternateParameterFormats.Split(new[] { ADRAW.style_delimiter }, StringSplitOptions.None);
            for (int i = 0; i + 2 < fields.Length; i += 3)
            {
                if (string.Equals(fields[i], styleName, StringComparison.OrdinalIgnoreCase) && fields[i + 1] == rowName)
                {
                    return fields[i + 2];
                }
            }
            return null;
        }

        #endregion

        #region Hit testing

        /// <summary>Whether one of the object's visuals is in the hit list of the last CHitTester.MakeHitList.</summary>
        public bool Picked()
        {
            return CHitTester.IsPdeHit(this);
        }

        #endregion
    }
}
