' Declares the designer half of the viewer's main window: its toolbar, panels, dialogs, timer and
' tooltip controls, the fields that hold the loaded HTML document and its elements, and the
' interop declarations the window uses to drive the embedded browser and query the shell. The
' constructor runs InitializeComponent and then MyInitialize, so every control exists before the
' form's own setup code runs. Dispose releases the designer's component container before handing
' off to the base form. Many fields are Public so code outside the class can reach the document,
' the clicked element and the model counts.
Option Strict Off
Option Explicit On
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Xml.XPath

Imports dbg = System.Diagnostics.Debug
Imports SizeF = System.Drawing.SizeF
Imports SystemColors = System.Drawing.SystemColors
Imports System.Windows.Forms.SystemInformation

Imports mshtml
Imports Zenrara

Namespace PAAppViewer3
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class formclass_frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Disposing is True only for an explicit Dispose call; on the finalizer path managed
        ' objects such as the component container must not be touched. The container is Nothing
        ' when the designer created no container-owned components.
        If Disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        ' The base call runs on both paths so the window handle and child controls are released
        ' even when Disposing is False.
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' WithEvents lets methods with a Handles clause for this timer receive its Tick event without
    ''' manual AddHandler calls.
    ''' </summary>
    Public WithEvents Timer1 As System.Windows.Forms.Timer
    Public cmdlg1Open As System.Windows.Forms.OpenFileDialog
    Public cmdlg1Save As System.Windows.Forms.SaveFileDialog
    Public cmdlg1Color As System.Windows.Forms.ColorDialog
    Friend WithEvents ToolStripContainer1 As ToolStripContainer
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents ButtonCopy As ToolStripButton
    Friend WithEvents ButtonHelpAbout As ToolStripButton
    Friend WithEvents ButtonHelpContents As ToolStripButton
    Friend WithEvents ButtonOpen As ToolStripButton
    Friend WithEvents ButtonOptions As ToolStripButton
    Friend WithEvents ButtonPageSetup As ToolStripButton
    Friend WithEvents ButtonPrint As ToolStripButton
    Friend WithEvents ButtonPrintPreview As ToolStripButton
    Friend WithEvents ButtonTableBorder As ToolStripButton
    Friend WithEvents ButtonTableColor As ToolStripButton
    Friend WithEvents ButtonTableHeadingColor As ToolStripButton
    Friend WithEvents ButtonTableRules As ToolStripButton
    Friend WithEvents ComboBoxDecimals As ToolStripComboBox
    Friend WithEvents ComboBoxSpacing As ToolStripComboBox
    Friend WithEvents ComboBoxColumns As ToolStripComboBox
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents Panel5 As Panel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Panel3 As Panel
    Friend WithEvents Panel4 As Panel
    Friend WithEvents ButtonOpenInWord As ToolStripButton
    Friend WithEvents ButtonOpenInExcel As ToolStripButton
    Friend WithEvents ButtonOpenInBrowser As ToolStripButton
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator

    Private Const MaxDecimalPlaces As Short = 18
    Private NMouseMoves As Integer
    Private VariableLabeler As CVariableLabeler
    Private ABarHelpID As Integer
    Public gHtmlString As String
    Private Const bUseBorder As Boolean = False
    Private Const bUseColor As Boolean = False

    Private NewHtmlNode As IHTMLElement

    Private Const STR_VLABEL As String = "VLabel"
    Private Const STR_VNAME As String = "VName"

    Private Const InitialURLFileName1 As String = "ZenraraOutputTemplate.htm"
    Private AbsoluteInitialURL1 As String

    Private WhosOnTop As Integer
    ''' <summary>
    ''' hbody and TopElement are declared WithEvents, so assigning a new MSHTML object to either
    ''' field unhooks their Handles-clause handlers from the old object and hooks them to the new
    ''' one. Assigning Nothing stops those events.
    ''' </summary>
    Public hdoc As mshtml.HTMLDocument
    Public WithEvents hbody As mshtml.HTMLBody
    Public WithEvents TopElement As mshtml.HTMLHtmlElement
    Public gMostRecentlyClickedElement As IHTMLElement
    Public gNModels As Integer
    Public gNGroups As Integer
    Public gHaveBootstrapResults As Boolean
    ''' <summary>
    ''' Follows the same WithEvents rule: every reassignment moves the event handlers to the newly
    ''' assigned element.
    ''' </summary>
    Private WithEvents ColoredHtmlObject As HTMLHtmlElement
    Private Const DoSaveLayout As Boolean = False
    ''' <summary>
    ''' This field initializer runs when the instance is constructed, before the constructor body,
    ''' so the object exists before InitializeComponent and MyInitialize are called.
    ''' </summary>
    Private hk As New CHouseKeep
    ''' <summary>
    ''' These start as empty strings, so they are never Nothing before their first assignment.
    ''' </summary>
    Private WordProgramPath As String = ""
    Private ExcelProgramPath As String = ""
    Private BrowserProgramPath As String = ""

    'IWebBrowser2 optional command-group constants.
    Const OLECMDID_OPEN As Integer = 1
    Const OLECMDID_NEW As Integer = 2
    Const OLECMDID_SAVE As Integer = 3
    Const OLECMDID_SAVEAS As Integer = 4
    Const OLECMDID_SAVECOPYAS As Integer = 5
    Const OLECMDID_PRINT As Integer = 6
    Const OLECMDID_PRINTPREVIEW As Integer = 7
    Const OLECMDID_PAGESETUP As Integer = 8
    Const OLECMDID_SPELL As Integer = 9
    Const OLECMDID_PROPERTIES As Integer = 10
    Const OLECMDID_CUT As Integer = 11
    Const OLECMDID_COPY As Integer = 12
    Const OLECMDID_PASTE As Integer = 13
    Const OLECMDID_PASTESPECIAL As Integer = 14
    Const OLECMDID_UNDO As Integer = 15
    Const OLECMDID_REDO As Integer = 16
    Const OLECMDID_SELECTALL As Integer = 17
    Const OLECMDID_CLEARSELECTION As Integer = 18
    Const OLECMDID_ZOOM As Integer = 19
    Const OLECMDID_GETZOOMRANGE As Integer = 20
    Const OLECMDID_UPDATECOMMANDS As Integer = 21
    Const OLECMDID_REFRESH As Integer = 22
    Const OLECMDID_STOP As Integer = 23
    Const OLECMDID_HIDETOOLBARS As Integer = 24
    Const OLECMDID_SETPROGRESSMAX As Integer = 25
    Const OLECMDID_SETPROGRESSPOS As Integer = 26
    Const OLECMDID_SETPROGRESSTEXT As Integer = 27
    Const OLECMDID_SETTITLE As Integer = 28
    Const OLECMDID_SETDOWNLOADSTATE As Integer = 29
    Const OLECMDID_STOPDOWNLOAD As Integer = 30
    Const OLECMDID_FIND As Integer = 32
    Const OLECMDID_DELETE As Integer = 33
    Const OLECMDID_PRINT2 As Integer = 49
    Const OLECMDID_PRINTPREVIEW2 As Integer = 50
    Const OLECMDID_PAGEACTIONBLOCKED As Integer = 55
    Const OLECMDID_PAGEACTIONUIQUERY As Integer = 56
    Const OLECMDID_FOCUSVIEWCONTROLS As Integer = 57
    Const OLECMDID_FOCUSVIEWCONTROLSQUERY As Integer = 58
    Const OLECMDID_SHOWPAGEACTIONMENU As Integer = 59
    Const OLECMDID_ADDTRAVELENTRY As Integer = 60
    Const OLECMDID_UPDATETRAVELENTRY As Integer = 61
    Const OLECMDID_UPDATEBACKFORWARDSTATE As Integer = 62
    Const OLECMDID_OPTICAL_ZOOM As Integer = 63
    Const OLECMDID_OPTICAL_GETZOOMRANGE As Integer = 64
    Const OLECMDID_WINDOWSTATECHANGED As Integer = 65
    Const OLECMDID_ACTIVEXINSTALLSCOPE As Integer = 66
    Const OLECMDID_UPDATETRAVELENTRY_DATARECOVERY As Integer = 67

    ''' <summary>
    ''' An option value is passed with a command ID to IWebBrowser2.ExecWB. For example, print with
    ''' 1 shows the print dialog, print with 2 prints without it, and 0 leaves the choice to the
    ''' browser.
    ''' </summary>
    Const OLECMDEXECOPT_DODEFAULT As Integer = 0
    Const OLECMDEXECOPT_PROMPTUSER As Integer = 1
    Const OLECMDEXECOPT_DONTPROMPTUSER As Integer = 2
    Const OLECMDEXECOPT_SHOWHELP As Integer = 3
    ''' <summary>
    ''' These are bit flags combined in a command status value and tested with And. For example, a
    ''' status of 3 means supported (1) plus enabled (2), and 1 alone means supported but disabled.
    ''' </summary>
    Private Const OLECMDF_SUPPORTED As Integer = &H1
    Private Const OLECMDF_ENABLED As Integer = &H2
    Private Const OLECMDF_LATCHED As Integer = &H4
    Private Const OLECMDF_NINCHED As Integer = &H8
    Private bFinishedLoading As Boolean
    Private Tree2CurrentNode As TreeNode
    Private ExplicitNavigate As Boolean
    Private Const HelpPrefix As String = "tv-tv-"
    Private BrowserHasFocus As Boolean = False

    ''' <summary>
    ''' With SHGFI_ICON and SHGFI_USEFILEATTRIBUTES together with FILE_ATTRIBUTE_NORMAL, the shell
    ''' returns the icon for the path's file type without opening the file. The file need not exist.
    ''' Each returned icon handle must later be released with DestroyIcon.
    ''' </summary>
    <DllImport("shell32.dll", CharSet:=CharSet.Auto)>
    Private Shared Function SHGetFileInfo(pszPath As String, dwFileAttributes As Integer, ByRef psfi As SHFILEINFO, cbFileInfo As Integer, uFlags As Integer) As IntPtr
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Private Shared Function DestroyIcon(hIcon As IntPtr) As Boolean
    End Function
    ''' <summary>
    ''' 260 is the standard Windows maximum path length, used as the size of fixed path buffers.
    ''' </summary>
    Private Const MAX_PATH As Integer = 260
    Private Const SHGFI_ICON As Integer = &H100
    Private Const SHGFI_USEFILEATTRIBUTES As Integer = &H10
    Private Const FILE_ATTRIBUTE_NORMAL As Integer = &H80

    ''' <summary>
    ''' The return value is an HRESULT, and 0 means success. pcchOut is in and out: it holds the
    ''' StringBuilder's capacity on entry and the number of characters written, terminator included,
    ''' on return. The builder must therefore be allocated with at least that capacity before the
    ''' call.
    ''' </summary>
    <DllImport("Shlwapi.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function AssocQueryString(ByVal flags As UInteger, ByVal str As UInteger,
    ByVal pszAssoc As String, ByVal pszExtra As String,
    ByVal pszOut As System.Text.StringBuilder, ByRef pcchOut As UInteger) As UInteger
    End Function

    ''' <summary>
    ''' The order matters: InitializeComponent creates and wires the controls, and MyInitialize runs
    ''' only afterwards, so it can rely on them existing.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
        MyInitialize()
    End Sub
End Class
End Namespace
