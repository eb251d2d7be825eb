/*
 * Main WPF window of the program, showing two pieces of its behaviour. The first is word
 * autocompletion in the InteractiveText box: KeyUp finds the word being typed, filters the
 * suggestions by that prefix and inserts the rest of the first match as highlighted text.
 * PreviewKeyDown lets Up and Down cycle through the other matches, swallows Tab, and clears the
 * highlighted rest on Backspace or Left. KeyUp then accepts the completion on Tab. The three
 * autocomplete fields carry this state between keystrokes. The second piece is SubscribeToEvents,
 * which wires the window's controls to their handlers, and a set of routed-command handlers that
 * each forward one ADRAW.Cmd value to TBox1Form.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Shapes;

namespace Zenrara;

public partial class Wpf_Mform : System.Windows.Window
{

    #region autocomplete

    /// <summary>
    /// Collection of strings that match the prefix typed
    /// </summary>
    private IEnumerable<string>? matchingStrings;

    /// <summary>
    /// Index into matchingStrings of the completion now shown: reset to 0 for each new set of
    /// matches, moved by Up and Down, and set to -1 when the latest lookup found nothing.
    /// </summary>
    private int currentMatchingString;

    /// <summary>
    /// The characters inputted prior to using autocomplete.
    /// </summary>
    private string? initialChars;

    #endregion

    #region Property Values

    internal const string STRING_SYNTAXTHEMES = "SyntaxThemes";

    private System.Windows.Forms.Timer _timer2;
    private System.IO.FileSystemWatcher _TheFileSystemWatcher;
    internal int gWpfSettingsChangeCounter;

    #endregion

    internal System.Windows.Controls.Canvas TheCanvas;

    #region Constants

    internal const string INITIALVIEW_PATHDIAGRAM = "pathdiagram";
    internal const string INITIALVIEW_SYNTAX = "syntax";

    #endregion

    #region Reentrancy Flags

    /// <remarks>If the code is ever changed so a background thread calls UI thread (e.g. imagine using PostMessage to invoke TextEditor.Text = ...)
    ///  Dispatcher's CheckAccess will return false and strange behavior will ensue; turn on 'wait' cursor as a paranoid warning not to use threads.</remarks>
    private const bool UseSyntaxEditorThreading = false;

    private bool OldTimerTick_InvalidLicenseMessageShown;

    private bool OldTimerTick_Busy;

    #endregion
    #region Main Window

    /// <summary> Last saved state. State = minimized, maximized, normal; needed to maintain reasonable state in various conditions</summary>
    private System.Windows.WindowState m_old_MFormWindowState;

    /// <summary> Last saved width </summary>
    private double m_old_MFormWidth;

    /// <summary>Last saved height </summary>
    private double m_old_MFormHeight;

    /// <summary> Last saved left offset </summary>
    private double m_old_MFormLeft;

    /// <summary> Last saved top offset </summary>
    private double m_old_MFormTop;

    #endregion

    private System.Windows.Xps.Packaging.XpsDocument? theXpsDocument;

    /// <remarks>	 Sites differ about whether  Dispose is necessary</remarks>
    private System.Windows.Xps.VisualsToXpsDocument vToXpsD;

    #region Documentation

    private const string HelpPrefix = "ag-mf-";

    #endregion
    /// <summary>
    /// Win32 call that gives a reason string for blocking system shutdown for the window handle.
    /// The parameter's MarshalAs(LPWStr) overrides the Ansi CharSet, so the reason goes out as
    /// UTF-16. SetLastError lets Marshal.GetLastWin32Error report why a false result failed.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint = "ShutdownBlockReasonCreate", ExactSpelling = true, CharSet = System.Runtime.InteropServices.CharSet.Ansi, SetLastError = true)]
    public static extern bool ShutdownBlockReasonCreate(System.IntPtr hWnd, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)] string reason);
    /// <summary>
    /// Hands the native library a managed delegate as a function pointer. Under the usual interop
    /// rule, the delegate must stay referenced on the managed side for as long as native code may
    /// call it.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("UnmanagedProject", CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
    public static extern void RemarkCallbackInitialize([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.FunctionPtr)] SyleLia.ZenraraEngine.NewShowTextInDefaultViewerCallback callbackPointer);
    /// <summary>
    /// Native call taking a level and a message, with strings marshalled as Unicode; the int it
    /// returns is passed back unchanged.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("UnmanagedProject", CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
    public static extern int MakeRemark(int advanceLevel, string message);


    /// <summary>
    /// Interactive Text Key Up, implementing auto-complete.
    /// </summary>
    private void InteractiveText_KeyUp(object sender, System.Windows.Input.KeyEventArgs e)
    {
        // Left and Delete never trigger a new completion, so moving back or deleting does not
        // immediately re-insert a suggestion.
        if (e.Key == System.Windows.Input.Key.Left || e.Key == System.Windows.Input.Key.Delete)
        {
            //Skip to end of method
        }
        else
        {

            // A zero-length selection means no completion is highlighted, so a fresh lookup runs;
            // otherwise the highlighted remainder is left alone unless Tab accepts it.
            if (InteractiveText.SelectionLength == 0)
            {

                string pattern;

                // Only the text before the caret counts, so typing in the middle of a line
                // completes the word ending at the caret.
                pattern = InteractiveText.Text.Substring(0, InteractiveText.SelectionStart);

                // Start of the current word: one past the later of the last space and the last
                // newline, or 0 when neither occurs. For example, with "abc de" before the caret
                // the last space is at 3, so the word starts at 4 and initialChars becomes "de".
                int lastSpaceClosest = 0;

                if (pattern.LastIndexOf(" ") + 1 > lastSpaceClosest)
                {
                    lastSpaceClosest = pattern.LastIndexOf(" ") + 1;
                }

                if (pattern.LastIndexOf("\n") + 1 > lastSpaceClosest)
                {
                    lastSpaceClosest = pattern.LastIndexOf("\n") + 1;
                }

                // Example: with "abc de" before the caret, lastSpaceClosest is 4 and initialChars
                // becomes "de". The value is kept in the field so the arrow handlers can cut the
                // same prefix from other matches later.
                this.initialChars = pattern.Substring(lastSpaceClosest);

                // Only start autocompletion when something has been typed since the last space or newline
                if (this.initialChars.Length != 0)
                {

                    // The Where query is lazy and its lambda reads this.initialChars when it is
                    // enumerated, not when it is built. Count and each ElementAtOrDefault call
                    // re-run the filter against the field's value at that moment.
                    this.matchingStrings = this.suggestions.Where(s => s.StartsWith(this.initialChars));
                    var numberOfMatches = this.matchingStrings.Count();

                    // We have found one or more matches for our string
                    if (numberOfMatches > 0)
                    {
                        // Start at the first match
                        this.currentMatchingString = 0;

                        // Only the part beyond the typed prefix is inserted: with "de" typed and
                        // "delta" as the first match, "lta" goes in after the caret. The inserted
                        // text stays highlighted, which is what lets the Tab branch and the
                        // Backspace/Left handlers treat it as a pending completion.
                        InteractiveText.SelectedText = this.matchingStrings.ElementAtOrDefault(this.currentMatchingString)!
                            .Substring(this.initialChars.Length);
                    }
                    // We have no matches but there must have been an earlier match, so clear this
                    else
                    {
                        // matchingStrings now holds an empty query, so later Up and Down presses
                        // find no matches and change nothing.
                        this.currentMatchingString = -1;
                    }
                }
            }
            else
            {
                // Tab reaches here with a completion still highlighted, because PreviewKeyDown
                // marked only the key-down as handled and did not stop this KeyUp.
                if (e.Key == System.Windows.Input.Key.Tab)
                {
                    // Moves the selection start past the highlighted completion, accepting it in
                    // place.
                    this.InteractiveText.SelectionStart += this.InteractiveText.SelectionLength;
                    // Only when the accepted word ends the whole text is a space appended and
                    // stepped over, ready for the next word; in mid-text nothing is added.
                    if (InteractiveText.SelectionStart == InteractiveText.Text.Length)
                    {
                        this.InteractiveText.SelectedText = " ";
                        this.InteractiveText.SelectionStart += 1;
                    }
                }
            }

        }
    }

    /// <summary>
    ///     Previews the key down event for the text box and cycles through the list.
    /// </summary>
    private void InteractiveText_PreviewKeyDown(object sender, System.Windows.Input.KeyEventArgs e)
    {

        // Suppress Tab, otherwise InteractiveText TAB key will default tab to next UIElement;
        // would be far better to suppress tab only when we knew _not_ at end of an item.
        if (e.Key == System.Windows.Input.Key.Tab)
        {
            // Marking Tab as handled keeps it from moving focus to the next element and from
            // inserting a tab character. This happens for every Tab, even when no completion is
            // pending.
            e.Handled = true;
        }
        else
        {
            // Down Arrow means move down the list of suggestions, and Up Arrow means move up, but not at start of line
            if (e.Key == System.Windows.Input.Key.Down)
            {
                // At the start of a line Down keeps no cycling effect, but it is still marked
                // handled below, so the caret does not move either.
                if (AtStartOfLine())
                {
                    //Skip to end of method
                }
                else
                {
                    // numberOfMatches is a nullable int: it is null before any lookup, and null >
                    // 0 is false, so nothing happens until KeyUp has built a query.
                    var numberOfMatches = this.matchingStrings?.Count();
                    if (numberOfMatches > 0)
                    {
                        // Stops at the last match rather than wrapping. The new remainder replaces
                        // the highlighted old one, for example "lta" for "delta" becomes "pth" for
                        // "depth" when initialChars is "de".
                        if (this.currentMatchingString < numberOfMatches - 1)
                        {
                            this.currentMatchingString++;
                            InteractiveText.SelectedText = this.matchingStrings.ElementAtOrDefault(this.currentMatchingString)!
                                .Substring(this.initialChars!.Length);
                        }
                    }
                }
                // Down is swallowed in every case, so it never moves the caret to the next line of
                // the text box.
                e.Handled = true;
            }
            else if (e.Key == System.Windows.Input.Key.Up)
            {
                // Mirrors the Down branch: nothing cycles at the start of a line, but the key is
                // still swallowed.
                if (AtStartOfLine())
                {
                    //Skip to end of method
                }
                else
                {
                    var numberOfMatches = this.matchingStrings?.Count();
                    if (numberOfMatches > 0)
                    {
                        // Stops at the first match. When currentMatchingString is -1 the match
                        // count is also zero, so this guard is not reached.
                        if (this.currentMatchingString > 0)
                        {
                            this.currentMatchingString--;
                            InteractiveText.SelectedText = this.matchingStrings.ElementAtOrDefault(this.currentMatchingString)!
                                .Substring(this.initialChars!.Length);
                        }
                    }
                }
                // Up is swallowed in every case, so it never moves the caret to the previous line.
                e.Handled = true;
            }


            // This check runs independently of the Up/Down chain above, but only for keys other
            // than Tab. The key is not marked handled, so its normal action still follows.
            if (e.Key == System.Windows.Input.Key.Back)
            {
                // Removing the highlighted remainder leaves only what the user typed. Backspace is
                // not in KeyUp's skip list, so once the key is released the completion is looked
                // up again for the resulting prefix.
                if (InteractiveText.SelectedText != "")
                {
                    // Hack that exploits (but does not depend on) highlight 
                    // mode of end of possible auto complete to delete auto complete rest of line.
                    InteractiveText.SelectedText = "";
                }
            }
            else if (e.Key == System.Windows.Input.Key.Left)
            {
                // Left also drops the highlighted remainder. Unlike Backspace, KeyUp skips Left,
                // so no new suggestion is inserted afterwards.
                if (InteractiveText.SelectedText != "")
                {
                    // Hack that exploits (but does not depend on) highlight 
                    // mode of end of possible auto complete to delete auto complete rest of line.
                    InteractiveText.SelectedText = "";
                }
            }
        }
    }


    /// <summary>
    /// Returns true only when nothing is selected and the caret sits at the first character index
    /// of its own line. For example, if the second line begins at index 10 and the caret is at 10,
    /// the result is true. With a completion highlighted the selection is non-empty, so the result
    /// is false and the arrows cycle matches.
    /// </summary>
    private bool AtStartOfLine()
    {
        if (InteractiveText.SelectionLength == 0)
        {
            if (InteractiveText.GetCharacterIndexFromLineIndex(InteractiveText.GetLineIndexFromCharacterIndex(InteractiveText.SelectionStart)) == InteractiveText.SelectionStart)
            {
                return true;
            }
        }
        return false;
    }

    /// <summary>
    ///     Subscribes to the events.
    /// </summary>
    private void SubscribeToEvents()
    {
        // The guard makes repeated calls harmless; without it each call would attach every handler
        // again and each event would run its handler once per call.
        if (this.EventsSubscribed) return;

        // The flag is set before any handler is attached, so a second call made during wiring
        // returns at once.
        this.EventsSubscribed = true;

        this.InteractiveText.KeyUp += this.InteractiveText_KeyUp;
        this.InteractiveText.PreviewKeyDown += this.InteractiveText_PreviewKeyDown;

        // Selection changes in the editor view are routed to this window's handler.
        this.editor.ViewSelectionChanged += this.Editor_ViewSelectionChanged;

        this.GroupListBase.MouseDoubleClick += this.GroupListBase_MouseDoubleClick;
        this.ModelListBase.MouseDoubleClick += this.ModelListBase_MouseDoubleClick;
        this.StyleListBase.MouseDoubleClick += this.StyleListBase_MouseDoubleClick;

        this.ListboxAmwFiles.KeyDown += this.ListboxAmwFiles_KeyDown;
        this.ListboxAmwFiles.MouseLeftButtonUp += this.ListboxAmwFiles_MouseLeftButtonUp;

        this.ButtonInput.Click += this.ButtonInput_Click;
        this.ButtonOutput.Click += this.ButtonOutput_Click;

        // Drag-and-drop onto the drawing canvas is handled at two levels: directly on Canvas1, and
        // in the tunnelling preview phase on InnerGrid.
        this.Canvas1.DragOver += this.Canvas1_DragOver;
        this.Canvas1.Drop += this.Canvas1_Drop;

        this.InnerGrid.PreviewDragOver += this.InnerGrid_PreviewDragOver;
        this.InnerGrid.PreviewDrop += this.InnerGrid_PreviewDrop;

        // Down, move and up together drive pointer interaction on the canvas.
        this.Canvas1.MouseDown += this.Canvas1_MouseDown;
        this.Canvas1.MouseMove += this.Canvas1_MouseMove;
        this.Canvas1.MouseUp += this.Canvas1_MouseUp;

        this.buttonDiagnostics.Click += this.ButtonDiagnostics_Click;

        // Fires before MouseMoveEvent
        this.MyScrollViewer.PreviewMouseMove += this.MyScrollViewer_PreviewMouseMove;
        // Scroll position changes of the scroll viewer are reported to the window.
        this.MyScrollViewer.ScrollChanged += this.MyScrollViewer_ScrollChanged;
        // The preview (tunnelling) wheel event reaches the canvas handler before the scroll viewer
        // can consume the wheel for scrolling.
        this.Canvas1.PreviewMouseWheel += this.Canvas1_PreviewMouseWheel;

        this.Canvas1.ContextMenuOpening += this.Canvas1_ContextMenuOpening;

        this.Activated += this.Wpf_Mform_Activated;

        this.Closing += this.Wpf_Mform_Closing;

        this.Loaded += this.Wpf_Mform_Loaded;

        this.buttonSpare.Click += this.ButtonSpare_Click;
        this.MenuPlugins.Click += this.MenuPlugins_Click;
        this.MenuFile.Click += this.MenuFile_Click;

        // Preview phase, so this runs before the canvas's MouseDown handler attached above.
        this.Canvas1.PreviewMouseLeftButtonDown += this.Canvas1_PreviewMouseLeftButtonDown;
        this.KeyDown += this.Wpf_Mform_KeyDown;

        // Each status-bar context menu item is wired to its own handler.
        this.ContextMenuStatusCreateNewEstimand.Click += this.ContextMenuStatusCreateNewEstimand_Click;
        this.ContextMenuStatusDisplayFullPath.Click += this.ContextMenuStatusDisplayFullPath_Click;
        this.ContextMenuStatusEditThis.Click += this.ContextMenuStatusEdit_Click;
        this.ContextMenuStatusEditSomeEstimand.Click += this.ContextMenuStatusEditSomeEstimand_Click;
        this.ContextMenuStatusDoNotUse.Click += this.ContextMenuStatusDoNotUse_Click;
        this.ContextMenuStatusSelectEstimand.Click += this.ContextMenuStatusSelectEstimand_Click;
        this.StatusBarItem1.KeyUp += this.StatusBarItem1_KeyUp;
        this.StatusBarItem1.MouseLeftButtonDown += StatusBarItem1_MouseLeftButtonDown;

        this.TabControlView.SelectionChanged += this.TabControlView_SelectionChanged;

        this.Closed += this.Wpf_Mform_Closed;

        // The same pair of focus handlers is shared by all five list boxes, so any change to focus
        // behaviour there affects every list.
        this.GroupListBase.GotKeyboardFocus += this.ModelListBase_GotKeyboardFocus;
        this.ModelListBase.GotKeyboardFocus += this.ModelListBase_GotKeyboardFocus;
        this.StyleListBase.GotKeyboardFocus += this.ModelListBase_GotKeyboardFocus;
        this.wpfListBoxRemark.GotKeyboardFocus += this.ModelListBase_GotKeyboardFocus;
        this.ListboxAmwFiles.GotKeyboardFocus += this.ModelListBase_GotKeyboardFocus;

        this.GroupListBase.LostKeyboardFocus += this.ModelListBase_LostKeyboardFocus;
        this.ModelListBase.LostKeyboardFocus += this.ModelListBase_LostKeyboardFocus;
        this.StyleListBase.LostKeyboardFocus += this.ModelListBase_LostKeyboardFocus;
        this.wpfListBoxRemark.LostKeyboardFocus += this.ModelListBase_LostKeyboardFocus;
        this.ListboxAmwFiles.LostKeyboardFocus += this.ModelListBase_LostKeyboardFocus;

        // The tab control has its own pair of focus handlers, separate from the list boxes.
        this.TabControlView.GotKeyboardFocus += this.TabControlView_GotKeyboardFocus;
        this.TabControlView.LostKeyboardFocus += this.TabControlView_LostKeyboardFocus;

        // The syntax tab reacts both to mouse release and to getting focus.
        this.TabSyntax.MouseUp += TabSyntax_MouseUp;
        this.TabSyntax.GotFocus += TabSyntax_GotFocus;
    }

    /// <summary>
    /// Shared path for the command handlers below: each passes one ADRAW.Cmd value to
    /// TBox1Form.Push_rel_button, which carries out the action.
    /// </summary>
    private void DoNumberedButton(ADRAW.Cmd buttonNumber)
    {
        TBox1Form.Push_rel_button(buttonNumber);
    }

    /// <summary>
    /// Each CmdNNN handler below runs when its routed command executes and sends the matching
    /// ADRAW.Cmd value; the handler name and the enum name do not always agree.
    /// </summary>
    private void Cmd002_Unobserved(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Unobserved);
    }


    /// <summary>
    /// Sends ADRAW.Cmd.Path, not a command named Arrow.
    /// </summary>
    private void Cmd003_Arrow(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Path);
    }

    private void Cmd004_Covar(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Covar);
    }

    private void Cmd005_Erase(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Erase_c);
    }

    private void Cmd006_Title(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Title);
    }

    /// <summary>
    /// Sends ADRAW.Cmd.CalculateEstimates.
    /// </summary>
    private void Cmd007_Zenrara(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.CalculateEstimates);
    }

    private void Cmd008_Zoom(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Zoom);
    }

    private void Cmd009_Move(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Move);
    }

    private void Cmd010_Copy(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Copy);
    }

    private void Cmd014_Select(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Select_c);
    }

    private void Cmd020_SpaceH(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.SpaceH);
    }

    private void Cmd021_SpaceV(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.SpaceV);
    }

    private void Cmd022_Toggle(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Toggle);
    }

    private void Cmd023_MoveP(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.MoveP);
    }

    private void Cmd024_CShape(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Shape);
    }

    /// <summary>
    /// Sends ADRAW.Cmd.Magnifier.
    /// </summary>
    private void Cmd025_Loupe(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Magnifier);
    }

    private void Cmd030_Scroll(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Scroll);
    }

    private void Cmd031_ZoomIn(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.ZoomIn);
    }

    private void Cmd032_ZoomOut(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.ZoomOut);
    }

    private void Cmd033_ZoomPage(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.ZoomPage);
    }

    private void Cmd037_PageFit(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.PageFit);
    }

    private void Cmd038_NewFile(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.NewFile);
    }

    private void Cmd039_OldFile(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.OldFile);
    }

    private void Cmd040_SaveFile(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.SaveFile);
    }

    private void Cmd041_SaveFileAs(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.SaveFileAs);
    }

    /// <summary>
    /// Sends ADRAW.Cmd.ViewOutput.
    /// </summary>
    private void Cmd042_ViewOut(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.ViewOutput);
    }

    private void Cmd043_DataFile(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.DataFile);
    }

    private void Cmd044_Print(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Print);
    }

    private void Cmd045_PSetup(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.PSetup);
    }

    /// <summary>
    /// Exit does not go through DoNumberedButton: it closes the window held in ADRAW.mf_wpf
    /// directly, so any Closing and Closed handlers on that window run as usual.
    /// </summary>
    private void Cmd046_Exit(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        ADRAW.mf_wpf.Close();
    }

    private void Cmd051_Undo(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Undo);
    }

    private void Cmd052_Redo(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Redo);
    }

    /// <summary>
    /// Sends ADRAW.Cmd.Clipboard.
    /// </summary>
    private void Cmd053_ClipB(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Clipboard);
    }

    private void Cmd054_Square(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Square);
    }

    private void Cmd055_Golden(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Golden);
    }

    private void Cmd056_Arrange(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Arrange);
    }

    private void Cmd057_Help(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Help);
    }

    private void Cmd058_About(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.About);
    }

    private void Cmd059_WhatIs(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.WhatIs);
    }

    private void Cmd060_FullScreen(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.FullScreen);
    }

    private void Cmd066_Pretty(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Pretty);
    }

    private void Cmd067_SelectA(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.SelectAll);
    }

    private void Cmd068_Deselect(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.DeselectAll);
    }

    private void Cmd070_Backup(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Backup);
    }

    private void Cmd071_Lab(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Lab);
    }

    private void Cmd072_Outline(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Outline);
    }

    /// <summary>
    /// Sends ADRAW.Cmd.PreserveSymmetries.
    /// </summary>
    private void Cmd074_Smart(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.PreserveSymmetries);
    }

    private void Cmd075_Rotate(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Rotate);
    }

    private void Cmd076_Reflect(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Reflect);
    }

    private void Cmd077_Indicator(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Indicator);
    }

    private void Cmd078_Unique(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Unique);
    }

    private void Cmd079_Df(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Df);
    }

    private void Cmd080_Link(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Link);
    }

    private void Cmd083_Refresh(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.Refresh);
    }

    private void Cmd085_PropObject(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.PropObject);
    }

    private void Cmd086_PropDrag(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.PropDrag);
    }

    private void Cmd087_PropInterface(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.PropInterface);
    }

    private void Cmd088_PropAnalysis(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.PropAnalysis);
    }

    private void Cmd089_ListModelVariables(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
    {
        DoNumberedButton(ADRAW.Cmd.ListModelVariables);
    }

}
