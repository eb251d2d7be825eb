using System.Windows;
using System.Windows.Controls;

namespace Zenrara
{
    /// <summary>The print preview: the printed pages (an XPS document) in a document viewer.</summary>
    internal class WindowDocViewer : Window
    {
        public DocumentViewer docViewer;

        public WindowDocViewer()
        {
            Title = ClassLibrary1.Rr.NoTranslate("Print Preview");
            Width = 900;
            Height = 700;
            Owner = ADRAW.mf_wpf;
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            docViewer = new DocumentViewer();
            Content = docViewer;
        }
    }
}
