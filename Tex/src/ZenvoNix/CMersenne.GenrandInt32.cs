/*
 * Draws 32-bit words from the standard MT19937 generator, whose state is the 624-word mt array
 * plus the index mti, both shared with the class's other members.
 */
namespace ZenvoNix
{
    public partial class CMersenne
    {
        // MT19937: refills the 624-word state when it is used up, then tempers the next word.
        public uint genrand_int32()
        {
            uint y;
            if (mti >= 624)
            {
                // mti of 625 marks a generator never seeded, which then takes the default seed
                // 5489.
                if (mti == 624 + 1) init_genrand(5489u);
                int kk;
                // The state is regenerated in three parts so that kk + 397 wraps around without a
                // modulo.
                for (kk = 0; kk < 624 - 397; kk++)
                {
                    y = (mt[kk] & 0x80000000u) | (mt[kk + 1] & 0x7fffffffu);
                    mt[kk] = mt[kk + 397] ^ (y >> 1) ^ ((y & 1u) != 0 ? 0x9908b0dfu : 0u);
                }
                for (; kk < 623; kk++)
                {
                    y = (mt[kk] & 0x80000000u) | (mt[kk + 1] & 0x7fffffffu);
                    mt[kk] = mt[kk + (397 - 624)] ^ (y >> 1) ^ ((y & 1u) != 0 ? 0x9908b0dfu : 0u);
                }
                y = (mt[623] & 0x80000000u) | (mt[0] & 0x7fffffffu);
                mt[623] = mt[396] ^ (y >> 1) ^ ((y & 1u) != 0 ? 0x9908b0dfu : 0u);
                mti = 0;
            }
            // The stored word is tempered by shifts and masks; the state itself keeps the
            // untempered value.
            y = mt[mti++];
            y ^= y >> 11;
            y ^= (y << 7) & 0x9d2c5680u;
            y ^= (y << 15) & 0xefc60000u;
            y ^= y >> 18;
            return y;
        }
    }
}
