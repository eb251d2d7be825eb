/*
 * Pairs an identifier, which can be changed after construction, with a display name fixed at
 * construction; ToString returns that name, so anything that displays the object through ToString
 * shows the name instead of the identifier.
 */
namespace Zenrara.NSBayes
{
    internal class CSummaryStatistic
    {
        string m_ID;
        readonly string m_LocalizedName; // properly localized impact name. 

        // *********** Methods ************************
        public override string ToString()
        {
            return m_LocalizedName;
        }
        // ctor

        public CSummaryStatistic(string id, string localizedName)
        {
            m_ID = id;
            m_LocalizedName = localizedName;
        }

        /// <summary>
        /// Only the identifier can be reassigned; the text returned by ToString stays as given to
        /// the constructor.
        /// </summary>
        public string Id
        {
            get // user reads
            {
                return m_ID;
            }
            set // user writes
            {
                m_ID = value;
            }
        }

    }
}
