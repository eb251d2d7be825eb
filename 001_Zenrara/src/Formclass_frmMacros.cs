namespace Zenrara
{
    internal class Formclass_frmMacros
    {
    }
}
