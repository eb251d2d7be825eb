using ClassLibrary1;

namespace Zenrara
{
    /// <summary>
    /// Picks the grouping variable of a group in the data files dialog: the result is the
    /// variable's 1-based position in the data file, 0 for no grouping variable, -1 when cancelled.
    /// </summary>
    internal class Formclass_DbVariableForm : Formclass_DbValueForm
    {
        public Formclass_DbVariableForm()
        {
            Text = Rr.NoTranslate("Choose a Grouping Variable");
            NoneButton.Text = Rr.NoTranslate("No Variable");
        }
    }
}
