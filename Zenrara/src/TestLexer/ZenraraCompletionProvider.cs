/*
 * Registers the editor's completion provider under the key "Simple" and has SyntaxCompletion fill
 * a fresh session on each request. The popup opens, after the caret is scrolled into view, only
 * when the session has items, and the return value reports whether it opened.
 */
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation;
using System.Linq;

namespace Zenrara.TestLexer
{
    public class ZenraraCompletionProvider : CompletionProviderBase
    {
        public ZenraraCompletionProvider() :
            base("Simple")
        {
        }


        public override bool RequestSession(IEditorView view, bool canCommitWithoutPopup)
        {
            CompletionSession session = new CompletionSession { CanCommitWithoutPopup = canCommitWithoutPopup };

            SyntaxCompletion.GetCompletionList(session, view);

            if (session.Items.Count() > 0)
            {
                view.Scroller.ScrollToCaret();
                session.Open(view);
                return true;
            }
            else
                return false;
        }
    }
}
