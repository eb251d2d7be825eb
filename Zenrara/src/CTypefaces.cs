/*
 * Keeps three typeface settings (variable names or labels, parameter values, captions) in step
 * across three combo boxes on a form, the typeface strings in ADRAW, and three WPF FontFamily
 * objects. A "Default Typeface" entry, localized or English, stands for an actual font: the Rr
 * default font when the resource language is Japanese, otherwise Arial. InitTypefaceCombos fills
 * the combos. Each ReadControls_* method turns a selection into a font, refreshes the affected
 * drawing elements and marks the document dirty. The static flags record which settings are on the
 * default entry, so that the Persistent* methods and SetControls can show the entry again.
 */
using ClassLibrary1;

using System.Drawing.Text;
using System.Windows.Media;
using System.Windows.Forms;

namespace Zenrara;
class CTypefaces
{
	/// <summary>
	/// The form whose three typeface combos this instance fills, reads and selects.
	/// </summary>
	readonly Formclass_InterfacePropertiesForm theForm;


/// <summary>
/// The SetFontFamily* methods overwrite the ADRAW typeface strings with the actual font name, for
/// example "Arial". These flags are the only record that the user chose the default entry.
/// </summary>
private static bool DefaultVariableNameTypeFace;
private static bool DefaultParameterTypeFace;
private static bool DefaultCaptionTypeFace;
/// <summary>
/// Set only by InitTypefaceCombos. Until then it is null, so IsDefaultTypeface matches only the
/// English label.
/// </summary>
private static string DEFAULT_TYPEFACE_LOCALIZED;
private static string DEFAULT_TYPEFACE_UNTRANSLATED ;

/// <summary>
/// Rebuilt by the matching SetFontFamily* method each time a typeface changes.
/// </summary>
internal static FontFamily FontFamilyParameterValues;
internal static FontFamily FontFamilyNameOrLabel;
internal static FontFamily FontFamilyCaption;

public void InitTypefaceCombos()
{
	DEFAULT_TYPEFACE_LOCALIZED = (Rr.Xr("308_Default Typeface"));
	DEFAULT_TYPEFACE_UNTRANSLATED = "Default Typeface";
	// Unsorted combos keep the default entry at index 0, ahead of the installed families.
	// SetComboByText's fallback relies on that position.
	theForm.ComboTypefaces_VariableNames.Sorted = false;
	theForm.ComboTypefaces_ParameterValues.Sorted = false;
	theForm.ComboTypefaces_Captions.Sorted = false;

	InstalledFontCollection myFonts = new System.Drawing.Text.InstalledFontCollection();
	System.Drawing.FontFamily[] families = myFonts.Families;
	theForm.ComboTypefaces_VariableNames.Items.Add(DEFAULT_TYPEFACE_LOCALIZED);
	theForm.ComboTypefaces_ParameterValues.Items.Add(DEFAULT_TYPEFACE_LOCALIZED);
	theForm.ComboTypefaces_Captions.Items.Add(DEFAULT_TYPEFACE_LOCALIZED);


	foreach (System.Drawing.FontFamily item in families)
	{
		theForm.ComboTypefaces_VariableNames.Items.Add(item.Name);
		theForm.ComboTypefaces_ParameterValues.Items.Add(item.Name);
		theForm.ComboTypefaces_Captions.Items.Add(item.Name);
	}
	// Index 0 is the default entry added above.
	theForm.ComboTypefaces_VariableNames.SelectedIndex = 0;
	theForm.ComboTypefaces_ParameterValues.SelectedIndex = 0;
	theForm.ComboTypefaces_Captions.SelectedIndex = 0;
}

private static bool IsDefaultTypeface(string Typeface)
{
	// A stored name counts as default whether it holds the localized label or the English one.
	// Case is ignored.
	return string.Equals(Typeface, DEFAULT_TYPEFACE_LOCALIZED, System.StringComparison.OrdinalIgnoreCase) || string.Equals(Typeface, DEFAULT_TYPEFACE_UNTRANSLATED, System.StringComparison.OrdinalIgnoreCase);
}

/// <summary>
/// Derives the three flags from the ADRAW strings, as they stand before any SetFontFamily* call
/// replaces them with actual names.
/// </summary>
public static void SetDefaultTypefaceFlags()
{
	DefaultVariableNameTypeFace = IsDefaultTypeface(ADRAW.vs_Typeface);
	DefaultParameterTypeFace = IsDefaultTypeface(ADRAW.ps_Typeface);
	DefaultCaptionTypeFace = IsDefaultTypeface(ADRAW.ts_Typeface);
}

public void ReadControls_VariableNames()
{
	// The font is resolved before the flag is set. For example, with "Default Typeface" selected
	// and a non-Japanese language, vs_Typeface becomes "Arial" and the flag becomes true.
	SetFontFamilyNameOrLabel(ActualVariableNameTypeface(theForm.ComboTypefaces_VariableNames.Text));
	DefaultVariableNameTypeFace = IsDefaultTypeface(theForm.ComboTypefaces_VariableNames.Text);
	Module1d.Make_dirty(1);
}

public void ReadControls_ParameterValues()
{
	SetFontFamilyParameterValues(ActualParameterTypeface(theForm.ComboTypefaces_ParameterValues.Text));
	DefaultParameterTypeFace = IsDefaultTypeface(theForm.ComboTypefaces_ParameterValues.Text);
	Module1d.Make_dirty(1);
}

public void ReadControls_Captions()
{
	SetFontFamilyCaption(ActualCaptionTypeface(theForm.ComboTypefaces_Captions.Text));
	DefaultCaptionTypeFace = IsDefaultTypeface(theForm.ComboTypefaces_Captions.Text);
	Module1d.Make_dirty(1);
}

/// <summary>
/// Scans the items in order and selects the first one that matches, ignoring case. If none match,
/// it selects index 0, the default entry. An empty combo is left unchanged.
/// </summary>
public void SetComboByText(ComboBox C, string S)
{
	int I;
	int LoopTo;
	// match the combo to the text, ignoring case
	for (I = 0, LoopTo = C.Items.Count - 1; I <= LoopTo; I++)
	{
		if (string.Equals(C.Items[I].ToString(), S, System.StringComparison.OrdinalIgnoreCase))
		{
			C.SelectedIndex = I;
			return;
		}
	}

	// didn't find the font: select the first one
	if (C.Items.Count > 0) C.SelectedIndex = 0;
}

	public static bool IsJapaneseResource()
	{
		string resName = Rr.CurrentLangNameInEnglish ;
		return string.Equals(resName, "Japanese", System.StringComparison.OrdinalIgnoreCase) || string.Equals(resName, "Proto_Japanese", System.StringComparison.OrdinalIgnoreCase);
	}

	/// <summary>
	/// Example: "default typeface" gives Arial, or Rr.GetDefaultFontName() under a Japanese
	/// resource. Any other name, such as "Verdana", is returned unchanged.
	/// </summary>
	public static string ActualTypefaceName(string PersistentTypefaceName)
	{
		if (IsDefaultTypeface(PersistentTypefaceName))
		{
			if (IsJapaneseResource()) return Rr.GetDefaultFontName();
			return "Arial";
		}
		else
		{
			return PersistentTypefaceName;
		}
	}

	// Yes, the next three functions are almost identical
	// Yes, it might be possible to combine them, but then you wouldn't be able to easily type a breakpoint for just one kind
	public string ActualVariableNameTypeface(string PersistentTypefaceName)
	{
		return ActualTypefaceName(PersistentTypefaceName);
	}
	public string ActualParameterTypeface(string PersistentTypefaceName)
	{
		return ActualTypefaceName(PersistentTypefaceName);
	}
	public string ActualCaptionTypeface(string PersistentTypefaceName)
	{
		return ActualTypefaceName(PersistentTypefaceName);
	}

public static string PersistentVariableNameTypeface()
{
	// Gives the default label when the flag is set, so the combo reselects "Default Typeface"
	// rather than the actual font name.
	return DefaultVariableNameTypeFace ? DEFAULT_TYPEFACE_LOCALIZED : ADRAW.vs_Typeface;
}

public static string PersistentParameterTypeface()
{
	return DefaultParameterTypeFace ? DEFAULT_TYPEFACE_LOCALIZED : ADRAW.ps_Typeface;
}

public static string PersistentCaptionTypeface()
{
	return DefaultCaptionTypeFace ? DEFAULT_TYPEFACE_LOCALIZED : ADRAW.ts_Typeface;
}

public static void TypefacesSubstituteLiteralDefault()
{
	// Passes the persistent names, which may be the default label, straight through as font family
	// names.
	SetFontFamilyNameOrLabel(PersistentVariableNameTypeface());
	SetFontFamilyParameterValues(PersistentParameterTypeface());
	SetFontFamilyCaption(PersistentCaptionTypeface());

// Cache new typefaces for updating Set parameters dialog box which may not exist yet:

	ADRAW.unused_vp_Typeface = ADRAW.vs_Typeface;
	// These copies are taken after the three setters above have run, so they hold the strings just
	// assigned.
	ADRAW.unused_pp_Typeface = ADRAW.ps_Typeface;
	ADRAW.unused_tp_Typeface = ADRAW.ts_Typeface;
}

	public static void SetFontFamilyParameterValues(string fontFamilyName)
	{
		ADRAW.ps_Typeface = fontFamilyName;
		// Every element is refreshed here, whereas names update only variables and captions update
		// only titles.
		FontFamilyParameterValues = new FontFamily(fontFamilyName);
		// now update any UI items that depend on font
		foreach (PDElement o in ADRAW.Objects)
			o.UpdateUIParameters();
	}

	public static void SetFontFamilyNameOrLabel(string fontFamilyName)
	{
		ADRAW.vs_Typeface = fontFamilyName;
		FontFamilyNameOrLabel = new FontFamily(fontFamilyName);
		// now update any UI items that depend on font
		foreach (PDElement o in ADRAW.Objects)
			if (o.IsVariable())
				o.UpdateUINameOrLabel();
	}

	public static void SetFontFamilyCaption(string fontFamilyName)
	{
		ADRAW.ts_Typeface = fontFamilyName;
		FontFamilyCaption = new FontFamily(fontFamilyName);
		// now update any UI items that depend on font
		foreach (PDElement o in ADRAW.Objects)
			if (o.o_type == Pd.PDElementType.o_type_title)
				o.UpdateUI();
	}

	public void SetControls()
	{
		// The suppressor stays in scope until the method returns, so all three selections are made
		// while it exists.
		using var _suppressor = new ResponseSuppressor();
		SetComboByText(theForm.ComboTypefaces_VariableNames, PersistentVariableNameTypeface());
		SetComboByText(theForm.ComboTypefaces_ParameterValues, PersistentParameterTypeface());
		SetComboByText(theForm.ComboTypefaces_Captions, PersistentCaptionTypeface());
	}
	public CTypefaces(Formclass_InterfacePropertiesForm f)
	{
		theForm = f; // stores the form so that member functions can operate on its controls
	}
}
