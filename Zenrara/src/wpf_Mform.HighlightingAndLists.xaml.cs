/*
 * Sets the syntax editor's colors and conditional highlighting, and handles the main window's list
 * boxes that open files or run commands. ApplyHighlightOptions copies option colors into the
 * static defaults and into six entries of cc020863d3834756d92376c1a901573a8. It then calls
 * RefreshAllHighlighting on the window instance held in
 * A.c21243ab785bd5b60a5d94f8aeeca6b03.c8bda23cd8307d199bffb8d5f34970358, which applies editor
 * colors first and then refreshes each highlighting kind. Five of the Refresh methods read an
 * enabled flag from one array entry and push it into the CustomClassificationTagger stored in the
 * editor document's properties. Each of them then runs the shared RefreshHighlighting sequence,
 * which ends with SetUnderline. The file-list handlers share one gate flag and go through
 * OpenSelectedAmwFile, which stops while IsAmwStillModified reports true.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.IO;
using System.Xml.Serialization;
using ClassLibrary1;
using Zenrara.TestLexer;
using ActiproSoftware.Text;

namespace Zenrara {
    /// <summary>
    /// Interaction logic for wpf_Mform.xaml
    /// </summary>
    public partial class wpf_Mform : Window {

        //*****************************Conditional highlighting*************************************

        internal void SetUnderline(A.cf72357adbae016c7acda318ce359a10c.HType HighlightingType) {
            //optional, does not refresh screen
            int ii = Convert.ToInt32(HighlightingType);
            // The enum value is used as an index into the style lookups, so a value of -1 is
            // skipped and only kinds with a real index get their underline changed.
            if (ii != -1)
            {
                // The underline flag stored for this index picks Solid or None, and the result is
                // written to the highlighting style returned for the same index.
                if (cce0b3a3856bdf9f47479d1d18a97ab7b(ii).underline)
                {
                    caa46495db96ce63c081309a4418bf6f8(ii).UnderlineKind = ActiproSoftware.Windows.Controls.Rendering.LineKind.Solid;
                }
                else
                {
                    caa46495db96ce63c081309a4418bf6f8(ii).UnderlineKind = ActiproSoftware.Windows.Controls.Rendering.LineKind.None;
                }
            }
        }

        //set background, foreground, caret
        internal void ApplyEditorColors() {
            // Both brushes come from the default color strings converted to WPF colors by
            // c5b8c1dde806db1a8098416aca2b641ac, so changing DefaultBackcolor or DefaultForecolor
            // has no effect until this runs again.
            editor.Background = new System.Windows.Media.SolidColorBrush(A.c68968e7e6ccbd7fc08f6bfdf74236adc.c5b8c1dde806db1a8098416aca2b641ac(A.cf72357adbae016c7acda318ce359a10c.DefaultBackcolor));
            editor.Foreground = new System.Windows.Media.SolidColorBrush(A.c68968e7e6ccbd7fc08f6bfdf74236adc.c5b8c1dde806db1a8098416aca2b641ac(A.cf72357adbae016c7acda318ce359a10c.DefaultForecolor));
            // Brush1 and Color1 are both black or both white, chosen from the background
            // brightness, so the caret, error text, underlines and borders stay visible against
            // any background.
            System.Windows.Media.Brush Brush1 = GetContrastBrush(A.cf72357adbae016c7acda318ce359a10c.DefaultBackcolor);
            System.Windows.Media.Color Color1 = GetContrastColor(A.cf72357adbae016c7acda318ce359a10c.DefaultBackcolor);
            // The ambient registry lookup for OtherError can throw; the error is shown in a
            // message box and execution continues, so the caret and per-style colors below are
            // still applied.
            try
            {
                ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.IHighlightingStyle OtherError= ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.AmbientHighlightingStyleRegistry.Instance[ActiproSoftware.Text.ClassificationTypes.OtherError];
                OtherError.Foreground = Color1;
            }
            catch (System.Exception E)
            { var Res = ClassLibrary1.Su.ErrorMessageBox("tltags error: " + Environment.NewLine + Environment.NewLine + E.Message +
                Environment.NewLine + Environment.NewLine + E.StackTrace);
            }

            editor.CaretBrush = Brush1;
            //set the styles colors
            foreach (A.cf72357adbae016c7acda318ce359a10c.HType Type1 in Enum.GetValues(typeof(A.cf72357adbae016c7acda318ce359a10c.HType)))
            {
                // Every HType value gets the contrast color for both its underline and its border,
                // looked up by the enum's integer value.
                ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.IHighlightingStyle Style = caa46495db96ce63c081309a4418bf6f8((int)Type1);
                Style.UnderlineColor = Color1;
                ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.IHighlightingStyle Style1 = caa46495db96ce63c081309a4418bf6f8((int)Type1);
                Style1.BorderColor = Color1;
            }
        }

        /// <summary>
        /// Converts the color string with c2b7cfec9c56e4bc42b1c237848bbd622 and uses HSL lightness
        /// (0 to 1) to pick text contrast. White at 1.0 gives Black, and navy (0,0,128) at about
        /// 0.25 gives White. Gray 128,128,128 at about 0.502 gives Black, while 127,127,127 at
        /// about 0.498 gives White, because the test is strictly greater than .5.
        /// </summary>
        private System.Windows.Media.Brush GetContrastBrush(string HexColor) {
            System.Windows.Media.Brush BrushOut = null;
            System.Drawing.Color ResultColor = A.c68968e7e6ccbd7fc08f6bfdf74236adc.c2b7cfec9c56e4bc42b1c237848bbd622(HexColor);
            //the true color (not 255s) determine needing black/white font
            bool BackColorIsBright = ResultColor.GetBrightness() > .5;
            if (BackColorIsBright)
            {
                BrushOut = System.Windows.Media.Brushes.Black;
            }
            else
            {
                BrushOut = System.Windows.Media.Brushes.White;
            }
            return BrushOut;
        }


        /// <summary>
        /// Uses the same brightness rule as GetContrastBrush but returns a Color; both branches
        /// assign, so the initial Yellow is never returned.
        /// </summary>
        private System.Windows.Media.Color GetContrastColor(string HexColor) {
            System.Windows.Media.Color ColorOut = System.Windows.Media.Colors.Yellow;
            System.Drawing.Color ResultColor = A.c68968e7e6ccbd7fc08f6bfdf74236adc.c2b7cfec9c56e4bc42b1c237848bbd622(HexColor);
            //the true color (not 255s) determine needing black/white font
            bool BackColorIsBright = ResultColor.GetBrightness() > .5;
            if (BackColorIsBright)
            {
                ColorOut = System.Windows.Media.Colors.Black;
            }
            else
            {
                ColorOut = System.Windows.Media.Colors.White;
            }

            return ColorOut;
        }

        /// <summary>
        /// Entry 0 of the shared array drives latent highlighting, matching the index that
        /// ApplyHighlightOptions fills with the Latent colors.
        /// </summary>
        internal void RefreshLatentHighlighting() {
            bool Is1 = A.cf72357adbae016c7acda318ce359a10c.cc020863d3834756d92376c1a901573a8[0].cf5f3dbebdf82feb38690d702b90524fa();
            CustomClassificationTagger Tagger = default(CustomClassificationTagger);
            // The null-conditional plus == true makes Is5 false both when the stored window has no
            // editor and when the document holds no tagger; in those cases only the style refresh
            // below runs.
            bool Is5 = A.c21243ab785bd5b60a5d94f8aeeca6b03.c8bda23cd8307d199bffb8d5f34970358.editor?.Document.Properties.TryGetValue<CustomClassificationTagger>(typeof(CustomClassificationTagger), out Tagger) == true;
            if (Is5)
            {
                // The tagger property is written only when it differs, so repeated refreshes leave
                // an unchanged flag untouched.
                if (Tagger.HighlightLatentVariables != Is1)
                {
                    Tagger.HighlightLatentVariables = Is1;
                }
            }


            RefreshHighlighting(A.cf72357adbae016c7acda318ce359a10c.HType.HIGHLIGHT_LATENT);
        }
        /// <summary>
        /// Entry 1 holds the unique-variable flag, the same index that ApplyHighlightOptions fills
        /// with the Unique colors.
        /// </summary>
        internal void RefreshUniqueHighlighting() {
            bool Is1 = A.cf72357adbae016c7acda318ce359a10c.cc020863d3834756d92376c1a901573a8[1].cf5f3dbebdf82feb38690d702b90524fa();
            CustomClassificationTagger Tagger = default(CustomClassificationTagger);
            bool Is5 = A.c21243ab785bd5b60a5d94f8aeeca6b03.c8bda23cd8307d199bffb8d5f34970358.editor?.Document.Properties.TryGetValue<CustomClassificationTagger>(typeof(CustomClassificationTagger), out Tagger) == true;
            if (Is5)
            {
                if (Tagger.HighlightUniqueVariables != Is1)
                {
                    Tagger.HighlightUniqueVariables = Is1;
                }
            }
            RefreshHighlighting(A.cf72357adbae016c7acda318ce359a10c.HType.HIGHLIGHT_UNIQUE);
        }
        /// <summary>
        /// Entry 2 holds the observed-variable flag, matching the Observed colors written by
        /// ApplyHighlightOptions.
        /// </summary>
        internal void RefreshObservedHighlighting() {
            bool Is2 = A.cf72357adbae016c7acda318ce359a10c.cc020863d3834756d92376c1a901573a8[2].cf5f3dbebdf82feb38690d702b90524fa();
            CustomClassificationTagger Tagger = default(CustomClassificationTagger);
            bool Is5 = A.c21243ab785bd5b60a5d94f8aeeca6b03.c8bda23cd8307d199bffb8d5f34970358.editor?.Document.Properties.TryGetValue<CustomClassificationTagger>(typeof(CustomClassificationTagger), out Tagger) == true;
            if (Is5)
            {
                if (Tagger.HighlightObservedVariables != Is2)
                {
                    Tagger.HighlightObservedVariables = Is2;
                }
            }
            RefreshHighlighting(A.cf72357adbae016c7acda318ce359a10c.HType.HIGHLIGHT_OBSERVED);
        }
        /// <summary>
        /// Asks the document's tagger to reclassify the whole document; this does nothing when
        /// there is no editor or no tagger.
        /// </summary>
        internal void ReclassifyEditor() {
            CustomClassificationTagger Tagger = default(CustomClassificationTagger);
            bool Is1 = A.c21243ab785bd5b60a5d94f8aeeca6b03.c8bda23cd8307d199bffb8d5f34970358.editor?.Document.Properties.TryGetValue<CustomClassificationTagger>(typeof(CustomClassificationTagger), out Tagger) == true;
            if (Is1)
            {
                Tagger.ReclassifyEntireDocument();
            }
        }
        /// <summary>
        /// Entry 4 holds the matching flag, so the index order differs from the method order:
        /// parameters use 3 and matching uses 4.
        /// </summary>
        internal void RefreshMatchingHighlighting() {
            bool Is6 = A.cf72357adbae016c7acda318ce359a10c.cc020863d3834756d92376c1a901573a8[4].cf5f3dbebdf82feb38690d702b90524fa();
            CustomClassificationTagger Tagger = default(CustomClassificationTagger);
            bool Is7 = A.c21243ab785bd5b60a5d94f8aeeca6b03.c8bda23cd8307d199bffb8d5f34970358.editor?.Document.Properties.TryGetValue<CustomClassificationTagger>(typeof(CustomClassificationTagger), out Tagger) == true;
            if (Is7)
            {
                if (Tagger.HighlightMatching != Is6)
                {
                    Tagger.HighlightMatching = Is6;
                }
            }
            RefreshHighlighting(A.cf72357adbae016c7acda318ce359a10c.HType.HIGHLIGHT_MATCHING);
        }
        /// <summary>
        /// Entry 3 holds the parameters flag, matching the Parameters colors written by
        /// ApplyHighlightOptions.
        /// </summary>
        internal void RefreshParametersHighlighting() {
            bool Is4 = A.cf72357adbae016c7acda318ce359a10c.cc020863d3834756d92376c1a901573a8[3].cf5f3dbebdf82feb38690d702b90524fa();
            CustomClassificationTagger Tagger = default(CustomClassificationTagger);
            bool Is5 = A.c21243ab785bd5b60a5d94f8aeeca6b03.c8bda23cd8307d199bffb8d5f34970358.editor?.Document.Properties.TryGetValue<CustomClassificationTagger>(typeof(CustomClassificationTagger), out Tagger) == true;
            if (Is5)
            {
                if (Tagger.HighlightParameters != Is4)
                {
                    Tagger.HighlightParameters = Is4;
                }
            }
            RefreshHighlighting(A.cf72357adbae016c7acda318ce359a10c.HType.HIGHLIGHT_PARAMETERS);
        }
        /// <summary>
        /// Comments have no tagger flag, so only the shared style refresh runs for them.
        /// </summary>
        internal void RefreshCommentsHighlighting() {
            RefreshHighlighting(A.cf72357adbae016c7acda318ce359a10c.HType.HIGHLIGHT_COMMENTS);
        }

        /// <summary>
        /// Editor, caret and per-style underline and border colors are set first, then each of the
        /// six highlighting kinds is refreshed once.
        /// </summary>
        internal void RefreshAllHighlighting() {
            ApplyEditorColors();
            RefreshLatentHighlighting();
            RefreshObservedHighlighting();
            RefreshMatchingHighlighting();
            RefreshParametersHighlighting();
            RefreshUniqueHighlighting();
            RefreshCommentsHighlighting();
        }

        /// <summary>
        /// Runs five helpers for one highlighting kind, some taking the enum and some its integer
        /// value, and then SetUnderline last so the underline kind follows the stored flag.
        /// </summary>
        internal void RefreshHighlighting(A.cf72357adbae016c7acda318ce359a10c.HType HighlightingType) {
            cf043e5bb04dd5f2683d0da817a023b71(HighlightingType);
            cb045c0ec3afdc8ea0110531687aaa889(Convert.ToInt32(HighlightingType));
            c7c041434711d0c51f4342b72dcc906b0(HighlightingType);
            cdb8da1c4b02b41db9aaa77e3e1897b0d(HighlightingType);
            c2064b6316232a201138754284394a2be(Convert.ToInt32(HighlightingType));
            SetUnderline(HighlightingType);
        }



        /// <summary>
        /// Array entries 0 to 5 map to latent, unique, observed, parameters, matching and comments,
        /// the same indices the Refresh methods read their flags from.
        /// </summary>
        internal void ApplyHighlightOptions(A.c6b12fc61ace67d2446297fe81936a368 Options) {

            A.cf72357adbae016c7acda318ce359a10c.DefaultBackcolor = Options.DefaultBackColor;
            A.cf72357adbae016c7acda318ce359a10c.DefaultForecolor = Options.DefaultForeColor;

            A.cf72357adbae016c7acda318ce359a10c tagindex;
            tagindex = A.cf72357adbae016c7acda318ce359a10c.cc020863d3834756d92376c1a901573a8[0];

            tagindex.foreColor = Options.LatentForeColor;
            tagindex.backColor = Options.LatentBackColor;

            tagindex = A.cf72357adbae016c7acda318ce359a10c.cc020863d3834756d92376c1a901573a8[1];
            tagindex.foreColor = Options.UniqueForeColor;
            tagindex.backColor = Options.UniqueBackColor;

            tagindex = A.cf72357adbae016c7acda318ce359a10c.cc020863d3834756d92376c1a901573a8[2];
            tagindex.foreColor = Options.ObservedForeColor;
            tagindex.backColor = Options.ObservedBackColor;

            tagindex = A.cf72357adbae016c7acda318ce359a10c.cc020863d3834756d92376c1a901573a8[3];

            tagindex.foreColor = Options.ParametersForeColor;
            tagindex.backColor = Options.ParametersBackColor;

            tagindex = A.cf72357adbae016c7acda318ce359a10c.cc020863d3834756d92376c1a901573a8[4];
            tagindex.foreColor = Options.MatchingForeColor;
            tagindex.backColor = Options.MatchingBackColor;

            tagindex = A.cf72357adbae016c7acda318ce359a10c.cc020863d3834756d92376c1a901573a8[5];
            tagindex.foreColor = Options.CommentsForeColor;
            tagindex.backColor = Options.CommentsBackColor;

            // The refresh goes to the window instance held in
            // A.c21243ab785bd5b60a5d94f8aeeca6b03.c8bda23cd8307d199bffb8d5f34970358 rather than to
            // this, so the colors apply to that window's editor.
            A.c21243ab785bd5b60a5d94f8aeeca6b03.c8bda23cd8307d199bffb8d5f34970358.RefreshAllHighlighting();
            
        }


        private void editor_ViewSelectionChanged(object sender, ActiproSoftware.Windows.Controls.SyntaxEditor.EditorViewSelectionEventArgs e)                                                                 {
            // Don't allow reentrancy
            if (cb87bce1ebb52ffc22c608979d1d6e211)
            {
                return;
            }

            // The flag is set before any work and cleared in finally, so an exception from
            // ReclassifyEditor cannot leave the handler permanently blocked.
            cb87bce1ebb52ffc22c608979d1d6e211 = true;
            try
            {
                // Skips only when both the old and new caret are at character 0. A move from
                // character 0 to 5 passes the test.
                if (e.PreviousCaretPosition.Character != 0 || e.CaretPosition.Character != 0)
                {
                    // The first qualifying caret move turns on matched-string highlighting and
                    // reclassifies once; later moves find the flag already true and do nothing.
                    if (A.cf72357adbae016c7acda318ce359a10c.AllowHighlightingMatchedStrings == false)
                    {
                        A.cf72357adbae016c7acda318ce359a10c.AllowHighlightingMatchedStrings = true;
                        ReclassifyEditor();
                    }
                }
            }
            finally
            {
                cb87bce1ebb52ffc22c608979d1d6e211 = false;
            }
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {

        }

        /// <summary>
        /// Returns the negation of caaa131baeb1b0f54b1204364d5faea53 and shows a message when the
        /// result is true; callers treat true as a reason to stop.
        /// </summary>
        internal bool IsAmwStillModified() {
            bool Out1 = wpf_Mform.c4d6acc577aaf226c41ff954a61f4265a.caaa131baeb1b0f54b1204364d5faea53();
            bool Out = !Out1;
            if (Out)
            {
                var qResult = Su.WinformsErrorMessageBox(ClassLibrary1.rr.xr("The amw is still modified"));
            }
            return Out;
        }

        /// <summary>
        /// Replacing the timer detaches timer2_Tick from the old instance before attaching it to
        /// the new one, so a discarded timer can no longer fire the handler. Setting null leaves no
        /// timer wired. The Synchronized attribute makes concurrent sets lock on this window
        /// instance.
        /// </summary>
        private System.Windows.Forms.Timer timer2 {
            [DebuggerNonUserCode]
            get
            {
                return c67b7ecc37951fcfd92f1192a58411d10;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            [DebuggerNonUserCode]
            set
            {
                if (c67b7ecc37951fcfd92f1192a58411d10 != null)
                {
                    c67b7ecc37951fcfd92f1192a58411d10.Tick -= timer2_Tick;
                }
                c67b7ecc37951fcfd92f1192a58411d10 = value;
                if (value != null)
                {
                    c67b7ecc37951fcfd92f1192a58411d10.Tick += timer2_Tick;
                }
            }
        }

        /// <summary>
        /// Follows the same swap pattern as timer2 for the Created, Deleted and Renamed events, so
        /// only the currently stored watcher drives the handlers.
        /// </summary>
        internal System.IO.FileSystemWatcher TheFileSystemWatcher {
            [DebuggerNonUserCode]
            get
            {
                return c923bc986b91f421e62e16b1e48d676ec;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            [DebuggerNonUserCode]
            set
            {
                if (c923bc986b91f421e62e16b1e48d676ec != null)
                {
                    c923bc986b91f421e62e16b1e48d676ec.Created -= TheFileSystemWatcher_Created;
                    c923bc986b91f421e62e16b1e48d676ec.Deleted -= TheFileSystemWatcher_Deleted;
                    c923bc986b91f421e62e16b1e48d676ec.Renamed -= TheFileSystemWatcher_Renamed;
                }
                c923bc986b91f421e62e16b1e48d676ec = value;
                if (value != null)
                {
                    c923bc986b91f421e62e16b1e48d676ec.Created += TheFileSystemWatcher_Created;
                    c923bc986b91f421e62e16b1e48d676ec.Deleted += TheFileSystemWatcher_Deleted;
                    c923bc986b91f421e62e16b1e48d676ec.Renamed += TheFileSystemWatcher_Renamed;
                }
            }
        }

        private void GroupListBase_MouseDoubleClick(object sender, MouseButtonEventArgs e) {
            try
            {
                // The command runs only when the c7d297c23a1a09a305faa29c7f14f49fc value of entry
                // 94 equals 1; any exception is passed to GEHandler instead of escaping the event.
                if (A.c21243ab785bd5b60a5d94f8aeeca6b03.c6cef7941192cdf85f106c5160c8b4955[94].c7d297c23a1a09a305faa29c7f14f49fc == 1)
                {
                    A.c4d44f231ba8d2da79660ee81bcc8a2fd.c24da415ee1a268676cc92ca4fe64485e(A.c21243ab785bd5b60a5d94f8aeeca6b03.Cmd.ManageGroups);
                }
            }

            catch (System.Exception Ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(Ex); 
            }
        }

        private void ModelListBase_MouseDoubleClick(object sender, MouseButtonEventArgs e) {
            try
            {
                // This handler is gated by entry 93 in the same way and dispatches ManageModels.
                if (A.c21243ab785bd5b60a5d94f8aeeca6b03.c6cef7941192cdf85f106c5160c8b4955[93].c7d297c23a1a09a305faa29c7f14f49fc == 1)
                {
                    A.c4d44f231ba8d2da79660ee81bcc8a2fd.c24da415ee1a268676cc92ca4fe64485e(A.c21243ab785bd5b60a5d94f8aeeca6b03.Cmd.ManageModels);
                }
            }

            catch (System.Exception Ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(Ex);
            }
        }

        private void StyleListBase_MouseDoubleClick(object sender, MouseButtonEventArgs e) {
            try
            {
                // This handler is gated by entry 87; the tab selection below sits outside that
                // check, so it runs even when the command is not dispatched.
                if (A.c21243ab785bd5b60a5d94f8aeeca6b03.c6cef7941192cdf85f106c5160c8b4955[87].c7d297c23a1a09a305faa29c7f14f49fc == 1)
                {
                    A.c4d44f231ba8d2da79660ee81bcc8a2fd.c24da415ee1a268676cc92ca4fe64485e(A.c21243ab785bd5b60a5d94f8aeeca6b03.Cmd.PropInterface);
                }

                //................Set the forground tab to the property interface................
                var Page = A.c21243ab785bd5b60a5d94f8aeeca6b03.c7657616f565b366d7843ecb22687d40f.cf8c944fa05cce7fd30b466b191a8a27f.TabPages;
                // Selects the first tab whose Name is Page1 and stops there; if no tab has that
                // name, the current tab stays selected.
                foreach (System.Windows.Forms.TabPage Page1 in Page) {
                    if( Page1.Name == "Page1")
                    {
                        A.c21243ab785bd5b60a5d94f8aeeca6b03.c7657616f565b366d7843ecb22687d40f.cf8c944fa05cce7fd30b466b191a8a27f.SelectedTab = Page1;
                        break;
                    }
                }
            }

            catch (System.Exception Ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(Ex);
            }

        }

        private void ListboxAmwFiles_KeyDown(object sender, KeyEventArgs e)
        {
            // Key presses are ignored while cd0b5fcbfff64466424f1bb4a07315e21 is false, and only
            // Enter opens the selected file.
            if (A.c21243ab785bd5b60a5d94f8aeeca6b03.cd0b5fcbfff64466424f1bb4a07315e21 == false) return;

            if (e.Key == Key.Enter)
            {
                OpenSelectedAmwFile();
            }
        }

        private void ListboxAmwFiles_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            // Uses the same gate as the KeyDown handler; every left-button release over the list
            // tries to open the current selection.
            if (A.c21243ab785bd5b60a5d94f8aeeca6b03.cd0b5fcbfff64466424f1bb4a07315e21 == false) return;
            OpenSelectedAmwFile();

        }

        private void OpenSelectedAmwFile() {
            // A still-modified file blocks opening before any selection or path work is done.
            if (IsAmwStillModified())
            {
                return;
            }
            try
            {
                int ii =ListboxAmwFiles.SelectedIndex;
                // An index of -1 means nothing is selected; returning here also keeps
                // GetSelectedFileName from reading a null SelectedItem.
                if (ii == -1)
                {
                    return;
                }
                Zenrara.A.c4d44f231ba8d2da79660ee81bcc8a2fd.cc24c6f4d0b10a256db45077acf904591(A.c21243ab785bd5b60a5d94f8aeeca6b03.Cmd.OldFile);
                string dir=ClassLibrary1.CPDViewerPath.GetValue();
                // The viewer directory goes through Append_separator before the file name is
                // concatenated, so an item shown as Sales yields the directory followed by
                // Sales.pdz.
                dir = ClassLibrary1.Su.Append_separator(dir);
                var cd3 = GetSelectedFileName();
                var xx = dir + cd3;
                var qRes = A.c8cabaf2c3538f0abc0d12e972ee557a2.c98ed97e587c035f95ca2cbafd2b5189d(xx, "After selecting, press the back-slash to revert selection", true, pd.PDSaveChangesEnum.pdPromptToSaveChanges);
                // Re-applies the index captured before opening, in case the open call changed the
                // list's selection.
                ListboxAmwFiles.SelectedIndex = ii;
            }

            catch (System.Exception Ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(Ex);
            }
        }


        /// <summary>
        /// Runs the same OldFile command and open call as OpenSelectedAmwFile but uses the given
        /// path as is, with no modified check and no list selection.
        /// </summary>
        internal void OpenAmwFile(string AMWPath) {
            A.c4d44f231ba8d2da79660ee81bcc8a2fd.cc24c6f4d0b10a256db45077acf904591(A.c21243ab785bd5b60a5d94f8aeeca6b03.Cmd.OldFile);
            var qRes = A.c8cabaf2c3538f0abc0d12e972ee557a2.c98ed97e587c035f95ca2cbafd2b5189d(AMWPath, "After selecting, press the back-slash to revert selection", true, pd.PDSaveChangesEnum.pdPromptToSaveChanges);
        }

        private string GetSelectedFileName() {
            // Appends .pdz to the item's text, so list items are expected to hold names without
            // that extension; a null SelectedItem throws NullReferenceException here.
            string SelectedFile = ListboxAmwFiles.SelectedItem.ToString() + ".pdz";
            return SelectedFile;
        }

        private void ButtonInput_Click(object sender, RoutedEventArgs e) {
            c236f177f5eedc2164dcc6e84e55012d9();
        }
    }
}
