/*
 * Drives the state of the toolbar and menu command buttons. Push_rel_button is the entry point. It
 * checks the per-command flags in CButtons, runs an external hook and guards against re-entry. It
 * then calls Push_button, which sets the button In and may pop other buttons, and Release_button,
 * which moves it to On or Out and runs the command. ADRAW.LastButton records the command currently
 * held. DisableAllButtonsAndMenus saves and restores enabled states in nested pairs. Button_setup
 * must run first, because the other methods index the arrays it allocates.
 */
using System;
using System.Windows.Controls;
using ClassLibrary1;
using PDElementType = Zenrara.Pd.PDElementType;
using static Zenrara.Wpf_Mform;

namespace Zenrara
{
    internal static class TBox1Form
    {
        /// <summary>
        /// Enabled flags saved by the outermost disabling call, indexed 1..128 like zbutton. A new
        /// array is made on each outermost save and read back on the matching restore.
        /// </summary>
        private static bool[] KeepEnabled;
        /// <summary>
        /// Set while a Push_rel_button call runs its command, so a nested press made from inside
        /// that command returns without acting.
        /// </summary>
        private static bool push_rel_button_Busy = false;
        /// <summary>
        /// Nesting depth: the number of DisableAllButtonsAndMenus(true) calls not yet matched by a
        /// restore call. Only the step from 0 to 1 and the step back to 0 change the UI.
        /// </summary>
        private static int DisableAllButtonsAndMenus_NumberOfSaves;
        /// <summary>
        /// Cursors captured at the outermost disable and put back when the depth returns to zero.
        /// </summary>
        private static System.Windows.Input.Cursor DisableAllButtonsAndMenus_OldMousePointer;
        private static System.Windows.Input.Cursor DisableAllButtonsAndMenus_OldCanvas1MousePointer;

        /// <summary>
        /// Releases whatever command ADRAW.LastButton holds and resets the cursor. The properties,
        /// list, manage and magnifier commands are only cleared. Any other command is first passed
        /// to Module1d.Button_out. For example, LastButton = Path calls Button_out(Path) and then
        /// sets NullCommand, while LastButton = Magnifier only sets NullCommand.
        /// </summary>
        public static void Pop_Lastbutton()
        {

            if (ADRAW.LastButton != ADRAW.Cmd.NullCommand)
            {
                switch (ADRAW.LastButton)
                {
                    case ADRAW.Cmd.PropObject:
                    case ADRAW.Cmd.PropDrag:                        
                    case ADRAW.Cmd.Matrix:
                        ADRAW.LastButton = ADRAW.Cmd.NullCommand;                        
                        break;
                    case ADRAW.Cmd.Df:
                    case ADRAW.Cmd.ListModelVariables:
                    case ADRAW.Cmd.ListDataVariables:
                    case ADRAW.Cmd.ListParameters:
                        ADRAW.LastButton = ADRAW.Cmd.NullCommand;                        
                        break;
                    case ADRAW.Cmd.PropInterface:
                    case ADRAW.Cmd.PropAnalysis:
                        ADRAW.LastButton = ADRAW.Cmd.NullCommand;                        
                        break;
                    case ADRAW.Cmd.ManageModels:
                    case ADRAW.Cmd.ManageGroups:
                        ADRAW.LastButton = ADRAW.Cmd.NullCommand;                        
                        break;
                    case ADRAW.Cmd.Magnifier:
                        ADRAW.LastButton = ADRAW.Cmd.NullCommand;
                        break;
                    default:
                        Module1d.Button_out(ADRAW.LastButton);
                        ADRAW.LastButton = ADRAW.Cmd.NullCommand;                        
                        break;
                }
            }
            // This runs even when nothing was held, so the cursor always returns to
            // ADRAW.curse_orig.
            Module1e.Newcursor(ADRAW.curse_orig);           
        }


        /// <summary>
        /// Lists the commands that may be pressed without hiding the object properties form.
        /// PopAllOtherButtons checks this before it hides that form. Any command not listed returns
        /// false.
        /// </summary>
        public static bool ObjectPropertiesFormCompatible(ADRAW.Cmd AButton)
        {
            bool returnValue;
            switch (AButton)
            {
                case ADRAW.Cmd.CalculateEstimates:
                case ADRAW.Cmd.Undo: 
                case ADRAW.Cmd.Redo:
                case ADRAW.Cmd.Df:
                case ADRAW.Cmd.PropInterface:
                case ADRAW.Cmd.PropAnalysis:                    
                case ADRAW.Cmd.ListModelVariables:
                case ADRAW.Cmd.ListDataVariables:
                case ADRAW.Cmd.ListParameters:
                case ADRAW.Cmd.ManageModels:
                case ADRAW.Cmd.ManageGroups:
                    returnValue = true;
                    break;
                default:
                    returnValue = false;
                    break;
            }
            return returnValue;
        }
        /// <summary>
        /// Releases the previously held command and hides the windows tied to other checked toggle
        /// buttons, then records NewButton as ADRAW.LastButton. Pressing the same command again
        /// skips Pop_Lastbutton, so its own button is not popped out. Pop_Lastbutton clears
        /// LastButton, which is why the final assignment is needed to hold the new command.
        /// </summary>
        public static void PopAllOtherButtons(ADRAW.Cmd NewButton)
        {
            ///NewButton is the button that is not popped

            if (NewButton != ADRAW.LastButton)
            {
                Pop_Lastbutton();
            }
                 
            // Each form is hidden only when its toggle is checked and it is not the command being
            // pressed, as ShouldPopOtherButton decides.
            if (ShouldPopOtherButton(NewButton, ADRAW.Cmd.ManageModels))
            { ADRAW.ManageModelsForm.MakeInvisible(); }
            if (ShouldPopOtherButton(NewButton, ADRAW.Cmd.ManageGroups))
            { ADRAW.ManageGroupsForm.MakeInvisible(); }

            // The object properties form stays open for commands such as Undo, Redo or the list
            // commands, as ObjectPropertiesFormCompatible lists.
            if (ObjectPropertiesFormCompatible(NewButton) == false)
            {
                if (ShouldPopOtherButton(NewButton, ADRAW.Cmd.PropObject))
                { ADRAW.ObjectPropertiesForm.MakeInvisible(); }
            }
            // An open data view editor is saved, closed and dropped on every press, so its next
            // use must create a new one.
            if (!CLocalDataViewEditor.TheDataViewEditorFormNeedsCreating())
            {
                CLocalDataViewEditor.theDataViewEditorForm.SaveDataView();
                CLocalDataViewEditor.theDataViewEditorForm.Close();
                CLocalDataViewEditor.theDataViewEditorForm = null;
            }
            // Only Scroll, PropObject and Matrix hide the drag properties form. Other commands
            // leave it as it is.
            switch (NewButton)
            {
                case ADRAW.Cmd.Scroll:
                case ADRAW.Cmd.PropObject:                
                case ADRAW.Cmd.Matrix:
                    if (ShouldPopOtherButton(NewButton, ADRAW.Cmd.PropDrag))
                    {
                        ADRAW.DragPropertiesForm.MakeInvisible();
                    }
                    break;
                default:

                    break;
            }//end switch

            ADRAW.LastButton = NewButton;
        }
        /// <summary>
        /// Returns true only when ButtonCode_C differs from NewButton and its toggle button exists
        /// with IsChecked true. A null IsChecked, a missing button, or any exception while looking
        /// the button up gives false.
        /// </summary>
        public static bool ShouldPopOtherButton(ADRAW.Cmd NewButton, ADRAW.Cmd ButtonCode_C)
        { 
            bool ShouldPopOtherButton= false; 
            
            try
            {
                ShouldPopOtherButton = false;
                if (NewButton!= ButtonCode_C)
                {                    
                    System.Windows.Controls.Primitives.ToggleButton Button_C = ButtonMapper.GetToggleButtonFromCmd(ButtonCode_C);
                    if (Button_C != null)
                    {
                        if (Button_C.IsChecked == true)
                        {
                            ShouldPopOtherButton = true;
                        }                        
                    }
                }

            }
            catch (Exception)
            {
                
            }
            return ShouldPopOtherButton;
        }

        /// <summary>
        /// Presses AButton through the full Push_rel_button path only when it is Out, so a button
        /// already In or On is left alone. The press still goes through the permission checks and
        /// can be refused.
        /// </summary>
        public static void GuaranteeButtonIn(ADRAW.Cmd AButton)
        {
            if (ADRAW.zbutton[(int)AButton].State == ADRAW.Buttonstate.Out)
            {
                Push_rel_button(AButton);
            }
        }
        /// <summary>
        /// Presses AButton again only when its state is In or On; an Out button is left alone. As
        /// with GuaranteeButtonIn, the permission checks can refuse the press.
        /// </summary>
        public static void GuaranteeButtonOut(ADRAW.Cmd AButton)
        {
            if (ADRAW.zbutton[(int)AButton].State != ADRAW.Buttonstate.Out)
            {
                Push_rel_button(AButton);
            }
        }
        /// <summary>
        /// Finds a command's menu path for use in error messages, searching each top-level menu in
        /// turn. Underscores (access-key markers) and ellipses are removed, so headers "_File" and
        /// "Save _As..." would give "File &gt; Save As". Returns an empty string when no menu item
        /// carries the command or when any exception occurs.
        /// </summary>
        static string GetMenuHeaders(ADRAW.Cmd aCommand)
        {
            string theResult = "";
            try
            {
                foreach (MenuItem menuItem in ADRAW.mf_wpf.TheMainMenu.Items)
                {
                    // Each top-level search starts from an empty path, so the first header gets no
                    // leading separator.
                    theResult = "";
                    if (GetMenuHeaders0(menuItem, ref theResult, aCommand))
                    {
                        return theResult.Replace("_", "").Replace("...", "");
                    }
                }
            }
            catch (Exception)
            {

            }
            return "";
        }
        /// <summary>
        /// Depth-first search for the item whose Tag, as a string, equals the command's integer
        /// value. The path so far arrives in headers, and this item's header is appended after "
        /// &gt; " unless that path is empty. On a match, headers receives the full path and true is
        /// returned; otherwise headers is left unchanged.
        /// </summary>
        static bool GetMenuHeaders0(MenuItem aMenuItem, ref string headers, ADRAW.Cmd aCommand)
        {
            string newHeaders = headers;
            if (!string.IsNullOrEmpty(newHeaders))
            {
                newHeaders += " > ";
            }
            newHeaders += aMenuItem.Header == null ? null : Convert.ToString(aMenuItem.Header);
            if ((aMenuItem.Tag == null ? null : Convert.ToString(aMenuItem.Tag)) == ((int)aCommand).ToString())
            {
                headers = newHeaders;
                return true;
            }
            // A child that fails does not change newHeaders, because only a match assigns it, so
            // each sibling is searched with this item's path as its prefix. Children that are not
            // MenuItem, such as separators, are skipped.
            foreach (var child in aMenuItem.Items)
            {
                MenuItem childMenuItem = child as MenuItem;
                if (childMenuItem != null)
                {
                    if (GetMenuHeaders0(childMenuItem, ref newHeaders, aCommand))
                    {
                        headers = newHeaders;
                        return true;
                    }
                }
            }
            return false;
        }


        /// <summary>
        /// Checks the pressed command against three CButtons flags, in this order: allowed in path
        /// diagram view, allowed in syntax view, allowed while the syntax has errors. The first
        /// failing check shows an error naming the command's menu path and returns false. A command
        /// with no InitButton entry keeps every flag false and is refused by whichever check
        /// applies.
        /// </summary>
        public static bool CanProceedWithThisAction(ADRAW.Cmd aCommand)
        {
            if (ADRAW.mf_wpf.IsPathDiagramView())
            {
                if (!TBox1Form.CButtons.BmAllowViewPD((int)aCommand))
                {
                    Su.ErrorMsgBox(Rr.XrMacro("11608_The action %1 cannot be performed in PathDiagram View.", GetMenuHeaders(aCommand)));
                    return false;
                }
            }
            if (ADRAW.mf_wpf.IsSyntaxView())
            {
                if (!TBox1Form.CButtons.BmAllowViewSyntax((int)aCommand))
                {
                    Su.ErrorMsgBox(Rr.XrMacro("11609_The action %1 cannot be performed in Syntax View.", GetMenuHeaders(aCommand)));
                    return false;
                }
            }
            // The syntax is rechecked on every press, whichever view is active.
            if (!CParsedSyntax.RecheckIsSyntaxOK())
            {
                if (!TBox1Form.CButtons.BmAllowSyntaxErrors((int)aCommand))
                {
                    Su.ErrorMsgBox(Rr.XrMacro("11610_The action %1 cannot be performed at this time because there are syntax errors. Please fix the syntax errors before proceeding."
                        , GetMenuHeaders(aCommand)));
                    return false;
                }
            }
            return true;
        }
        /// <summary>
        /// Main entry point for a toolbar or menu press. The order is: permission check, external
        /// hook, Stop shortcut, re-entry guard, then push and release. The finally block clears
        /// the guard only when this call set it.
        /// </summary>
        public static void Push_rel_button(ADRAW.Cmd NewButton)
        {
            // This runs before the busy guard is touched, so a refused press leaves the guard as
            // it was.
            if (!CanProceedWithThisAction(NewButton))
            {
                return;
            }
            // True only in the call that set push_rel_button_Busy. Calls that return before that
            // point, and nested calls turned away by the guard, therefore leave the flag alone in
            // the finally block.
            bool ownsBusyGuard = false;

            try
            {
                try
                {
                    bool empty1 = false;
                    // The hook can set empty1 to true. The press is then undone: the button goes
                    // Out, other buttons are popped, LastButton is cleared and the command is not
                    // executed.
                    Pd.RaiseButtonPressed((int)NewButton, ref empty1);
                    if (empty1)
                    {
                        Module1d.Button_out(NewButton);
                        PopAllOtherButtons(NewButton);
                        ADRAW.LastButton = ADRAW.Cmd.NullCommand;
                        return;
                    }
                    // Stop is handled before the busy check, so while ADRAW.gAE is set it still
                    // reaches Interrupt even when an earlier press holds the guard.
                    if (NewButton == ADRAW.Cmd.Stop_c &&
                        ADRAW.gAE != null)
                    {
                        ADRAW.gAE.Interrupt();
                        Push_button(NewButton);
                        Release_button(NewButton);
                        return;
                    }
                    if (push_rel_button_Busy)
                    {
                        return;
                    }
                    push_rel_button_Busy = true;
                    ownsBusyGuard = true;
                    // Updates the current help topic only when the command differs from the last
                    // one shown.
                    if ((int)NewButton != ADRAW.old_button_number)
                    {
                        Show_short_explanation(Convert.ToInt32(NewButton));
                    }
                    // For an estimation run, every button and menu is disabled with its state
                    // saved, and only Stop is left enabled so the run can be interrupted.
                    if (NewButton == ADRAW.Cmd.CalculateEstimates)
                    {
                        Module1e.Newcursor(ADRAW.curse_orig);
                        DisableAllButtonsAndMenus(true, false);
                        MODULE2.Enable_button(ADRAW.Cmd.Stop_c, true);
                    }
                    Push_button(NewButton);
                    Release_button(NewButton);
                    bool estimationButtonEnabled = false;
                    if (NewButton == ADRAW.Cmd.CalculateEstimates)
                    {
                        // Slot 42's Enabled is read before the restore below overwrites it from
                        // KeepEnabled. That value then decides whether ViewOutput is enabled.
                        estimationButtonEnabled = ADRAW.zbutton[42].Enabled;
                        DisableAllButtonsAndMenus(false, false);
                        MODULE2.Enable_button(ADRAW.Cmd.Stop_c, false);
                        MODULE2.Enable_button(ADRAW.Cmd.ViewOutput, estimationButtonEnabled);
                    }
                }
                catch (Exception ex)
                {
                    // Any exception from the hook or the command goes to GEHandler instead of
                    // leaving the method.
                    GEHandlerModule.GEHandler(ex);
                }
            }
            finally
            {
                // This runs on every exit path, including the early returns above.
                if (NewButton == ADRAW.Cmd.WhatIs)
                {
                    FocusOnMf();
                }
                if (ownsBusyGuard)
                {
                    push_rel_button_Busy = false;
                }
            }
        }

        /// <summary>
        /// Brings the main form forward; any exception from Activate is ignored.
        /// </summary>
        public static void FocusOnMf()
        {
            try
            {
                ADRAW.mf.Activate();
            }
            catch
            {
            }
        }

        /// <summary>
        /// Disables or restores all 128 command buttons, the file history items, StackPanelIO and
        /// user interaction, with nesting. Calls must be paired: each SaveState=true raises a depth
        /// counter and each SaveState=false lowers it. Only the first save captures state, and only
        /// the restore that brings the depth back to zero puts it back. For example, save, save,
        /// restore, restore leaves the UI disabled until the fourth call. A restore at depth zero
        /// does nothing.
        /// </summary>
        public static void DisableAllButtonsAndMenus(bool SaveState, bool showHandCursorOnCanvas)
        {
            int i;
            if (!SaveState)
            {
                if (DisableAllButtonsAndMenus_NumberOfSaves == 0)
                    return;
                DisableAllButtonsAndMenus_NumberOfSaves--;
                if (DisableAllButtonsAndMenus_NumberOfSaves > 0)
                    return;


                ADRAW.mf_wpf.Cursor = DisableAllButtonsAndMenus_OldMousePointer;
                ADRAW.mf_wpf.Canvas1.Cursor = DisableAllButtonsAndMenus_OldCanvas1MousePointer;

                ADRAW.UserInteractionDisabled = false;
                ADRAW.mf_wpf.StackPanelIO.IsEnabled = true;

                //restore the state of the buttons
                var loopTo = 128;
                // Any change made to zbutton[i].Enabled while the buttons were disabled is
                // overwritten here by the saved flag.
                for (i = 1; i <= loopTo; i++)
                    ADRAW.zbutton[i].Enabled = KeepEnabled[i];

                // These calls run after the loop, so whatever they set overrides the flags just
                // restored.
                MODULE2.CheckAnyObjects();
                MODULE2.Enable_undo();
                MODULE2.Enable_redo();
                Wpf_Module2.EnableFileHistoryItems(true);
            }
            else
            {

                DisableAllButtonsAndMenus_NumberOfSaves++;

                // Inner saves only count, so they never overwrite the saved flags with the already
                // disabled ones.
                if (DisableAllButtonsAndMenus_NumberOfSaves != 1)
                    return;

                DisableAllButtonsAndMenus_OldMousePointer = ADRAW.mf_wpf.Cursor;
                DisableAllButtonsAndMenus_OldCanvas1MousePointer = ADRAW.mf_wpf.Canvas1.Cursor;
                ADRAW.mf_wpf.Cursor = System.Windows.Input.Cursors.Wait;
                // The canvas cursor choice applies only on the outermost save; later saves ignore
                // showHandCursorOnCanvas.
                if (showHandCursorOnCanvas)
                {
                    ADRAW.mf_wpf.Canvas1.Cursor = System.Windows.Input.Cursors.Hand;
                }
                else
                {
                    ADRAW.mf_wpf.Canvas1.Cursor = System.Windows.Input.Cursors.Wait;
                }
                ADRAW.UserInteractionDisabled = true;
                ADRAW.mf_wpf.StackPanelIO.IsEnabled = false;
                // 129 slots, so indices 1..128 match zbutton. Slot 0 is unused.
                KeepEnabled = new bool[129];

                var loopTo1 = 128;
                for (i = 1; i <= loopTo1; i++)
                {
                    KeepEnabled[i] = ADRAW.zbutton[i].Enabled;

                    ADRAW.zbutton[i].Enabled = false;
                }
                Wpf_Module2.EnableFileHistoryItems(false);

            }
        }


        /// <summary>
        /// First half of a press. It refuses Erase while ADRAW.gCurrentModel is above zero and
        /// moves an Out button to In. For commands flagged to pop others, it calls
        /// PopAllOtherButtons, which also makes this command LastButton. A button already In or On
        /// keeps its state here, so Release_button then sends an On button Out.
        /// </summary>
        public static void Push_button(ADRAW.Cmd NewButton)
        {

            if (ADRAW.gCurrentModel > 0)
            {
                if (NewButton == ADRAW.Cmd.Erase_c)
                {
                    Rr.XrMsgBox("209_Sorry, you can't erase an object while you are viewing the output of an Zenrara analysis.");

                    return;
                }
            }
            if (ADRAW.zbutton[(int)NewButton].State == ADRAW.Buttonstate.Out)
            {
                Button_in(Convert.ToInt32(NewButton));
            }
            if (TBox1Form.CButtons.BmPopOtherButtons((int)NewButton))
            {
                PopAllOtherButtons(NewButton);
            }
            return;
        }

        public static void Button_in(int i)
        {

            ADRAW.zbutton[i].State = ADRAW.Buttonstate.In;
        }

        /// <summary>
        /// Second half of a press. An In button becomes On through Module1d.Button_on and an On
        /// button goes Out, then the command runs through MODULE2.Button_execute. Buttons without
        /// the stayDown flag go Out after running, and pop-type ones among them clear LastButton
        /// first. The cursor ends as LastButton's own cursor, or the original when nothing is held.
        /// For example, Undo (pops, does not stay) goes In, then On, clears LastButton, executes,
        /// goes Out and leaves the original cursor.
        /// </summary>
        public static void Release_button(ADRAW.Cmd ButtonNumber)
        {
            if (ADRAW.zbutton[(int)ButtonNumber].State == ADRAW.Buttonstate.In)
            {
                Module1d.Button_on(ButtonNumber);
            }
            else if (ADRAW.zbutton[(int)ButtonNumber].State == ADRAW.Buttonstate.On)
            {
                Module1d.Button_out(ButtonNumber);
            }
            // LastButton is cleared before execution, so the command runs with no button recorded
            // as held.
            if (TBox1Form.CButtons.BmPopOtherButtons((int)ButtonNumber))
            {
                if (!TBox1Form.CButtons.BmStayDown((int)ButtonNumber))
                {
                    ADRAW.LastButton = ADRAW.Cmd.NullCommand;
                }
            }
            MODULE2.Button_execute(ButtonNumber);
            if (!TBox1Form.CButtons.BmStayDown((int)ButtonNumber))
            {
                Module1d.Button_out(ButtonNumber);
            }
            if (ADRAW.LastButton != ADRAW.Cmd.NullCommand)
            {
                Module1e.Newcursor(ADRAW.pbut_curse[(int)ADRAW.LastButton]);
            }
            else
            {
                Module1e.Newcursor(ADRAW.curse_orig);
            }
            return;
        }

        /// <summary>
        /// Records the command as both the last explained button and the current help topic.
        /// Repeating the same number changes nothing.
        /// </summary>
        public static void Show_short_explanation(int button_number)
        {
            if (button_number == ADRAW.old_button_number)
            {
                return;
            }
            ADRAW.old_button_number = button_number;
            ADRAW.current_topic = button_number;
        }


        /// <summary>
        /// Allocates the button state and element-type arrays with 129 slots, so command numbers
        /// 1..128 index them directly, then resets the states and fills the CButtons table. It must
        /// run before any press. Each button_otype slot holds PDElementType flags, defaulting to
        /// variables, rectangles, arrows, arcs and titles, and the assignments below override
        /// selected numbers.
        /// </summary>
        public static void Button_setup()
        {

            ADRAW.zbutton = new ADRAW.Buttontype[129];
            ADRAW.button_otype = new PDElementType[129];
            PDElementType OBJECTS = PDElementType.o_type_variable | PDElementType.o_type_rectangle;
            PDElementType ARROWS = PDElementType.o_type_arrow | PDElementType.o_type_arc;
            PDElementType OBJ_ARROW = OBJECTS | ARROWS;
            var loopTo = 128;
            for (int i = 1; i <= loopTo; i++)
            {
                ADRAW.button_otype[i] = OBJECTS | ARROWS | PDElementType.o_type_title;
            }

            ADRAW.button_otype[71] = OBJECTS | ARROWS;
            ADRAW.button_otype[3] = OBJECTS;
            // Slot 4 copies slot 3's value as set on the line above.
            ADRAW.button_otype[4] = ADRAW.button_otype[3];
            ADRAW.button_otype[6] = PDElementType.o_type_title;
            ADRAW.button_otype[8] = PDElementType.o_type_nothing;
            ADRAW.button_otype[10] = PDElementType.o_type_title | OBJECTS;
            ADRAW.button_otype[22] = OBJECTS;
            ADRAW.button_otype[23] = OBJ_ARROW;
            ADRAW.button_otype[24] = OBJECTS | PDElementType.o_type_covar;
            ADRAW.button_otype[30] = PDElementType.o_type_nothing;
            ADRAW.button_otype[66] = OBJECTS;
            ADRAW.button_otype[75] = PDElementType.o_type_ellipse;
            ADRAW.button_otype[76] = PDElementType.o_type_ellipse;
            ADRAW.button_otype[77] = PDElementType.o_type_ellipse;
            ADRAW.button_otype[78] = OBJECTS;
            ADRAW.button_otype[92] = OBJECTS;
            ADRAW.button_otype[25] = PDElementType.o_type_nothing;
            ADRAW.button_otype[88] = PDElementType.o_type_nothing;

            Button_setup_defaults();

            TBox1Form.CButtons.Initialize();

        }


        /// <summary>
        /// Puts every button 1..128 in the Out state; only State is changed.
        /// </summary>
        public static void Button_setup_defaults()
        {
            var loopTo = 128;
            for (int i = 1; i <= loopTo; i++)
            {
                ADRAW.zbutton[i].State = ADRAW.Buttonstate.Out;
            }
        }

        /// <summary>
        /// Per-command behaviour table, indexed by command number minus 1, so command 1 uses entry
        /// 0. Each lookup throws IndexOutOfRangeException for numbers outside 1..128.
        /// </summary>
        internal class CButtons
        {
            public static bool BmPopOtherButtons(int buttonNumber)
            {
                return ButtonFacts[buttonNumber - 1].popOtherButtons;
            }
            public static bool BmStayDown(int buttonNumber)
            {
                return ButtonFacts[buttonNumber - 1].stayDown;
            }
            public static bool BmAllowViewPD(int buttonNumber)
            {
                return ButtonFacts[buttonNumber - 1].allowViewPD;
            }
            public static bool BmAllowViewSyntax(int buttonNumber)
            {
                return ButtonFacts[buttonNumber - 1].allowViewSyntax;
            }
            public static bool BmAllowSyntaxErrors(int buttonNumber)
            {
                return ButtonFacts[buttonNumber - 1].allowSyntaxErrors;
            }

            const int ncommands = 128;
            /// <summary>
            /// TT and OO are short names for true and false that keep the table below aligned.
            /// </summary>
            const bool TT = true;
            const bool OO = false;
            /// <summary>
            /// Entries for commands never passed to InitButton keep the default false in every
            /// flag.
            /// </summary>
            internal static StructureButtonFacts[] ButtonFacts = new StructureButtonFacts[ncommands];

            /// <summary>
            /// Writes all five flags for one command. Calling it twice for the same command keeps
            /// the later values.
            /// </summary>
            static void InitButton(
                bool popOtherButtons, bool stayDown,
                bool allowViewPD, bool allowViewSyntax, bool allowSyntaxErrors,
                ADRAW.Cmd buttonNumber)
            {
                ButtonFacts[(int)(buttonNumber) - 1].popOtherButtons = popOtherButtons;
                ButtonFacts[(int)(buttonNumber) - 1].stayDown = stayDown;
                ButtonFacts[(int)(buttonNumber) - 1].allowViewPD = allowViewPD;
                ButtonFacts[(int)(buttonNumber) - 1].allowViewSyntax = allowViewSyntax;
                ButtonFacts[(int)(buttonNumber) - 1].allowSyntaxErrors = allowSyntaxErrors;

            }
            /// <summary>
            /// Fills the table, with the flag order given in the comment below. For example, Copy
            /// (all true) pops other buttons, stays down and is allowed in both views and with
            /// syntax errors. SpaceH (only allowViewPD) neither pops nor stays and is refused in
            /// syntax view.
            /// </summary>
            public static void Initialize()
            {
                //popOtherButton, stayDown, allowViewPD, allowViewSyntax, allowSyntaxErrors
                InitButton(TT, TT, TT, OO, OO, ADRAW.Cmd.Observed);
                InitButton(TT, TT, TT, OO, OO, ADRAW.Cmd.Unobserved);
                InitButton(TT, TT, TT, OO, OO, ADRAW.Cmd.Path);
                InitButton(TT, TT, TT, OO, OO, ADRAW.Cmd.Covar);
                InitButton(TT, TT, TT, OO, OO, ADRAW.Cmd.Erase_c);
                InitButton(TT, TT, TT, OO, OO, ADRAW.Cmd.Title);
                InitButton(TT, OO, TT, TT, OO, ADRAW.Cmd.CalculateEstimates);
                InitButton(TT, TT, TT, OO, OO, ADRAW.Cmd.Zoom);
                InitButton(TT, TT, TT, OO, OO, ADRAW.Cmd.Move);
                InitButton(TT, TT, TT, TT, TT, ADRAW.Cmd.Copy);
                InitButton(TT, TT, TT, OO, OO, ADRAW.Cmd.Select_c);
                InitButton(OO, OO, TT, OO, OO, ADRAW.Cmd.SpaceH);
                InitButton(OO, OO, TT, OO, OO, ADRAW.Cmd.SpaceV);
                InitButton(TT, TT, TT, OO, OO, ADRAW.Cmd.Toggle);
                InitButton(TT, TT, TT, OO, OO, ADRAW.Cmd.MoveP);
                InitButton(TT, TT, TT, OO, OO, ADRAW.Cmd.Shape);
                InitButton(TT, TT, TT, OO, OO, ADRAW.Cmd.Magnifier);
                InitButton(TT, TT, TT, OO, OO, ADRAW.Cmd.Scroll);
                InitButton(OO, OO, TT, OO, OO, ADRAW.Cmd.ZoomIn);
                InitButton(OO, OO, TT, OO, OO, ADRAW.Cmd.ZoomOut);
                InitButton(OO, OO, TT, OO, OO, ADRAW.Cmd.ZoomPage);
                InitButton(OO, OO, TT, OO, OO, ADRAW.Cmd.PageFit);

                InitButton(TT, OO, TT, TT, OO, ADRAW.Cmd.NewFile);
                InitButton(TT, OO, TT, TT, OO, ADRAW.Cmd.OldFile);
                InitButton(OO, OO, TT, TT, OO, ADRAW.Cmd.SaveFile);
                InitButton(OO, OO, TT, TT, OO, ADRAW.Cmd.SaveFileAs);
                InitButton(TT, OO, TT, TT, TT, ADRAW.Cmd.ViewOutput);
                InitButton(TT, OO, TT, TT, TT, ADRAW.Cmd.DataFile);

                InitButton(OO, OO, TT, TT, TT, ADRAW.Cmd.Print);
                InitButton(OO, OO, TT, TT, TT, ADRAW.Cmd.PSetup);
                InitButton(TT, OO, TT, TT, OO, ADRAW.Cmd.Exit_c);
                InitButton(TT, OO, TT, TT, TT, ADRAW.Cmd.Undo);
                InitButton(TT, OO, TT, TT, TT, ADRAW.Cmd.Redo);
                InitButton(OO, OO, TT, TT, TT, ADRAW.Cmd.Clipboard);
                InitButton(OO, TT, TT, OO, OO, ADRAW.Cmd.Square);
                InitButton(OO, TT, TT, OO, OO, ADRAW.Cmd.Golden);
                InitButton(TT, OO, TT, TT, TT, ADRAW.Cmd.Arrange);
                InitButton(TT, OO, TT, TT, TT, ADRAW.Cmd.Help);
                InitButton(TT, OO, TT, TT, TT, ADRAW.Cmd.About);
                InitButton(TT, OO, TT, TT, TT, ADRAW.Cmd.WhatIs);
                InitButton(OO, TT, TT, TT, TT, ADRAW.Cmd.FullScreen);
                InitButton(TT, TT, TT, OO, OO, ADRAW.Cmd.Pretty);
                InitButton(OO, OO, TT, OO, OO, ADRAW.Cmd.SelectAll);
                InitButton(OO, OO, TT, OO, OO, ADRAW.Cmd.DeselectAll);
                InitButton(TT, OO, TT, TT, OO, ADRAW.Cmd.Backup);
                InitButton(TT, OO, TT, OO, OO, ADRAW.Cmd.Lab);
                InitButton(OO, TT, TT, OO, OO, ADRAW.Cmd.Outline);
                InitButton(OO, TT, TT, OO, OO, ADRAW.Cmd.PreserveSymmetries);
                InitButton(TT, TT, TT, OO, OO, ADRAW.Cmd.Rotate);
                InitButton(TT, TT, TT, OO, OO, ADRAW.Cmd.Reflect);
                InitButton(TT, TT, TT, OO, OO, ADRAW.Cmd.Indicator);
                InitButton(TT, TT, TT, OO, OO, ADRAW.Cmd.Unique);
                InitButton(TT, TT, TT, TT, TT, ADRAW.Cmd.Df);
                InitButton(OO, OO, TT, OO, OO, ADRAW.Cmd.Link);
                InitButton(OO, OO, TT, OO, OO, ADRAW.Cmd.Refresh);
                InitButton(TT, TT, TT, OO, OO, ADRAW.Cmd.PropObject);
                InitButton(TT, TT, TT, OO, OO, ADRAW.Cmd.PropDrag);
                InitButton(TT, TT, TT, TT, TT, ADRAW.Cmd.PropInterface);
                InitButton(TT, TT, TT, TT, TT, ADRAW.Cmd.PropAnalysis);
                InitButton(TT, TT, TT, TT, TT, ADRAW.Cmd.ListModelVariables);
                InitButton(TT, TT, TT, TT, TT, ADRAW.Cmd.ListDataVariables);
                InitButton(TT, TT, TT, TT, TT, ADRAW.Cmd.ListParameters);
                InitButton(TT, OO, TT, TT, TT, ADRAW.Cmd.Matrix);
                InitButton(TT, TT, TT, TT, TT, ADRAW.Cmd.ManageModels);
                InitButton(TT, TT, TT, TT, OO, ADRAW.Cmd.ManageGroups);
                InitButton(TT, OO, TT, TT, OO, ADRAW.Cmd.NewWithTemplate);
                InitButton(TT, OO, TT, TT, TT, ADRAW.Cmd.SaveTemplate);
                InitButton(TT, OO, TT, TT, TT, ADRAW.Cmd.Stop_c);
                InitButton(TT, OO, TT, TT, TT, ADRAW.Cmd.ListFont);
                InitButton(OO, OO, TT, TT, TT, ADRAW.Cmd.OnTheWeb);
                InitButton(OO, OO, TT, TT, TT, ADRAW.Cmd.FileManager);
                InitButton(TT, OO, TT, TT, OO, ADRAW.Cmd.Plugins);
                InitButton(TT, OO, TT, TT, TT, ADRAW.Cmd.ProgramEditor);
                InitButton(TT, OO, TT, OO, OO, ADRAW.Cmd.SpecificationSearch);
                InitButton(TT, OO, TT, TT, TT, ADRAW.Cmd.MultipleGroupAnalysis);
                InitButton(OO, OO, TT, TT, TT, ADRAW.Cmd.SeedManager);
                InitButton(TT, OO, TT, TT, OO, ADRAW.Cmd.Bayesian);
                InitButton(TT, OO, TT, TT, OO, ADRAW.Cmd.Imputation);
                InitButton(TT, OO, TT, TT, OO, ADRAW.Cmd.DataRecode);
                InitButton(TT, OO, TT, TT, TT, ADRAW.Cmd.Paste);
                InitButton(TT, OO, TT, TT, OO, ADRAW.Cmd.WriteProgram);
                InitButton(OO, OO, TT, TT, OO, ADRAW.Cmd.BrowsePathDiagrams);
                InitButton(OO, OO, TT, TT, TT, ADRAW.Cmd.ViewApiLog);
                InitButton(OO, OO, TT, TT, TT, ADRAW.Cmd.FileExplorer);

                InitButton(OO, OO, TT, TT, OO, ADRAW.Cmd.DSeparation);
                InitButton(OO, OO, TT, TT, OO, ADRAW.Cmd.ExportDAGitty);
                InitButton(OO, OO, TT, TT, OO, ADRAW.Cmd.ExportLavaan);
                InitButton(OO, OO, TT, TT, OO, ADRAW.Cmd.ExportOpenMx);
                InitButton(OO, OO, TT, TT, OO, ADRAW.Cmd.ExportStan);
                InitButton(OO, OO, TT, TT, OO, ADRAW.Cmd.VersionCommit);
                InitButton(OO, OO, TT, TT, OO, ADRAW.Cmd.VersionsView);


                InitButton(OO, OO, TT, TT, OO, ADRAW.Cmd.SpareCommand);
                InitButton(OO, OO, TT, TT, OO, ADRAW.Cmd.SpareCommand2);
                InitButton(OO, OO, TT, TT, OO, ADRAW.Cmd.SpareCommand3);
                InitButton(OO, OO, TT, TT, OO, ADRAW.Cmd.SpareCommand4);
            }

        }//end CButtons
        /// <summary>
        /// The five flags read by CButtons: whether a press pops other buttons, whether the button
        /// stays down after running, and whether the command is allowed in path diagram view, in
        /// syntax view and while the syntax has errors.
        /// </summary>
        internal struct StructureButtonFacts
        {
            public bool popOtherButtons;
            public bool stayDown;
            public bool allowViewPD;
            public bool allowViewSyntax;
            public bool allowSyntaxErrors;
        }
    }


}
