/*
 * Connects the loupe magnification combo box on the interface properties form to the saved "Loupe"
 * setting and to MODULE2.LoupeMagnification. SetControls fills the list with "x 1.5" to "x 5.0" in
 * steps of 0.5 and selects the saved entry. ReadControls applies the chosen entry, then saves it.
 */
using System;
using ClassLibrary1;

namespace Zenrara
{
  internal static class MLoupe
  {
    public static void SetControls()
    {
      ADRAW.InterfacePropertiesForm.LoupeCombo.Items.Clear();
      for (float factor = 1.5F; factor <= 5; factor += 0.5F)
      {
        ADRAW.InterfacePropertiesForm.LoupeCombo.Items.Add("x " + factor.ToString("#.0"));
      }

      var s = Module4.GetSet("Loupe", "x 2.0");
      var s2Ct = ADRAW.InterfacePropertiesForm.LoupeCombo.Items.Count - 1;
      // Index 1 ("x 2.0") is selected unless the saved text matches an entry; if several match,
      // the last one wins.
      ADRAW.InterfacePropertiesForm.LoupeCombo.SelectedIndex = 1;
      for (var I = 0; I <= s2Ct; I++)
      {
        if (string.Equals(ADRAW.InterfacePropertiesForm.LoupeCombo.Items[I].ToString(), s, StringComparison.OrdinalIgnoreCase))
        {
          ADRAW.InterfacePropertiesForm.LoupeCombo.SelectedIndex = I;
        }
      }

      // Example: index 3 gives 1.5 + 3 × 0.5 = 3.0, matching the "x 3.0" entry.
      MODULE2.LoupeMagnification = 1.5D + ADRAW.InterfacePropertiesForm.LoupeCombo.SelectedIndex * 0.5D;
    }

    public static void ReadControls()
    {
      var S1 = ADRAW.InterfacePropertiesForm.LoupeCombo.Text;
      // Substring(1) drops the leading "x", so "x 2.5" becomes " 2.5" and then the number 2.5.
      MODULE2.LoupeMagnification = Convert.ToDouble(S1.Substring(1));
      ADRAW.mf_wpf.ZoomChanged0();
      Module4.SaveSet("Loupe", S1);
    }
  }
}
