namespace Zenrara
{
    internal class Formclass_ListDataVariablesForm
    {
    }
}
