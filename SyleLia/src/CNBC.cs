/*
 * Stores two integer limits, both zero after construction; IsLimited reports true once either one
 * is nonzero.
 */
using SyleLia;

namespace SyleLia
{
	internal class CNBC
	{
		private int nbclim;

		private int nbc_npmax;

		public CNBC()
		{
			nbclim = 0;
			nbc_npmax = 0;
		}

		public int GetNpMax()
		{
			return nbc_npmax;
		}

		public void PutNpMax(int k)
		{
			nbc_npmax = k;
		}

		public int GetLim()
		{
			return nbclim;
		}

		public void PutLim(int k)
		{
			nbclim = k;
		}

		public int GetLim2()
		{
			// Checked multiplication: a limit beyond ±46340 throws OverflowException rather than
			// wrapping.
			return checked(nbclim * nbclim);
		}

		public bool IsLimited()
		{
			int num = nbclim;
			long num2 = nbc_npmax;
			if (num == 0)
			{
				return num2 != 0;
			}
			return true;
		}
	}
}
