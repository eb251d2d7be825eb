// Stand-in for LibraryColorAccess.CNBC, the edition limits that come with a licence. No licence is
// ever granted here (see CSpSecurity), so no edition limits are recorded.
namespace LibraryColorAccess
{
    public class CNBC
    {
        public static CNBC gNbc = new CNBC();

        private int lim;
        private int npMax;

        public bool IsLimited()
        {
            return lim != 0 || npMax != 0;
        }

        public int GetLim2()
        {
            return checked(lim * lim);
        }

        public int GetNpMax()
        {
            return npMax;
        }
    }
}
