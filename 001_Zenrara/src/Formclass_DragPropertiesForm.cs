namespace Zenrara
{
    internal class Formclass_DragPropertiesForm
    {
    }
}
