using System;
using System.Diagnostics;

namespace Zenrara.NSSpecSearch
{
	/// <summary>
	/// Defers reformatting gVS while any instance is still undisposed; the outermost disposal
	/// reformats once.
	/// </summary>
	internal class CReformatter : IDisposable
	{
		// this class is to reformat whenever grid changes its shape or contents
		// it automatically decimalplaces with an appropriate number and
		// autofitcolumns thereafetr
		// There should be at least one instantiation of this local variable,
		// call to which can occur in quite many times with quite many grids. Yet,
		// no more than one reformat occurs
		// example without reformatting:
		// dim Ref as new CReformatter ' no reformatting although
		// ' grid is altered
		// call grid.additem (1) ' would no
		// : ' reformatting nor regeneration
		// : ' of foundfirst state
		// exit sub
		// 'at the timing Ref is deleted, decimalplaces and autofitcolumns occur

		private static int NumberOfNestedCalls;

		private void Class_Initialize_Renamed()
		{
            NumberOfNestedCalls = checked(NumberOfNestedCalls + 1);
		}

        private bool Dispose_FDisposed = false;

        public CReformatter()
		{
			Class_Initialize_Renamed();
		}

		private void Class_Terminate_Renamed()
		{
            // Inner disposals only count down; reformatting happens only when the count reaches 0.
            NumberOfNestedCalls = checked(NumberOfNestedCalls - 1);
            if (NumberOfNestedCalls == 0)
            {
                Reformat();
            }
		}

		~CReformatter()
		{
			// Getting here means Dispose was never called, which the assert reports; the counter
			// is still lowered.
			Trace.Assert(false, "Finalizer has been called for " +
				this.GetType().Name + ".");
			Dispose();
		}

		private void Reformat()
		{
			// no need for redraw suppress; the following two calls would
			// be useless under redraw off, but no harm done with them
			if (FrmSpecSearch.DefInstance == null)
				return;
			// Applies default decimal places to columns 1 through the last, leaving column 0
			// unchanged, then fits column widths.
			FrmSpecSearch.DefInstance.SetDecimalPlacesToDefault(1, checked(ModSpecSearch.gVS.Cols.Count - 1));
			ModSpecSearch.gVS.AutoSizeCols();
		}

		public void Dispose()
		{
			if (!Dispose_FDisposed)
			{
				// The flag is set before the count drops so that a second Dispose cannot lower the
				// shared counter twice.
				Dispose_FDisposed = true; 
				// Protect against allowing Dispose() to run more than once.
				Class_Terminate_Renamed();
				// Prevent the object being added to the finalization queue 
				// (because the finalization work has already been done).
				GC.SuppressFinalize(this);
			}
		}
	}
}
