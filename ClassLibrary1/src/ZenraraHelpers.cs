/*
 * Collects the program's shared static helpers. They build OLE DB connection strings and recode
 * file names from a short connect string, and show WinForms, WPF and Visual Basic message boxes
 * with the program title. They also handle text and path manipulation, form placement and
 * measurement, file encoding detection, and first-start setup of the per-user data folder. Several
 * answers are computed on the first call and kept in private static fields: provider detection,
 * the testing and development flags, and twips per pixel. ClearAppData ties many helpers together:
 * it sets process environment variables, compares paths, deletes and copies files, writes user
 * variables through setx and records the new data path.
 */
using Microsoft.VisualBasic;
using Microsoft.Win32;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Windows.Forms;

#nullable disable
namespace ClassLibrary1;

/// <summary>
/// The StandardModule attribute lets Visual Basic callers use the members without the Su qualifier;
/// C# callers still write Su.Member.
/// </summary>
[EditorBrowsable(EditorBrowsableState.Advanced)]
[Microsoft.VisualBasic.CompilerServices.StandardModule]
public static class Su
{
    public const byte ANSI_CHARSET = 0;
    public const byte SYMBOL_CHARSET = 2;
    public const byte SHIFTJIS_CHARSET = 128;
    public const byte OEM_CHARSET = 255;
    
    /// <summary>
    /// StdMsgBox and ErrorMsgBox pass the same text as a literal instead of this constant.
    /// </summary>
    public const string MsgBoxTitle = "Zenrara";
    public const string EXTENSION_AMOSDATAVIEW = "ZenraraRecode";
    public const string EXTENSION_AMOSDATAVIEW_TOLOWER = "amosrecode";

    public const string CONNECT_SPSS = "SPSS";
    public const string CONNECT_ACCESS = "";
    public const string CONNECT_DBASE3 = "dBase III";
    public const string CONNECT_DBASE4 = "dBase IV";
    public const string CONNECT_DBASE5 = "dBase 5.0";
    public const string CONNECT_FOXPRO20 = "Foxpro 2.0";
    public const string CONNECT_FOXPRO25 = "Foxpro 2.5";
    public const string CONNECT_FOXPRO26 = "Foxpro 2.6";
    public const string CONNECT_TEXT2 = "Text";
    public const string CONNECT_EXCEL5 = "Excel 5.0";
    public const string CONNECT_EXCEL97 = "Excel 8.0";
    public const string CONNECT_EXCEL2007 = "Excel 2007";
    public const string CONNECT_RDATA = "RData";
    public const string CONNECT_RDS = "Rds";

    public const string CONNECT_ODBC = "ODBC";
    public const string CONNECT_EXMOMENTS = "EXMOMENTS";

    /// <summary>
    /// Shares its text with EXTENSION_AMOSDATAVIEW, the same word GetDataViewFileName appends as
    /// the file suffix.
    /// </summary>
    public const string CONNECT_AMY = EXTENSION_AMOSDATAVIEW;
    /// <summary>
    /// %1 marks where the file name is substituted into the message.
    /// </summary>
    public const string STRING_ThereIsASyntaxError = "11341_The file %1 contains syntax errors.";

    public const string STRING_PluginErrorPrefix = "? ";

    /// <summary>
    /// The comparison ignores case, so "excel 8.0" counts; a null argument matches none of the
    /// three and gives false.
    /// </summary>
    public static bool IsConnectExcel(string aConnectString) 
    {
        return string.Equals(aConnectString, CONNECT_EXCEL5, StringComparison.OrdinalIgnoreCase) 
            || string.Equals(aConnectString, CONNECT_EXCEL97, StringComparison.OrdinalIgnoreCase) 
            || string.Equals(aConnectString, CONNECT_EXCEL2007, StringComparison.OrdinalIgnoreCase);
    }

    /// <summary>
    /// Chooses the OLE DB provider once per call and then builds the connection string for the
    /// connect string's data source. Connect strings with no OLE DB form give an empty string, and
    /// so do unknown ones.
    /// </summary>
    public static string MakeAdoConnectionString(string shortConnectString, string theDataSource, string fileName) 
    {
        // IsAccess2007Installed caches its registry check, so repeated calls cost nothing. When
        // the ACE provider is present it is used for the Excel, Access and dBase cases alike.
        string theProvider = IsAccess2007Installed() ? "Microsoft.ACE.OLEDB.12.0;" : "Microsoft.Jet.OLEDB.4.0;";
        
        // The provider is logged only once.
        if (!MakeAdoConnectionString_beenHere) 
        {
            MakeAdoConnectionString_beenHere = true;
            Trace.WriteLine("The Access provider = " + theProvider);
        }

        // A C# switch on a string matches exactly and is case-sensitive. So "excel 8.0" falls to
        // default and returns "", even though IsConnectExcel accepts it.
        switch (shortConnectString) 
        {
            // These connect strings are not opened through OLE DB, so no connection string is
            // produced.
            case CONNECT_RDATA:
            case CONNECT_RDS:
                return "";

            // The header row is treated as data (HDR=No).
            case CONNECT_EXCEL5:
            case CONNECT_EXCEL97:
                // With the ACE provider the older Excel formats are still opened with the "Excel
                // 12.0" property; only the Jet provider gets "Excel 8.0". IMEX=1 asks the driver
                // to read mixed-type columns as text.
                if (IsAccess2007Installed())
                {
                    return "Provider=" + theProvider + "Data Source=" + theDataSource + ";Extended Properties=\"Excel 12.0;HDR=No;IMEX=1\"";
                }
                else
                {
                    return "Provider=" + theProvider + "Data Source=" + theDataSource + ";Extended Properties=\"Excel 8.0;HDR=No;IMEX=1\"";
                }
            // Always uses "Excel 12.0", whichever provider was chosen above.
            case CONNECT_EXCEL2007:
                return "Provider=" + theProvider + "Data Source=" + theDataSource + ";Extended Properties=\"Excel 12.0;HDR=No;IMEX=1\"";
            case CONNECT_ACCESS:
                // Connects as the default admin user with an empty password.
                return "Provider=" + theProvider + "Data Source=" + theDataSource + ";User Id=admin;Password=;";
            case CONNECT_TEXT2:
                return "";
            case CONNECT_DBASE5:
            case CONNECT_DBASE3:
            case CONNECT_DBASE4:
                // The short connect string itself becomes the extended property, so "dBase IV"
                // gives Extended Properties="dBase IV;".
                return "Provider=" + theProvider + "Data Source=" + theDataSource + ";Extended Properties=\"" + shortConnectString + ";\"";
            case CONNECT_FOXPRO20:
            case CONNECT_FOXPRO25:
            case CONNECT_FOXPRO26:
                // The FoxPro cases always use the vfpoledb provider and ignore theProvider.
                return "Provider=vfpoledb" + ";Data Source=" + theDataSource + ";Collating Sequence=machine;";
            default:
                return "";
        }
    }

    /// <summary>
    /// Set on the first call so that the provider line is written to the trace only once per
    /// process.
    /// </summary>
    private static bool MakeAdoConnectionString_beenHere;
    private static bool InTestingEnvironment_BeenHere;
    private static bool InTestingEnvironment_value;
    /// <summary>
    /// Checks for the marker file once and caches the answer, so creating or deleting the file
    /// later in the same run has no effect.
    /// </summary>
    public static bool InTestingEnvironment() 
    {
        if (!(InTestingEnvironment_BeenHere)) 
        {
            InTestingEnvironment_BeenHere = true;
            /* 
             * The file "c:\thisisatestenvironmentamosdevelopmentdummy\thisisatestenvironmentamosdevelopmentdummy.txt"
             * can and should be created in environments where testing files have been installed, but it should be
             * absent when the program is being run by customers.
             */
            InTestingEnvironment_value = File.Exists("c:\\thisisatestenvironmentamosdevelopmentdummy\\thisisatestenvironmentamosdevelopmentdummy.txt");
        }
        return InTestingEnvironment_value;
    }

    // For debugging purposes only.
    public static void ReadFirstLineOfSample() 
    {
        // A fixed path on the local disk; the method only reads and discards one line.
        string fileName = "C:\\d\\zenrara7tutor\\SimpleCorrelation\\simplecorr.txt";

        try 
        {
            StreamReader fi = new StreamReader(fileName, System.Text.Encoding.Default, true);
            fi.ReadLine();
            fi.Close();
        }
        catch (Exception ex) 
        {
            // Any failure shows a short message box and then calls Debugger.Break.
            MessageBox.Show("error in tt");
            Debugger.Break();
        }

    }

    /// <summary>
    /// The flags are combined with OR, so bold and underline give Bold | Underline; with all four
    /// false the result stays Regular.
    /// </summary>
    public static FontStyle GetFontStyle(bool bold, bool italic, bool strikeThrough, bool underLine) 
    {
        FontStyle fontStyle = FontStyle.Regular;
        if (bold) 
        {
            fontStyle |= FontStyle.Bold;
        }
        if (italic) 
        {
            fontStyle |= FontStyle.Italic;
        }
        if (strikeThrough) 
        {
            fontStyle |= FontStyle.Strikeout;
        }
        if (underLine) 
        {
            fontStyle |= FontStyle.Underline;
        }
        return fontStyle;
    }

    /// <summary>
    /// Builds the path of the recode file that sits beside a raw data file. The dots in the file
    /// name become underscores and ".ZenraraRecode" is appended. For the table-based connect
    /// strings, the table name is added as well.
    /// </summary>
    public static string GetDataViewFileName(string rawDataFileName, string rawDataTableName, string connectString) 
    {
        // A null or empty name gives "" without adding the ".ZenraraRecode" suffix.
        if (string.Equals(rawDataFileName, null, StringComparison.OrdinalIgnoreCase) || string.IsNullOrEmpty(rawDataFileName)) 
        {
            return "";
        }
        // Only Directory and NamePlusExtension of the divided path are used below.
        var p = new CPathDivide(rawDataFileName);

        var result = "";
        switch (connectString) 
        {
            // For these connect strings the table name, with any trailing dollar signs removed and
            // its dots turned into underscores, is joined after the file name. This gives each
            // table its own recode file.
            case CONNECT_EXCEL97:
            case CONNECT_EXCEL2007:
            case CONNECT_RDATA:
            case CONNECT_ACCESS:

                /*
                    * Remove any trailing "$" from the rawDataTableName
                    */
                var cleanedName = RemoveAnyTrailingDollars(rawDataTableName);
                // Dots become underscores, so "c:\d\a.xls" with sheet "S1$" gives
                // "c:\d\a_xls_S1.ZenraraRecode".
                result = p.Directory + "\\" + p.NamePlusExtension.Replace(".", "_") + "_" + cleanedName.Replace(".", "_");
                break;

            // For these connect strings only the file name is used, so "c:\d\a.sav" gives
            // "c:\d\a_sav.ZenraraRecode".
            case CONNECT_TEXT2:
            case CONNECT_SPSS:
            case CONNECT_RDS:

                result = p.Directory + "\\" + p.NamePlusExtension.Replace(".", "_");
                break;
            // This group builds the same name as the group above; the table name is ignored.
            case CONNECT_EXCEL5:
            case CONNECT_DBASE3:
            case CONNECT_DBASE4:
            case CONNECT_DBASE5:

                result = p.Directory + "\\" + p.NamePlusExtension.Replace(".", "_");
                break;
            default:
                // For an unknown connect string the message is shown and the result becomes just
                // ".ZenraraRecode".
                MessageBox.Show("Do not know what to do with connect string [" + connectString + "]");
                break;
        }
        // The suffix is added in every case, including the default branch, which leaves result
        // empty before this line.
        result += ".ZenraraRecode";
        /* 
         * A single leading separator is dropped; UNC paths keep theirs.
         */
        if (!result.StartsWith("\\\\") && result.StartsWith("\\")) 
        {
            // This handles a CPathDivide directory that is empty; "\a_sav.ZenraraRecode" becomes
            // "a_sav.ZenraraRecode".
            result = result.Substring(1);
        }
        return result;
    }

    /// <summary>
    /// Shows an information box that is system-modal and brought to the foreground, and returns the
    /// button pressed.
    /// </summary>
    public static MsgBoxResult StdMsgBox(string message) 
    {
        return Interaction.MsgBox(message, MsgBoxStyle.MsgBoxSetForeground | MsgBoxStyle.SystemModal 
                                                                           | MsgBoxStyle.Information, "Zenrara");
    }

    /// <summary>
    /// Returns MsgBoxResult.Yes or MsgBoxResult.No, depending on the user's choice.
    /// </summary>
    public static MsgBoxResult StdMsgBoxYesNo(string message) 
    {
        return Interaction.MsgBox(message, MsgBoxStyle.SystemModal | MsgBoxStyle.MsgBoxSetForeground 
                                                                   | MsgBoxStyle.YesNo | MsgBoxStyle.Question, MsgBoxTitle);
    }

    /// <summary>
    /// Same window flags as StdMsgBox, with the Question and Critical style bits combined in one
    /// call.
    /// </summary>
    public static MsgBoxResult ErrorMsgBox(string message) 
    {
        return Interaction.MsgBox(message, MsgBoxStyle.Question | MsgBoxStyle.MsgBoxSetForeground | MsgBoxStyle.SystemModal 
                                                                | MsgBoxStyle.Critical, "Zenrara");
    }

    /// <summary>
    /// An exception that carries a message number in Id and a caller-supplied source name in Src,
    /// alongside the exception message.
    /// </summary>
    public class ExceptionOldVB : Exception 
    {
        public string Id {
            get;
            set;
        }
        public string Src {
            get;
            set;
        }
        /// <summary>
        /// Uses an empty source.
        /// </summary>
        public ExceptionOldVB(string untranslatedMessage) : this("", untranslatedMessage) 
        {
        }
        /// <summary>
        /// The base message is what Rr.Translate returns for the text. Id is the number that
        /// Rr.StringNumberFromSource reads from the same text, stored as a string.
        /// </summary>
        public ExceptionOldVB(string source, string untranslatedMessage) : base(Rr.Translate(untranslatedMessage)) 
        {
            //assume untranslated message and so begins with "NNNNN_"
            Id = Rr.StringNumberFromSource(untranslatedMessage).ToString();
            Src = source;
        }

        /// <summary>
        /// Uses an empty source and keeps translatedMessage unchanged as the exception message.
        /// </summary>
        public ExceptionOldVB(int resourceID, string translatedMessage) : this(resourceID, "", translatedMessage) 
        {
        }
        public ExceptionOldVB(int resourceID, string source, string translatedMessage) : base(translatedMessage) 
        {
            // The resource number is stored as its decimal text, so 173 becomes "173".
            Id = resourceID.ToString();
            Src = source;
        }
    }

    /// <summary>
    /// The WPF box is owned by theWindow, has an OK button and a warning icon, and uses the program
    /// title.
    /// </summary>
    public static System.Windows.MessageBoxResult WarningMessageBox(System.Windows.Window theWindow, string message) 
    {
        return System.Windows.MessageBox.Show(theWindow, message, MsgBoxTitle, 
            System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning);
    }
    public static System.Windows.MessageBoxResult StandardMessageBox(System.Windows.Window theWindow, string message) 
    {
        return System.Windows.MessageBox.Show(theWindow, message, MsgBoxTitle, 
            System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information);
    }

    public static System.Windows.MessageBoxResult StandardMessageBox(System.Windows.Window theWindow, string message, Exception ex) 
    {
        // The exception's message follows the caller's text after a blank line.
        return StandardMessageBox(theWindow, message + "\r\n\r\n" + ex.Message);
    }

    public static System.Windows.MessageBoxResult ErrorMessageBox(System.Windows.Window theWindow, string message) 
    {
        return System.Windows.MessageBox.Show(theWindow, message, MsgBoxTitle, 
            System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error);
    }

    /// <summary>
    /// This overload has no owner window, so the box is not tied to any WPF window.
    /// </summary>
    public static System.Windows.MessageBoxResult StandardMessageBox(string message) 
    {
        return System.Windows.MessageBox.Show(message, MsgBoxTitle, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information);
    }

    public static System.Windows.MessageBoxResult ErrorMessageBox(string message) 
    {
        return System.Windows.MessageBox.Show(message, MsgBoxTitle, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error);
    }

    /// <summary>
    /// The WinForms error box is owned by f and has only an OK button.
    /// </summary>
    public static DialogResult WinformsErrorMessageBox(System.Windows.Forms.Form f, string message) 
    {
        return System.Windows.Forms.MessageBox.Show(f, message, MsgBoxTitle, System.Windows.Forms.MessageBoxButtons.OK, 
            System.Windows.Forms.MessageBoxIcon.Error);
    }

    public static DialogResult WinformsErrorMessageBox(string message) 
    {
        // A new Form with TopMost set serves as the owner, so the box is owned by a topmost window
        // even when the caller has none.
        return WinformsErrorMessageBox(new Form{ TopMost = true }, message);
    }

    public static DialogResult WinformsStandardMessageBox(System.Windows.Forms.Form f, string message) 
    {
        // Uses the program title.
        return WinformsStandardMessageBox(f, message, MsgBoxTitle);
    }

    public static DialogResult WinformsStandardMessageBox(System.Windows.Forms.Form f, string message, string title) 
    {
        return System.Windows.Forms.MessageBox.Show(f, message, title, System.Windows.Forms.MessageBoxButtons.OK, 
            System.Windows.Forms.MessageBoxIcon.Information);
    }

    /// <summary>
    /// Overloads of WinformsMessageBox with and without an owner form and a title.
    /// If no title is supplied, the standard title string is used.
    /// </summary>
    /// <param name="message"></param>
    /// <param name="buttons"></param>
    /// <param name="icon"></param>
    /// <returns></returns>
    public static DialogResult WinformsMessageBox(string message, MessageBoxButtons buttons, MessageBoxIcon icon) 
    {
        // Supplies a new topmost Form as owner and then the program title through the next
        // overload.
        return WinformsMessageBox(new Form{ TopMost = true }, message, buttons, icon);
    }

    public static DialogResult WinformsMessageBox(System.Windows.Forms.Form f, string message, 
        MessageBoxButtons buttons, MessageBoxIcon icon) 
    {
        return WinformsMessageBox(f, message, MsgBoxTitle, buttons, icon);
    }

    public static DialogResult WinformsMessageBox(string message, string title, MessageBoxButtons buttons, 
        MessageBoxIcon icon) 
    {
        // Calls MessageBox.Show directly with a new topmost owner, instead of going through the
        // owner overloads.
        return System.Windows.Forms.MessageBox.Show(new Form{ TopMost = true }, message, title, buttons, icon);
    }

    public static DialogResult WinformsMessageBox(System.Windows.Forms.Form f, string message, 
        string title, MessageBoxButtons buttons, MessageBoxIcon icon) 
    {
        return System.Windows.Forms.MessageBox.Show(f, message, title, buttons, icon);
    }

    public static DialogResult WinformsStandardMessageBox(string message, string title) 
    {
        // Supplies a new topmost Form as owner for a caller without one.
        return WinformsStandardMessageBox(new Form{ TopMost = true }, message, title);
    }

    public static DialogResult WinformsStandardMessageBox(string message) 
    {
        return WinformsStandardMessageBox(new Form{ TopMost = true }, message);
    }

    public static System.Windows.MessageBoxResult ErrorMessageBox(System.Windows.Window theWindow, string message, Exception ex) 
    {
        // Appends the exception message after a blank line, like the information overload with an
        // exception.
        return ErrorMessageBox(theWindow, message + "\r\n\r\n" + ex.Message);
    }

    public static System.Windows.MessageBoxResult ErrorMessageBox(string message, Exception ex) 
    {
        return ErrorMessageBox(message + "\r\n\r\n" + ex.Message);
    }

    /// <summary>
    /// Marks a message whose text the user has already seen, so later handlers can skip showing it
    /// again.
    /// </summary>
    private const string PrefixAlreadyDisplayed = "****";
    public static bool WasAlreadyDisplayed(string message) 
    {
        // A null message throws here, because StartsWith is called on it.
        return message.StartsWith(PrefixAlreadyDisplayed);
    }

    public static string UnmarkAlreadyDisplayed(string message) 
    {
        if (message.StartsWith(PrefixAlreadyDisplayed)) 
        {
            // Removes exactly one marker; "********x" becomes "****x".
            return message.Substring(PrefixAlreadyDisplayed.Length);
        }
        return message;
    }

    public static string MarkAlreadyDisplayed(string message) 
    {
        // Marking twice still leaves a single marker, so the prefix never stacks.
        if (WasAlreadyDisplayed(message)) 
        {
            return message;
        }
        else 
        {
            return PrefixAlreadyDisplayed + message;
        }
    }

    /// <summary>
    /// Shows an error box once and returns the marked text, so passing the result on does not show
    /// it again. For example, "Bad" shows a box and returns "****Bad"; passing "****Bad" shows
    /// nothing and returns it unchanged.
    /// </summary>
    public static string DisplayOnceOnly(string message) 
    {
        if (string.IsNullOrEmpty(message)) 
        {
            // Null or empty input shows nothing and gives "", not a marked empty string.
            return "";
        }
        if (WasAlreadyDisplayed(message)) 
        {
            return message;
        }
        ErrorMsgBox(message);
        return MarkAlreadyDisplayed(message);
    }

    /// <summary>
    /// Whenever I change to or from using rocx32.dll controls, I should edit this function
    /// so that it is always correct. Then any code that only needs to work if I am using
    /// rocx32.dll controls can call this function and avoid runtime binding errors in
    /// the other case.
    /// </summary>
    /// <remarks></remarks>
    public static bool UsingRocx() 
    {
        // Always true, so code guarded by this check always runs.
        return true;
    }

    /// <summary>
    /// A function to find all the controls on a control, and all its sub-controls, etc.
    /// </summary>
    /// <param name="aControl"></param>
    /// <returns></returns>
    public static MyControlCollection GetControlsOnControl(Control aControl) 
    {
        // Collects every descendant of aControl, but not aControl itself.
        MyControlCollection controls = new MyControlCollection();
        AddControlsOnControl(controls, aControl);
        return controls;
    }

    /// <summary>
    /// Walks the tree depth-first: each child is added before its own children. For example, a
    /// panel holding a button yields the panel and then the button.
    /// </summary>
    private static void AddControlsOnControl(MyControlCollection cc, Control aControl) 
    {
        foreach (Control aChildControl in aControl.Controls) 
        {
            cc.Add(aChildControl);
            AddControlsOnControl(cc, aChildControl);
        }
    }

    public static string StringFromTag(Form x) 
    {
        try 
        {
            // A null Tag gives null, not ""; any other Tag is converted with Convert.ToString.
            return (string) (x.Tag == null ? null : Convert.ToString(x.Tag));
        }
        catch (Exception ex) 
        {
            // "" is returned only when the conversion throws.
            return "";
        }
    }

    public static string StringFromTag(Control x) 
    {
        try 
        {
            // Same rule as the Form overload: null for a missing Tag, "" only on a conversion
            // error.
            return (string) (x.Tag == null ? null : Convert.ToString(x.Tag));
        }
        catch (Exception ex) 
        {
            return "";
        }

    }

    /// <summary>
    /// An amzazingly simple alternative to System.Diagnostics.Process
    /// </summary>
    /// <param name="PgmName"></param>
    /// <remarks></remarks>
    public static void MyShell(string PgmName) 
    {
        try 
        {
            // Interaction.Shell starts the program and returns without waiting for it to finish.
            Interaction.Shell(PgmName, AppWinStyle.NormalFocus);
            return;
        }

        catch (Exception excep) 
        {

            const string MSGBOXSYNTAX = "-message";

            // If the failed command contains "-message", the text after that marker is shown
            // instead of an error. For example, "x.exe -message Hello" shows " Hello", with the
            // leading space kept.
            int msgboxPos = PgmName.IndexOf(MSGBOXSYNTAX);
            // IndexOf gives -1 when the marker is absent, so adding 1 makes this test true for any
            // found position, including 0.
            if (msgboxPos + 1 > 0) 
            {
                MessageBox.Show(PgmName.Substring(msgboxPos + MSGBOXSYNTAX.Length));
            }
            else 
            {
                WinformsErrorMessageBox(Rr.XrMacro("195_An error occurred while attempting to execute the program, %1.", PgmName));
            }
        }
    }

    /// <summary>
    /// Measures with Control.DefaultFont, not with the form's own font, and returns pixels.
    /// </summary>
    public static short PixelTextWidthForForm(Form F, string sText) 
    {
        var itiWasVisible = F.Visible;
        System.Drawing.Graphics graph = F.CreateGraphics();
        F.Visible = itiWasVisible;
        var x = graph.MeasureString(sText, Control.DefaultFont).Width;
        graph.Dispose();
        // Convert.ToInt16 rounds to the nearest whole number and throws OverflowException for
        // widths above 32767.
        return Convert.ToInt16(x);
    }

    public static short TwipsTextWidthForForm(Form F, string sText) 
    {
        Graphics theGraphics = F.CreateGraphics();
        double width = theGraphics.MeasureString(sText, Control.DefaultFont).Width;
        theGraphics.Dispose();
        // The pixel width is scaled by the cached twips-per-pixel value. At 96 DPI that value is
        // 15, so 40 pixels give 600 twips.
        return Convert.ToInt16(VB6_PixelsToTwipsX(width, F));
    }

    public static short TextHeightForForm(Form F, string sText) 
    {
        Graphics theGraphics = F.CreateGraphics();
        double height = theGraphics.MeasureString(sText, Control.DefaultFont).Height;
        theGraphics.Dispose();
        // Returns the text height in twips, measured with the same default font as the width
        // helpers.
        return Convert.ToInt16(VB6_PixelsToTwipsY(height, F));
    }

    /// <summary>
    /// VB6.PixelsToTwipsX translated to .NET
    /// </summary>
    public static double VB6_PixelsToTwipsX(double pixels, Form F) 
    {
        // Multiplies by an integer factor computed once per process, so the result scales in whole
        // twips per pixel.
        return pixels * (double) TwipsPerPixelX(F);
    }

    /// <summary>
    /// VB6.PixelsToTwipsY translated to .NET
    /// </summary>
    public static double VB6_PixelsToTwipsY(double pixels, Form F) 
    {
        return pixels * (double) TwipsPerPixelY(F);
    }

    /// <summary>
    /// Zero means "not yet computed"; after the first call the value from the first form passed in
    /// is reused for every form.
    /// </summary>
    private static int TwipsPerPixelX_m_TwipsPerPixelX;
    private static int TwipsPerPixelX(Form F) 
    {
        if (TwipsPerPixelX_m_TwipsPerPixelX == 0) 
        {
            Graphics theGraphics = F.CreateGraphics();
            // Integer division truncates: 1440 / 96 = 15, 1440 / 120 = 12, and 1440 / 110 = 13.
            TwipsPerPixelX_m_TwipsPerPixelX = 1440 / Convert.ToInt32(theGraphics.DpiX);
            theGraphics.Dispose();
        }
        return TwipsPerPixelX_m_TwipsPerPixelX;
    }

    private static int TwipsPerPixelY_m_TwipsPerPixelY;
    /// <summary>
    /// Computed once and cached in its field, like TwipsPerPixelX.
    /// </summary>
    private static int TwipsPerPixelY(Form F) 
    {
        if (TwipsPerPixelY_m_TwipsPerPixelY == 0) 
        {
            Graphics theGraphics = F.CreateGraphics();
            TwipsPerPixelY_m_TwipsPerPixelY = 1440 / Convert.ToInt32(theGraphics.DpiX);
            theGraphics.Dispose();
        }
        return TwipsPerPixelY_m_TwipsPerPixelY;
    }


    public static string GroupNumberTextNonUnique(int GroupNumber) 
    {
        // The group number's text, with spaces trimmed, replaces %1 in the message key passed to
        // Rr.XrMacro.
        return Rr.XrMacro("123_Group number %1", Convert.ToString(GroupNumber.ToString()).Trim(' '));
    }


    private static bool OnDevelopmentMachine_BeenHere;
    private static bool OnDevelopmentMachine_value;
    /// <summary>
    /// Checks once for a fixed marker file and caches the answer for the rest of the run.
    /// </summary>
    public static bool OnDevelopmentMachine() 
    {
        if (!(OnDevelopmentMachine_BeenHere)) 
        {
            OnDevelopmentMachine_BeenHere = true;
            OnDevelopmentMachine_value = File_exists("c:\\a\\zenrara40\\baseline\\AhteHyo8m7e99d4f5gafhie6vj6jdkfjxpcoi.AtHome");
        }
        return OnDevelopmentMachine_value;
    }


    public static bool InIDE() 
    {
        // True whenever any debugger is attached, not only an IDE.
        return Debugger.IsAttached;
    }

    public static void CenterForm(Form F) 
    {
        Rectangle WindowSize = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea;
        // Maximized and minimized forms are left where they are.
        if (F.WindowState == FormWindowState.Normal) 
        {
            // Centers the form in the primary screen's working area using integer division. For a
            // 1920x1040 area at 0,0 and an 800x600 form, the new position is 560,220.
            // BoundsSpecified.Location makes the zero width and height arguments ignored.
            F.SetBounds((WindowSize.X + ((WindowSize.Width - F.Width) / 2)), (WindowSize.Y + ((WindowSize.Height - F.Height) / 2)), 0, 0, BoundsSpecified.Location);
        }
    }

    /// <summary>
    /// Keeps the form inside the working area of the screen that holds it, and swallows any
    /// exception.
    /// </summary>
    public static void MakeSureFormOnScreen2(Form theForm) 
    {
        try 
        {
            Rectangle WindowSize = System.Windows.Forms.Screen.FromControl(theForm).WorkingArea;
            // The right and bottom edges are pulled in first, and the top and left edges are
            // checked after them. So a form larger than the working area ends up aligned to the
            // top-left corner.
            if (theForm.Left > (WindowSize.Left + WindowSize.Width - theForm.Width)) 
            {
                theForm.Left = WindowSize.Left + WindowSize.Width - theForm.Width;
            }
            if (theForm.Top > (WindowSize.Top + WindowSize.Height - theForm.Height)) 
            {
                theForm.Top = WindowSize.Top + WindowSize.Height - theForm.Height;
            }
            if (theForm.Top < WindowSize.Top) 
            {
                theForm.Top = WindowSize.Top;
            }
            if (theForm.Left < WindowSize.Left) 
            {
                theForm.Left = WindowSize.Left;
            }
        }
        catch (Exception ex) 
        {
        }
    }

    /// <summary>
    /// Unlike MakeSureFormOnScreen2, this clamps against the primary screen through MoveForm and
    /// can also shrink the form.
    /// </summary>
    public static void MakeSureFormOnScreen(Form F) 
    {
        MoveForm(F, F.Left, F.Top, F.Width, F.Height);
    }

    public static void MoveForm(Form F, int x, int y, int width, int height) 
    {
        try 
        {
            // The size is capped at the primary working area first, so the position clamps below
            // never go negative.
            width = Math.Min(width, System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width);
            height = Math.Min(height, System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height);
            x = Math.Max(x, 0);
            y = Math.Max(y, 0);
            // For example, with a 1920-pixel-wide area and a 400-pixel-wide form at x 1800, x
            // becomes min(1800, 1520) = 1520.
            x = Math.Min(x, System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - width);
            y = Math.Min(y, System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - height);
            // SetDesktopBounds takes coordinates relative to the working area; any exception from
            // the whole sequence is swallowed.
            F.SetDesktopBounds(x, y, width, height);
        }
        catch (Exception ex) 
        {
        }
    }

    public static void RestoreFormLocationSize(Form f, Rectangle theRectangle) 
    {
        // Applies a saved rectangle with the same screen clamping as MoveForm.
        MoveForm(f, theRectangle.Left, theRectangle.Top, theRectangle.Width, theRectangle.Height);
    }

    public static string Shorten_cstring(string x) 
    {
        // z is the one-based position of the first null character, or 0 when there is none.
        var z = x.IndexOf("\0") + 1;
        string Shorten_cstringRet;
        if (z > 1) 
        {
            // Keeps the text before the first null, so "abc\0xyz" gives "abc".
            Shorten_cstringRet = x.Substring(0, z - 1);
        }
        else if (z == 1) 
        {
            // A null in the first position gives an empty string.
            Shorten_cstringRet = "";
        }
        else 
        {
            Shorten_cstringRet = x;
        }
        return Shorten_cstringRet;
    }

    /// <summary>
    /// Returns the one-based position of the last case-insensitive occurrence of String2 in
    /// String1, or 0 when there is none. For example, ReverseInStr("a.b.c", ".") returns 4.
    /// </summary>
    public static int ReverseInStr(string String1, string String2) 
    {
        int inputLength = String2.Length;
        // An empty String2 always gives 0.
        if (inputLength != 0) 
        {
            // Starts at the last position where String2 still fits and walks back. When String2 is
            // longer than String1 the start is below 1, the loop does not run, and the result is
            // 0.
            for (var i = String1.Length - String2.Length + 1; (i >= 1); i--) 
            {
                if (string.Equals(String2, String1.Substring(i - 1, inputLength), StringComparison.OrdinalIgnoreCase)) 
                {
                    return i;
                }
            }
        }
        return 0;
    }

    /// <summary>
    /// Some users need a numeric format that does not contain grouping marks
    /// and always uses a decimal point.
    /// </summary>
    public static string StringFromDouble(double d) 
    {
        // Formats with the "G" specifier and the en-US culture, so the separator is always a point
        // with no grouping marks. ToLower turns an exponent like "1E+20" into "1e+20".
        return d.ToString("G", new CultureInfo("en-us")).ToLower();
    }

    /// <summary>
    /// Replaces every occurrence of OldString, ignoring case, and keeps one-based positions in the
    /// manner of the string helpers around it.
    /// </summary>
    public static string Replace_every_string(string Label, 
        string OldString, string NewString) 
    {
        var NSpot = 0;
        int i = 0;
        if (NewString == null) 
        {
            // A null NewString is treated as empty, so matches are deleted.
            NewString = "";
        }
        // If OldString equals NewString ignoring case the label is returned unchanged, so a
        // case-only replacement such as "abc" to "ABC" has no effect. An empty OldString has
        // nothing to replace.
        if (string.Equals(OldString, NewString, StringComparison.OrdinalIgnoreCase) || OldString.Length == 0) 
        {
            return Label;
        }
        var xResult = Label;
        var lenString = OldString.Length;
        // NSpot is the one-based position where the next search starts; it begins at the first
        // character.
        NSpot = 1;
        var stop = false;
        do 
        {
            string tmpResult;
            // IndexOf's zero-based result plus 1 gives a one-based position, and i of 0 means no
            // further match.
            i = (xResult.IndexOf(OldString, NSpot - 1, StringComparison.OrdinalIgnoreCase) + 1);
            if (i == 0) 
            {
                stop = true;
            }
            else 
            {
                if (i > 1) 
                {
                    tmpResult = xResult.Substring(0, i - 1);
                }
                else 
                {
                    tmpResult = "";
                }

                tmpResult += NewString;

                // The tail after the match is kept only when something follows it.
                if ((i + lenString) <= xResult.Length) 
                {
                    tmpResult += xResult.Substring(i + lenString - 1);
                }
                xResult = tmpResult;
                // The search resumes after the inserted text, so a NewString that contains
                // OldString is not rescanned and the loop ends. For example, "a%1b%1" with "%1"
                // replaced by "X" gives "aXbX" after two passes.
                NSpot = i + NewString.Length;
            }

        } while (!stop);
        return xResult;
    }

  /// <summary>
  /// Add the Directory Separator to the end of a path, if it is not the last character.
  /// </summary>
  /// <param name="s"></param>
  /// <returns></returns>
  public static string Append_separator(string s) 
  {
    // Both slash kinds count as a separator; otherwise the platform's DirectorySeparatorChar is
    // appended, so "c:\temp" becomes "c:\temp\".
    if (s.EndsWith("\\") || s.EndsWith("/")) 
    {
      return s;
    }
    else 
    {
      return s + System.IO.Path.DirectorySeparatorChar;
    }
  }

  /// <summary>
  /// Removing the Directory Separator from the end of a path,
  /// since it is not accepted for some external functions.
  /// </summary>
  /// <param name="s"></param>
  /// <returns></returns>
  public static string Remove_trailing_separator(string s) 
  {
    //Correctly handles both "c:\temp" and "c:\temp\".
    if (s.EndsWith("\\") || s.EndsWith("/")) 
    {
      // Only one separator is removed, so "c:\" becomes "c:" and "c:\temp\\" becomes "c:\temp\".
      return s.Substring(0, s.Length - 1);
    }
    return s;
  }

    public static string Macro(string Message, string arg) 
    {

        string MacroRet;
        // Every %1 is replaced, ignoring case, through Replace_every_string.
        var i = Replace_every_string(Message, "%1", arg);
        MacroRet = i;
        return MacroRet;
    }

    public static string Macro(string Message, int arg) 
    {

        string MacroRet;
        // The integer is formatted with the current culture before replacement.
        var i = Replace_every_string(Message, "%1", arg.ToString());
        MacroRet = i;
        return MacroRet;
    }

    public static string Macro2(string Message, string arg1, string arg2) 
    {
        // %2 is replaced before %1, so if arg2 itself contains "%1", that text is then replaced by
        // arg1 as well.
        var i = Replace_every_string(Message, "%2", arg2);
        var j = Macro(i, arg1);
        return j;
    }
    
    public static string Macro3(string Message, string arg1, 
        string arg2, string arg3) 
    {

        string Macro3Ret;
        // Works downward: %3 first, then Macro2 handles %2 and %1.
        var i = Replace_every_string(Message, "%3", arg3);
        var j = Macro2(i, arg1, arg2);
        Macro3Ret = j;
        return Macro3Ret;
    }

    public static string Macro4(string Message, string arg1, 
        string arg2, string arg3, string arg4) 
    {

        string Macro4Ret;
        // %4 is replaced first; the lower markers follow through Macro3.
        var i = Replace_every_string(Message, "%4", arg4);
        var j = Macro3(i, arg1, arg2, arg3);
        Macro4Ret = j;
        return Macro4Ret;
    }

    public static bool File_exists(string filename) 
    {
        bool File_existsRet;
        // File.Exists returns false for null, empty or invalid paths instead of throwing.
        File_existsRet = File.Exists(filename);
        return File_existsRet;
    }

    public static void MakeDirectory(string DirName) 
    {
        // An existing directory returns at once, without calling CreateDirectory.
        if (Directory.Exists(DirName)) 
        {
            return;
        }

        try 
        {
            // CreateDirectory also creates any missing parent folders.
            Directory.CreateDirectory(DirName);
        }
        catch (Exception excep) 
        {
            // Failures go to GEHandlerModule.GEHandler and are not rethrown to the caller.
            GEHandlerModule.GEHandler(excep);
        }
    }

    public static void Really_bring_to_top(Form F, bool topmost) 
    {
        // Only sets TopMost; the form is not activated or moved.
        F.TopMost = topmost;
        return;
    }

    public static string GetAppDataPath() 
    {
        try
        {
            // Builds the per-user folder under LocalApplicationData from a fixed company folder,
            // the program folder and the major version number, and ends it with a separator.
            string result = Append_separator(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "ZenraraDevelopment", "Zenrara", ModBuildNumber.GetMajorVersion().ToString()));
            // The folder is created on every call, so callers can write into the returned path at
            // once.
            MakeDirectory(result);
            return result;
        }
        catch (Exception )
        {
            // Any failure, including one from the version lookup, gives an empty string.
            return "";
        }
    }

    public static string GetConfigFilesFolder()
    {
        // The configuration files live in the same per-user folder.
        return GetAppDataPath();
    }

    private static bool BeenHere1;
    public static void ClearAppDataOneTime() 
    {
        // The flag is set only after ClearAppData returns, so a call that throws lets the next
        // call try again.
        if (BeenHere1 == true) 
        {
            return;
        }
        ClearAppData();
        BeenHere1 = true;
    }

    /// <summary>
    /// This function performs those tasks that should be done each time a new version is installed.
    /// </summary>
    public static void ClearAppData()
    {
        try
        {
            // Process variables are set on every start, whether or not the data folder is rebuilt
            // below.
            CreateProcessEnvironmentVariables();
        }

        catch (Exception exception)
        {
            // If the process variables cannot be set, the error is shown and the rest of the setup
            // is skipped.
            GEHandlerModule.ShowError(exception);
            return;
        }

        string prevDataPath = CConfig.Config.PreviousAppDataPath;
        // Both sides are lowercased and also compared case-insensitively, so paths differing only
        // in case count as unchanged.
        bool appDataPathHasChanged = !string.Equals(prevDataPath.ToLower(), GetAppDataPath().ToLower(), StringComparison.OrdinalIgnoreCase);

       if(appDataPathHasChanged)
        {
            Trace.WriteLine("Old AppDataPath = [" + prevDataPath + "]");
            Trace.WriteLine("New AppDataPath = [" + GetAppDataPath() + "]");
        }
        else
        {
            Trace.WriteLine("PreviousAppDataPath = [" + prevDataPath + "] (No change)");
        }


        // The folder is rebuilt only when the per-user path changed or the user ZenraraApp
        // variable differs from it. The stale layout, chart and stylesheet files are deleted
        // before the factory copies overwrite them, and PreviousAppDataPath is recorded last so
        // that an interrupted run repeats next start.
        if (appDataPathHasChanged || AreUserEnvironmentVariablesChanged()) 
        {
            // The data folder is being rebuilt at this point.
            Trace.WriteLine("About to initialize");

            // Each deletion is attempted whether or not the file exists, and a failure is only
            // traced.
            MyKill(GetAppDataPath() + "toolbars.dat"); //Always get rid of aging toolbars.dat
            MyKill(GetAppDataPath() + "SplitterLayout.dat"); //Always get rid of aging SplitterLayout.dat
            MyKill(GetAppDataPath() + "ZenraraOutput.css"); //Get rid of current (soon to be replaced) styling and templates 
            MyKill(GetAppDataPath() + "BestFit.chart");
            MyKill(GetAppDataPath() + "Scatter.chart");
            MyKill(GetAppDataPath() + "Scree.chart");
            MyKill(GetAppDataPath() + "BayesUnivariate.chart");
            MyKill(GetAppDataPath() + "BayesBivariate.chart");
            MyKill(GetAppDataPath() + "BayesAutocorr.chart");
            MyKill(GetAppDataPath() + "BayesTrace.chart");

            // Copies overwrite files that already exist, so factory settings replace the user's
            // copies of the same names.
            MyCopyDirectory(GetPaths.ProgramPath() + "Factory\\AppData", GetAppDataPath());
            MyCopyDirectory(GetPaths.ProgramPath() + "Examples", GetAppDataPath() + "Examples");
            MyCopyDirectory(GetPaths.ProgramPath() + "Tutorial", GetAppDataPath() + "Tutorial");

            // The separator is removed because GetPaths returns folder paths that end in one.
            MyMakeDirectory(Remove_trailing_separator(GetPaths.Logs()));
            MyMakeDirectory(Remove_trailing_separator(GetPaths.Docs()));
            CreateUserEnvironmentVariables();
            MOutputViewer.CreateStylesheetAndTemplate();

            CConfig.Config.PreviousAppDataPath = GetAppDataPath();
        }
        else 
        {
            Trace.WriteLine("No initialization");
        }
    }

    /// <summary>
    /// Creates a folder through MakeDirectory and writes before-and-after details to the trace.
    /// </summary>
    private static void MyMakeDirectory(string thePath) 
    {
        System.Diagnostics.Trace.WriteLine("");
        if (Directory.Exists(thePath)) 
        {
            System.Diagnostics.Trace.WriteLine("The directory [" + thePath + "] exists.");
        }
        else 
        {
            System.Diagnostics.Trace.WriteLine("The directory [" + thePath + "] does not exist.");
        }

        System.Diagnostics.Trace.Write("Attempting to create the directory [" + thePath + "] ... ");
        try 
        {
            MakeDirectory(thePath);
            System.Diagnostics.Trace.WriteLine("Succeeded");
        }
        catch (Exception ex) 
        {
            System.Diagnostics.Trace.WriteLine("Failed");
        }
    }

    /// <summary>
    /// Deletes one file, tracing whether it existed and whether the delete ran without an
    /// exception.
    /// </summary>
    private static void MyKill(string fileName) 
    {
        System.Diagnostics.Trace.WriteLine("");
        if (File.Exists(fileName)) 
        {
            System.Diagnostics.Trace.WriteLine("The file [" + fileName + "] exists.");
        }
        else 
        {
            System.Diagnostics.Trace.WriteLine("The file [" + fileName + "] does Not exist.");
        }

        System.Diagnostics.Trace.Write("Attempting To delete the file [" + fileName + "] ... ");
        try 
        {
            // File.Delete does not throw when the file is missing, so a missing file is traced as
            // "Succeeded".
            File.Delete(fileName);
            System.Diagnostics.Trace.WriteLine("Succeeded");
        }
        catch (Exception ex) 
        {
            System.Diagnostics.Trace.WriteLine("Failed");
        }
    }

    /// <summary>
    /// Copies a whole folder tree, tracing the source, the destination and the outcome.
    /// </summary>
    private static void MyCopyDirectory(string sourcePath, string destPath) 
    {
        System.Diagnostics.Trace.WriteLine("");
        System.Diagnostics.Trace.WriteLine("Copying directory from [" + sourcePath + " ]");
        System.Diagnostics.Trace.WriteLine("to [" + destPath + " ]");
        try 
        {
            // The third argument allows overwriting, and the destination folder is created if
            // needed; a failure is only traced.
            Microsoft.VisualBasic.FileIO.FileSystem.CopyDirectory(sourcePath, destPath, true);
            System.Diagnostics.Trace.WriteLine("Succeeded");
        }
        catch (Exception ex) 
        {
            System.Diagnostics.Trace.WriteLine("Failed");
        }
    }

    /// <summary>
    /// Sets variables visible to this process and to any process it starts later; the names carry
    /// no program prefix, except ZenraraProgram.
    /// </summary>
    public static void CreateProcessEnvironmentVariables() 
    {
        CreateOneProcessEnvironmentVariable("Examples", GetPaths.Examples);
        CreateOneProcessEnvironmentVariable("Tutorial", GetPaths.Tutorial);
        CreateOneProcessEnvironmentVariable("Docs", GetPaths.Docs);
        // The user variable is only seen by processes started later; this run reads it too (Write a Program).
        CreateOneProcessEnvironmentVariable("ZenraraProgram", GetPaths.ProgramPath);
    }

    /// <summary>
    /// Writes persistent per-user variables, each with the program prefix, through
    /// CreateOneUserEnvironmentVariable.
    /// </summary>
    private static void CreateUserEnvironmentVariables() 
    {
        CreateOneUserEnvironmentVariable("ZenraraApp", GetAppDataPath);
        CreateOneUserEnvironmentVariable("ZenraraDocs", GetPaths.Docs);
        CreateOneUserEnvironmentVariable("ZenraraExamples", GetPaths.Examples);
        CreateOneUserEnvironmentVariable("ZenraraTutorial", GetPaths.Tutorial);
        CreateOneUserEnvironmentVariable("ZenraraTemplates", GetPaths.Templates);
        CreateOneUserEnvironmentVariable("ZenraraPlugins", GetPaths.Plugins);
        CreateOneUserEnvironmentVariable("ZenraraLogs", GetPaths.Logs);
        CreateOneUserEnvironmentVariable("ZenraraProgram", GetPaths.ProgramPath);
    }

    /// <summary>
    /// The delegate must return a string that ends in the directory separator.
    /// The ProcessEnvironmentVariable never ends in a separator.
    /// </summary>
    private static void CreateOneProcessEnvironmentVariable(string variableName, GetPathDelegate getThePath) 
    {

        // For example, "c:\x\Docs\" is stored as "c:\x\Docs".
        Environment.SetEnvironmentVariable(variableName, Remove_trailing_separator(getThePath()));
    }

    /// <summary>
    /// The delegate must return a string that ends in the directory separator.
    /// The UserEnvironmentVariable never ends in a separator.
    /// </summary>
    private static void CreateOneUserEnvironmentVariable(string variableName, GetPathDelegate getThePath) 
    {
        // The path is quoted so that spaces stay in one argument. For example, setx ZenraraDocs
        // "c:\My Docs".
        var x = "setx " + variableName + " \"" + Remove_trailing_separator(getThePath()) + "\"";
        Trace.WriteLine("[" + x + "]");
        // Runs setx hidden and does not wait for it, so the variable may not be written yet when
        // this method returns.
        // setx exists only on Windows; elsewhere the user variable is left alone.
        if (Environment.OSVersion.Platform == PlatformID.Win32NT) Interaction.Shell(x, AppWinStyle.Hide);
    }

    /// <summary>
    /// Only ZenraraApp is compared; the other user variables do not trigger a rebuild on their own.
    /// </summary>
    private static bool AreUserEnvironmentVariablesChanged() 
    {
        return IsAUserEnvironmentVariableChanged("ZenraraApp", GetAppDataPath);
    }

    /// <summary>
    /// Checks whether the user environment variable differs from the value
    /// returned by the delegate.
    /// </summary>
    private static bool IsAUserEnvironmentVariableChanged(string variableName, GetPathDelegate getThePath) 
    {
        // Reads the persisted user value, not this process's copy, so a value written by setx in
        // an earlier run is seen here.
        var oldPath = Environment.GetEnvironmentVariable(variableName, EnvironmentVariableTarget.User);
        var newPath = Remove_trailing_separator(getThePath());
        // A missing variable reads as null and compares unequal, so a first run counts as changed.
        var result = !string.Equals(oldPath, newPath, StringComparison.OrdinalIgnoreCase);
        if (result == true) 
        {
            Trace.WriteLine("The value of the environment variable " + variableName + " will be changed");
            Trace.WriteLine("From [" + oldPath + "]");
            Trace.WriteLine("To[" + newPath + "]");
            return result;
        }
        else 
        {
            Trace.WriteLine("The value of the environment variable " + variableName + " will Not be changed");
            Trace.WriteLine("Its current value Is [" + oldPath + "]");
            return result;
        }
    }

    /// <summary>
    /// Shortens an absolute path to a path relative to the current directory,
    /// except when the relative path would begin with "..".
    /// </summary>
    public static string RelativeOrAbsolutePath(string thePath) 
    {
        try 
        {
            // For example, with the current folder "c:\work", "c:\work\data\a.txt" becomes
            // "data\a.txt".
            var relativeCandidate = RelativePath(thePath, Directory.GetCurrentDirectory());
            // A path outside the current folder, such as "c:\other\b.txt", would give
            // "..\other\b.txt". It is handed to AbsolutePath instead, which returns it unchanged
            // because it contains a colon.
            if (relativeCandidate.Length >= 2 && string.Equals(relativeCandidate.Substring(0, 2), "..", StringComparison.OrdinalIgnoreCase)) 
            {
                relativeCandidate = AbsolutePath(thePath, Directory.GetCurrentDirectory());
            }
            return relativeCandidate;
        }
        catch (Exception ex) 
        {
            // Any exception, including one from GetBasePath on a missing path, returns the input
            // unchanged.
            return thePath;
        }
    }

    /// <summary>
    /// Converts a relative path to an absolute path, using the folder of BasePathOrFile.
    /// </summary>
    public static string AbsolutePath(string RelativePath, string BasePathOrFile) 
    {
        string result;
        // With base "c:\d", ".\a.txt" becomes "c:\d\a.txt"; Substring(1) keeps the backslash.
        if (RelativePath.StartsWith(".\\")) 
        {
            result = GetBasePath(BasePathOrFile) + RelativePath.Substring(1);
        }
        else if (CanPrependTo(RelativePath)) 
        {
            // With base "c:\d", "sub\a.txt" becomes "c:\d\sub\a.txt", and "..\a.txt" becomes
            // "c:\d\..\a.txt" without being normalized.
            result = GetBasePath(BasePathOrFile) + System.IO.Path.DirectorySeparatorChar + RelativePath;
        }
        else 
        {
            // Rooted paths and paths with a drive or scheme colon are returned as given.
            result = RelativePath;
        }
        return result;
    }

    /// <summary>
    /// Returns the folder itself for a folder, or the containing folder for a file.
    /// </summary>
    /// <param name="BasePathOrFile"> can be a file or path</param>
    public static string GetBasePath(string BasePathOrFile) 
    {
        // Null or empty input means the current directory.
        if (string.IsNullOrEmpty(BasePathOrFile)) 
        {
            return Directory.GetCurrentDirectory();
        }
        else if ((FileSystem.GetAttr((string) BasePathOrFile) & FileAttribute.Directory) == FileAttribute.Directory) 
        {
            // GetAttr reads the file system's attributes, so a folder that exists is returned as
            // it is.
            return BasePathOrFile;
        }

        // For a file, its directory is used; if the path has no directory part, the current
        // directory is used.
        var result = new CPathDivide(BasePathOrFile);
        if (!string.IsNullOrEmpty(result.Directory)) 
        {
            return result.Directory;
        }
        return Directory.GetCurrentDirectory();
    }

    /// <summary>
    /// Prepend is impossible if paths are absolute.
    /// </summary>
    public static bool CanPrependTo(string Path) 
    {
        // Any colon, as in "c:x" or "file:...", marks the path as not relative.
        if (Path.IndexOf(":") > -1) 
        {
            return false;
        }
        // A path starting with either slash is rooted on the current drive or is a UNC path.
        if (Path.StartsWith("\\") || Path.StartsWith("/")) 
        {
            return false;
        }
        // A single leading dot, such as ".\x" or ".cfg", is refused, but ".." is allowed, so
        // parent-relative paths can be prepended.
        if (Path.StartsWith(".") && !Path.StartsWith("..")) 
        {
            return false;
        }
        return true;
    }

    /// <summary>
    /// Returns Path relative to BasePath, without a leading ".\".
    /// If the paths cannot be related, Path is returned unchanged.
    /// </summary>
    /// <param name="Path"></param>
    /// <param name="BasePath"></param>
    /// <returns></returns>
    public static string RelativePath(string Path, string BasePath) 
    {
        try 
        {
            string z;
            z = RelativePath_sub(Path, BasePath);

            // Every leading ".\" is removed, not just the first.
            while (z.StartsWith(".\\")) 
            {
                z = z.Substring(2);
            }
            return z;
        }
        catch (Exception exception) 
        {
            // Failures from the Uri calls return the input path unchanged.
            return Path;
        }
    }
    /// <summary>
    /// This function does the work for RelativePath
    /// </summary>
    /// <param name="path"></param>
    /// <param name="basePath"></param>
    /// <returns></returns>
    /// <remarks></remarks>
    private static string RelativePath_sub(string path, string basePath) 
    {
        string z;

        // Null or empty input gives an empty string.
        if (string.IsNullOrEmpty(path)) 
        {
            return "";
        }

        // A path that is already relative is returned as it is.
        if (!Path.IsPathRooted(path)) 
        {
            return path;
        }

        var pathURI = new Uri(path);
        var baseURI = new Uri(Append_separator(basePath));    //make sure that it is Not a file
        // MakeRelativeUri gives a forward-slash, percent-escaped result. For example, base "c:\d"
        // and "c:\d\e f.txt" give "e%20f.txt", which the next lines turn into "e f.txt".
        z = baseURI.MakeRelativeUri(pathURI).ToString();
        //The following replacements convert a .NET path to a classic explorer path.
        z = Uri.UnescapeDataString(z); //i.e. %20, %2D are changed back to spaces and dashes
        z = z.Replace('/', '\\');
        //the \\file:// sub path is added for UNC paths - strip it off again
        if (z.StartsWith("file:\\\\")) 
        {
            // Removes the five characters of "file:" and keeps the backslashes that follow.
            z = z.Substring(5);
        }
        return z;
    }

    /// <summary>
    /// Removes any trailing dollar signs.
    /// </summary>
    /// <param name="S"></param>
    /// <returns></returns>
    /// <remarks></remarks>
    public static string RemoveAnyTrailingDollars(string S) 
    {
        // All trailing dollars are removed, so "Sheet1$$" becomes "Sheet1". A null S throws.
        return S.TrimEnd(new[] { '$' });
    }

    /// <summary>
    /// Create a function to test for rough equality of doubles.
    /// </summary>
    /// <param name="x"></param>
    /// <param name="y"></param>
    /// <returns></returns>
    /// <remarks></remarks>
    public static bool AreRoughlyEqual(double x, double y) 
    {
        // When x is clearly nonzero, the difference is measured relative to x. For example, 1 and
        // 1 + 1e-11 are equal, but 1 and 1 + 1e-9 are not.
        if (Math.Abs(x) > 0.00001) 
        {
            return Math.Abs((y - x) / x) < 1E-10;
        }
        else if (Math.Abs(y) > 0.00001) 
        {
            // When x is near zero but y is not, the difference is measured relative to y.
            return Math.Abs((y - x) / y) < 1E-10;
        }
        else 
        {
            // When both are within 1e-5 of zero, an absolute tolerance of 1e-10 applies.
            return Math.Abs(y - x) < 1E-10;
        }
    }


    /// <summary>
    /// The function will throw an exception if it receives a non-numeric input that can't be convered to an integer
    /// </summary>
    /// <param name="aStreamReader"></param>
    /// <returns></returns>
    /// <remarks></remarks>
    public static int StreamReaderInputInteger(StreamReader aStreamReader) 
    {
        // Parses with the current culture. A null line at end of stream makes int.Parse throw
        // ArgumentNullException.
        return int.Parse(aStreamReader.ReadLine());
    }

    public static double StreamReaderInputDouble(StreamReader aStreamReader) 
    {
        // The line goes through NumericHelper.Val and is then converted to double.
        return Convert.ToDouble(NumericHelper.Val(aStreamReader.ReadLine()));
    }

    public static string StreamReaderInputString(StreamReader aStreamReader) 
    {
        // Returns null at end of stream.
        return aStreamReader.ReadLine();
    }

    /// <summary>
    /// Formats with the current culture.
    /// </summary>
    public static string StreamWriterStr(int x) 
    {
        return x.ToString();
    }

    public static string StreamWriterStr(double x) 
    {
        // Uses the current culture, so the decimal mark may be a comma; StringFromDouble is the
        // culture-fixed choice.
        return x.ToString();
    }

    public static bool IsSomeUnicodeEncoding(string fileName) 
    {
        // Detection looks only at the file's first bytes, through GetFileEncoding.
        var x = GetFileEncoding(fileName);

        // A missing or unreadable file gives false.
        if (x == null) 
        {
            return false;
        }
        else if (x == System.Text.Encoding.BigEndianUnicode) 
        {
            return true;
        }
        else if (x == System.Text.Encoding.Unicode) 
        {
            return true;
        }
        else if (x == System.Text.Encoding.UTF32) 
        {
            return true;
        }
        else if (x == System.Text.Encoding.UTF8) 
        {
            return true;
        }
        else 
        {
            // Files without a recognized signature come back as Encoding.Default, as do UTF-7
            // files, and give false.
            return false;
        }
    }

    public static System.Text.Encoding GetFileEncoding(string fileName) 
    {
        //this function returns the encoding of a
        //file; reads the first 4 bytes and compares
        //against the appropriate values for the
        //different unicode text formats; if none match
        //we assume it is not unicode

        if (!File.Exists(fileName)) 
        {
            // A missing file gives null rather than a default encoding.
            return null;
        }

        int bytesRead;

        byte[] b = new byte[4];

        try 
        {
            var fs = new FileStream(fileName, FileMode.Open, FileAccess.Read);
            // A short file reads fewer than four bytes; the bytesRead checks below keep unread
            // slots from being matched.
            bytesRead = fs.Read(b, 0, 4);
            fs.Close();
        }
        catch (Exception ex) 
        {
            // Any read error gives null, like a missing file.
            return null;
        }


        // The checks run in order and the first match wins, so a three-byte UTF-8 signature is
        // tested before the two-byte ones.
        if (bytesRead >= 3 && BytesMatch(b, 0xEF, 0xBB, 0xBF)) 
        {
            //UTF8
            return System.Text.Encoding.UTF8;
        }
        else if (bytesRead >= 2 && BytesMatch(b, 0xFE, 0xFF)) 
        {
            //BigEndian16
            return System.Text.Encoding.BigEndianUnicode;
        }
        else if (bytesRead >= 2 && BytesMatch(b, 0xFF, 0xFE)) 
        {
            //LittleEndian16
            return System.Text.Encoding.Unicode;
        }
        else if (bytesRead >= 4 && BytesMatch(b, 0x00, 0x00, 0xFE, 0xFF)) 
        {
            //BigEndian32
            return System.Text.Encoding.UTF32;
        }
        else if (bytesRead >= 4 && BytesMatch(b, 0xFF, 0xFE, 0x00, 0x00)) 
        {
            //LittleEndian32
            return System.Text.Encoding.UTF32;
        }
        else if (bytesRead >= 4 && BytesMatch(b, 0x2B, 0x2F, 0x76)) 
        {
            //UTF7
            return System.Text.Encoding.UTF7;
        }
        else if (bytesRead >= 4 && BytesMatch(b, 0x84, 0x31, 0x95, 0x33)) 
        {
            return System.Text.Encoding.Unicode;
        }
        else 
        {
            // Without a recognized signature, the system default encoding is assumed.
            return System.Text.Encoding.Default;
        }
    }

    /// <summary>
    /// Compares only the first two bytes of the buffer.
    /// </summary>
    private static bool BytesMatch(byte[] b, byte b0, byte b1) 
    {
        return b[0] == b0 && b[1] == b1;
    }

    private static bool BytesMatch(byte[] b, byte b0, byte b1, byte b2) 
    {
        return b[0] == b0 && b[1] == b1 && b[2] == b2;
    }

    private static bool BytesMatch(byte[] b, byte b0, byte b1, byte b2, byte b3) 
    {
        return b[0] == b0 && b[1] == b1 && b[2] == b2 && b[3] == b3;
    }

    public static double[] ExtractVector(double[] oldVector, int baseElement) 
    {
        var numRows = oldVector.Length - baseElement;
        // The result has one more slot than the values copied, and that last slot stays 0. For
        // example, a length-5 vector with baseElement 2 gives [v2, v3, v4, 0].
        var result = new double[numRows + 1];
        for (int i = 0, loopTo = numRows - 1; i <= loopTo; i++) 
        {
            result[i] = oldVector[baseElement + i];
        }
        return result;
    }

    public static double[] ExtractVector(float[,] aMatrix, int baseRow, int baseColumn) 
    {
        // Copies one column, from baseRow down to the last row of the first dimension, widening
        // each float to double.
        var matSize = aMatrix.GetLength(0) - baseRow;
        var result = new double[matSize + 1];
        for (int i = 0, loopTo = matSize - 1; i <= loopTo; i++) 
        {
            result[i] = aMatrix[baseRow + i, baseColumn];
        }
        return result;
    }

    public static double[] ExtractVector(float[,,] aMatrix, int base1, int base2, int base3) 
    {
        // Walks the first dimension from base1 while base2 and base3 stay fixed, again leaving one
        // extra zero at the end.
        var matSize = aMatrix.GetLength(0) - base1;
        var result = new double[matSize + 1];
        for (int i = 0, loopTo = matSize - 1; i <= loopTo; i++) 
        {
            result[i] = aMatrix[base1 + i, base2, base3];
        }
        return result;
    }

    public static string TimeStamp() 
    {
        // Formatted with the current culture's date and time pattern.
        var x = DateTime.Now.ToString();
        return "---------- " + x + "---------- ";
    }

    public static bool IsAccess2007Required(string connectString) 
    {
        // Only the Excel 2007 connect string needs the ACE provider; the comparison ignores case.
        return string.Equals(connectString, CONNECT_EXCEL2007, StringComparison.OrdinalIgnoreCase);
    }

    private static bool IsAccess2007Installed_BeenHere;
    private static bool IsAccess2007Installed_result;
    /// <summary>
    /// Checks the registry once per process and caches the answer in IsAccess2007Installed_result.
    /// </summary>
    public static bool IsAccess2007Installed() 
    {
        if (!(IsAccess2007Installed_BeenHere)) 
        {
            IsAccess2007Installed_BeenHere = true;
            IsAccess2007Installed_result = false;
            var key60text = "Microsoft.ACE.OLEDB.12.0";
            // The provider must be registered both in ClassesRoot and under the machine's
            // SOFTWARE\Classes.
            var key1 = Registry.ClassesRoot.OpenSubKey(key60text);
            var key2 = Registry.LocalMachine.OpenSubKey("SOFTWARE\\Classes\\" + key60text);
            if (key1 == null) 
            {
                Trace.WriteLine("key1 is nothing");
            }
            if (key2 == null) 
            {
                Trace.WriteLine("key2 is nothing");
            }
            // If either key is missing, the cached result stays false.
            if (key1 != null && key2 != null) 
            {
                var result1 = key1.GetValue("") == null ? null : Convert.ToString(key1.GetValue(""));
                var result2 = key2.GetValue("") == null ? null : Convert.ToString(key2.GetValue(""));
                // Both keys' default values must equal the provider name, ignoring case.
                IsAccess2007Installed_result = string.Equals(result1.ToLower(), key60text.ToLower(), StringComparison.OrdinalIgnoreCase) && string.Equals(result2.ToLower(), key60text.ToLower(), StringComparison.OrdinalIgnoreCase);
                Trace.WriteLine("result1 = " + result1 + "\r\nresult2 = " + result2 + "\r\nresult = " + IsAccess2007Installed_result.ToString());
            }
        }
        return IsAccess2007Installed_result;
    }

    public static bool IsRInstalled() 
    {
        // Registry.GetValue returns null when the key or the value is absent, so either case gives
        // false.
        return Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\R-core\R", "Current Version", null) != null;
    }

#region Reminders
    public static void ToDo() 
    {
    }
#endregion

    public static string GetMessageYouMayNeedToInstall() 
    {
        // The message key and a download address go to Rr.XrMacro for %1.
        return Rr.XrMacro("12141_You may need to install the Microsoft 2016 Office System Driver, which can be downloaded from %1.", "https://www.microsoft.com/en-us/download/details.aspx?id=54920");
    }

    public static void ShowMessageYouMayNeedToInstall(string PreMessage) 
    {
        // The caller's text comes first, then a blank line, then the install hint, in an
        // information box.
        System.Windows.Forms.MessageBox.Show(PreMessage + "\r\n\r\n" + GetMessageYouMayNeedToInstall(), MsgBoxTitle, 
            System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information, 
            System.Windows.Forms.MessageBoxDefaultButton.Button1);
    }

    public static void WriteStringToFile(string S, string FullFileName) 
    {
        // The writer is created outside the try, so a bad path or a locked file throws to the
        // caller. An existing file is overwritten.
        var t = new StreamWriter(FullFileName);
        {
            try 
            {
                // WriteLine adds a line break after S.
                t.WriteLine(S);
                return;
            }
            catch (Exception ex) 
            {
                Su.WinformsErrorMessageBox(Rr.XrMacro("11292_An error occurred while trying to save the file %1.", FullFileName));
                return;
            }
            finally 
            {
                // The writer is closed on both the success and the error return.
                t.Close();
            }
        }
    }

    public static bool BoolFromString(string s) 
    {
        // Comparisons ignore case, so "FALSE" and "false" both give false.
        if (string.Equals(s, "0", StringComparison.OrdinalIgnoreCase) 
            || string.Equals(s, "false", StringComparison.OrdinalIgnoreCase) 
            || string.Equals(s, "False", StringComparison.OrdinalIgnoreCase)) 
        {
            return false;
        }
        else if (string.Equals(s, "1", StringComparison.OrdinalIgnoreCase) 
                 || string.Equals(s, "-1", StringComparison.OrdinalIgnoreCase) 
                 || string.Equals(s, "true", StringComparison.OrdinalIgnoreCase) 
                 || string.Equals(s, "True", StringComparison.OrdinalIgnoreCase)) 
        {
            return true;
        }
        else 
        {
            // Any other text, including null, is logged and read as false.
            LogWriter.ShouldNeverOccur("The following string is not a valid boolean: [" + s + "]");
            return false;
        }
    }

    public static bool ShowHelpByFileName(string htmlFileName) 
    {
        // Returns the result of HelpHelper.ShowByFileName unchanged.
        return HelpHelper.ShowByFileName(htmlFileName);
    }

    public static bool IsZero(string S) 
    {
        try 
        {
            var z = 0.0;
            // TryParse uses the current culture. "abc" or null give false, while "0", "0.0" and
            // "-0" give true.
            if (!double.TryParse(S, out z)) 
            {
                return false;
            }
            return z == 0;
        }
        catch (Exception ex) 
        {
            // TryParse does not throw for bad input, so this branch only logs unexpected failures.
            LogWriter.WriteLog("An exception occurred in the function IsZero().");
            return false;
        }
    }

    public static string ReadStringFromFile(string FullFileName) 
    {
        try 
        {
            // Opening is inside the outer try, so a missing file shows the same message as a read
            // error and returns "".
            var t = new StreamReader(FullFileName);
            string z = "";
            try 
            {
                // ReadToEnd returns the whole file, decoded by StreamReader's default BOM
                // detection.
                z = t.ReadToEnd();
            }
            catch (Exception ex) 
            {
                WinformsErrorMessageBox(Rr.XrMacro("173_An error occurred while trying to read the file, '%1'.", FullFileName));
                return "";
            }
            finally 
            {
                // The reader is closed on both paths of the inner try.
                t.Close();
            }
            return z;
        }
        catch (Exception ex) 
        {
            WinformsErrorMessageBox(Rr.XrMacro("173_An error occurred while trying to read the file, '%1'.", FullFileName));
            return "";
        }
    }

    /// <summary>
    /// A parameterless method that returns a folder path. Methods such as GetPaths.Docs and
    /// GetAppDataPath are passed as this type to the environment-variable helpers.
    /// </summary>
    public delegate string GetPathDelegate();
}
