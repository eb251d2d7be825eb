/*
 * A plain holder for a help ID and two names.
 */
namespace Zenrara.NSSpecSearch
{
    internal class CColumnStuff
    {
        public int HelpID;
        public string NameX;

        public string NameY;
    }
}
