using System;
using System.Diagnostics;

namespace Zenrara.NSSpecSearch
{
	/// <summary>
	/// Turns off Grid1 redraw while any instance is still undisposed; every instance must be
	/// disposed.
	/// </summary>
	internal class CRedrawSuppress : IDisposable
	{
		// this class is to prohibit automatic redraw during a long
		// operation that will involve many access to the grid
		// exampled
		// dim R as new CRedrawSuppress ' no redraws in this subroutine
		// exit sub ' at the timing R is deleted, redraw on is restored

		private bool PreviousRedraw;
		/// <summary>
		/// Shared by all instances so nesting is counted across calls.
		/// </summary>
		private static int NumberOfNestedCalls;

		private void Class_Initialize_Renamed()
		{
			PreviousRedraw = FrmSpecSearch.DefInstance.Grid1.Redraw;
			FrmSpecSearch.DefInstance.Grid1.Redraw = false;
            NumberOfNestedCalls = checked(NumberOfNestedCalls + 1);
		}

        private bool Dispose_FDisposed = false;

        public CRedrawSuppress()
		{
			Class_Initialize_Renamed();
		}

		private void Class_Terminate_Renamed()
		{
            NumberOfNestedCalls = checked(NumberOfNestedCalls - 1);
            if (NumberOfNestedCalls == 0)
            {
                // Only the last disposal restores redraw, using the PreviousRedraw value of that
                // instance.
                FrmSpecSearch.DefInstance.Grid1.Redraw = PreviousRedraw;
            }
		}

		~CRedrawSuppress()
		{
			// Getting here means Dispose was never called, which the assert reports; the work is
			// still done.
			Trace.Assert(false, "Finalizer has been called for " + 
				this.GetType().Name + ".");
			Dispose();
		}

		public void Dispose()
		{
            if (!Dispose_FDisposed)
            {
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
