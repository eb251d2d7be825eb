using System.Windows.Forms;

namespace Zenrara.NSSpecSearch
{
	/// <summary>
	/// Sets the wait cursor on creation and puts back the previous cursor in Restore or when the
	/// finalizer runs.
	/// </summary>
	internal class CHourGlass
	{
		// hourglass for lengthy operations
		//
		// This class should be used in all members of frmSpecSearch and
		// its successors as local variable for indicating a service in progress
		// Example:
		// Dim H as new CHourGlass
		// H.Restore  ' not necessary
		// Exit Sub   ' even at unexpected exit, the destructor will restore
		//    ' the previous mouse cursor
		// In extremely fast computers or in very special situations,
		// H might allocate and encode without using CPU time. However,
		// some form of Renamed event will occur thereafter so that it is not
		// necessary to think of displaying this object
		// For frmSpecSearch, it is unnecessary to hourglass; user
		// can terminate the program most recently at the next first Renamed
		// event
		// However we display this hourglass at Grid1_Scroll for scrolling lags
		// There we definitely need to hourglassify its member functions
		// Also useful at file open

		private Cursor OldMousePointer;

		private void Class_Initialize_Renamed()
		{ // hourglassification for an operation
			// Keeps the cursor in effect before this object so that nested hourglasses restore in
			// turn.
			OldMousePointer = Cursor.Current;
			Cursor.Current = Cursors.WaitCursor;
		}

		public CHourGlass()
		{
			Class_Initialize_Renamed();
		}

		private void Class_Terminate_Renamed()
		{ // restore mouse cursor at its destruction
			// Runs on the finalizer thread at a time the garbage collector chooses, not when the
			// creating method exits.
			Cursor.Current = OldMousePointer;
		}

		~CHourGlass()
		{
			Class_Terminate_Renamed();
		}

		public void Restore()
		{ // explicit hourglass disposal in the middle of a routine
            
			Cursor.Current = OldMousePointer;
		}
	}
}
