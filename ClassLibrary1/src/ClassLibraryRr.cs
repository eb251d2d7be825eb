/*
 * Translates user-interface text and adjusts fonts for Windows Forms and WPF screens, using an XML
 * terminology file loaded into a shared string dictionary keyed by numeric ID. Init loads that
 * file once, choosing the language element from the configured interface language. Until then,
 * GetString returns "" and every lookup falls back to the text given by the caller. Strings in
 * code carry their ID as a "number_text" prefix that Translate resolves, while controls carry IDs
 * in tags or help IDs that the LocalizeControls paths resolve after the fonts have been set. A
 * display format read once from the environment can prefix IDs to shown text, and the message-box
 * and macro helpers translate a prompt before passing it on.
 */
using System;
using System.Linq;
using Microsoft.VisualBasic;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Drawing;
using System.Collections.Specialized;
using System.Xml;

namespace ClassLibrary1
{

/// <summary>
/// Marks the class as a Visual Basic standard module, so VB callers can use its members without
/// qualifying them with Rr.
/// </summary>
[Microsoft.VisualBasic.CompilerServices.StandardModule]
public static class Rr
{
    /// <summary>
    /// LCType values passed to GetLocaleInfo by LanguageNameLocalized, LanguageNameInEnglish and
    /// LanguageName respectively.
    /// </summary>
    private const int LOCALE_SLANGUAGE = 2;
    private const int LOCALE_SENGLANGUAGE = 4097;
    private const int LOCALE_SNATIVELANGNAME = 4;

    /// <summary>
    /// Added to a control's resource ID when looking up its tooltip text, so the tooltip and the
    /// caption of one control use different dictionary entries.
    /// </summary>
    private const int gToolTipOffset = 20000;

    /// <summary>
    /// gdiCharSet values handed to the Font constructor: the first when the default font needs
    /// resizing, the second otherwise.
    /// </summary>
    private const byte SHIFTJIS_CHARSET = 128;
    private const byte ANSI_CHARSET = 0;

    /// <summary>
    /// Stays null until ReadTerminologyDatabase runs; GetString returns "" while it is null, so
    /// translation degrades to the caller's text.
    /// </summary>
    private static StringDictionary termDictionary = null;

    /// <summary>
    /// Filled by SetDefaultFontName2 from Control.DefaultFont; the localize methods call that
    /// setter when this is null or empty.
    /// </summary>
    private static string gDefaultFontName;

    /// <summary>
    /// Empty means the database has not been loaded yet; ReadDatabaseAsNeeded uses it as its only
    /// guard.
    /// </summary>
    private static string sLangnameInEnglish = "";

	// collection of valid language names
    private static readonly VBCollection Languages = new VBCollection();

    /// <summary>
    /// Cache for the DisplayFormat property: 0 shows plain text, 1 prefixes "[id]" to untranslated
    /// text, 2 prefixes it to all text; the flag below makes the environment read happen once.
    /// </summary>
    private static int DisplayFormat_mDisplayFormat;
    private static bool DisplayFormat_beenHere = false;
    /// <summary>
    /// Cache for UseToolTips; the configuration is read on the first call only, so later
    /// configuration changes are not seen.
    /// </summary>
    private static bool UseToolTips_Result = true;
    private static bool UseToolTips_BeenHere = false;


	/// <summary>
	/// Calls the ANSI variant; the StringBuilder is marshalled as a writable buffer, and callers
	/// pass its capacity as cchData.
	/// </summary>
	[DllImport("kernel32", EntryPoint = "GetLocaleInfoA", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
	private static extern int GetLocaleInfo(int Locale, int LCType, System.Text.StringBuilder lpLCData, int cchData);

// Read language translation database file if needed.
private static void ReadDatabaseAsNeeded()
{
    // The guard only holds once InterfaceLanguage is non-empty; while it stays empty, every call
    // repeats CreateLanguageCollection and the file load.
    if (!string.IsNullOrEmpty(sLangnameInEnglish)) return;
    CreateLanguageCollection();
    sLangnameInEnglish = CConfig.Config.InterfaceLanguage;
    // "Japanese" selects the <japan> child of each item; every other value, including unknown
    // names, selects <english>.
    switch (sLangnameInEnglish)
    {
        case "Japanese":
            {
                ReadTerminologyDatabase("japan");
                break;
            }

        default:
            {
                ReadTerminologyDatabase("english");
                break;
            }
    }
}

// Loads the translation database into a dictionary
private static void ReadTerminologyDatabase(string LanguageElementName)
{
    // Expects a root element whose items are <item idd="..."> elements holding <english> and
    // <japan> children, and stops at the </begin> end tag. Structural surprises only produce a
    // message box, and parsing carries on.
    string translation;
    // A fresh dictionary is created before the file check, so a missing file leaves an empty,
    // non-null dictionary and GetString returns "".
    termDictionary = new StringDictionary();
    // Without a terminology file every text falls back to the English inline in the source.
    if (!System.IO.File.Exists(GetPaths.GetTerminologyFile())) return;
    XmlTextReader reader = new XmlTextReader(GetPaths.GetTerminologyFile());
    // No resolver is set, so external entities and DTDs referenced by the file are not fetched.
    reader.XmlResolver = null;
    // Insignificant whitespace between elements is skipped, so each Read lands on the next element
    // or end tag instead of on indentation.
    reader.WhitespaceHandling = WhitespaceHandling.Significant;
    // Positions the reader on the root element; the loop's first Read then moves to the first
    // item.
    reader.MoveToContent();
    // Read once before the loop, so the bracket setting applies to the whole file.
    bool removeDoubleBrackets = !Technical.DisplayDoubleBrackets();
    while (true) {
        reader.Read();
        // The only exit: the end tag of the root element named "begin", compared without regard to
        // case.
        if (reader.NodeType == XmlNodeType.EndElement && string.Equals(reader.Name, "begin", StringComparison.OrdinalIgnoreCase)) break;
        // Only reports a mismatch; the idd attribute is still read from whatever node the reader
        // is on.
        ExpectElement("item", reader);
        string ID = reader["idd"];
        // Reset for each item, so an item without the selected language element is stored with ""
        // and GetString treats it as untranslated.
        translation = "";
        bool itemDone = false;
        while (!itemDone) {
            // are we now done with the current item?
            reader.Read();
            switch (reader.NodeType) {
                case XmlNodeType.Element:
                    string elementName = reader.Name;
                    switch (elementName) {
                        case "english":
                        case "japan":
                            // <english>The quick brown fox<english/>
                            if (string.Equals(reader.Name, LanguageElementName, StringComparison.OrdinalIgnoreCase)) {
                                // A self-closing element has no text node or end tag, so it is
                                // skipped and the translation stays "".
                                if (!reader.IsEmptyElement) {
                                    ReadExpectingTextElement(reader);
                                    // Value holds the text with entity references already
                                    // resolved.
                                    translation = reader.Value; // translates strange characters like <,#38>
                                    translation = translation.Trim();

                                    // If we're not reading the English element, remove the double brackets as needed.
                                    if (!string.Equals(LanguageElementName, "english", StringComparison.OrdinalIgnoreCase)) {
                                        if (removeDoubleBrackets) {
                                            if (translation.StartsWith("[[")) translation = translation.Substring(2);
                                            if (translation.EndsWith("]]")) translation = translation.Substring(0, translation.Length - 2);
                                        }
                                    }
                                    ReadExpectingEndElement(elementName, reader);
                                }
                            }
                            else {
                                // Consumes the text and end tag of the element for the language
                                // that was not chosen, so the next Read lands inside the item
                                // again.
                                if (!reader.IsEmptyElement) {
                                    ReadExpectingTextElement(reader);
                                    ReadExpectingEndElement(elementName, reader);
                                }
                            }
                            break;
                        // Ignore other element types
                    }
                    break;
                // The child end tags were consumed by ReadExpectingEndElement, so the first end
                // tag seen here belongs to the item.
                case XmlNodeType.EndElement:
                    // End of "item".
                    itemDone = true;
                    break;

                // Ignore whitespace, etc.
            }
        }
        // StringDictionary.Add throws ArgumentException on a repeated idd, and that exception
        // leaves this method with the reader still open. Keys are stored in lower case.
        termDictionary.Add(ID, translation);
    }
    if (reader != null) {
        reader.Close();
    }
}

/// <summary>
/// Advances one node and checks that it is text; on a mismatch it only shows a message box, leaving
/// the reader on the unexpected node.
/// </summary>
private static void ReadExpectingTextElement(XmlTextReader reader)
{
    reader.Read();
    if (reader.NodeType != XmlNodeType.Text) {
        MessageBox.Show("Error: Expected text element, but found " + reader.NodeType.ToString() + " " + reader.Name);
    }
}

/// <summary>
/// Checks the current node without moving the reader; the comparison ignores case.
/// </summary>
private static void ExpectElement(string name, XmlTextReader reader)
{
    if (reader.NodeType != XmlNodeType.Element || string.Compare(reader.Name, name, StringComparison.OrdinalIgnoreCase) != 0) {
        MessageBox.Show("Error: Expected '" + name + "' element, but found " + reader.NodeType.ToString() + " " + reader.Name);
    }
}

private static void ExpectEndElement(string name, XmlTextReader reader)
{
    if (reader.NodeType != XmlNodeType.EndElement || string.Compare(reader.Name, name, StringComparison.OrdinalIgnoreCase) != 0) {
        MessageBox.Show("Error: Expected '" + name + "' end element, but found " + reader.NodeType.ToString() + " " + reader.Name);
    }
}

/// <summary>
/// Advances past the text node and checks that the closing tag matches the element just read.
/// </summary>
private static void ReadExpectingEndElement(string name, XmlTextReader reader)
{
    reader.Read();
    ExpectEndElement(name, reader);
}


// ********************
// *     INIT         *
// ********************

public static void Init(string ApplicationName)
{
    // ApplicationName is not used; only the one-time database load happens here.
    ReadDatabaseAsNeeded();
}

public static void Init_forinstance(string ApplicationName)
{
    Init(ApplicationName);
}



// ***********************
// *     TOOL TIP        *
// ***********************

public static int ToolTipOffset()
{
    return gToolTipOffset;
}


/// <summary>
/// Cuts a marshalled string at its first NUL. For "abc\0xyz", IndexOf returns 3, k becomes 4, and
/// the result is "abc". A leading NUL gives k = 1 and "", and no NUL gives k = 0 and the whole
/// string.
/// </summary>
private static string Shorten_cstring(string x)
{
    int k = x.IndexOf('\0') + 1;
    string result;
    if (k > 1)
        result = x.Substring(0, k - 1);
    else if (k == 1)
        result = "";
    else
        result = x;
    return result;
}


public static string GetString(int id)
{
    // A missing ID makes the StringDictionary indexer return null; callers test with
    // IsNullOrEmpty, so null and "" both mean untranslated.
    if (termDictionary == null) return "";
    try {
        return termDictionary[id.ToString()];
    }
    catch {
        return "";
    }
}

public static string CurrentLangNameInEnglish
{
    get { return sLangnameInEnglish; }
}

public static void SetDefaultFontName2()
{
    // Captures the name of the framework's default control font for later use by the localize
    // methods.
    gDefaultFontName = Control.DefaultFont.Name;
}

public static string GetDefaultFontName()
{
    return gDefaultFontName;
}


/// <summary>
/// Order matters: LangNameInEnglish looks names up by position in this collection.
/// </summary>
private static void CreateLanguageCollection()
{
    Languages.Add("English", null, null, null);
    Languages.Add("Japanese", null, null, null);
}


public static int NLanguages()
{
    return Languages.Count;
}

public static string LangNameInEnglish(int LanguageNumber)
{
    // Indexes the collection by position; Convert.ToString turns the stored object back into the
    // name.
    return Convert.ToString(Languages[LanguageNumber]);
}

public static string LanguageName(int LanguageID)
{
    var retVal = new System.Text.StringBuilder(100);
    // The API's return value is ignored; a failed call leaves the buffer empty, and the result is
    // "".
    GetLocaleInfo(LanguageID, LOCALE_SNATIVELANGNAME, retVal, 100);
    return Shorten_cstring(retVal.ToString());
}

public static string LanguageNameInEnglish(int LanguageID)
{
    var retVal = new System.Text.StringBuilder(100);
    GetLocaleInfo(LanguageID, LOCALE_SENGLANGUAGE, retVal, 100);
    return Shorten_cstring(retVal.ToString());
}

public static string LanguageNameLocalized(int LanguageID)
{
    var retVal = new System.Text.StringBuilder(100);
    GetLocaleInfo(LanguageID, LOCALE_SLANGUAGE, retVal, 100);
    return Shorten_cstring(retVal.ToString());
}

public static string LanguageNameForListbox(int LanguageID)
{
    // Keeps only the low byte of the current culture's LCID. When LanguageID is 17 and that byte
    // is not 17, the fixed word "Japanese" is returned; in every other case the name comes from
    // LanguageName.
    int i = System.Globalization.CultureInfo.CurrentCulture.LCID & 0xff;
    return LanguageID != 17 || i == 17
        ? LanguageName(LanguageID)
        : "Japanese";
}



/// <summary>
/// Resolves a "number_text" source string. For "123_Open file", k1 is 4, ws is "123" and stringID
/// is 123. If no translation exists, the text after the underscore, "Open file", is used and marked
/// for bracketing. A string without an underscore, or with a prefix that is not an integer, is
/// returned whole.
/// </summary>
private static string Xxrr(string S)
{
    bool needBrackets = false;
    int k1;
    int stringID = 0;
    string translation;
    k1 = S.IndexOf("_") + 1;
    if (k1 > 0) {
        string ws = S.Substring(0, k1 - 1);
        if (Conversions.IsInteger(ws))
            stringID = int.Parse(ws);
        else
            stringID = 0;
        // IDs from 1 to 9999 are first tried at ID + 40000. For "5_Cancel", entry 40005 is
        // checked, and if it has text, 40005 is used for both the lookup and any "[id]" prefix.
        if ((stringID != 0) && (stringID < 10000)) {
            string ts = GetString(stringID + 40000);
            if (!string.IsNullOrEmpty(ts))
                stringID = stringID + 40000;
        }

        if (stringID != 0) {
            translation = GetString(stringID);
            if (string.IsNullOrEmpty(translation)) {
                string str = S.Substring(k1);
                translation = str;
                needBrackets = true;
            }
        }
        else
            translation = S;
    }
    else
        translation = S;

    // Format 2 prefixes every result, and format 1 only prefixes text that fell back to the
    // source. For example, an untranslated "123_Open" under format 1 gives "[123]Open". Strings
    // that never had an ID get "[0]" under format 2.
    if ((DisplayFormat == 2) || ((DisplayFormat == 1) & needBrackets))
        translation = "[" + System.Convert.ToString(stringID) + "]" + translation;

    return translation;
}




/// <summary>
/// Formats the integers as text and hands them to Su.Macro2 without translating S.
/// </summary>
public static string MacroIntInt(string S, int k1, int k2)
{
    return Su.Macro2(S, k1.ToString(), k2.ToString());
}

public static string MacroInt(string S, int k1)
{
    return Su.Macro(S, k1.ToString());
}

public static string MacroDouble(string S, double x1)
{
    // The custom format ".000" gives three decimals and no leading zero, using the current
    // culture's decimal separator. For example, 1.5 gives "1.500" and 0.25 gives ".250".
    return Su.Macro(S, x1.ToString(".000"));
}


private static int DisplayFormat
{
    get
    {
        if (DisplayFormat_beenHere) return DisplayFormat_mDisplayFormat;

        // Any value other than "1" or "2", including an unset variable, gives format 0. The result
        // is cached, so changing the variable later in the process has no effect.
        string env = Environment.GetEnvironmentVariable("ZenraraDisplayFormat");
        switch (env)
        {
            case "1":
                DisplayFormat_mDisplayFormat = 1;
                break;
            case "2":
                DisplayFormat_mDisplayFormat = 2;
                break;
            default:
                DisplayFormat_mDisplayFormat = 0;
                break;
        }
        DisplayFormat_beenHere = true;

        return DisplayFormat_mDisplayFormat;
    }
}

private static bool IsEuropeanSystemFont(string TestFontName)
{
    // "DejaVu Sans" is the default dialog font under Mono on Linux.
    string[] europeanFonts = { "Microsoft Sans Serif", "MS Sans Serif", "MS Shell Dlg", "DejaVu Sans" };
    // The comparison ignores case, so "ms shell dlg" also counts as a European font.
    return europeanFonts.Any(font => string.Equals(TestFontName, font, StringComparison.OrdinalIgnoreCase));
}


public static string ProportionalToFixed(string SystemFontName)
{
    // A font from the list maps to a fixed-width Latin font.
    if (IsEuropeanSystemFont(SystemFontName)) return "Courier New";

    // A name starting with "MS P" loses the "P" at index 3. For example, "MS PAbc" becomes "MS " +
    // "Abc", which is "MS Abc". Any other name is returned as given.
    if (string.Equals(SystemFontName.Substring(0,4), "MS P", StringComparison.OrdinalIgnoreCase)) {
        return SystemFontName.Substring(0, 3) + SystemFontName.Substring(4);
    }

    return SystemFontName;
}


// Localized controls and their text
// Once performed, not safe to perform again,
// because controls could have a font size that would shrink each time and lose its text.
public static void LocalizeControlsOnFormTight(Form F)
{
    // Uses 8 points as the size for fonts that need resizing, where LocalizeControls and
    // LocalizeControlsOnFormNoHelp use 10.
    LocalizeControlsOnForm0(F, 8.0f);
}


public static void LocalizeControls(Form F)
{
    // Same as LocalizeControlsOnFormNoHelp: both use 10 points for fonts that need resizing.
    LocalizeControlsOnForm0(F, 10.0f);
}

public static void LocalizeControlsOnFormNoHelp(Form F)
{
    LocalizeControlsOnForm0(F, 10.0f);
}


private static string FixUpDefaultFontNameInIDE(string OldFontName)
{
    string defaultFontName;
    // Only a name of exactly 80 spaces is replaced by a fixed font name; every other value,
    // including null, passes through.
    if (string.Equals(OldFontName, new string(' ', 80), StringComparison.OrdinalIgnoreCase))
        defaultFontName = "MS Sans Serif";
    else
        defaultFontName = OldFontName;
    return defaultFontName;
}


/// <summary>
/// Sets the fonts first, then translates texts and tooltips, then strips accelerator marks from the
/// caption. Caption cleanup must follow translation because translation can replace the caption
/// text.
/// </summary>
private static void LocalizeControlsOnForm0(Form F, float JapanFontSize)
{
    string DefaultFontName = FixUpDefaultFontNameInIDE(GetDefaultFontName());
    if (string.IsNullOrEmpty(DefaultFontName)) {
        SetDefaultFontName2();
        DefaultFontName = FixUpDefaultFontNameInIDE(GetDefaultFontName());
    }
    // Resizing applies when the default font is neither in the European list nor "Arial"; only
    // then are the given point size and the Shift-JIS charset used.
    bool needToResizeTextFontSize = !IsEuropeanSystemFont(DefaultFontName) && !string.Equals(DefaultFontName, "Arial", StringComparison.OrdinalIgnoreCase);

    // We should keep the control at the exact height set by the user, and resize the font to fit the controls.
    int FHeight = F.Height;

    if (needToResizeTextFontSize) {
        // The form keeps its bold and italic style and its unit; underline and strikeout are
        // dropped by passing false to Su.GetFontStyle.
        F.Font = new Font(DefaultFontName, JapanFontSize, Su.GetFontStyle(F.Font.Bold, F.Font.Italic, false, false), F.Font.Unit, SHIFTJIS_CHARSET);
    }
    else {
        F.Font = new Font(DefaultFontName, F.Font.Size, Su.GetFontStyle(F.Font.Bold, F.Font.Italic, false, false), F.Font.Unit, ANSI_CHARSET);
    }

    // Assigning Form.Font can make the form rescale itself, so the height captured before the
    // change is put back.
    F.Height = FHeight;

    MyControlCollection controlsOnForm = Su.GetControlsOnControl(F);
    foreach (Control C in controlsOnForm) {

            // Information.TypeName returns the control's class name, so the checks below match by
            // name rather than by type, and the comparisons ignore case.
            string ctrlTypename = Information.TypeName(C);
            if (!string.Equals(ctrlTypename, "WebBrowser", StringComparison.OrdinalIgnoreCase)) {

                if (string.Equals(ctrlTypename, "TreeView", StringComparison.OrdinalIgnoreCase) | string.Equals(ctrlTypename, "Tabstrip", StringComparison.OrdinalIgnoreCase)) {
                    if (needToResizeTextFontSize) {
                        // This won't stick if the font is bigger than its point size is
                        try {
                            // The three-argument Font constructor uses points and the default
                            // charset; the second and third steps below set the charset and the
                            // name again.
                            C.Font = new Font("Modern", C.Font.Size, C.Font.Style);
                        }
                        catch (Exception) { }

                        try {
                            C.Font = new Font(DefaultFontName, C.Font.Size, C.Font.Style);
                        }
                        catch (Exception) { }
                    }
                    else {
                        try {
                            C.Font = new Font(DefaultFontName, C.Font.Size, C.Font.Style);
                        }
                        catch (Exception) { }
                    }

                }
                else if (string.Equals(ctrlTypename, "SSTree", StringComparison.OrdinalIgnoreCase)) {
                    // This control appears to fix up its own fonts.
                    try {
                        C.Font = new Font(DefaultFontName, C.Font.Size, C.Font.Style);
                    }
                    catch (Exception) { }
                }
                else {
                    try {
                        C.Font = new Font(DefaultFontName, C.Font.Size, C.Font.Style);
                    }
                    catch (Exception) { }
                }

                // Each font change is wrapped in its own try, so a font that cannot be built
                // leaves that control as it was and the loop continues.
                if (needToResizeTextFontSize) {
                    try {
                        C.Font = new Font(C.Font.Name, JapanFontSize, C.Font.Style, C.Font.Unit, SHIFTJIS_CHARSET);
                    }
                    catch (Exception) { }
                }
                else // So this control's text will have the same point size as when the form was originally written.
                {
                    try {
                        C.Font = new Font(C.Font.Name, C.Font.Size, C.Font.Style, C.Font.Unit, ANSI_CHARSET);
                    }
                    catch (Exception) { }
                }


                try {
                    // Last pass re-applies the default font name while keeping the size, style,
                    // unit and charset set by the step above.
                    C.Font = new Font(DefaultFontName, C.Font.Size, C.Font.Style, C.Font.Unit, C.Font.GdiCharSet);
                }
                catch (Exception) { }

            } // if TypeName(c) <> "WebBrowser
    }  // c

    // Failures in translation or caption cleanup are swallowed, so a form keeps its fonts even if
    // those steps throw.
    try {
        // Now get the tooltips from the language database.
        ShowTranslationOnForm(F, controlsOnForm);

    }
    catch (Exception) { }

    try {
        // Wait until after textblocks are replaced.
        RemoveSpecialCharactersFromCaption(F);
    }
    catch (Exception) { }
}

// combining the two chunks in ShowTranslation that go through each control and set the form caption
private static void RemoveSpecialCharactersFromCaption(Form F)
{
    F.Text = RemoveSpecialCharactersFromTitle(F.Text);
}

private static string RemoveSpecialCharactersFromTitle(string title)
{
    // The regular expression removes accelerator suffixes of the form "(&X)"; for example,
    // "File(&F)" becomes "File". The result is then passed to Su.Replace_every_string for "&" and
    // then for "...", each with an empty replacement.
    return Su.Replace_every_string(Su.Replace_every_string(System.Text.RegularExpressions.Regex.Replace(title, "\\(&.\\)", ""), "&", ""), "...", "");
}


public static void LocalizeControlsOnWindow(System.Windows.Window W)
{
    // Picks the default font the same way LocalizeControlsOnForm0 does, but sets WPF font
    // properties instead of building GDI fonts.
    string cfDefaultFontName = FixUpDefaultFontNameInIDE(GetDefaultFontName());
    if (string.IsNullOrEmpty(cfDefaultFontName)) {
        SetDefaultFontName2();
        cfDefaultFontName = FixUpDefaultFontNameInIDE(GetDefaultFontName());
    }
    bool cfNeedToResizeTextFontSize = !IsEuropeanSystemFont(cfDefaultFontName) && !string.Equals(cfDefaultFontName, "Arial", StringComparison.OrdinalIgnoreCase);

    var cfFontFamily = new System.Windows.Media.FontFamily(cfDefaultFontName);

    // 13.333333333333334 is 10 formatted pixels in WPF, coming from 10 points in Windows Forms
    double cfFontSize = 13.333333333333334;

    // Set the form's default to the desired font.
    W.FontFamily = cfFontFamily;

    // Setting the form's default font size changes all the items on the form.
    if (cfNeedToResizeTextFontSize == true) {
        // Only the window and its controls get the fixed size; when no resizing is needed, their
        // sizes stay as designed.
        W.FontSize = cfFontSize;
    }

    // Get all the controls on the form by looking at its logical children.
    System.Collections.Generic.List<object> Controls = GetWpfDescendants(W);
    // The list also holds non-element logical children such as plain string content; only Control
    // and TextBlock entries are changed.
    foreach (object C1 in Controls) {
        try {
            if (C1 is System.Windows.Controls.Control) {
                var x3 = (System.Windows.Controls.Control)C1;
                x3.FontFamily = cfFontFamily;
                if (cfNeedToResizeTextFontSize == true) {
                    x3.FontSize = cfFontSize;
                }
            }
            else if (C1 is System.Windows.Controls.TextBlock) {
                var C = (System.Windows.Controls.TextBlock)C1;
                C.FontFamily = cfFontFamily;
                if (cfNeedToResizeTextFontSize == true) {
                    C.FontSize = cfFontSize;
                }
            }
        }
        catch (Exception) { }
    }  // C1

    try {
        // Now get the tooltips from the language database.
        ShowTranslationOnWindow(W);
    }
    catch (Exception) { }

    try {
        // Wait until after textblocks are replaced.
        RemoveSpecialCharactersFromWindowTitle(W);
    }
    catch (Exception) { }
}

private static void ShowTranslationOnWindow(System.Windows.Window W)
{
    // Form
    int cfResourceID = MakeResourceIDFromTag(W.Tag);
    // Resource IDs 0 and 999 mean the item is not translated; the same rule applies to every
    // element below.
    switch (cfResourceID) {
        case 0:
        case 999:
            break;

        default:
                W.Title = TranslatedString(W.Title, cfResourceID);
            break;
    }

    // Get all the controls on the form by looking at its logical children.
    System.Collections.Generic.List<object> Controls = GetWpfDescendants(W);
    foreach (object C in Controls) {
        // Strings and other non-element logical children are skipped.
        if (C is System.Windows.FrameworkElement) {
            var x = (System.Windows.FrameworkElement)C;

            if (x.Tag == null) {
                // No need to translate controls that have no ResourceID
            }
            else {
                cfResourceID = MakeResourceIDFromTag(x.Tag);
                switch (cfResourceID) {
                    case 0:
                    case 999:
                        break;

                    default:
                        {
                            // Only string tooltips are translated; a tooltip holding a UI element
                            // is left untouched.
                            if (x.ToolTip is string) {
                                string sToolTip = (string)x.ToolTip;
                                if (!string.IsNullOrEmpty(sToolTip)) {
                                    // With tooltips turned off in the configuration, any non-empty
                                    // string tooltip is removed instead of translated.
                                    if (UseToolTips()) {
                                        x.ToolTip = TranslatedString((string)x.ToolTip, cfResourceID + ToolTipOffset());
                                    }
                                    else {
                                        x.ToolTip = null;
                                    }
                                }
                            }
                        }

                        // TextBox and ComboBox leave the switch here, after their tooltip has been
                        // handled but before their content is touched.
                        if (x is System.Windows.Controls.TextBox | x is System.Windows.Controls.ComboBox) {
                            // The text of these controls is entered by the user and is not translated.
                            break;
                        }

                        if (x is System.Windows.Controls.ContentControl) {
                            var x1 = (System.Windows.Controls.ContentControl)x;

                            // Button, CheckBox, ComboBoxItem, GridViewColumnHeader, Label, ListBoxItem, ListViewItem, RadioButton, TabItem, ToggleButton, ToolTip, UserControl, Window
                            // All other classes derived from ContentControl
                            string sContent = x1.Content as string;
                            if (sContent != null) {
                                if (!string.IsNullOrEmpty(sContent)) {
                                    // The translated text is WinForms style, so its '&' access-key
                                    // marks are converted to WPF '_' marks before display.
                                    x1.Content = WinFormsToWpfAccelerator(TranslatedString(sContent, cfResourceID));
                                }
                            }

                            break;
                        }
                        else if (x is System.Windows.Controls.TextBlock) {
                            var x1 = (System.Windows.Controls.TextBlock)x;
                            if (!string.IsNullOrEmpty(x1.Text)) {
                                // TextBlocks don't derive from ContentControl, but derive directly from FrameworkElement
                                x1.Text = WinFormsToWpfAccelerator(TranslatedString(x1.Text, cfResourceID));
                            }
                        }

                        break;
                }
            }
        }
    }
}

private static void RemoveSpecialCharactersFromWindowTitle(System.Windows.Window W)
{
    W.Title = RemoveSpecialCharactersFromTitle(W.Title);
}

private static string WinFormsToWpfAccelerator(string s)
{
    // Replaces every '&' with '_'; for example, "&Open" becomes "_Open". Null is passed through.
    if (s == null)
        return s;
    return s.Replace("&", "_");
}

/// <summary>
/// Tries the tag's integer parts in the order 0, 2, then 1, and returns the first non-zero one, or
/// 0 if all are zero.
/// </summary>
private static int MakeResourceIDFromTag(object tag)
{
    int id = CContextHelper.SplitIntegerFromObject(tag, CContextHelper.IndexToUse.Index0);
    if (id == 0) {
        id = CContextHelper.SplitIntegerFromObject(tag, CContextHelper.IndexToUse.Index2);
        if (id == 0) {
            id = CContextHelper.SplitIntegerFromObject(tag, CContextHelper.IndexToUse.Index1);
        }
    }
    return id;
}

private static System.Collections.Generic.List<object> GetWpfDescendants(System.Windows.DependencyObject parent)
{
    var retVal = new System.Collections.Generic.List<object>();
    AddWpfDescendants(retVal, parent);
    return retVal;
}

/// <summary>
/// Walks the logical tree depth-first, adding each child before its own children. The parent itself
/// is not added, so a window's own title is handled separately by its caller.
/// </summary>
private static void AddWpfDescendants(System.Collections.Generic.List<object> list, System.Windows.DependencyObject parent)
{
    // Find the set of children that does not depend on how the individual controls work.
    System.Windows.DependencyObject rootVis;
    foreach (object itm in System.Windows.LogicalTreeHelper.GetChildren(parent)) {
        list.Add(itm);
        rootVis = itm as System.Windows.DependencyObject;
        // Children that are not dependency objects, such as plain strings, are listed but not
        // walked further.
        if (rootVis != null)
            AddWpfDescendants(list, rootVis);
    }
}


private static string PrependResourceID(string S, int ResourceID)
{
    // For example, S = "Open" with ResourceID = 12 gives "[12]Open".
    return "[" + System.Convert.ToString(ResourceID) + "]" + S;
}



/// <summary>
/// With a translation, the result is that translation, prefixed by "[id]" only under format 2.
/// Without one, the result is S, prefixed under formats 1 and 2. For example, S = "Open" with ID 12
/// and no entry gives "[12]Open" under format 1.
/// </summary>
public static string TranslatedString(string S, int ResourceID)
{
    string TranslatedString = null;
    string cfTranslatedString = GetString(ResourceID);
    if (!string.IsNullOrEmpty(cfTranslatedString)) {
        if (DisplayFormat == 2)
            TranslatedString = PrependResourceID(cfTranslatedString, ResourceID);
        else
            TranslatedString = cfTranslatedString;
    }
    // If there is no translation
    else if (DisplayFormat == 1 | DisplayFormat == 2)
        TranslatedString = PrependResourceID(S, ResourceID);
    else
        TranslatedString = S;

    return TranslatedString;
}
public static bool UseToolTips()
{
    // Caches the configured value on the first call; every later call returns that cached value.
    if (!UseToolTips_BeenHere) {
        UseToolTips_BeenHere = true;
        UseToolTips_Result = CConfig.Config.UseToolTips;
    }
    return UseToolTips_Result;
}


// ***********************
// *         TMP         *
// ***********************


private static void ShowTranslationOnForm(Form F, 
MyControlCollection controlsOnForm)
{ // localized version
    // The form's caption uses the same resource-ID rules as its controls, but a form named
    // "formclass_mf" keeps its caption.
    int cfResourceID = MakeResourceID(F);
    switch (cfResourceID) {
        case 0:
        case 999:
            break;
        default:
            if (!string.Equals(F.Name, "formclass_mf", StringComparison.OrdinalIgnoreCase)) {
                F.Text = TranslatedString(F.Text, cfResourceID);
            }
            break;
    }

    // A null provider skips every control tooltip below, while captions are still translated.
    System.Windows.Forms.ToolTip ToolTip1 = CContextHelper.TooltipProviderFromForm(F);

    if (F.Menu != null) {
        // Menu texts are resolved through Translate, so they need the "number_text" prefix in
        // their text rather than an ID on the item.
        foreach (MenuItem MI in F.Menu.MenuItems) {
            TranslateMenuItemAndSubmenu(MI);
        }
    }

    foreach (Control C in controlsOnForm) {
        // This finds controls in frames, while .Controls only finds direct child controls.
        if (C is System.Windows.Forms.ToolBar) {
            var T = (System.Windows.Forms.ToolBar)C;
            foreach (ToolBarButton B in T.Buttons) {
                    if (!string.IsNullOrEmpty(B.ToolTipText)) {
                        if (UseToolTips()) {
                            // Toolbar buttons take their ID only from the second part of their
                            // Tag, and their tooltip is looked up at that ID plus the tooltip
                            // offset.
                            cfResourceID = CContextHelper.SplitIntegerFromObject(B.Tag, CContextHelper.IndexToUse.Index1);
                            switch (cfResourceID) {
                                case 0:
                                case 999:
                                    break;
                                default:
                                    B.ToolTipText = TranslatedString(B.ToolTipText, cfResourceID + ToolTipOffset());
                                    break;
                            }
                        }
                        else {
                            B.ToolTipText = "";
                        }
                    }
            }
        }
        else if (C is System.Windows.Forms.MenuStrip) {
            var M = (System.Windows.Forms.MenuStrip)C;

            // Only ToolStripMenuItem entries are translated; separators and other strip items are
            // filtered out by OfType.
            foreach (ToolStripMenuItem MI in M.Items.OfType<ToolStripMenuItem>()) {
                TranslateToolStripMenuItemAndSubmenu(MI);
            }
        }
        else {
            // Any other control takes its ID from its original tag, its What's This ID or its help
            // ID, whichever is first non-zero.
            cfResourceID = MakeResourceID(C);
            switch (cfResourceID) {
                case 0:
                case 999:
                    break;

                default:
                    // Set the tooltip to the translated version, if we have it from the database, else leave the English version.

                    if (ToolTip1 != null && !string.IsNullOrEmpty(ToolTip1.GetToolTip(C))) {
                        // ToolTipOffset keeps the tooltip IDs apart from the Help context IDs.
                        if (UseToolTips()) {
                            ToolTip1.SetToolTip(C, TranslatedString(ToolTip1.GetToolTip(C), cfResourceID + ToolTipOffset()));
                        }
                        else {
                            ToolTip1.SetToolTip(C, "");
                        }

                        // Gives the inner parts of a NumericUpDown the same tooltip as the control
                        // itself.
                        if (C is System.Windows.Forms.NumericUpDown) {
                            foreach (Control c2 in C.Controls) {
                                    if (UseToolTips()) {
                                        // The control's tooltip was already replaced above, so
                                        // this looks up the translated text again.
                                        ToolTip1.SetToolTip(c2, TranslatedString(ToolTip1.GetToolTip(C), cfResourceID + ToolTipOffset()));
                                    }
                                    else {
                                        ToolTip1.SetToolTip(c2, "");
                                    }
                            }
                        }

                    }

                    // Only translate if the text is not empty.
                    if (IsTextTranslatable(C) && !string.IsNullOrEmpty(C.Text)) {
                        C.Text = TranslatedString(C.Text, cfResourceID);
                    }

                    break;
            }
        }
    }  // c


}

/// <summary>
/// Recurses through every submenu level, translating each item's text through the "number_text"
/// prefix rule.
/// </summary>
private static void TranslateMenuItemAndSubmenu(System.Windows.Forms.MenuItem aMenuItem)
{
    aMenuItem.Text = Translate(aMenuItem.Text);
    foreach (MenuItem CurrentMI in aMenuItem.MenuItems) {
        TranslateMenuItemAndSubmenu(CurrentMI);
    }
}

private static void TranslateToolStripMenuItemAndSubmenu(System.Windows.Forms.ToolStripMenuItem aToolStripMenuItem)
{
    aToolStripMenuItem.Text = Translate(aToolStripMenuItem.Text);
    foreach (ToolStripMenuItem CurrentMI in aToolStripMenuItem.DropDownItems.OfType<ToolStripMenuItem>()) {
        TranslateToolStripMenuItemAndSubmenu(CurrentMI);
    }
}

/// <summary>
/// Text in input controls is user data, so only other control types have their Text translated.
/// </summary>
private static bool IsTextTranslatable(System.Windows.Forms.Control C)
{
    if (C is System.Windows.Forms.TextBox) return false;
    if (C is System.Windows.Forms.RichTextBox) return false;
    if (C is System.Windows.Forms.ComboBox) return false;
    if (C is System.Windows.Forms.NumericUpDown) return false;
    return true;
}



// ***********************
// *         TMC         *
// ***********************


public static int MakeResourceID(System.Windows.Forms.Control x)
{
    // The first non-zero source wins: original tag, then What's This context ID, then help ID; 0
    // means untranslatable.
    int value = CContextHelper.GetOriginalTag(x);
    if (value == 0) { value = CContextHelper.GetWhatsThisContextID(x); if (value == 0) value = CContextHelper.GetHelpID(x); }
    return value;
}

/// <summary>
/// Same lookup order as the Control overload; this overload is chosen when the static type is Form.
/// </summary>
public static int MakeResourceID(System.Windows.Forms.Form x)
{
    int value = CContextHelper.GetOriginalTag(x);
    if (value == 0) { value = CContextHelper.GetWhatsThisContextID(x); if (value == 0) value = CContextHelper.GetHelpID(x); }
    return value;
}

public static string NoTranslate(string S)
{
    // Returns S unchanged; no lookup is done and no "number_text" prefix is removed.
    return S;
}

public static string MustTranslate(string S)
{
    return S;
}


public static string XrUntranslated(string S)
{
    return S;
}


// Translates.
public static string Translate(string S)
{
    // Everything that takes a "number_text" string, such as Xr, the message boxes and the macros,
    // goes through this method.
    return Xxrr(S);
}

public static string Xr(string S)
{
    return Translate(S);
}

public static string Xr_forinstance(string S)
{
    return Translate(S);
}




public static DialogResult XrWinformsMessageBox(string Prompt, MessageBoxButtons theButtons)
{
    return Su.WinformsMessageBox(Translate(Prompt), theButtons, MessageBoxIcon.None);
}

public static DialogResult XrWinformsMessageBox(string Prompt)
{
    return Su.WinformsStandardMessageBox(Translate(Prompt));
}



// ***********************
// *         MB          *
// ***********************

public static MsgBoxResult ShowTranslatedVbMsgBox(string Prompt, MsgBoxStyle Buttons)
{
    // Adds MsgBoxSetForeground to the caller's style and always uses the same fixed window title.
    return Interaction.MsgBox(Translate(Prompt), Buttons | MsgBoxStyle.MsgBoxSetForeground, "Zenrara");
}

public static MsgBoxResult ShowTranslatedVbMsgBox(string Prompt)
{
    return ShowTranslatedVbMsgBox(Prompt, MsgBoxStyle.OkOnly);
}

public static MsgBoxResult XrMsgBox(string Prompt, MsgBoxStyle Buttons)
{
    return ShowTranslatedVbMsgBox(Prompt, Buttons);
}

public static MsgBoxResult XrMsgBox(string Prompt)
{
    return ShowTranslatedVbMsgBox(Prompt);
}

// Settings of the specification-search window.
public static readonly CRegSettings RegSettings = new CRegSettings();

// The colour that marks highlighted objects, kept as text ("R,G,B").
public static string MagicColor = "255,0,0";

/// <summary>
/// Parses "R,G,B", where S == null is treated as "". For example, "0,128,255" gives that color, and
/// "1,2" or "a,b,c" gives Color.Red. Values outside 0–255 make Color.FromArgb throw.
/// </summary>
public static Color MagicColor_STR_TO_COL(string S)
{
    string[] rgb = (S ?? "").Split(',');
    int r, g, b;
    if (rgb.Length == 3 && int.TryParse(rgb[0], out r) && int.TryParse(rgb[1], out g) && int.TryParse(rgb[2], out b))
        return Color.FromArgb(r, g, b);
    return Color.Red;
}

public static string COLOR_TO_B(Color C)
{
    // Writes the inverse of MagicColor_STR_TO_COL, dropping alpha. For example, an RGB of 10, 20,
    // 30 gives "10,20,30".
    return C.R + "," + C.G + "," + C.B;
}

public static string XrMacro(string Message, string arg)
{
    // Translates the message first, so the macro placeholders must be in the translated text as
    // well.
    return Su.Macro(Translate(Message), arg);
}

public static string XrMacro(string Message, int arg)
{
    return Su.Macro(Translate(Message), arg.ToString());
}

public static string XrMacro2(string Message, string arg1, string arg2)
{
    return Su.Macro2(Translate(Message), arg1, arg2);
}

public static string XrMacro2(string Message, int arg1, int arg2)
{
    return Su.Macro2(Translate(Message), arg1.ToString(), arg2.ToString());
}

public static string XrMacro3(string Message, string arg1, string arg2, string arg3)
{
    return Su.Macro3(Translate(Message), arg1, arg2, arg3);
}

public static string XrMacro4(string Message, string arg1, string arg2, string arg3, string arg4)
{
    return Su.Macro4(Translate(Message), arg1, arg2, arg3, arg4);
}


public static void ReportError(string Msg, string EDescription)
{
    // The message and description are separated by a blank line, and no translation is applied.
    Su.WinformsErrorMessageBox(Msg + "\r\n\r\n" + EDescription);
}


public static string StringFromSource(string S)
{
    string retVal;
    try {
        // For "12_Text", k1 is 3 and the result is "Text". With no underscore, k1 is 0, so the
        // whole string is returned. A null S throws inside the try, and null comes back.
        int k1 = S.IndexOf("_") + 1;
        retVal = S.Substring(k1);
    }
    catch (Exception) {
        retVal = S;
    }
    return retVal;
}

public static int StringNumberFromSource(string S)
{
    try {
        int k1 = S.IndexOf("_") + 1;
        // For "12_Text", the result is 12. A leading underscore or no underscore gives 0, and a
        // prefix that is not an integer throws inside the try and also gives 0.
        if (k1 > 1) return System.Convert.ToInt32(S.Substring(0, k1 - 1));
        return 0;
    }
    catch (Exception) {
        return 0;
    }
}

/// <summary>
/// Lets a form return the ToolTip component it uses; Advanced editor browsability hides the
/// interface from default code completion.
/// </summary>
[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
public interface IZenraraForm
{
    System.Windows.Forms.ToolTip GetTooltipProvider();
}
}

}
