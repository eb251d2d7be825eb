/*
 * Drives the main window's three list boxes (group, model and style), its keyboard shortcuts, list
 * fonts, several menu commands and drag-and-drop onto Canvas1. Each list property rewires its
 * Change handler when reassigned, so a change in a list calls the matching MformCode display
 * routine. MoreInitialization must run before the lists are used, because it creates the three
 * CMyListBox wrappers and resets shared ADRAW values. During a drag, WrappedPicturePD_DragOver
 * hit-tests, highlights a suitable target and sets the drop effect. WrappedPicturePD_DragDrop then
 * applies the dropped data to the highlighted objects, or creates a new observed variable when no
 * object takes it.
 */
using System;
using Microsoft.VisualBasic;
using System.Diagnostics;
using System.Windows;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Media; //Visualtreehelper
using static Microsoft.VisualBasic.Interaction; //MsgBox
using static ClassLibrary1.HelpHelper; //GetActiveFormAtStartUp
using static ClassLibrary1.Su; //MyShell
using static ClassLibrary1.GEHandlerModule; //GEHandler
using System.Runtime.CompilerServices;

namespace Zenrara
{
    public class MformClass
    {

        /// <summary>
        /// Backing field for MFGroupList; assign through the property so that the Change handler is
        /// detached and attached.
        /// </summary>
        [AccessedThroughProperty("MFGroupList")]
        CMyListBox _MFGroupList;

        [AccessedThroughProperty("MFmodelList")]
        CMyListBox _MFmodelList;

        [AccessedThroughProperty("MFstyleList")]
        CMyListBox _MFstyleList;

        /// <summary>
        /// Set while MFKeyDown runs, so that a nested call returns at once instead of handling the
        /// same key twice.
        /// </summary>
        private bool MFKeyDown_Busy;

        public CMyListBox MFGroupList
        {
            [DebuggerNonUserCode]
            get
            {
                return _MFGroupList;
            }
            // MethodImplOptions.Synchronized locks the instance for the whole setter, so two
            // threads cannot interleave the detach and attach steps.
            [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode]
            set
            {
                // Detaching from the old list first keeps a replaced list from still calling
                // MFGroupList_Change.
                if (_MFGroupList != null)
                {
                    _MFGroupList.Change -= new CMyListBox.ChangeEventHandler(MFGroupList_Change);
                }
                _MFGroupList = value;
                // Assigning null leaves the field null with no handler attached.
                if (value != null)
                {
                    _MFGroupList.Change += new CMyListBox.ChangeEventHandler(MFGroupList_Change);
                }
            }
        }

        /// <summary>
        /// Same detach-then-attach wiring as MFGroupList, for the model list's Change event.
        /// </summary>
        public CMyListBox MFmodelList
        {
            [DebuggerNonUserCode]
            get
            {
                return _MFmodelList;
            }
            [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode]
            set
            {
                if (_MFmodelList != null)
                {
                    _MFmodelList.Change -= new CMyListBox.ChangeEventHandler(MFmodelList_Change);
                }
                _MFmodelList = value;
                if (value != null)
                {
                    _MFmodelList.Change += new CMyListBox.ChangeEventHandler(MFmodelList_Change);
                }
            }
        }

        /// <summary>
        /// Same detach-then-attach wiring as MFGroupList, for the style list's Change event.
        /// </summary>
        public CMyListBox MFstyleList
        {
            [DebuggerNonUserCode]
            get
            {
                return _MFstyleList;
            }
            [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode]
            set
            {
                if (_MFstyleList != null)
                {
                    _MFstyleList.Change -= new CMyListBox.ChangeEventHandler(MFstyleList_Change);
                }
                _MFstyleList = value;
                if (value != null)
                {
                    _MFstyleList.Change += new CMyListBox.ChangeEventHandler(MFstyleList_Change);
                }
            }
        } 

        /// <summary>
        /// Redisplays the selected group, then clears the editor document's undo history.
        /// </summary>
        private void MFGroupList_Change()
        {
            MformCode.DisplaySelectedGroup(false);
            ADRAW.mf_wpf.editor.Document.UndoHistory.Clear(true);
        }//MFGroupList_Change

        
        private void MFmodelList_Change()
        {
            MformCode.DisplaySelectedModel();
        }//MFmodelList_Change

        
        private void MFstyleList_Change()
        {
            MformCode.DisplaySelectedStyle();
        }//MFstyleList_Change


        // Activates or deactivates the list boxes, depending on TF.
        #region EnablePanels
        public void EnablePanels(bool TF)
        {
            // All three lists must already exist (see MoreInitialization); a null list here throws
            // NullReferenceException.
            this.MFGroupList.Enabled = TF;
            this.MFmodelList.Enabled = TF;
            this.MFstyleList.Enabled = TF;

            // The same flag also enables or disables three WPF elements on ADRAW.mf_wpf.
            ADRAW.mf_wpf.ListboxAmwFiles.IsEnabled = TF;
            ADRAW.mf_wpf.StackPanelIO.IsEnabled = TF;
            ADRAW.mf_wpf.wpfListBoxRemark.IsEnabled = TF;
        }
        #endregion
        #region Additional Code from File ADRAW

        /// <summary>
        /// Dispatches a key press to the lab module while ADRAW.running_lab is set. Otherwise it
        /// goes to Module1e.SwitchForms, and when that returns false, to the number-key shortcuts
        /// for the three lists and to Shift+Alt+A. Lone Ctrl and Alt presses are ignored.
        /// </summary>
        internal void MFKeyDown(Keys KeyCode, Keys modifiers)
        {

            // Returns before the busy flag is touched, so while the main form is disabled the flag
            // stays as it was.
            if (!ADRAW.mf.Enabled) return;

            // The following prevents the reentrance of Sub MFKeyDown.
            if (MFKeyDown_Busy)
            {
                // A nested call leaves the flag set; the outer call clears it.
                return;
            }
            MFKeyDown_Busy = true;

            // Check for hot keystrokes
            if (KeyCode == Keys.ControlKey)
            {
                // Ignore special keys
            }
            else if (KeyCode == Keys.Menu)
            {
                // Ignore special keys.  A lone alt will cause mischief in this procedure.
            }
            else
            {
                if (ADRAW.running_lab)  // If runnning lab then send the character to the lab module
                {
                    MformCode.Anytext_keydown(KeyCode, modifiers);
                }
                else if (Module1e.SwitchForms(KeyCode, modifiers))
                {
                }
                else
                {
                    // Presume no hotkey

                    // "Shift" types
                    int Ktest = KeyCode - Keys.D1;

                    // Ktest is the key's offset from D1: D1 gives 0, D9 gives 8, and D0 gives -1
                    // because Keys.D0 is one below Keys.D1. So Ctrl+Shift+0 shows the input
                    // display, and only keys from D1 upward reach the list branches.
                    if ((Ktest == -1) && modifiers == (Keys.Control | Keys.Shift))
                    {

                        MODULE2.DisplayInput();

                    }
                    else

                    // Ctrl + [1 - 0]
                    if ((Ktest >= 0) && (Ktest < MFGroupList.ItemsCount()) && modifiers == Keys.Control)
                    {
                        // Always focus 
                        MODULE1.Wpf_set_focus(MFGroupList.UnderlyingControl);

                        // KeyCode - Keys.D1 equals Ktest, so Ctrl+1 selects index 0 and Ctrl+9
                        // selects index 8, provided the group list has that many items.
                        MFGroupList.SetSelectedIndex(KeyCode - Keys.D1, false);
                        MformCode.DisplaySelectedGroup(false);




                    }

                    // Ctrl + Shift + [0 - ListboxLimit]?
                    else if ((Ktest >= 0) && (Ktest < MFmodelList.ItemsCount()) && modifiers == (Keys.Control | Keys.Shift))
                    {
                        // Ctrl+Shift+digit focuses the model list, selects index Ktest, shows that
                        // model and then the output display.
                        MODULE1.Wpf_set_focus(MFmodelList.UnderlyingControl);

                        MFmodelList.SetSelectedIndex(KeyCode - Keys.D1, false);
                        MformCode.DisplaySelectedModel();
                        MODULE2.DisplayOutput();
                    }

                    else

                    // Ctrl + Alt + [0 - ListboxLimit]?
                    if ((Ktest >= 0) && (Ktest < MFstyleList.ItemsCount()) && modifiers == (Keys.Control | Keys.Alt))
                    {
                        // Ctrl+Alt+digit works like the model shortcut, but for the style list. A
                        // digit past a list's item count matches no list branch and falls through
                        // to the tests below, which ignore it.
                        MODULE1.Wpf_set_focus(MFstyleList.UnderlyingControl);

                        MFstyleList.SetSelectedIndex(KeyCode - Keys.D1, false);                        
                        MformCode.DisplaySelectedStyle();




                    }
                    else if (KeyCode == Keys.Escape)
                    {
                        // Ignore these
                    }

                    // Ignore these.  Added for Sprint 15. (function keys.)
                    else if ((KeyCode >= Keys.F1) & (KeyCode <= Keys.F12))
                    {
                    }

                    // to toggle debugging on or off
                    else if (KeyCode == Keys.A & (modifiers == (Keys.Shift | Keys.Alt)))
                    {
                        // Check if debugging is on, and if it is turn it off
                        if (ADRAW.debugging)
                        {
                            // Shift+Alt+A toggles debugging through MODULE2, based on the current
                            // ADRAW.debugging value.
                            MODULE2.Debugging_off();
                        }
                        // else if it's off, turn it on
                        else
                        {
                            MODULE2.Debugging_on();
                        }
                    }
                } // If ADRAW.running_lab = false
            }

            // Every branch above reaches this line, so the next key press is handled again.
            MFKeyDown_Busy = false;
        }

        internal void MoreInitialization()
        {
            // Marks the form as not loaded yet, before the lists and shared settings are rebuilt.
            ClassLibrary1.CMFormLoadedInfo.FormIsLoaded = false;

            // Each assignment goes through the property setter, which attaches that list's Change
            // handler.
            MFGroupList = new CMyListBox(ADRAW.mf_wpf.GroupListBase);
            MFmodelList = new CMyListBox(ADRAW.mf_wpf.ModelListBase);
            MFstyleList = new CMyListBox(ADRAW.mf_wpf.StyleListBase);

            Module1c.UpdatePrinterResolution();


            ADRAW.ObjectPenwidth = 1;

            ADRAW.bhelp = false;
            ADRAW.gCurrentModel = 0;
            // nl is a carriage return followed by a line feed.
            ADRAW.nl = ControlChars.CrLf;
            ADRAW.hdcmeta = -1;

            // The style delimiter and Delimiter1 are the same one-character string (character code
            // 1); Delimiter2 is character code 2.
            ADRAW.style_delimiter = Strings.Chr(1).ToString(); // Sprint 79, change from "^A"
            ADRAW.Delimiter1 = Strings.Chr(1).ToString();      // Sprint 79, change from "^A"
            ADRAW.Delimiter2 = Strings.Chr(2).ToString();      // Sprint 79, change from "^B"
        }//MoreInitialization

        /// <summary>
        /// Gives each of the three lists the file list's font family, size, style, weight and
        /// foreground, so that all four lists look alike.
        /// </summary>
        internal void Wpf_CopyFontToAllLists()
        {
            // From MfPopulateLists piece.
            Wpf_CopyFont(ADRAW.mf_wpf.ListboxAmwFiles, MFmodelList.UnderlyingControl);
            Wpf_CopyFont(ADRAW.mf_wpf.ListboxAmwFiles, MFGroupList.UnderlyingControl);
            Wpf_CopyFont(ADRAW.mf_wpf.ListboxAmwFiles, MFstyleList.UnderlyingControl);
        }//Wpf_CopyFontToAllLists

        /// <summary>
        /// Only these five properties are copied; the target's background and other settings are
        /// left alone.
        /// </summary>
        public void Wpf_CopyFont(System.Windows.Controls.Control Source, System.Windows.Controls.Control target)
        {
            // From ADRAW.CopyFont()
            target.FontFamily = Source.FontFamily;
            target.FontSize = Source.FontSize;
            target.FontStyle = Source.FontStyle;
            target.FontWeight = Source.FontWeight;
            target.Foreground = Source.Foreground;
        }//Wpf_CopyFont

        /// <summary>
        /// Lets the user pick a font for the file list, spreads it to the three lists and refreshes
        /// open windows. Any exception goes to GEHandler.
        /// </summary>
        public void ListFontDialog()
        {
            try
            { 
            // Step 1, dialog based on wpf.ListboxAmwFiles.
            UpdateFontOfControlUsingFontDialog(ADRAW.mf_wpf.ListboxAmwFiles);

            // Runs after the dialog, so the lists take whatever font the file list ended up with.
            Wpf_CopyFontToAllLists();

            MformCode.UpdateOpenWindows();
            } //Try
        catch (Exception ex)
            {GEHandler(ex);}
    }//ListFontDialog

        /// <summary>
        /// Seeds a Windows Forms FontDialog from the WPF control's family, size, bold and italic
        /// state. It then stores the chosen font in CConfig.ConfigZenrara.Afont and copies it back
        /// onto the control.
        /// </summary>
        private void UpdateFontOfControlUsingFontDialog(System.Windows.Controls.Control C)
        {
            // Oblique is treated like italic; C.FontSize is cast to float and used directly as the
            // dialog's size.
            FontDialog FontForm1 = new FontDialog
            {
                Font = new Font(C.FontFamily.ToString(), (float)C.FontSize, ClassLibrary1.Su.GetFontStyle(C.FontWeight == System.Windows.FontWeights.Bold, C.FontStyle == System.Windows.FontStyles.Italic || C.FontStyle == System.Windows.FontStyles.Oblique, false, false)),
                ShowEffects = false,
                ShowColor = false
            };

            try
            {
                // The configured color is applied only if reading and converting it succeed;
                // otherwise the dialog keeps its default color.
                int FontColor = CConfig.ConfigZenrara.FontColor;
                FontForm1.Color = System.Drawing.Color.FromArgb(FontColor);
            }
            catch { } //if failures, just ignore. 

            try
            {
                // The dialog result is not checked. After Cancel, FontForm1.Font still holds the
                // seeded font, which is saved and reapplied unchanged.
                FontForm1.ShowDialog();

                // We set the ZenraraFont from the Source (winform),
                CConfig.ConfigZenrara.Afont = new ClassLibrary1.ZenraraFont(FontForm1.Font);
                // and then we set the target (wpf) from our ZenraraFont.
                CConfig.ConfigZenrara.Afont.CopyToWpfControl(C);
            }
            catch { } //if failures, just ignore.
        }

        /// <summary>
        /// Starts the address with Process.Start; any exception goes to GEHandler.
        /// </summary>
        public void OnTheWeb()
        {
            try
            {
                System.Diagnostics.Process.Start("http://vendor.example/");
            }
            catch (Exception ex)
            {
                GEHandler(ex);
            }
        } //OnTheWeb

        public void BasicEditorEditPreviousPluginFile()
        {
            // The two editor commands differ only in the first argument to RunIDE: an empty string
            // here, and "." in BasicEditorCreateNewPluginFile.
            CyveTia.ScriptTest.RunIDE("", ADRAW.mf);
        }//BasicEditorEditPreviousPluginFile

        public void BasicEditorCreateNewPluginFile()
        {
            CyveTia.ScriptTest.RunIDE(".", ADRAW.mf);
        }//BasicEditorCreateNewPluginFile

        public void FileManagerClick()
        {
            try
            {
                // Launches the named executable through MyShell; a launch failure goes to
                // GEHandler.
                MyShell("dorviriacli.exe");
            }
            catch (Exception ex)
            {
                GEHandler(ex);
            }
        } //FileManagerClick

        public void OpenMacrosDialogWithoutShowing()
        {
            // Creates the macros form only once and keeps it in ADRAW.frmMacros without showing
            // it; later calls reuse it.
            if (ADRAW.frmMacros == null)
            {
                ADRAW.frmMacros = new Formclass_frmMacros();
            }
        }//OpenMacrosDialogWithoutShowing

        /// <summary>
        /// Creates the single ADRAW.frmMacros instance on first use and shows it over the main form
        /// only when it is not already visible, so repeated calls do not open a second window.
        /// </summary>
        public void ShowMacrosDialog()
        {
            // If we don't already have another macros window open,
            // create one and assign a reference for it
            if (ADRAW.frmMacros == null)
            {
                ADRAW.frmMacros = new Formclass_frmMacros();
            }

            // If we don't already have one open, show it
            if (!ADRAW.frmMacros.Visible)
            {
                MODULE1.Show_wf_over_mainform(ADRAW.frmMacros);
            }
        }//ShowMacrosDialog

        /// <summary>
        /// Applies a drop to each object highlighted as a field, and also to each selected object
        /// when the highlighted object is itself selected. If no object took the drop and
        /// ModulelNbcGraphics.Nbc() is true, non-empty Unicode text creates a new observed variable
        /// at the drop point. Open windows are refreshed in every case.
        /// </summary>
        internal void WrappedPicturePD_DragDrop(System.Windows.DragEventArgs e)
        {
            bool Something_done = false;

            bool is_hlighted = false;

            // A highlighted_object of 0 means none; objects in ADRAW.qq are numbered from 1 to
            // NObjects.
            if (ADRAW.highlighted_object > 0)
                is_hlighted = ADRAW.qq[ADRAW.highlighted_object].IsSelected;

            // if there are any selected objects that are highlighted, do this to all of them
            for (int I = 1; I <= ADRAW.NObjects; I += 1)
            {
                if (ADRAW.qq[I].IsHighlightedField || (is_hlighted && ADRAW.qq[I].IsSelected))
                {
                    if (Something_done == false)
                    {
                        // SaveDo runs only before the first change, so it runs once per drop
                        // however many objects change.
                        MODULE1.SaveDo();
                    }
                    Something_done = true;
                    DragDropForOneObject(ADRAW.qq[I], e);

                    // Only the object numbered ADRAW.FormerlyHO updates the Properties form, and
                    // only while its toggle button is checked.
                    if (I == ADRAW.FormerlyHO)
                    {
                        // If the Properties button is checked, then update the Properties form with the
                        // control values.
                        if (ADRAW.mf_wpf.Cmd085_PropObject_Button.IsChecked == true)
                            ADRAW.ObjectPropertiesForm.ReconcileObjectAndControls(I, false);
                    }
                } // If IsHighlightedField Or is_hlighted
            } // For


            // Don't support placement of new observed variables on charts.
            if (!Something_done)
            {
                // Reached only when no existing object took the drop.
                if (ModulelNbcGraphics.Nbc())
                {

                    System.Windows.Point point = e.GetPosition(ADRAW.mf_wpf.Canvas1);
                    // Allow an observed variable to be placed.

                    if (e.Data.GetDataPresent(System.Windows.DataFormats.UnicodeText))
                    {
                        // Missing or empty text creates nothing; the data is read from e.Data
                        // twice, once to test and once to use.
                        if (!string.IsNullOrEmpty(Convert.ToString(e.Data.GetData(System.Windows.DataFormats.UnicodeText))))
                            CreateObservedVariable(point.X, point.Y, Convert.ToString(e.Data.GetData(System.Windows.DataFormats.UnicodeText)));
                    }
                }
            }
            MformCode.UpdateOpenWindows();
        }//WrappedPicturePD_DragDrop

        /// <summary>
        /// Splits NameAndLabel at its tab into a name and a label, builds a rectangle at the drop
        /// point, snaps it, sizes it from the measured name and adds it to the drawing after
        /// SaveDo.
        /// </summary>
        private void CreateObservedVariable(double X, double Y, string NameAndLabel)
        {
            // Assume NameAndLabel has at
            //just one tab.

            string theName = Module1d.BeforeTab(ref NameAndLabel);
            string theLabel = Module1d.AfterTab(ref NameAndLabel);
            PDElement NewObservedVariable = Module1d.NewXObject(Pd.PDElementType.o_type_rect);

            double OriginX = X;
            double OriginY = Y;
            // The starting corner sits 0.5 beyond the origin before snapping; e.g. a drop at (100,
            // 40) starts as (100, 40) to (100.5, 40.5).
            double TermX = OriginX + 0.5;
            double TermY = OriginY + 0.5;

            Module1e.Normalize_coordinates_snap(ref OriginX, ref OriginY, ref TermX, ref TermY);
            {
                NewObservedVariable.OriginX = OriginX;
                NewObservedVariable.OriginY = OriginY;
                NewObservedVariable.TermX = TermX;
                NewObservedVariable.TermY = TermY;
            }

            NewObservedVariable.NameOrCaption = theName;
            NewObservedVariable.LongLabel = theLabel;
            // The name and label are set before FreezeSizeAndLocation, and NameWidth and
            // NameHeight are read after it.
            NewObservedVariable.FreezeSizeAndLocation();

            {
                // The width is three quarters of NameWidth and the height equals NameHeight,
                // measured from the snapped origin; e.g. NameWidth 80 and NameHeight 20 at origin
                // (100, 40) give a term corner of (160, 60).
                NewObservedVariable.TermX = NewObservedVariable.OriginX + NewObservedVariable.NameWidth * 0.75;
                NewObservedVariable.TermY = NewObservedVariable.OriginY + NewObservedVariable.NameHeight * 1;
            }

            // SaveDo is called before the new element's UI is created and the object is added.
            MODULE1.SaveDo();
            NewObservedVariable.AddUI();
            NewObservedVariable.UpdateUI();
            NewObservedVariable.AddXObjectAndDiscard();

        }//CreateObservedVariable

        /// <summary>
        /// Cases 1 and 2 of ADRAW.dragging_what both set the name and long label from tab-separated
        /// drop text. Case 3 puts ADRAW.Dragging_String into Value1 for Dragging_Int 1, 2 or 4, and
        /// into Value2 for 8 or 16. Case 4 copies properties from the object numbered Dragging_Int.
        /// Any other value changes nothing.
        /// </summary>
        private void DragDropForOneObject(PDElement ThTarget, System.Windows.DragEventArgs e)
        {

            switch (ADRAW.dragging_what)
            {
                case 2:
                    {
                        string theName = Convert.ToString(e.Data.GetData(System.Windows.DataFormats.UnicodeText));
                        ThTarget.NameOrCaption = Module1d.BeforeTab(ref theName);
                        ThTarget.LongLabel = Module1d.AfterTab(ref theName);

                        GRAPHOUT.InvalidateAllOutputControls();
                        break;
                    }
                case 1:
                    {

                        string theName = Convert.ToString(e.Data.GetData(System.Windows.DataFormats.UnicodeText));
                        ThTarget.NameOrCaption = Module1d.BeforeTab(ref theName);
                        ThTarget.LongLabel = Module1d.AfterTab(ref theName);


                        GRAPHOUT.InvalidateAllOutputControls();
                        break;
                    }
                case 3:
                    {
                        // Dragging_Int values other than 1, 2, 4, 8 and 16 change neither value
                        // but still invalidate the output controls.
                        switch (ADRAW.Dragging_Int)
                        {
                            case 1:
                            case 2:
                            case 4:
                                {
                                    ThTarget.Value1 = ADRAW.Dragging_String;

                                    break;
                                }
                            case 8:
                            case 16:
                                {
                                    ThTarget.Value2 = ADRAW.Dragging_String;

                                    break;
                                }
                        }

                        GRAPHOUT.InvalidateAllOutputControls();

                        break;
                    }
                case 4:
                    {
                        // Here Dragging_Int is an object number in ADRAW.qq, not a kind code as in
                        // case 3.
                        MPicturePD.DragPropertiesForOneElement(ThTarget, ADRAW.qq[ADRAW.Dragging_Int]);
                        break;
                    }

            }
        }//DragDropForOneObject

        /// <summary>
        /// Hit-tests the cursor position, picks the first suitable object for the current kind of
        /// drag, highlights it and sets the drop effect.
        /// </summary>
        public void WrappedPicturePD_DragOver(System.Windows.DragEventArgs e)
        {
            System.Windows.Point point = e.GetPosition(ADRAW.mf_wpf.Canvas1);


            double X = point.X;
            double Y = point.Y;
            // Runs before the loops below, which test each object with Picked().
            CHitTester.MakeHitList(X, Y);

            // NObjects + 1 is one past the last object and means no target; e.g. with 5 objects, 6
            // means no target. Both targets start there.
            int priority_target = ADRAW.NObjects + 1;
            int second_priority_target = priority_target;

            switch (ADRAW.dragging_what)
            {
                // DRAGGING PROPERTIES ?
                case 4:
                    {

                        int n_object;
                        for (n_object = 1; n_object <= ADRAW.NObjects; n_object += 1)
                        {
                            if (ADRAW.qq[n_object].Picked()) break;
                        }

                        // If no object is picked, the loop ends with n_object at NObjects + 1, the
                        // same no-target value.
                        priority_target = n_object;

                        break;
                    } // case


                // DRAGGING OBSERVED VARIABLE?
                case 1:
                    {
                        // Observed var can only be dropped on a rect.
                        for (second_priority_target = 1; second_priority_target <= ADRAW.NObjects; second_priority_target += 1)
                        {
                            if (ADRAW.qq[second_priority_target].Picked())
                            {
                                if (ADRAW.qq[second_priority_target].o_type == Pd.PDElementType.o_type_rect)
                                {
                                    priority_target = second_priority_target;
                                }
                                // Stopping at the first picked object, even one that is not a
                                // rectangle, leaves second_priority_target at that index, so the
                                // drop is refused there. No picked object leaves it at NObjects +
                                // 1, which later allows a drop on empty canvas.
                                break;
                            }
                        } // for



                        break;
                    } // case



                // DRAGGING OF LATENT
                case 2:
                    {
                        for (int I = 1; I <= ADRAW.NObjects; I += 1)
                        {
                            // A latent can target only the first picked rectangle or ellipse.
                            if (
                                    (ADRAW.qq[I].o_type == Pd.PDElementType.o_type_rect ||
                                    ADRAW.qq[I].o_type == Pd.PDElementType.o_type_ellipse)
                                    &&
                                        ADRAW.qq[I].Picked()

                                )
                            {
                                // can drop on a rect or ellipse.
                                priority_target = I;
                                break;
                            }
                        } // for

                        break;
                    }

                // DRAGGING A VARIABLE ECCETERA.
                case 3:
                    {
                        // Dragging_Int chooses the target kind. Code 1 needs a path, 2 a
                        // covariance, and 4 and 8 a rectangle or ellipse whose Incoming is 0. Code
                        // 16 needs a rectangle or ellipse with Incoming above 0. Other codes leave
                        // no target.
                        switch (ADRAW.Dragging_Int)
                        {
                            case 1: // expression
                                {
                                    for (int I = 1; I <= ADRAW.NObjects; I += 1)
                                    {
                                        if (
                                            (ADRAW.qq[I].o_type == Pd.PDElementType.o_type_path) && ADRAW.qq[I].Picked()
                                        )
                                        {
                                            priority_target = I;
                                            break;
                                        }
                                    } // for




                                    break;
                                } // Expression


                            case 2: // covariance
                                {
                                    for (int I = 1; I <= ADRAW.NObjects; I += 1)
                                    {
                                        if (
                                            (ADRAW.qq[I].o_type == Pd.PDElementType.o_type_covar) && ADRAW.qq[I].Picked()
                                        )
                                        {
                                            priority_target = I;
                                            break;
                                        }
                                    } // for




                                    break;
                                } // Covariance


                            case 4: // variance
                                {
                                    for (int I = 1; I <= ADRAW.NObjects; I += 1)
                                    {
                                        if (ADRAW.qq[I].Incoming == 0 && (ADRAW.qq[I].o_type == Pd.PDElementType.o_type_rect || ADRAW.qq[I].o_type == Pd.PDElementType.o_type_ellipse) && ADRAW.qq[I].Picked())
                                        {
                                            priority_target = I;
                                            break;
                                        }
                                    } // for
                                    break;
                                } // variance


                            case 8: // mean structure
                                {
                                    for (int I = 1; I <= ADRAW.NObjects; I += 1)
                                    {
                                        if (ADRAW.qq[I].Incoming == 0 && (ADRAW.qq[I].o_type == Pd.PDElementType.o_type_rect || ADRAW.qq[I].o_type == Pd.PDElementType.o_type_ellipse) && ADRAW.qq[I].Picked())
                                        {
                                            priority_target = I;
                                            break;
                                        }
                                    } // for




                                    break;
                                } // mean structure


                            case 16: // intercept
                                {
                                    for (int I = 1; I <= ADRAW.NObjects; I += 1)
                                    {
                                        if (ADRAW.qq[I].Incoming > 0 && (ADRAW.qq[I].o_type == Pd.PDElementType.o_type_rect || ADRAW.qq[I].o_type == Pd.PDElementType.o_type_ellipse) && ADRAW.qq[I].Picked())
                                        {
                                            priority_target = I;
                                            break;
                                        }
                                    } // for




                                    break;
                                } // Intercept
                        }// switch(ADRAW.Dragging_Int)
                        break;
                    } // case

            } // switch (ADRAW.dragging_what)




            // Highlights the chosen target; this is skipped when no target was found.
            if (priority_target <= ADRAW.NObjects)
            {
                {
                    ADRAW.qq[priority_target].IsHighlighted = true;
                }
            }


            // Unhighlight if there is no suitable target.
            if (priority_target == (ADRAW.NObjects + 1))
            {
                // With no target, the currently highlighted object is unhighlighted.
                MPicturePD.UnHighlightHighlightedObject();
            }


            // Make target highlighted if there is one.
            if (ADRAW.highlighted_object != 0 && (ADRAW.dragging_what == 1 || ADRAW.dragging_what == 2 || ADRAW.dragging_what == 3 || ADRAW.dragging_what == 4))
            {
                // Allows the drop when ADRAW.highlighted_object is non-zero and the drag kind is 1
                // to 4; this test reads the shared highlight, not priority_target.
                e.Effects = System.Windows.DragDropEffects.All;
            }
            else if ((second_priority_target > ADRAW.NObjects) && (ADRAW.dragging_what == 1))
            {

                // An observed variable may still be dropped where no object is picked;
                // WrappedPicturePD_DragDrop then creates a new one.
                e.Effects = System.Windows.DragDropEffects.All;

            }
            else
            {
                // Every other case refuses the drop, including drag kinds outside 1 to 4.
                e.Effects = System.Windows.DragDropEffects.None;
            }
        }//WpfPD_DragOver
    }
    #endregion

 } 
