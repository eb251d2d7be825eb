namespace Zenrara
{
    internal class Formclass_Tutor
    {
    }
}
