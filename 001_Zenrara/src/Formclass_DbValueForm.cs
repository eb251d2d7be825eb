namespace Zenrara
{
    internal class Formclass_DbValueForm
    {
    }
}
