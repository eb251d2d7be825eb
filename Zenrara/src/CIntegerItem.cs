/*
 * Pairs a description with an integer colour, so a list control can display Description.
 */
namespace Zenrara
{
    class CIntegerItem
    {
        public CIntegerItem(string theDescription, int theColor)
        {
            Description = theDescription;
            TheColor = theColor;
        }
        public int TheColor { get; set; }

        public string Description { get; set; }
    }


}
