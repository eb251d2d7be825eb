using System.Linq;

namespace Zenrara.NSSpecSearch
{
	/// <summary>
	/// Every instance adds one to IgnorePDEventsCounter until its finalizer runs, so nested
	/// instances stack.
	/// </summary>
	internal class CPDEventsIgnorer
	{
		// this class is used when PD events needed tobe ignored for a period
		// Example:
		// dim E as new CPDEventsIgnorer
		//   : ' not for usual UI mouse and key events, but
		//   : ' this does ignore UI events from PD (progress display)
		// exit sub
		// 'at the exit of this subroutine/function, E is destructed and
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
            // Runs only at finalization, so the counter can stay raised for some time after the
            // creating method exits.
            ModSpecSearch.IgnorePDEventsCounter = checked(ModSpecSearch.IgnorePDEventsCounter - 1);
		}

		~CPDEventsIgnorer()
		{
			Class_Terminate_Renamed();
		}
	}
}
