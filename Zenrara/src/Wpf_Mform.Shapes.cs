/*
 * Makes copies of diagram shapes and text blocks on TheCanvas, and swaps an ellipse for a
 * rectangle or back in place. Except CreateUIParameters, each Create method builds a new element,
 * copies properties through CopyShape or CopyText, and adds it to the canvas. Arrows get their
 * geometry set first, because CopyShape carries only size, brushes, visibility and canvas
 * position. A replacement reuses CopyShape and takes the original's child index.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Shapes;

namespace Zenrara
{
    /// <summary>
    /// Copies of diagram visuals on the drawing canvas: the copy tool drags copies while the
    /// originals stay, and toggling a variable between observed and unobserved swaps its shape in
    /// place.
    /// </summary>
    public partial class Wpf_Mform : Window
    {
        internal Shape CreateRectangleOrEllipse(Shape original)
        {
            // Any original that is not an Ellipse, including other Shape subclasses, yields a
            // Rectangle.
            Shape copy = original is Ellipse ? new Ellipse() : (Shape)new Rectangle();
            CopyShape(original, copy);
            TheCanvas.Children.Add(copy);
            return copy;
        }

        internal TextBlock CreateVariableNameOrLabel(TextBlock original)
        {
            // A null original copies a fresh TextBlock, so the copy's Canvas.Left and Top are NaN
            // and the canvas lays it out at the top-left.
            TextBlock copy = CopyText(original ?? new TextBlock());
            TheCanvas.Children.Add(copy);
            return copy;
        }

        internal TextBlock CreateUIParameters()
        {
            var parameters = new TextBlock();
            // Draws above canvas children with a lower z-index.
            Panel.SetZIndex(parameters, 2);
            TheCanvas.Children.Add(parameters);
            return parameters;
        }

        internal CStraightArrow CreateStraightArrow(CStraightArrow original)
        {
            // Endpoints are set here because CopyShape copies no arrow geometry.
            var copy = new CStraightArrow { X1 = original.X1, Y1 = original.Y1, X2 = original.X2, Y2 = original.Y2 };
            CopyShape(original, copy);
            TheCanvas.Children.Add(copy);
            return copy;
        }

        internal CCurvyArrow CreateCurvyArrow(CCurvyArrow original)
        {
            var copy = new CCurvyArrow();
            // Arguments run start point, first control point, second control point, end point.
            copy.SetCurve(original.X1, original.Y1, original.Control1.X, original.Control1.Y, original.Control2.X, original.Control2.Y, original.X2, original.Y2);
            CopyShape(original, copy);
            TheCanvas.Children.Add(copy);
            return copy;
        }

        internal TextBlock CreateCaption(TextBlock original)
        {
            // Unlike CreateVariableNameOrLabel, there is no null fallback, so original must not be
            // null.
            TextBlock copy = CopyText(original);
            TheCanvas.Children.Add(copy);
            return copy;
        }

        /// <summary>Puts a rectangle in the ellipse's place on the canvas.</summary>
        internal Rectangle ReplaceWithRectangle(Ellipse ellipse)
        {
            var rectangle = new Rectangle();
            ReplaceShape(ellipse, rectangle);
            return rectangle;
        }

        internal Ellipse ReplaceWithEllipse(Rectangle rectangle)
        {
            var ellipse = new Ellipse();
            ReplaceShape(rectangle, ellipse);
            return ellipse;
        }

        private static void ReplaceShape(Shape original, Shape replacement)
        {
            CopyShape(original, replacement);
            // Removing and inserting at the same index keeps the child order, so the new shape
            // draws at the same depth among equal z-indexes. Without a Panel parent, the
            // replacement is returned but placed nowhere.
            if (original.Parent is Panel panel)
            {
                int index = panel.Children.IndexOf(original);
                panel.Children.RemoveAt(index);
                panel.Children.Insert(index, replacement);
            }
        }

        private static void CopyShape(Shape original, Shape copy)
        {
            copy.Width = original.Width;
            copy.Height = original.Height;
            copy.Fill = original.Fill;
            copy.Stroke = original.Stroke;
            copy.StrokeThickness = original.StrokeThickness;
            copy.Visibility = original.Visibility;
            // Left, Top and ZIndex are attached properties, so they are read and written through
            // Canvas and Panel.
            Canvas.SetLeft(copy, Canvas.GetLeft(original));
            Canvas.SetTop(copy, Canvas.GetTop(original));
            Panel.SetZIndex(copy, Panel.GetZIndex(original));
        }

        private static TextBlock CopyText(TextBlock original)
        {
            // Only these properties carry over. Others, such as Height, keep their defaults.
            var copy = new TextBlock
            {
                Text = original.Text,
                Width = original.Width,
                FontFamily = original.FontFamily,
                FontSize = original.FontSize,
                FontWeight = original.FontWeight,
                FontStyle = original.FontStyle,
                Foreground = original.Foreground,
                TextAlignment = original.TextAlignment,
                TextWrapping = original.TextWrapping,
                Visibility = original.Visibility,
            };
            Canvas.SetLeft(copy, Canvas.GetLeft(original));
            Canvas.SetTop(copy, Canvas.GetTop(original));
            Panel.SetZIndex(copy, Panel.GetZIndex(original));
            return copy;
        }
    }
}
