using System;

namespace ZenvoNix
{
    /// <summary>
    /// The program's random number generator (Bayes sampler, simulation, specification search), built on CMersenne.
    /// </summary>
    public partial class CZenraraRanGen
    {
        private readonly CMersenne mt = new CMersenne();
        private bool haveSpareNormal;
        private double spareNormal;

        public CZenraraRanGen()
        {
            mt.init_genrand(5489u);
        }

        public void Initialize(int seed)
        {
            mt.init_genrand(unchecked((uint)seed));
            haveSpareNormal = false;
        }

        /// <summary>Uniform on the open interval (0, 1).</summary>
        public double NextUniform()
        {
            return mt.genrand_real3();
        }

        /// <summary>Standard normal (polar Box-Muller; the second deviate is kept for the next call).</summary>
        public double NextNormal()
        {
            if (haveSpareNormal)
            {
                haveSpareNormal = false;
                return spareNormal;
            }
            double u, v, s;
            do
            {
                u = 2.0 * NextUniform() - 1.0;
                v = 2.0 * NextUniform() - 1.0;
                s = u * u + v * v;
            } while (s >= 1.0 || s == 0.0);
            double f = Math.Sqrt(-2.0 * Math.Log(s) / s);
            spareNormal = v * f;
            haveSpareNormal = true;
            return u * f;
        }
    }
}
