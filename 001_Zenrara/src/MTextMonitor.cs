namespace Zenrara
{
    internal static class MTextMonitor
    {
    }
}
