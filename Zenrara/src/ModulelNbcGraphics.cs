/*
 * Checks the diagram against limits held by gNbc, applied only when gNbc.IsLimited() is true;
 * otherwise every check passes. Two checks compare the square of the rectangle count with GetLim2.
 * The third compares the parameter total from Df_recalc with GetNpMax and can show a message when
 * it is exceeded.
 */
using static Zenrara.ADRAW;
using Infragistics.Win;
using static Zenrara.MODULE1;
using static Zenrara.MODULE2;
using ClassLibrary1;
using static ClassLibrary1.Conversions;
using static ClassLibrary1.GEHandlerModule;
using static Zenrara.Module1e;
using static LibraryColorAccess.CNBC;
using static Zenrara.Pd;

using System;
using static System.Array;
using static System.Math;
using static System.Convert;
using static System.String;
using System.Diagnostics;
using static System.Diagnostics.Trace;
using static System.Windows.Forms.MessageBox;
using static System.Windows.Forms.MessageBoxButtons;
using static System.Windows.Forms.MessageBoxIcon;
using static System.Windows.Forms.DialogResult;

namespace Zenrara
{
	static class ModulelNbcGraphics
    {
		public static bool Nbc()
		{
			int number_rect = 0;
			if (gNbc.IsLimited())
			{
				for (int O_counter = 1; O_counter <= NObjects; O_counter++)
				{
					if (qq[O_counter].o_type == PDElementType.o_type_rect)
					{
						number_rect += 1;
					}
				}
				// With 6 rectangles nk is 36, which passes only if 36 is less than GetLim2.
				int nk = number_rect * number_rect;
				return nk < gNbc.GetLim2();
			}
			else
			{
				return true;
			}
		}

		public static bool Nbc_nptest(bool ShowMessage)
		{
			int nptot = 0;
			if (gNbc.IsLimited())
			{
				Module1b.Df_recalc(ref nptot);
				// The +100 appears on both sides, so the test reduces to nptot <= GetNpMax(). With
				// a maximum of 54, a total of 54 passes and 55 fails.
				if (nptot + 100 <= gNbc.GetNpMax() + 100)
				{
					return true;
				}
				else
				{
					if (ShowMessage)
					{
						Show(
					Rr.XrMacro2(
				"453_The student version of Zenrara is limited to %1 distinct parameters. Your model has %2 distinct parameters.", gNbc.GetNpMax().ToString(), nptot.ToString()));
					}
					return false;
				}
			}
			else
			{
				return true;
			}
		}

		public static Boolean Nbc_toomany()
		{
			int number_rect = 0;
			if (gNbc.IsLimited())
			{
				for (int O_counter = 1; O_counter <= NObjects; O_counter++)
				{
					if (qq[O_counter].o_type == PDElementType.o_type_rect)
					{
						number_rect += 1;
					}
				}
				int nk = number_rect * number_rect;
				// The opposite strict test: when nk equals GetLim2, both Nbc and Nbc_toomany
				// return false.
				return gNbc.GetLim2() < nk;
			}
			else
			{
				return false;
			}
		}
	}
}
