namespace Zenrara
{
    internal class Formclass_DbVariableForm
    {
    }
}
