/*
 * Pairs a short and a long name with a help ID.
 */
namespace Zenrara.NSSpecSearch
{
    internal class CFitMeasure
    {
        public string ShortName;
        public string LongName;
        public int HelpID;
    }

}
