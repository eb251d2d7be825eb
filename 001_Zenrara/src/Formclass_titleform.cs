namespace Zenrara
{
    internal class Formclass_titleform
    {
    }
}
