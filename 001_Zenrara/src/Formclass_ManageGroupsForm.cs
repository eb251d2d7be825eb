namespace Zenrara
{
    internal class Formclass_ManageGroupsForm
    {
    }
}
