/*
 * Shows the wait cursor while an instance exists: the constructor saves the current cursor and
 * sets the wait cursor, and the finalizer puts the saved cursor back.
 */
using System.Windows.Forms;

namespace Zenrara.NSMultipleGroups
{
    internal class CMultipleGroupHourGlass
    {
		private Cursor OldMousePointer;

		private void Class_Initialize_Renamed()
		{
			OldMousePointer = System.Windows.Forms.Cursor.Current;
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
		}

		public CMultipleGroupHourGlass()
		{
			Class_Initialize_Renamed();
		}

		private void Class_Terminate_Renamed()
		{
			System.Windows.Forms.Cursor.Current = OldMousePointer;
		}

		~CMultipleGroupHourGlass()
		{
			Class_Terminate_Renamed();
		}
	}
}
