namespace Zenrara
{
    internal class Formclass_DfForm
    {
    }
}
