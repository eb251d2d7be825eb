namespace Zenrara
{
    internal class Formclass_frmUnconverted
    {
    }
}
