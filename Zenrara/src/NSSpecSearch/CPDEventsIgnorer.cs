using System.Linq;

namespace Zenrara.NSSpecSearch
{
	/// <summary>
	/// Every instance adds one to IgnorePDEventsCounter until it is disposed, so nested
	/// instances stack.
	/// </summary>
	internal class CPDEventsIgnorer : System.IDisposable
	{
		// this class is used when PD events needed tobe ignored for a period
		// Example:
		// using (CPDEventsIgnorer E = new CPDEventsIgnorer()) {
		//   : ' not for usual UI mouse and key events, but
		//   : ' this does ignore UI events from PD (progress display)
		// }
		// 'at the end of the using block, E is disposed and
		// 'PD events are no more ignored
		// Multiple E's in the same call hierarchy works seamlessly

		private void Class_Initialize_Renamed()
		{
            ModSpecSearch.IgnorePDEventsCounter = checked(ModSpecSearch.IgnorePDEventsCounter + 1);
		}

		public CPDEventsIgnorer()
		{
			Class_Initialize_Renamed();
		}

		private void Class_Terminate_Renamed()
		{
            // Runs at Dispose, or at finalization for an instance that was never disposed.
            ModSpecSearch.IgnorePDEventsCounter = checked(ModSpecSearch.IgnorePDEventsCounter - 1);
		}

		private bool Dispose_FDisposed = false;

		public void Dispose()
		{
			if (!Dispose_FDisposed)
			{
				Dispose_FDisposed = true;
				Class_Terminate_Renamed();
				System.GC.SuppressFinalize(this);
			}
		}

		~CPDEventsIgnorer()
		{
			Class_Terminate_Renamed();
		}
	}
}
