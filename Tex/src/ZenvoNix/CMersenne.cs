/*
 * Mersenne Twister generator over a 624-word state with index mti; the public methods rescale
 * 32-bit outputs of genrand_int32.
 */
namespace ZenvoNix
{
    public partial class CMersenne
    {
        private uint[] mt;
        private int mti;

        public CMersenne()
        {
            mt = new uint[624];
            // 625 is one past the state size, distinct from any index init_genrand leaves.
            mti = (624 + 1);
        }

        public void init_genrand(uint s)
        {
            mt[0] = s;
            mti = 1;
            do
            {
                uint temp = mt[mti - 1];
                mt[mti] = 1812433253u * (temp ^ (temp >> 30)) + (uint)mti;
                mti++;
            } while (mti < 624);
        }

        public int genrand_int31()
        {
            return (int)(genrand_int32() >> 1);
        }

        public double genrand_real1()
        {
            // Scales by 1/(2^32-1), so results span [0,1]; genrand_real2 uses 1/2^32 for [0,1).
            return genrand_int32() * 2.3283064370807974e-10d;
        }

        public double genrand_real2()
        {
            return genrand_int32() * 2.3283064365386963e-10d;
        }

        public double genrand_real3()
        {
            return (genrand_int32() + 0.5d) * 2.3283064365386963e-10d;
        }

        public double genrand_res53()
        {
            uint a = genrand_int32() >> 5;
            // Joins 27 bits and 26 bits as a*2^26+b, scaled by 2^-53.
            return ((genrand_int32() >> 6) + a * 6.7108864E7d) * 1.1102230246251565e-16d;
        }
    }
}
