namespace Zenrara
{
    internal class Formclass_Warnings
    {
    }
}
