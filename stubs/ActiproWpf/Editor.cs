// Stand-in for the ActiproSoftware WPF SyntaxEditor (main window's syntax tab, 001 TestLexer): the editor
// control, its document and view, highlighting styles and IntelliPrompt completion. WPF does not run here:
// the control keeps the document, the caret and the registered styles the code reads; it draws nothing.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Implementation;

namespace ActiproSoftware.Windows.Controls.SyntaxEditor
{
    public interface ITextView
    {
        ITextSnapshot CurrentSnapshot { get; }
    }

    public interface IEditorView : ITextView
    {
        EditorViewSelection Selection { get; }
        EditorViewScroller Scroller { get; }
        SyntaxEditor SyntaxEditor { get; }
    }

    public class EditorViewSelection
    {
        /// <summary>
        /// CaretOffset is a plain number in this stub: setting it neither updates StartPosition nor
        /// raises the editor's ViewSelectionChanged, whereas the library moves the caret and raises
        /// that event.
        /// </summary>
        public int CaretOffset { get; set; }
        public TextPosition StartPosition { get; set; }
    }

    public class EditorViewSelectionEventArgs : RoutedEventArgs
    {
        public EditorViewSelectionEventArgs(TextPosition previousCaretPosition, TextPosition caretPosition)
        {
            PreviousCaretPosition = previousCaretPosition;
            CaretPosition = caretPosition;
        }

        public TextPosition PreviousCaretPosition { get; }
        public TextPosition CaretPosition { get; }
    }

    public class EditorViewScroller
    {
        /// <summary>Nothing is drawn here, so there is nothing to scroll.</summary>
        public void ScrollToCaret()
        {
        }
    }

    public class EditorDocument : CodeDocument
    {
        public UndoHistory UndoHistory { get; } = new UndoHistory();
    }

    /// <summary>The document's undo steps: the stand-in keeps none, so clearing them has nothing to drop.</summary>
    public class UndoHistory
    {
        public void Clear(bool clearRedo)
        {
        }
    }

    internal class EditorView : IEditorView
    {
        public EditorView(SyntaxEditor editor)
        {
            SyntaxEditor = editor;
        }

        public SyntaxEditor SyntaxEditor { get; }
        public ITextSnapshot CurrentSnapshot => SyntaxEditor.Document.CurrentSnapshot;
        public EditorViewSelection Selection { get; } = new EditorViewSelection();
        public EditorViewScroller Scroller { get; } = new EditorViewScroller();
    }

    public class SyntaxEditor : Control
    {
        private EditorDocument document;

        public SyntaxEditor()
        {
            ActiveView = new EditorView(this);
            Document = new EditorDocument();
        }

        public event EventHandler<RoutedEventArgs> DocumentParseDataChanged;
        /// <summary>
        /// This event is never raised in this stub, since nothing here moves the caret, while the
        /// library raises it on each selection or caret change.
        /// </summary>
        public event EventHandler<EditorViewSelectionEventArgs> ViewSelectionChanged;
        public event EventHandler<RoutedEventArgs> UserInterfaceUpdate;

        public Brush CaretBrush { get; set; }
        public Brush SelectionMarginBackground { get; set; }
        public Brush OutliningMarginBackground { get; set; }

        public IEditorView ActiveView { get; }

        public EditorDocument Document
        {
            get { return document; }
            set
            {
                if (document != null) document.ParseDataChanged -= OnParseDataChanged;
                document = value;
                document.ParseDataChanged += OnParseDataChanged;
            }
        }

        private void OnParseDataChanged(object sender, EventArgs e)
        {
            DocumentParseDataChanged?.Invoke(this, new RoutedEventArgs());
            UserInterfaceUpdate?.Invoke(this, new RoutedEventArgs());
        }
    }
}

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting
{
    public enum HighlightingStyleBorderCornerKind
    {
        Square,
        Rounded
    }

    public interface IHighlightingStyle
    {
        Color? Foreground { get; set; }
        Color? Background { get; set; }
        Color? BorderColor { get; set; }
        bool? Bold { get; set; }
        bool? Italic { get; set; }
        ActiproSoftware.Windows.Controls.Rendering.LineKind BorderKind { get; set; }
        ActiproSoftware.Windows.Controls.Rendering.LineKind UnderlineKind { get; set; }
        Color? UnderlineColor { get; set; }
    }

    public interface IHighlightingStyleRegistry
    {
        IClassificationType GetClassificationType(string key);
        IHighlightingStyle this[IClassificationType classificationType] { get; }
        void Register(IClassificationType classificationType, IHighlightingStyle style);
    }

    /// <summary>The styles registered for classification types, shared by all editors.</summary>
    public class AmbientHighlightingStyleRegistry : IHighlightingStyleRegistry
    {
        private readonly Dictionary<string, KeyValuePair<IClassificationType, IHighlightingStyle>> styles = new Dictionary<string, KeyValuePair<IClassificationType, IHighlightingStyle>>();

        public static AmbientHighlightingStyleRegistry Instance { get; } = new AmbientHighlightingStyleRegistry();

        public IClassificationType GetClassificationType(string key)
        {
            return styles.TryGetValue(key, out var entry) ? entry.Key : null;
        }

        public IHighlightingStyle this[IClassificationType classificationType] =>
            classificationType != null && styles.TryGetValue(classificationType.Key, out var entry) ? entry.Value : null;

        public void Register(IClassificationType classificationType, IHighlightingStyle style)
        {
            styles[classificationType.Key] = new KeyValuePair<IClassificationType, IHighlightingStyle>(classificationType, style);
        }
    }
}

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.Implementation
{
    public class HighlightingStyle : ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.IHighlightingStyle
    {
        public HighlightingStyle()
        {
        }

        public HighlightingStyle(Color foreground)
        {
            Foreground = foreground;
        }

        public Color? Foreground { get; set; }
        public Color? Background { get; set; }
        public Color? BorderColor { get; set; }
        public bool? Bold { get; set; }
        public bool? Italic { get; set; }
        public ActiproSoftware.Windows.Controls.Rendering.LineKind BorderKind { get; set; }
        public ActiproSoftware.Windows.Controls.Rendering.LineKind UnderlineKind { get; set; }
        public Color? UnderlineColor { get; set; }
        public ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.HighlightingStyleBorderCornerKind BorderCornerKind { get; set; }
        public bool IsBorderEditable { get; set; }
    }
}

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt
{
    public enum CommonImageKind
    {
        CircleRedDark
    }

    public interface ICompletionItem
    {
        string Text { get; }
    }

    public interface ICompletionItemCollection : IList<ICompletionItem>
    {
    }
}

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation
{
    public class CommonImageSourceProvider
    {
        public CommonImageSourceProvider(CommonImageKind kind)
        {
            Kind = kind;
        }

        public CommonImageKind Kind { get; }
    }

    public class PlainTextContentProvider
    {
        public PlainTextContentProvider(string text)
        {
            Text = text;
        }

        public string Text { get; }
    }

    public class CompletionItem : ICompletionItem
    {
        public CompletionItem(string text, CommonImageSourceProvider imageSourceProvider, PlainTextContentProvider descriptionProvider = null)
        {
            Text = text;
            ImageSourceProvider = imageSourceProvider;
            DescriptionProvider = descriptionProvider;
        }

        public string Text { get; }
        public CommonImageSourceProvider ImageSourceProvider { get; }
        public PlainTextContentProvider DescriptionProvider { get; }
    }

    internal class CompletionItemCollection : Collection<ICompletionItem>, ICompletionItemCollection
    {
    }

    /// <summary>The completion list offered at the caret; opening it records the view (nothing is drawn).</summary>
    public class CompletionSession
    {
        public bool CanCommitWithoutPopup { get; set; }
        public ICompletionItemCollection Items { get; } = new CompletionItemCollection();
        public IEditorView View { get; private set; }

        public void Open(IEditorView view)
        {
            View = view;
        }
    }

    public abstract class CompletionProviderBase
    {
        protected CompletionProviderBase(string key)
        {
            Key = key;
        }

        public string Key { get; }

        public abstract bool RequestSession(IEditorView view, bool canCommitWithoutPopup);
    }

    public class SquiggleTagQuickInfoProvider
    {
    }
}

namespace ActiproSoftware.Windows.Controls.Rendering
{
    public enum LineKind
    {
        None,
        Solid
    }
}

namespace ActiproSoftware.Products
{
    /// <summary>Records the licence that the program registers; nothing is checked here.</summary>
    public static class ActiproLicenseManager
    {
        public static string Licensee { get; private set; }
        public static string LicenseKey { get; private set; }

        public static void RegisterLicense(string licensee, string licenseKey)
        {
            Licensee = licensee;
            LicenseKey = licenseKey;
        }
    }
}
