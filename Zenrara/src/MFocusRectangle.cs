/*
 * Fills the focus-rectangle thickness combo box with the values 0 through 8 and reads the user's
 * choice back into the shared thickness setting.
 */
using static Zenrara.ADRAW;
using static ClassLibrary1.CFocusRectangle;
using static ClassLibrary1.Conversions;
using static ClassLibrary1.GEHandlerModule;
using static Zenrara.Pd;
using System;


namespace Zenrara
{ 

	static class MFocusRectangle
    {
	    public static void SetControls()
	    {
		    InterfacePropertiesForm.ComboBoxFocusRectangle.Items.Clear();
		    for (int i = 0; i <= 8; i++)
		    {
			    InterfacePropertiesForm.ComboBoxFocusRectangle.Items.Add(i.ToString());
		    }

		    // Item i holds the text of i, so the thickness value is also its list index.
		    InterfacePropertiesForm.ComboBoxFocusRectangle.SelectedIndex = GetFocusRectangleThickness();
	    }


	    public static void ReadControls()
	    {
		    string s = InterfacePropertiesForm.ComboBoxFocusRectangle.Text;
		    int i;
		    try
		    {

			    i = int.Parse(s);
		    }
		    catch (Exception)
		    {
			    // Text that does not parse as an integer falls back to a thickness of 3.
			    i = 3;
		    }

		    SetFocusRectangleThickness(i);
	    }
    }
}
