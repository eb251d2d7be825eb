// Stand-in for the ActiproSoftware WinForms SyntaxEditor (used by 005's script editor): event data.
using System;
using System.Windows.Forms;

namespace ActiproSoftware.SyntaxEditor
{
    public class KeyTypedEventArgs : EventArgs
    {
        public KeyTypedEventArgs(char keyChar)
        {
            KeyChar = keyChar;
        }

        public char KeyChar { get; }
    }

    public class KeyTypingEventArgs : EventArgs
    {
        public KeyTypingEventArgs(Keys keyData)
        {
            KeyData = keyData;
        }

        public Keys KeyData { get; }
        public bool Cancel { get; set; }
    }

    /// <summary>
    /// This stub's event data is empty, unlike SyntaxEditor's, whose arguments describe the
    /// modification made to the document.
    /// </summary>
    public class DocumentModificationEventArgs : EventArgs
    {
    }

    public class SyntaxLanguageEventArgs : EventArgs
    {
        public SyntaxLanguageEventArgs(SyntaxLanguage language)
        {
            Language = language;
        }

        public SyntaxLanguage Language { get; }
    }

    public enum PasteDragDropSource
    {
        Clipboard,
        DragDrop
    }

    public class PasteDragDropEventArgs : EventArgs
    {
        public PasteDragDropEventArgs(IDataObject dataObject, PasteDragDropSource source)
        {
            DataObject = dataObject;
            Source = source;
        }

        public IDataObject DataObject { get; }
        public PasteDragDropSource Source { get; }

        /// <summary>The text that is inserted after the event; handlers may change it.</summary>
        public string Text { get; set; }
    }

    public class IntelliPromptMemberListPreFilterEventArgs : EventArgs
    {
        public IntelliPromptMemberListPreFilterEventArgs(IntelliPromptMemberListItemCollection items)
        {
            Items = items;
        }

        public IntelliPromptMemberListItemCollection Items { get; }
    }
}
