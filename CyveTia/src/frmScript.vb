' Defines the fields and constructor of a Windows Forms editor window that works with program
' code, built around an Actipro SyntaxEditor control, an error list view and a debug output box.
' Constants supply interface type names, editor kinds, keyword strings, message texts with numeric
' prefixes, and paired begin/end section markers. The constructor builds the designer controls and
' stores its options. It then calls SetZenraraAssemblies, SetAppearance and ShowSyntaxError in
' that order, assigning each stored option just before the call that follows it. Shared fields
' hold one value common to every instance of the form.
Imports System.Drawing.Printing
Imports ClassLibrary1
Imports ActiproSoftware.SyntaxEditor

Namespace CyveTia
Partial Public Class FrmScript
    Inherits System.Windows.Forms.Form

    ' *********************** VARIABLES ******************************************************
    Friend Const AnyUserDefinedEstimand As String = "AnyUserDefinedEstimand"
    ''' <summary>
    ''' Each of these constants holds its own identifier text as its value.
    ''' </summary>
    Friend Const IEstimand As String = "IEstimand"
    Friend Const IUserValue As String = "IUserValue"
    Friend Const IUserTable As String = "IUserTable"

    ''' <summary>
    ''' Editor kind names, each again equal to its own identifier text.
    ''' </summary>
    Friend Const EditorForBootstrapEstimands As String = "EditorForBootstrapEstimands"
    Friend Const EditorForBayesEstimands As String = "EditorForBayesEstimands"
    Friend Const EditorGeneric As String = "EditorGeneric"
    Friend Const EditorForScripting As String = "EditorForScripting"
    Friend Const EditorForPlugins As String = "EditorForPlugins"

    ''' <summary>
    ''' Each message text begins with a number and an underscore; %1 in some of them is a
    ''' placeholder token inside the text.
    ''' </summary>
    Public Const UNTRANSLATED_NoUserDefinedEstimand As String = "11336_Not estimating any user-defined estimand."
    Public Const UNTRANSLATED_EstimateThis As String = "11337_Estimating %1"
    Public Const UNTRANSLATED_SelectAnEstimandToEstimate As String = "11338_Select an estimand to estimate"
    Public Const UNTRANSLATED_EditThisEstimand As String = "11339_Edit %1"
    Public Const UNTRANSLATED_SelectAnEstimandToEdit As String = "11340_Select an estimand to edit"
    Public Const UNTRANSLATED_ShowTheFullFilePath As String = "11358_Show the full file path"
    Public Const UNTRANSLATED_DoNotEstimateAnyUserDefinedEstimands As String = "11359_Do not estimate any user-defined estimands"
    Public Const UNTRANSLATED_SelectAnEstimand As String = "11363_Select estimands"
    Public Const UNTRANSLATED_DefineNewEstimands As String = "11364_Define new estimands"

    ''' <summary>
    ''' Interface type names whose values equal their identifiers; IPlugin and IPlugin2 differ only
    ''' by the trailing digit.
    ''' </summary>
    Public Const InterfaceTypeName_GenericProgram As String = "GenericProgram"
    Public Const InterfaceTypeName_IPlugin As String = "IPlugin"
    Public Const InterfaceTypeName_IPlugin2 As String = "IPlugin2"

    ''' <summary>
    ''' Private message in the same numbered form as the public ones, with a %1 placeholder.
    ''' </summary>
    Private Const TooFewArgumentsInConstructor As String =
        "11345_The file %1 does not contain a necessary plugin."

    ''' <summary>
    ''' Indentation strings of four and eight spaces respectively.
    ''' </summary>
    Private Const _Section1 As String = "    "
    Private Const _Section2 As String = "        "

    Public Const Extension_SimpleEstimand As String = "SimpleEstimand"

    ''' <summary>
    ''' Starts False on every new form and is Friend, so other code in the assembly can change it.
    ''' </summary>
    Friend RunButtonIsupToDate As Boolean = False
    Private _nameLists As NameLists
    Private _namesOfDeclaredEstimands As List(Of String)
    Private _useSyntaxEditor As Boolean = False
    Private _sectionName As String = ""
    Private _oldFileName As String
    Private _oldFileRelativeToEstimationFile As String = ""
    Private _fromFileNameToRelativeFileName As FromAbsoluteToRelativeFileName
    Private _doNotTerminateThread As Boolean = False
    ''' <summary>
    ''' Raised with the CompileClickEventHandler signature; listeners attach with AddHandler or a
    ''' Handles clause.
    ''' </summary>
    Public Event Compile As CompileClickEventHandler
    ''' <summary>
    ''' Shared, so one folder value is seen by every instance of the form.
    ''' </summary>
    Private Shared DefaultFolder As String
    Private _callingProjectName As String
    ''' <summary>
    ''' Created in a field initializer, which Visual Basic runs right after MyBase.New() and before
    ''' InitializeComponent, so it already exists when the constructor body starts.
    ''' </summary>
    Private _csc As ActiproSoftware.SyntaxEditor.Addons.DotNet.Dom.DotNetProjectResolver = New ActiproSoftware.SyntaxEditor.Addons.DotNet.Dom.DotNetProjectResolver
    ''' <summary>
    ''' Neither language field is assigned here, so both stay Nothing until set elsewhere.
    ''' </summary>
    Private _ProjectResolver_CSharp As ActiproSoftware.SyntaxEditor.Addons.CSharp.CSharpSyntaxLanguage
    Private _ProjectResolver_VB As ActiproSoftware.SyntaxEditor.Addons.VB.VBSyntaxLanguage

    ''' <summary>
    ''' The &amp; marks the access key in menu text, making R and y the mnemonics for these two
    ''' commands.
    ''' </summary>
    Private Const UNTRANSLATED_Run As String = "11960_&Run"
    Private Const UNTRANSLATED_CheckSyntax As String = "11961_Check S&yntax"

    ''' <summary>
    ''' Initialised to a three-item tuple so the field is never Nothing before it is first
    ''' reassigned.
    ''' </summary>
    Private _valuesIndependentOfExpectation As System.Tuple(Of String, String, String) =
            Tuple.Create("", "", "")

    ''' <summary>
    ''' Begin and end markers come in matching pairs; the header-end and footer-start markers stand
    ''' alone without partners.
    ''' </summary>
    Private Const Section_Options As String = "<<<BeginOptions>>>"
    Private Const Section_OptionsEnd As String = "<<<EndOptions>>>"
    Private Const Section_Names As String = "<<<BeginEstimandNames>>>"
    Private Const Section_NamesEnd As String = "<<<EndEstimandNames>>>"
    Private Const Section_MainIf As String = "<<<BeginStatements>>>"
    Private Const Section_MainIfEnd As String = "<<<EndStatements>>>"
    Private Const Section_EstimandDeclarations As String = "<<<BeginEstimandDeclarations>>>"
    Private Const Section_EstimandDeclarationsEnd As String = "<<<EndEstimandDeclarations>>>"
    Private Const Section_StartReturnValues As String = "<<<BeginReturnValues>>>"
    Private Const Section_EndReturnValues As String = "<<<EndReturnValues>>>"
    Private Const Section_StartReturnNames As String = "<<<BeginReturnNames>>>"
    Private Const Section_EndReturnNames As String = "<<<EndReturnNames>>>"
    Private Const Section_EndOfHeader As String = "<<<End of header>>>"
    Private Const Section_StartOfFooter As String = "<<<Start of footer>>>"
    ''' <summary>
    ''' Defaults to False for every new form.
    ''' </summary>
    Private _isGuiProgram As Boolean = False

    ''' <summary>
    ''' Keyword constants whose values equal their identifier text after the prefix, for example
    ''' SimpleKeyword_Smc holds "Smc".
    ''' </summary>
    Public Const SimpleKeyword_DirectEffect As String = "DirectEffect"
    Public Const SimpleKeyword_FactorScoreWeight As String = "FactorScoreWeight"
    Public Const SimpleKeyword_ImpliedCorrelation As String = "ImpliedCorrelation"
    Public Const SimpleKeyword_ImpliedCovariance As String = "ImpliedCovariance"
    Public Const SimpleKeyword_ImpliedMean As String = "ImpliedMean"
    Public Const SimpleKeyword_IndirectEffect As String = "IndirectEffect"
    Public Const SimpleKeyword_SampleCorrelation As String = "SampleCorrelation"
    Public Const SimpleKeyword_SampleCovariance As String = "SampleCovariance"
    Public Const SimpleKeyword_SampleMean As String = "SampleMean"
    Public Const SimpleKeyword_Smc As String = "Smc"
    Public Const SimpleKeyword_StandardizedDirectEffect As String = "StandardizedDirectEffect"
    Public Const SimpleKeyword_StandardizedIndirectEffect As String = "StandardizedIndirectEffect"
    Public Const SimpleKeyword_StandardizedTotalEffect As String = "StandardizedTotalEffect"
    Public Const SimpleKeyword_TotalEffect As String = "TotalEffect"
    Public Const SimpleKeyword_Intercept As String = "Intercept"

    ''' <summary>
    ''' Defaults to the VB member of LoggingLanguages.
    ''' </summary>
    Private _loggingLanguage As LoggingLanguages = LoggingLanguages.VB
    ''' <summary>
    ''' Created empty at construction, so entries can be added without first checking for Nothing.
    ''' </summary>
    Private _listOfUserActionsForUndo As List(Of UserAction) = New List(Of UserAction)

    ''' <summary>
    ''' Shared across all instances: one flag for the whole application domain, starting False.
    ''' </summary>
    Public Shared ThereIsAProgrammingEditorInstance As Boolean = False
    ''' <summary>
    ''' Shared string starting empty, so every editor instance reads and writes the same value.
    ''' </summary>
    Private Shared FileNamesOfOpenProgrammingEditors As String = ""

    ' *********************** END VARIABLES **************************************************

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Designer-owned container for components that need disposal along with the form.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' WithEvents lets Handles clauses on methods bind to these controls' events as soon as each
    ''' field is assigned.
    ''' </summary>
    Friend WithEvents lvwErrors As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Syntax1 As ActiproSoftware.SyntaxEditor.SyntaxEditor
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents FontDialog1 As System.Windows.Forms.FontDialog
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPageSyntaxErrors As System.Windows.Forms.TabPage
    Friend WithEvents TabPageDebugOutput As System.Windows.Forms.TabPage
    Friend WithEvents TextBoxDebugOutput As System.Windows.Forms.TextBox
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ToolStripPanel1 As System.Windows.Forms.ToolStripPanel
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemNewVBPlugin As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FormatToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemNewVBProgram As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripButtonFilePrintPreview As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonFilePrint As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonFileOpen As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonHelpAbout As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonHelpContents As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonEditCopy As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonUseThisPlugin As System.Windows.Forms.ToolStripButton
    Friend WithEvents MenuItemNewCSPlugin As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemNewCSProgram As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemFileOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemFileSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemFileSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemFilePrintPreview As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemFilePrint As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemRunCompile As System.Windows.Forms.ToolStripMenuItem

#End Region

    ' ****************************************************************************************************************************************
    Public Sub New(ByVal xLanguage As CustomCode.Languages,
                   theInterfaceTypeName As String,
                   ByVal oldFileName As String,
                   useSyntaxEditor As Boolean,
                   showCompileErrors As Boolean,
                   theNameLists As NameLists,
                   sectionName As String)
        ' The base form is constructed first, then field initializers run, then
        ' InitializeComponent creates the controls that the calls below rely on.
        MyBase.New()
        InitializeComponent()

        ' Assigned before SetZenraraAssemblies, so the new flag value is already in place for that
        ' call and every later one.
        _useSyntaxEditor = useSyntaxEditor

        ' The same interface type name is passed again to ShowSyntaxError at the end of the
        ' constructor.
        SetZenraraAssemblies(theInterfaceTypeName)

        ' Assigned before SetAppearance runs; until then the field holds its empty-string default.
        _sectionName = sectionName

        SetAppearance()

        ' Set immediately before ShowSyntaxError, while oldFileName and showCompileErrors are
        ' passed straight to that call and not stored in fields here.
        _nameLists = theNameLists
        ShowSyntaxError(xLanguage, theInterfaceTypeName, oldFileName, showCompileErrors)

    End Sub

End Class

End Namespace
