using System.Windows;
using System.Windows.Controls;

namespace Zenrara
{
    /// <summary>
    /// The path-diagram canvas. Each visual on it (an object's picture, its name and its
    /// parameters) carries the attached property Pde: the diagram object it belongs to, which hit
    /// testing and the context menu read back.
    /// </summary>
    public class DrawingCanvas : Canvas
    {
        public static readonly DependencyProperty PdeProperty =
            DependencyProperty.RegisterAttached("Pde", typeof(PDElement), typeof(DrawingCanvas), new PropertyMetadata(null));

        public static PDElement GetPde(DependencyObject element)
        {
            return element == null ? null : (PDElement)element.GetValue(PdeProperty);
        }

        public static void SetPde(DependencyObject element, PDElement value)
        {
            element.SetValue(PdeProperty, value);
        }
    }
}
