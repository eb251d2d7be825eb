// Stand-in for the ActiproSoftware WinForms SyntaxEditor (used by 005's script editor): the editor control.
// A RichTextBox shows the document's body; header and footer stay hidden. Error spans are shown red and
// underlined, the member list is a small list under the caret, printing goes through a PrintDocument.
// There is no syntax colouring.
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;

namespace ActiproSoftware.SyntaxEditor
{
    public class SyntaxEditor : Control
    {
        private readonly RichTextBox box;
        private readonly ListBox memberListBox;
        private Document document;
        private bool showing;
        private WordWrapType wordWrap;

        public SyntaxEditor()
        {
            box = new RichTextBox { Dock = DockStyle.Fill, AcceptsTab = true, WordWrap = false, HideSelection = false, DetectUrls = false };
            memberListBox = new ListBox { Visible = false, IntegralHeight = false };
            Controls.Add(memberListBox);
            Controls.Add(box);
            SelectedView = new EditorView(this);
            IntelliPrompt = new IntelliPrompt(this);
            box.TextChanged += (s, e) =>
            {
                if (!showing) document.TextEditedInView(Document.Normalize(box.Text));
            };
            box.KeyDown += BoxKeyDown;
            box.KeyPress += (s, e) =>
            {
                char typed = e.KeyChar;
                if (!char.IsControl(typed)) box.BeginInvoke((Action)(() => KeyTyped?.Invoke(this, new KeyTypedEventArgs(typed))));
            };
            box.DragEnter += (s, e) => e.Effect = e.Data.GetDataPresent(DataFormats.FileDrop) || e.Data.GetDataPresent(DataFormats.Text) ? DragDropEffects.Copy : DragDropEffects.None;
            box.DragDrop += (s, e) =>
            {
                box.Select(box.GetCharIndexFromPosition(box.PointToClient(new Point(e.X, e.Y))), 0);
                Paste(e.Data, PasteDragDropSource.DragDrop);
            };
            memberListBox.DoubleClick += (s, e) => CommitMemberList();
            Document = new Document();
        }

        public event EventHandler<KeyTypedEventArgs> KeyTyped;
        public event EventHandler<KeyTypingEventArgs> KeyTyping;
        public event EventHandler<SyntaxLanguageEventArgs> DocumentSyntaxLanguageLoaded;
        public event EventHandler<DocumentModificationEventArgs> DocumentTextChanged;
        public event EventHandler<PasteDragDropEventArgs> PasteDragDrop;

        /// <summary>
        /// This list is empty in this stub, unlike the library's list of member icons, and the
        /// member list here shows text only, so an item's ImageIndex draws nothing.
        /// </summary>
        public static ImageList ReflectionImageList { get; } = new ImageList();

        public EditorView SelectedView { get; }
        /// <summary>
        /// There is always exactly one view here, while the library can split the editor into
        /// several views.
        /// </summary>
        public EditorView[] Views => new[] { SelectedView };
        public IntelliPrompt IntelliPrompt { get; }
        public PrintSettings PrintSettings { get; } = new PrintSettings();
        /// <summary>
        /// Only stored: no indicator margin is drawn in this stub, whereas the library shows a
        /// margin beside the text for line indicators.
        /// </summary>
        public bool IndicatorMarginVisible { get; set; }

        public Document Document
        {
            get { return document; }
            set
            {
                if (document != null) document.Editor = null;
                document = value;
                document.Editor = this;
                ShowDocumentText();
            }
        }

        public WordWrapType WordWrap
        {
            get { return wordWrap; }
            set
            {
                wordWrap = value;
                box.WordWrap = value != WordWrapType.None;
            }
        }

        internal RichTextBox Box => box;

        public new bool Focused => ContainsFocus;

        public new bool Focus()
        {
            return box.Focus();
        }

        /// <summary>
        /// This does nothing here because no outlining regions exist, unlike the library, which
        /// updates the document's outlining regions.
        /// </summary>
        public void RefreshOutlining()
        {
        }

        public void Print(bool showDialog)
        {
            using (PrintDocument printDocument = CreatePrintDocument())
            {
                if (showDialog)
                {
                    using (var dialog = new PrintDialog { Document = printDocument })
                    {
                        if (dialog.ShowDialog(this) != DialogResult.OK) return;
                    }
                }
                printDocument.Print();
            }
        }

        public void PrintPreview()
        {
            using (PrintDocument printDocument = CreatePrintDocument())
            using (var dialog = new PrintPreviewDialog { Document = printDocument })
            {
                dialog.ShowDialog(this);
            }
        }

        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
            box.Focus();
        }

        protected override void OnFontChanged(EventArgs e)
        {
            base.OnFontChanged(e);
            box.Font = Font;
            memberListBox.Font = Font;
            ShowIndicators();
        }

        public override bool AllowDrop
        {
            get { return base.AllowDrop; }
            set
            {
                base.AllowDrop = value;
                box.AllowDrop = value;
            }
        }

        internal void ShowDocumentText()
        {
            showing = true;
            box.Text = document.Text;
            showing = false;
            ShowIndicators();
        }

        internal void AppendToView(string s)
        {
            box.AppendText(s);
        }

        internal void RaiseDocumentTextChanged()
        {
            DocumentTextChanged?.Invoke(this, new DocumentModificationEventArgs());
        }

        internal void LanguageLoaded(SyntaxLanguage language)
        {
            DocumentSyntaxLanguageLoaded?.Invoke(this, new SyntaxLanguageEventArgs(language));
        }

        /// <summary>Shows every span of every indicator layer red and underlined, the rest plain.</summary>
        internal void ShowIndicators()
        {
            if (document == null) return;
            showing = true;
            int start = box.SelectionStart, length = box.SelectionLength;
            box.SelectAll();
            box.SelectionColor = ForeColor;
            box.SelectionFont = Font;
            foreach (SpanIndicatorLayer layer in document.SpanIndicatorLayers)
            {
                foreach (var span in layer.Spans)
                {
                    box.Select(span.Value.First, span.Value.Last - span.Value.First);
                    // Error spans are shown here as red text with a straight underline, while the
                    // library draws a red squiggle under syntax error spans and leaves the text
                    // colour alone.
                    box.SelectionColor = Color.Red;
                    box.SelectionFont = new Font(Font, FontStyle.Underline);
                }
            }
            box.Select(start, length);
            showing = false;
        }

        internal void ShowMemberList(IntelliPromptMemberList list)
        {
            document.Language?.RaiseMemberListPreFilter(this, new IntelliPromptMemberListPreFilterEventArgs(list));
            if (list.Count == 0) return;
            memberListBox.Items.Clear();
            foreach (IntelliPromptMemberListItem item in list) memberListBox.Items.Add(item.Text);
            Point caret = box.GetPositionFromCharIndex(box.SelectionStart);
            int height = Math.Min(8, list.Count) * memberListBox.ItemHeight + 4;
            memberListBox.SetBounds(caret.X, caret.Y + Font.Height + 2, Math.Max(120, Width / 3), height);
            memberListBox.SelectedIndex = 0;
            memberListBox.Visible = true;
            memberListBox.BringToFront();
        }

        private void CommitMemberList()
        {
            if (memberListBox.SelectedItem != null) box.SelectedText = (string)memberListBox.SelectedItem;
            memberListBox.Visible = false;
            box.Focus();
        }

        private void BoxKeyDown(object sender, KeyEventArgs e)
        {
            if (memberListBox.Visible)
            {
                bool handled = true;
                switch (e.KeyCode)
                {
                    case Keys.Up: memberListBox.SelectedIndex = Math.Max(0, memberListBox.SelectedIndex - 1); break;
                    case Keys.Down: memberListBox.SelectedIndex = Math.Min(memberListBox.Items.Count - 1, memberListBox.SelectedIndex + 1); break;
                    case Keys.Enter: case Keys.Tab: CommitMemberList(); break;
                    case Keys.Escape: memberListBox.Visible = false; break;
                    default: handled = false; memberListBox.Visible = false; break;
                }
                if (handled)
                {
                    e.Handled = e.SuppressKeyPress = true;
                    return;
                }
            }
            var typing = new KeyTypingEventArgs(e.KeyData);
            KeyTyping?.Invoke(this, typing);
            if (typing.Cancel)
            {
                e.Handled = e.SuppressKeyPress = true;
            }
            else if (e.KeyData == (Keys.Control | Keys.V) || e.KeyData == (Keys.Shift | Keys.Insert))
            {
                IDataObject data = Clipboard.GetDataObject();
                if (data != null) Paste(data, PasteDragDropSource.Clipboard);
                e.Handled = e.SuppressKeyPress = true;
            }
        }

        private void Paste(IDataObject data, PasteDragDropSource source)
        {
            var args = new PasteDragDropEventArgs(data, source)
            {
                Text = data.GetDataPresent(DataFormats.Text) ? data.GetData(DataFormats.Text) as string : ""
            };
            PasteDragDrop?.Invoke(this, args);
            if (!string.IsNullOrEmpty(args.Text)) box.SelectedText = Document.Normalize(args.Text);
        }

        private PrintDocument CreatePrintDocument()
        {
            var printDocument = new PrintDocument { DocumentName = PrintSettings.DocumentTitle };
            string[] lines = document.Text.Split('\n');
            int next = 0;
            printDocument.BeginPrint += (s, e) => next = 0;
            printDocument.PrintPage += (s, e) =>
            {
                float lineHeight = Font.GetHeight(e.Graphics);
                float y = e.MarginBounds.Top;
                if (!string.IsNullOrEmpty(PrintSettings.DocumentTitle))
                {
                    e.Graphics.DrawString(PrintSettings.DocumentTitle, Font, Brushes.Black, e.MarginBounds.Left, y);
                    y += 2 * lineHeight;
                }
                while (next < lines.Length && y + lineHeight <= e.MarginBounds.Bottom)
                {
                    e.Graphics.DrawString(lines[next].Replace("\t", "    "), Font, Brushes.Black, e.MarginBounds.Left, y);
                    y += lineHeight;
                    next++;
                }
                e.HasMorePages = next < lines.Length;
            };
            return printDocument;
        }
    }

    public enum WordWrapType
    {
        None,
        Token
    }

    public class PrintSettings
    {
        public string DocumentTitle { get; set; } = "";
    }

    public class EditorView
    {
        private readonly SyntaxEditor editor;

        internal EditorView(SyntaxEditor editor)
        {
            this.editor = editor;
            Selection = new Selection(editor);
        }

        public Selection Selection { get; }

        public string SelectedText
        {
            get { return editor.Box.SelectedText; }
            set { editor.Box.SelectedText = Document.Normalize(value); }
        }

        public void CopyToClipboard()
        {
            if (editor.Box.SelectionLength > 0) Clipboard.SetText(editor.Box.SelectedText);
        }

        /// <summary>Puts the caret at the start of the line (0-based) and scrolls to it.</summary>
        public void GoToLine(int line)
        {
            DocumentLineCollection lines = editor.Document.Lines;
            if (line < 0 || line >= lines.Count) return;
            editor.Box.Select(lines[line].StartOffset, 0);
            editor.Box.ScrollToCaret();
        }
    }

    public class Selection
    {
        private readonly SyntaxEditor editor;

        internal Selection(SyntaxEditor editor)
        {
            this.editor = editor;
        }

        /// <summary>Setting it puts the caret there (past the end: at the end).</summary>
        public int StartOffset
        {
            get { return editor.Box.SelectionStart; }
            set { editor.Box.Select(Math.Max(0, Math.Min(value, editor.Document.Length)), 0); }
        }

        public int EndOffset => editor.Box.SelectionStart + editor.Box.SelectionLength;
        public int FirstOffset => StartOffset;
        public int LastOffset => EndOffset;

        public void MoveToLineEnd()
        {
            int end = editor.Document.Text.IndexOf('\n', EndOffset);
            editor.Box.Select(end < 0 ? editor.Document.Length : end, 0);
        }

        public void MoveRight()
        {
            editor.Box.Select(Math.Min(editor.Document.Length, EndOffset + 1), 0);
        }
    }

    public class IntelliPrompt
    {
        internal IntelliPrompt(SyntaxEditor editor)
        {
            MemberList = new IntelliPromptMemberList(editor);
        }

        public IntelliPromptMemberList MemberList { get; }
    }

    public class IntelliPromptMemberListItem
    {
        public IntelliPromptMemberListItem(string text, int imageIndex)
        {
            Text = text;
            ImageIndex = imageIndex;
        }

        public string Text { get; }
        public int ImageIndex { get; }
    }

    public class IntelliPromptMemberListItemCollection : System.Collections.ObjectModel.Collection<IntelliPromptMemberListItem>
    {
        /// <summary>Removes the items with this text.</summary>
        public void Remove(string text)
        {
            for (int i = Count - 1; i >= 0; i--)
            {
                if (this[i].Text == text) RemoveAt(i);
            }
        }
    }

    public class IntelliPromptMemberList : IntelliPromptMemberListItemCollection
    {
        private readonly SyntaxEditor editor;

        internal IntelliPromptMemberList(SyntaxEditor editor)
        {
            this.editor = editor;
        }

        public ImageList ImageList { get; set; }

        public void Show()
        {
            editor.ShowMemberList(this);
        }
    }
}
