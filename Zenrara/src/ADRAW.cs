/*
 * Holds the program-wide state of the path-diagram editor in public static fields that other
 * modules read and write directly, so nothing here enforces an order of access beyond the fields'
 * own initializers. Cmd values index the 129-slot per-command arrays zbutton, button_otype and
 * pbut_curse, and LastButton and p_lastb hold Cmd values. The object store pairs the collection
 * Objects with arrays such as qq, md and PreMoveState, each of which starts with a single element,
 * while the undo arrays have six slots. The methods fall back to default page sizes, convert the
 * page centre to pixels, copy struct members one by one, or walk Objects to build a de-duplicated
 * list of parameter names. Two user32 functions are imported for window messages.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Zenrara
{
    /// <summary>
    /// Global state of the path-diagram program: the command numbers, the object store (Objects
    /// and its 1-based view qq), the .amw attribute tables, toolbar and mouse state, the forms, and
    /// the drawing preferences that the profile and the registry settings read and write.
    /// </summary>
    internal static class ADRAW
    {
        #region Commands

        /// <summary>
        /// One value per menu, toolbar or key command. The value is the command's handler number
        /// (Cmd008_Zoom is Zoom = 8) and indexes zbutton, button_otype and pbut_curse, so every
        /// value stays within 1..128. The *_c names ending the list are the old names of the
        /// drawing tools.
        /// </summary>
        public enum Cmd
        {
            /// <summary>
            /// Zero is what LastButton and p_lastb start at. Slot 0 of the per-command arrays
            /// belongs to no drawing command.
            /// </summary>
            NullCommand = 0,
            /// <summary>
            /// The numbering has gaps, for example 1, 11 to 13 and 15 to 19. No member here has
            /// those values, so their slots in the 129-element arrays go with no named command.
            /// </summary>
            Unobserved = 2,
            Path = 3,
            Covar = 4,
            Erase_c = 5,
            Title = 6,
            CalculateEstimates = 7,
            Zoom = 8,
            Move = 9,
            Copy = 10,
            Select_c = 14,
            SpaceH = 20,
            SpaceV = 21,
            Toggle = 22,
            MoveP = 23,
            Shape = 24,
            Magnifier = 25,
            Scroll = 30,
            ZoomIn = 31,
            ZoomOut = 32,
            ZoomPage = 33,
            PageFit = 37,
            NewFile = 38,
            OldFile = 39,
            SaveFile = 40,
            SaveFileAs = 41,
            ViewOutput = 42,
            DataFile = 43,
            Print = 44,
            PSetup = 45,
            Exit_c = 46,
            Undo = 51,
            Redo = 52,
            Clipboard = 53,
            Square = 54,
            Golden = 55,
            Arrange = 56,
            Help = 57,
            About = 58,
            WhatIs = 59,
            FullScreen = 60,
            Pretty = 66,
            SelectAll = 67,
            DeselectAll = 68,
            Backup = 70,
            Lab = 71,
            Outline = 72,
            PreserveSymmetries = 74,
            Rotate = 75,
            Reflect = 76,
            Indicator = 77,
            Unique = 78,
            Df = 79,
            Link = 80,
            Refresh = 83,
            PropObject = 85,
            PropDrag = 86,
            PropInterface = 87,
            PropAnalysis = 88,
            ListModelVariables = 89,
            ListDataVariables = 90,
            ListParameters = 91,
            Matrix = 92,
            ManageModels = 93,
            ManageGroups = 94,
            NewWithTemplate = 95,
            SaveTemplate = 96,
            Stop_c = 98,
            /// <summary>
            /// Observed is 101 while Unobserved is 2, so the drawing tools do not form one
            /// contiguous range.
            /// </summary>
            Observed = 101,
            ListFont = 102,
            OnTheWeb = 103,
            FileManager = 104,
            Plugins = 105,
            ProgramEditor = 106,
            SpecificationSearch = 107,
            MultipleGroupAnalysis = 108,
            SeedManager = 109,
            Bayesian = 110,
            Imputation = 111,
            DataRecode = 112,
            Paste = 113,
            WriteProgram = 114,
            BrowsePathDiagrams = 115,
            ViewApiLog = 116,
            DSeparation = 117,
            ExportDAGitty = 118,
            ExportLavaan = 119,
            ExportOpenMx = 120,
            FileExplorer = 121,
            ExportStan = 122,
            VersionCommit = 123,
            VersionsView = 124,
            SpareCommand = 125,
            SpareCommand2 = 126,
            SpareCommand3 = 127,
            /// <summary>
            /// 128 is the highest command value and uses the last slot of the arrays sized 129.
            /// </summary>
            SpareCommand4 = 128,

            // The old tool names. Observed variables are rectangles and unobserved ones ellipses;
            // the title tool was an action button, moving a truck, touching up a magic wand.
            Rectangle_c = Observed,
            Ellipse_c = Unobserved,
            Path_c = Path,
            Covar_c = Covar,
            Actionbutton_c = Title,
            /// <summary>
            /// Extra_c is the only old tool name that points into the spare range (125).
            /// </summary>
            Extra_c = SpareCommand,
            Magnify_c = Zoom,
            Truck_c = Move,
            Copy_c = Copy,
            Scroll_c = Scroll,
            Shape_c = Shape,
            Movepoints_c = MoveP,
            Hand_c = Link,
            Magicwand_c = Pretty,
            Rotate_c = Rotate,
            Reflect_c = Reflect,
            Declarelatent_c = Indicator,
            Declareunique_c = Unique,
            /// <summary>
            /// 129 equals the length of zbutton, button_otype and pbut_curse, so this value is one
            /// past their last valid index.
            /// </summary>
            NGROUP = 129,
        }

        /// <summary>
        /// The states of zbutton[].State. Callers also test State against 1: a state other than
        /// 1 (Out) means that the command is pressed.
        /// </summary>
        public static class Buttonstate
        {
            /// <summary>
            /// A new Buttontype has State 0, not Out. Under the test "State other than 1", an entry
            /// that was never set therefore reads as pressed.
            /// </summary>
            public const int Out = 1;
            public const int In = 2;
            public const int On = 3;
        }

        /// <summary>
        /// The per-command button record. A default-initialized entry has State 0 and Enabled
        /// false.
        /// </summary>
        public struct Buttontype
        {
            public int State;
            public bool Enabled;
        }

        /// <summary>Index 1..128 by Cmd value.</summary>
        public static Buttontype[] zbutton = new Buttontype[129];
        /// <summary>
        /// The last command chosen, stored as a Cmd so it can index zbutton directly.
        /// </summary>
        public static Cmd LastButton = Cmd.NullCommand;
        public static Cmd p_lastb = Cmd.NullCommand;
        public static int old_button_number;
        public static int current_topic;
        public static bool bhelp;
        /// <summary>The kinds of objects that each command acts on, by Cmd value.</summary>
        public static Pd.PDElementType[] button_otype = new Pd.PDElementType[129];
        /// <summary>The cursor name of each command, by Cmd value.</summary>
        public static string[] pbut_curse = new string[129];
        /// <summary>
        /// All cursor names start empty, so anything that loads a cursor by name has nothing to
        /// load until these are filled.
        /// </summary>
        public static string curse_orig = "";
        public static string curse_quest = "";
        public static string curse_circle = "";
        public static string curse_square = "";
        public static string curse_rectangle = "";
        public static string curse_ellipse = "";

        #endregion

        #region Nested types

        /// <summary>A parameter format: the label pattern of each kind of parameter.</summary>
        public struct Styletype
        {
            /// <summary>
            /// Each property is one label pattern. StyleOpEquals copies all seven, including Name.
            /// </summary>
            public string Name { get; set; }
            public string exogenous_nomeans { get; set; }
            public string exogenous_means { get; set; }
            public string endogenous_nomeans { get; set; }
            public string endogenous_means { get; set; }
            public string Paths { get; set; }
            public string Covariances { get; set; }
        }

        /// <summary>What the results file says about one model.</summary>
        public struct Amptype
        {
            /// <summary>
            /// Both strings are null in a default Amptype. The three flags start false.
            /// </summary>
            public string convergence;
            public string found_macros;
            public bool cminIsAvailable;
            public bool standardized;
            public bool smc;
        }

        /// <summary>Per-object working marks used while selecting, moving, copying and reflecting.</summary>
        public struct Mdescription
        {
            /// <summary>
            /// Every flag and number here defaults to false or 0 when md grows, so marks from a
            /// previous operation persist only if the array is kept.
            /// </summary>
            public bool ok_to_pick;
            public bool super_selected;
            public double reflectx;
            public double reflecty;
            public int latent;
            public int unique_for_variable;
            public int unique_for_latent;
            public int indicator_for_latent;
            public int itemp;
        }

        /// <summary>Where an object was before a move started.</summary>
        public struct PreMoveState_type
        {
            /// <summary>
            /// The origin and terminal coordinates saved before a move, so a move can be measured
            /// or undone against them.
            /// </summary>
            public double originX;
            public double originY;
            public double termX;
            public double termY;
        }

        public struct Undo_data_type
        {
            /// <summary>
            /// The object count of the matching Undo snapshot, kept beside it in undo_data at the
            /// same index.
            /// </summary>
            public int NObjects;
        }

        /// <summary>Index into jcolors.</summary>
        public enum JColorsEnum
        {
            /// <summary>
            /// The four values 0 to 3 match the four slots of jcolors.
            /// </summary>
            Background = 0,
            Border = 1,
            Highlighted = 2,
            Selected = 3,
        }

        /// <summary>The same indexes under the names the settings use.</summary>
        public enum JCOLORS
        {
            /// <summary>
            /// These numbers equal JColorsEnum's, so a cast between the two enums keeps the same
            /// jcolors slot.
            /// </summary>
            JCBACK = 0,
            JCFORE = 1,
            JCHIGH = 2,
            JCSELE = 3,
        }

        #endregion

        #region Object store

        /// <summary>The objects of the current group; qq[1..NObjects] is the same list by index.</summary>
        public static PDElementCollection Objects = new PDElementCollection();
        /// <summary>
        /// One element means only slot 0 exists. With the 1-based use of qq, this slot holds no
        /// object until the array is enlarged.
        /// </summary>
        public static PDElement[] qq = new PDElement[1];
        public static PDElement[] tobjects = new PDElement[1];
        /// <summary>
        /// md, PreMoveState and designated_list also start at length 1, so the same 1-based
        /// indexing leaves their slot 0 aside.
        /// </summary>
        public static Mdescription[] md = new Mdescription[1];
        public static PreMoveState_type[] PreMoveState = new PreMoveState_type[1];
        public static int[] designated_list = new int[1];
        /// <summary>The objects of each group, 1-based by group number.</summary>
        public static PDElementCollectionCollection ag_objects = new PDElementCollectionCollection();
        /// <summary>
        /// The number of objects in the current group, the upper bound of qq's 1-based range.
        /// </summary>
        public static int NObjects;
        public static int maxobjects;
        public static int maxgroups;
        public static int n_designated;
        public static int highlighted_object;
        public static int selected_object;
        public static Pd.PDElementType selected_object_type;
        public static int whited_object;
        public static int FormerlyHO;
        public static int ObjectPropertiesObject;
        /// <summary>
        /// Groups are numbered from 1, matching the 1-based ag_objects.
        /// </summary>
        public static int gCurrentGroup = 1;
        public static int gCurrentModel;
        /// <summary>
        /// The style number starts at 1 of the two styles that nstyles counts.
        /// </summary>
        public static int gCurrentStyle = 1;
        public static int nstyles = 2;
        public static CModelCollection ModelCollection = new CModelCollection();

        /// <summary>Undo ring: slots 1..5 of the snapshots and their object counts.</summary>
        public static PDElementCollection[] Undo = new PDElementCollection[6];
        public static Undo_data_type[] undo_data = new Undo_data_type[6];
        /// <summary>
        /// Counters for the undo ring. They start at 0, meaning nothing has been saved, done or
        /// undone.
        /// </summary>
        public static int n_justsaved;
        public static int n_done;
        public static int n_undone;

        #endregion

        #region File

        /// <summary>
        /// The object attributes of the .amw format, 1..n_attributes in the order of
        /// MODULE1.InitializeObjectAttributes: name, default value and type of each.
        /// </summary>
        public static string[] attrib_current;
        public static string[] attrib_default;
        public static int[] attrib_type;
        public static int n_attributes;
        /// <summary>The attributes as the file being read lists them, and where each goes.</summary>
        public static string[] attrib_file;
        public static int[] attrib_ftype;
        /// <summary>
        /// For each attribute as the file lists it, attrib_map holds where it goes among
        /// attrib_current.
        /// </summary>
        public static int[] attrib_map;
        public static int nf_attributes;
        /// <summary>
        /// Defaults to 0 until a file is read.
        /// </summary>
        public static int VersionFromFile;
        public static bool InputFileIsVersion4OrLater;
        public static bool reading_an_old_file;
        public static string SNewDateTime1 = "";
        public static string SNewDateTime2 = "";
        public static string SNewDateTime3 = "";
        public static string SOldDateTime1 = "";
        public static string SOldDateTime2 = "";
        public static string SOldDateTime3 = "";
        public static string previous_filename = "";
        /// <summary>The template that the diagram was last made from (the object defaults dialog offers it first).</summary>
        public static string gMostRecentTemplate = "";
        public static string original_curdir = "";
        public static string original_UserFunctionEditorUseThisFilePath = "";
        public static string project_name = "";
        public static string short_project_name = "";
        public static string data_path = "";
        public static string CustomProperties = "";
        /// <summary>
        /// Two Amptype slots, indexes 0 and 1, each starting with null strings and false flags.
        /// </summary>
        public static Amptype[] amp = new Amptype[2];
        /// <summary>
        /// Windows line ending: carriage return then line feed.
        /// </summary>
        public static string nl = "\r\n";
        public static string style_delimiter = "";
        public static string Delimiter1 = "";
        public static string Delimiter2 = "";
        /// <summary>
        /// Captured once when ADRAW's static fields are initialized. It does not advance on its
        /// own.
        /// </summary>
        public static DateTime CaptionDateTime = DateTime.Now;
        public static string OldFtitle = "";
        public static bool Ftitle_initialization_flag;
        public static int hdcmeta;
        public static string found_macro = "";

        #endregion

        #region Mouse and drawing state

        /// <summary>
        /// The rubber band's current corners (x1, y1) and (x2, y2). The old* fields keep the
        /// previous rectangle.
        /// </summary>
        public static double rubberx1;
        public static double rubbery1;
        public static double rubberx2;
        public static double rubbery2;
        public static double oldrubberx1;
        public static double oldrubbery1;
        public static double oldrubberx2;
        public static double oldrubbery2;
        public static bool rubber_backwards;
        public static bool rubber_banding_now;
        /// <summary>
        /// The Global* pairs start at 0,0 like every other unassigned double here.
        /// </summary>
        public static double GlobalOriginX;
        public static double GlobalOriginY;
        public static double GlobalWorkX;
        public static double GlobalWorkY;
        public static double move_startx;
        public static double move_starty;
        public static double shape_factorx;
        public static double shape_factory;
        public static double xcent;
        public static double ycent;
        public static int dragging_what;
        public static int Dragging_Int;
        public static string Dragging_String = "";
        public static string[] Dragging_String_Array;
        public static int Dragging_String_Array_Size;
        /// <summary>
        /// Both start false, so the first mouse event sees no press and no scrolling in progress.
        /// </summary>
        public static bool mouse_is_down;
        public static bool scrolling;
        /// <summary>Set while a scroll bar is dragged; the select tool then leaves the diagram alone.</summary>
        public static bool scrollbarring;
        public static bool drawnow;
        public static bool be_smart;
        public static int global_shift;
        /// <summary>
        /// snap_unit and base_snap_unit both start at 0.
        /// </summary>
        public static double snap_unit;
        public static double base_snap_unit;
        public static double global_phi;
        public static double global_curvature;
        public static double old_global_phi;
        public static double old_global_curvature;
        public static bool cancel_flag;
        public static bool debugging;
        public static bool running_lab;
        public static bool use_warnings_text;
        public static int previous_group_warning;
        public static bool mform_loaded;
        public static bool mform_resizing;
        public static bool IsMformFullyLoaded;
        public static bool UserInteractionDisabled;

        #endregion

        #region Forms

        /// <summary>
        /// Every form reference starts null. A member used before its form is created throws
        /// NullReferenceException.
        /// </summary>
        public static Wpf_Mform mf_wpf;
        public static Formclass_mf mf;
        public static MformClass cmf;
        public static Formclass_splash splash;
        public static Formclass_InterfacePropertiesForm InterfacePropertiesForm;
        public static Formclass_AnalysisPropertiesForm AnalysisPropertiesForm;
        public static Formclass_ObjectPropertiesForm ObjectPropertiesForm;
        public static Formclass_DragPropertiesForm DragPropertiesForm;
        public static Formclass_ManageGroupsForm ManageGroupsForm;
        public static Formclass_ManageModelsForm ManageModelsForm;
        public static Formclass_Dbfile Dbfile;
        public static Formclass_DbValueForm DbValueForm;
        public static Formclass_DbVariableForm DbVariableForm;
        public static Formclass_frmUnconverted frmUnconverted;
        public static Formclass_Warnings Warnings;
        public static Formclass_titleform titleform;
        public static Formclass_frmMacros frmMacros;
        public static Formclass_frmObjectDefaults frmObjectDefaults;
        public static Formclass_frmPathConflict frmPathConflict;
        public static Formclass_mpick mpick;
        public static Formclass_stringin stringin;
        public static NSWriteBasic.FrmWriteProgram theFormWriteProgram;
        public static ClassLibrary1.Formclass_frmHelpMonitor frmHelpMonitor;
        public static Formclass_DfForm DfForm;
        public static Formclass_Tutor Tutor;
        public static Formclass_ListModelVariablesForm ListModelVariablesForm;
        public static Formclass_ListDataVariablesForm ListDataVariablesForm;
        public static Formclass_ListParametersForm ListParametersForm;
        /// <summary>The WinForms forms that are open, for the whole program's commands on them.</summary>
        public static ClassLibrary1.FormsCollection MakeshiftFormsCollection = new ClassLibrary1.FormsCollection();

        /// <summary>The hidden WinForms host, which starts the WinForms drag of a name.</summary>
        public static System.Windows.Forms.Form PDForm
        {
            // Returns mf itself, so PDForm is null for as long as mf is.
            get { return mf; }
        }

        /// <summary>The engine used by the modeling lab.</summary>
        public static SyleLia.ZenraraEngine gAE;

        #endregion

        #region Preferences

        /// <summary>Background, border, highlighted and selected colours (JColorsEnum).</summary>
        public static string[] jcolors = new string[4];
        /// <summary>
        /// Colour preferences start as empty strings. jcolors has four null slots.
        /// </summary>
        public static string ObjectFillColor = "";
        public static string ObjectFillColor2 = "";
        public static string ObjectBorderColor = "";
        public static string ObjectBorderColor2 = "";
        public static string ObjectNameColor = "";
        public static string ObjectParameterColor = "";
        public static double ObjectFillAngle;
        public static double ObjectBorderAngle;
        public static int ObjectFillLinearOrRadial;
        public static double ObjectTransparency;
        public static int ObjectPenwidth;
        public static bool ObjectInvisiblePicture;
        public static bool ObjectInvisibleName;
        public static bool ObjectInvisibleParameters;
        public static bool ObjectAllGroupsChecked;
        /// <summary>
        /// Printer pen width 2.0 and arrowhead size 10.0, both in pixels by their names' own units.
        /// </summary>
        public static double PrinterPenPixels = 2.0;
        public static double PrinterAheadPixels = 10.0;

        public static bool global_show_variable_names;
        public static bool global_show_parameter_names;
        public static bool global_show_arrow_heads;
        /// <summary>
        /// The options that start on are show tabs, status bar, warnings, major touch-up and
        /// automatic graphics output. The rest start off.
        /// </summary>
        public static bool global_show_tabs = true;
        public static bool global_show_status_bar = true;
        public static bool global_give_warnings = true;
        public static bool global_touchup_major = true;
        public static bool global_touchup_every_change;
        public static bool global_AutoShowGraphicsOutput = true;
        public static bool global_AutoShowTextOutput;
        public static bool global_display_all;
        public static bool global_ColorAlternative;
        public static bool global_StatusBarShowFullPath;
        public static bool global_SyntaxPreferAsterisk;
        /// <summary>
        /// Of the syntax preferences, the plus and angle-bracket forms start true and the others
        /// false.
        /// </summary>
        public static bool global_SyntaxPreferPlus = true;
        public static bool global_SyntaxPreferAngleBrackets = true;
        public static bool global_SyntaxPreferParentheses;
        public static bool global_stanaskfolder;
        public static bool global_stanopencmdstan;
        public static bool global_stanopencommandprompt;
        public static bool global_stanopenfileexplorer = true;
        public static bool global_stanopenrstudio;
        /// <summary>
        /// Starts at two backups.
        /// </summary>
        public static int global_nbackups = 2;
        public static bool bDisplayVariableLabels;

        public static bool default_allow_means;
        public static bool default_allow_distinct;
        public static int default_shortlist_checked;
        /// <summary>
        /// Starting font sizes 16, 10 and 24 for the vp, pp and tp fonts. titlef_fontsize also
        /// starts at 24.
        /// </summary>
        public static float default_vp_fontsize = 16f;
        public static float default_pp_fontsize = 10f;
        public static float default_tp_fontsize = 24f;
        public static int default_vp_fontbold;
        public static int default_pp_fontbold;
        public static int default_tp_fontbold;
        public static int default_vp_fontitalic;
        public static int default_pp_fontitalic;
        public static int default_tp_fontitalic;
        public static int Default_ParameterOrientation;
        /// <summary>
        /// Starting positions as fractions, for example 0.25 for path and covariance parameters.
        /// </summary>
        public static double default_pos_rect = 0.21;
        public static double default_pos_ellipse = 0.295;
        public static double default_pos_path = 0.25;
        public static double default_pos_covar = 0.25;
        public static string default_labcov_typeface = "";
        public static string default_labhist_typeface = "";
        /// <summary>
        /// Both lab font sizes start at 8, with typefaces empty and colours 0.
        /// </summary>
        public static float default_labcov_fontsize = 8f;
        public static float default_labhist_fontsize = 8f;
        public static bool default_labcov_fontbold;
        public static bool default_labhist_fontbold;
        public static bool default_labcov_fontitalic;
        public static bool default_labhist_fontitalic;
        public static int default_labcov_forecolor;
        public static int default_labhist_forecolor;
        public static float titlef_fontsize = 24f;

        public static string vs_Typeface = "";
        public static string ps_Typeface = "";
        public static string ts_Typeface = "";
        public static string unused_vp_Typeface = "";
        public static string unused_pp_Typeface = "";
        public static string unused_tp_Typeface = "";
        public static double unused_top_border;
        public static double unused_bottom_border;
        public static double unused_left_border;
        public static double unused_right_border;
        public static int unused_border_width;
        public static double unused_balloon_factor;

        /// <summary>
        /// Two decimal places for both settings until a profile changes them.
        /// </summary>
        public static int prof_decimal_places = 2;
        public static int prof_decimal_places_general = 2;
        public static int prof_ted_ccback;
        public static int prof_ted_ccfore;
        public static int prof_tedlist_ccback;
        public static int prof_tedlist_ccfore;
        public static int prof_desc_ccback;
        public static int prof_desc_ccfore;
        /// <summary>
        /// A WPF WindowState. It defaults to Normal, the enum's zero value.
        /// </summary>
        public static System.Windows.WindowState prof_wdi_status;
        public static double prof_wdi_left;
        public static double prof_wdi_top;
        public static double prof_wdi_width;
        public static double prof_wdi_height;

        /// <summary>Page size and margins in inches (0 = not set yet); page_* is the page in use.</summary>
        public static double target_page_width;
        public static double target_page_height;
        public static double top_margin;
        public static double bottom_margin;
        public static double left_margin;
        public static double right_margin;
        /// <summary>
        /// Page edges in inches. GetPageCenterX and GetPageCenterY average these pairs.
        /// </summary>
        public static double page_top;
        public static double page_bottom;
        public static double page_left;
        public static double page_right;
        public static CPrinterDummy.PageOrientation gGraphicOrientation = CPrinterDummy.PageOrientation.Portrait;
        /// <summary>
        /// 96 pixels per inch. The per-millimetre field is not derived from it here and starts at
        /// 0.
        /// </summary>
        public static int printer_pixels_per_inch = 96;
        public static double printer_pixels_per_millimeter;

        /// <summary>
        /// Row headers of the parameter-format grids; an object's own formats are stored under
        /// them (PDElement.AlternateParameterFormats).
        /// </summary>
        public static string s_exogenous_nomeans = ClassLibrary1.Rr.NoTranslate("Exogenous variables, no means");
        public static string s_exogenous_means = ClassLibrary1.Rr.NoTranslate("Exogenous variables, with means");
        public static string s_endogenous_nomeans = ClassLibrary1.Rr.NoTranslate("Endogenous variables, no intercepts");
        public static string s_endogenous_means = ClassLibrary1.Rr.NoTranslate("Endogenous variables, with intercepts");
        public static string s_paths = ClassLibrary1.Rr.NoTranslate("Paths");
        public static string s_covariances = ClassLibrary1.Rr.NoTranslate("Covariances");

        #endregion

        #region Modeling lab

        public static int glscal_ntheta;
        public static int glscal_nconst;
        /// <summary>Parameter numbers of each object's two parameters, by group and object.</summary>
        public static int[,,] Parameter_Indices = new int[1, 1, 3];
        /// <summary>
        /// Starts with a single element.
        /// </summary>
        public static double[] tutor_thetal = new double[1];
        public static int labpanel_pindex;
        public static int labpanel_pindex1;
        public static int labpanel_pindex2;

        #endregion

        #region Functions

        /// <summary>The page width in inches, the default page's when none is set.</summary>
        public static double TargetPageWidthWithDefault()
        {
            // Any width of 0 or less falls back to the default. For example, 0 gives
            // Module1e.PageWidthDefault, and 8.5 gives 8.5.
            return target_page_width > 0 ? target_page_width : Module1e.PageWidthDefault;
        }

        public static double TargetPageHeightWithDefault()
        {
            // Same rule as the width: the height is used only when it is above 0.
            return target_page_height > 0 ? target_page_height : Module1e.PageHeightDefault;
        }

        /// <summary>The centre of the page, in the pixels that objects use.</summary>
        public static double GetPageCenterX()
        {
            // Averages the left and right edges in inches before converting. For example,
            // page_left 0 and page_right 8.5 pass 4.25 inches to MODULE2.PixelsFromInches.
            return MODULE2.PixelsFromInches((page_left + page_right) / 2);
        }

        public static double GetPageCenterY()
        {
            // Same averaging with the top and bottom edges, then the same inch-to-pixel
            // conversion.
            return MODULE2.PixelsFromInches((page_top + page_bottom) / 2);
        }

        public static void AmpTypeOpEquals(ref Amptype target, Amptype source)
        {
            // The target is passed by ref, so the caller's own variable receives every field of
            // source.
            target.convergence = source.convergence;
            target.found_macros = source.found_macros;
            target.cminIsAvailable = source.cminIsAvailable;
            target.standardized = source.standardized;
            target.smc = source.smc;
        }

        public static void StyleOpEquals(ref Styletype target, Styletype source)
        {
            // Copies all seven properties into the caller's variable through ref, Name included.
            target.Name = source.Name;
            target.exogenous_nomeans = source.exogenous_nomeans;
            target.exogenous_means = source.exogenous_means;
            target.endogenous_nomeans = source.endogenous_nomeans;
            target.endogenous_means = source.endogenous_means;
            target.Paths = source.Paths;
            target.Covariances = source.Covariances;
        }

        /// <summary>A parameter name of the diagram and its kind (SymbolType).</summary>
        public struct SymbolAndType
        {
            /// <summary>
            /// Type holds one SymbolType bit, the kind under which the name was first seen.
            /// </summary>
            public string Symbol;
            public int Type;
        }

        /// <summary>The kinds of parameters, as bits: the parameter lists group names by them.</summary>
        public static class SymbolType
        {
            /// <summary>
            /// The values are distinct powers of two, so kinds can be combined with bitwise OR and
            /// tested with AND.
            /// </summary>
            public const int Weight = 1;
            public const int Covariance = 2;
            public const int Variance = 4;
            public const int Mean = 8;
            public const int Intercept = 16;
        }

        /// <summary>
        /// The parameter names on the diagram of the current group, each once, in diagram order:
        /// regression weights and covariances from their arrows, variances and means of exogenous
        /// variables, intercepts of endogenous ones. With namedOnly, fixed values such as "1" are
        /// left out.
        /// </summary>
        public static List<SymbolAndType> MakeSymbolList(bool namedOnly)
        {
            // Names are added in the order Objects yields them, so the list follows diagram order.
            var symbols = new List<SymbolAndType>();
            // Case-insensitive ordinal comparison means "a" and "A" count as one name. The first
            // spelling and its kind are kept.
            var seen = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            foreach (PDElement pde in Objects)
            {
                // The tests run in this order: path, then covariance, then variable. An object
                // matching none of them contributes nothing.
                if (pde.IsPath())
                {
                    AddSymbol(symbols, seen, pde.Value1, SymbolType.Weight, namedOnly);
                }
                else if (pde.IsCovariance())
                {
                    AddSymbol(symbols, seen, pde.Value1, SymbolType.Covariance, namedOnly);
                }
                else if (pde.IsVariable())
                {
                    // An exogenous variable gives its variance from Value1 and its mean from
                    // Value2.
                    if (pde.IsExogenousVariable())
                    {
                        AddSymbol(symbols, seen, pde.Value1, SymbolType.Variance, namedOnly);
                        AddSymbol(symbols, seen, pde.Value2, SymbolType.Mean, namedOnly);
                    }
                    else
                    {
                        // An endogenous variable contributes only Value2, as an intercept. Its
                        // Value1 is not read here.
                        AddSymbol(symbols, seen, pde.Value2, SymbolType.Intercept, namedOnly);
                    }
                }
            }
            return symbols;
        }

        private static void AddSymbol(List<SymbolAndType> symbols, HashSet<string> seen, string name, int type, bool namedOnly)
        {
            // Null, empty or blank values are skipped before anything is recorded.
            if (string.IsNullOrWhiteSpace(name))
            {
                return;
            }
            // Trimming comes before the duplicate check, so " b" and "b" count as the same name.
            name = name.Trim();
            // Float with the invariant culture accepts signs, decimal points, exponents and
            // surrounding blanks. So "1", "-0.5" and "1e3" are dropped, but "1,5" is kept as a
            // name. A dropped number is never added to seen.
            if (namedOnly && double.TryParse(name, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out _))
            {
                return;
            }
            // HashSet.Add returns false for a name already present, so only the first occurrence
            // reaches the list.
            if (seen.Add(name))
            {
                symbols.Add(new SymbolAndType { Symbol = name, Type = type });
            }
        }

        /// <summary>
        /// Binds to the ANSI export SendMessageA. The handle, message and both arguments go as
        /// 32-bit integers, and the result comes back the same way.
        /// </summary>
        [DllImport("user32.dll", EntryPoint = "SendMessageA")]
        public static extern int SendMessage_Long(int hwnd, int wMsg, int wParam, int lParam);

        /// <summary>
        /// Win32 returns nonzero when the window accepts input and zero when it is disabled.
        /// </summary>
        [DllImport("user32.dll")]
        public static extern int IsWindowEnabled(int hwnd);

        #endregion
    }
}
