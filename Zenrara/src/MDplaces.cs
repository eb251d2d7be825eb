/*
 * Moves decimal place settings between two combo boxes on the Properties form and
 * ADRAW.prof_decimal_places_general and ADRAW.prof_decimal_places. The selected index is itself
 * the number of places, so item i means i places. Each ReadControls method stores the value,
 * redraws the current model group when one is set, and marks the project dirty only if the value
 * changed; SetControls writes the stored values back.
 */
using System;
using System.Linq;
using System.Printing;
using System.Windows;

namespace Zenrara
{
    /// <summary>
    /// Reading and setting the controls for "decimal places" on the Properties form
    /// and for the general decimal places that are used when computing values for various graphical text macros.
    /// </summary>
    static class MDplaces
    {
        public static void ReadControls_DPlacesGeneral()
        {
            int old_value = ADRAW.prof_decimal_places_general;
            ADRAW.prof_decimal_places_general = ADRAW.InterfacePropertiesForm.ComboDplacesGeneral.SelectedIndex;
            // No selection gives index -1, which is stored as 0 places.
            if (ADRAW.prof_decimal_places_general < 0)
                ADRAW.prof_decimal_places_general = 0;
            // The general setting also refreshes the XYZ number format before the redraw.
            XRegistry.UseXYZFormat();
            if (ADRAW.gCurrentModel > 0)
                GRAPHOUT.Show_model_group(ADRAW.gCurrentModel, ADRAW.gCurrentGroup, MformCode.FormatNumberFromControls());
            if (!(ADRAW.prof_decimal_places_general == old_value))
                Module1d.Make_dirty(1);
         }

        public static void ReadControls_DPlaces()
        {
            int old_value = ADRAW.prof_decimal_places;
            ADRAW.prof_decimal_places = ADRAW.InterfacePropertiesForm.ComboDplaces.SelectedIndex;
            if (ADRAW.prof_decimal_places < 0)
                ADRAW.prof_decimal_places = 0;
            if (ADRAW.gCurrentModel > 0)
                GRAPHOUT.Show_model_group(ADRAW.gCurrentModel, ADRAW.gCurrentGroup, MformCode.FormatNumberFromControls());
            if (!(ADRAW.prof_decimal_places == old_value))
                Module1d.Make_dirty(1);
        }

        public static void SetControls()
        {
            // A stored value outside the list clears the selection instead of indexing past it.
            if (ADRAW.prof_decimal_places_general >= 0 && ADRAW.prof_decimal_places_general < ADRAW.InterfacePropertiesForm.ComboDplacesGeneral.Items.Count)
                ADRAW.InterfacePropertiesForm.ComboDplacesGeneral.SelectedIndex = ADRAW.prof_decimal_places_general;
            else
                ADRAW.InterfacePropertiesForm.ComboDplacesGeneral.SelectedIndex = -1;

            if (ADRAW.prof_decimal_places >= 0 && ADRAW.prof_decimal_places < ADRAW.InterfacePropertiesForm.ComboDplaces.Items.Count)
                ADRAW.InterfacePropertiesForm.ComboDplaces.SelectedIndex = ADRAW.prof_decimal_places;
            else
                ADRAW.InterfacePropertiesForm.ComboDplaces.SelectedIndex = -1;
        }

    }
}
