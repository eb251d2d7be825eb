/*
 * Runs the main window's tidy-up pass, prints or previews the drawing canvas through a temporary
 * XPS file, reacts to double-clicks on diagram elements, and handles keyboard shortcuts, including
 * F1 context help. Printing is a fixed sequence: PrintPreviewBegin recreates the XPS file and
 * opens a batch collator, PrintCanvas1 writes the canvas into that batch, and PrintEnd closes the
 * batch, restores the canvas background, and then either prints the file through a print dialog or
 * shows it in a viewer window. These calls share the collator, the XPS document, the file path,
 * the canvas and the print dialog through fields. F1 help scans menus first, then toolbars, then a
 * fixed list of controls, and stops at the first hovered element whose Tag gives help.
 */
using System;
using System.IO;
using System.Windows;
using System.Windows.Xps;
using System.Windows.Xps.Packaging;

using ActiproSoftware.Text;
using ActiproSoftware.Text.Implementation;
using ActiproSoftware.Text.Utility;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;
using ActiproSoftware.Windows.Media;

using System.Windows.Documents;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media.Effects;

namespace Zenrara
{
    public partial class wpf_Mform : Window
    {
        /// <summary>
        /// The flag is set on entry and cleared in finally, so a call made while a CleanUp is
        /// already running returns at once and does nothing.
        /// </summary>
        private void CleanUp()
        {
            if (this.c01a7739c755a58c36c0061c53cca674d)
                return;

            try
            {
                this.c01a7739c755a58c36c0061c53cca674d = true;

                // One-shot step: while the flag is true the pending-state check runs once, and the
                // message box appears only if that check fails. The flag is then cleared either
                // way, so later calls skip this step until something sets it again.
                if ((this.ce33eb6650363bc1124ac9ee24451ae47 == true))
                {
                    if ((CheckPendingState() == false))
                    {
                        Microsoft.VisualBasic.Interaction.MsgBox(GetLicenseMessage(), Microsoft.VisualBasic.MsgBoxStyle.SystemModal, Appharbor.xr(85455));
                    }
                    this.ce33eb6650363bc1124ac9ee24451ae47 = false;
                }

                // Reference-style counter: the engine is stopped, freed and its state reset only
                // on the call that brings the count to zero, and a count already at zero is left
                // alone. Example: a count of 2 becomes 1 with the engine still running; the next
                // call takes it to 0 and shuts the engine down.
                if ((this.c0bd614c432494046c0baaa0b53bba827 > 0))
                {
                    this.c0bd614c432494046c0baaa0b53bba827--;
                    if ((this.c0bd614c432494046c0baaa0b53bba827 == 0))
                    {
                        EngineModule.StopEngine();
                        EngineModule.freeEngine();
                        Module1_ami.oEngineState.Reset();
                    }
                }

                // The licence check runs on every call. The message is shown only on the first
                // failure because the flag is never reset here, but the window is closed on every
                // failure.
                System.Windows.Forms.Form pMessage = new OnDevelopmentMessages();
                if ((LibraryColorAccess.CSpSecurity.LicenseIsGood(pMessage) == false))
                {
                    if ((this.cc54134d6aa10fb79ade3c1f14350220e == false))
                    {
                        this.cc54134d6aa10fb79ade3c1f14350220e = true;
                        LibraryColorAccess.CSpSecurity.ShowMessage();
                    }
                    this.Close();
                }
            }
            catch (Exception ex)
            {
                // Any exception from the steps above goes to the shared handler, and the finally
                // block still clears the re-entry flag.
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
            finally
            {
                this.c01a7739c755a58c36c0061c53cca674d = false;
            }
        }

        /// <summary>
        /// Two-step lookup: a key string is fetched with Appharbor.xr and then passed to
        /// ClassLibrary1.rr.xr, which returns the message text.
        /// </summary>
        private String GetLicenseMessage()
        {
            String PID = Appharbor.xr(98516);
            String tmp = ClassLibrary1.rr.xr(PID);
            return tmp;
        }

        /// <summary>
        /// Must run before PrintCanvas1 and PrintEnd, because both use the collator and document
        /// fields set here. Deleting the file first lets the new package start empty; File.Delete
        /// does not throw when the file is absent. Always returns true, and file or packaging
        /// errors propagate to the caller.
        /// </summary>
        public Boolean PrintPreviewBegin()
        {
            System.IO.File.Delete(cc5f8cfe63c43f1628d0edb26325c274b);

            c073e5f2f5c9aab9e8988277e119da784 = new XpsDocument(cc5f8cfe63c43f1628d0edb26325c274b, FileAccess.ReadWrite);
            XpsDocumentWriter xpsdw = System.Windows.Xps.Packaging.XpsDocument.CreateXpsDocumentWriter(c073e5f2f5c9aab9e8988277e119da784);
            cda4c8de9804ee9139c0b532c797236bb = (VisualsToXpsDocument)xpsdw.CreateVisualsCollator();
            // Batch mode lets each later Write call add a page to the same document until
            // EndBatchWrite is called.
            cda4c8de9804ee9139c0b532c797236bb.BeginBatchWrite();

            return true;
        }

        /// <summary>
        /// The batch must be ended and the package closed before the file is reopened read-only
        /// below; otherwise the pages may not be flushed and the file stays open for writing.
        /// </summary>
        public void PrintEnd(Boolean preview, System.Windows.Media.Brush oldBrush)
        {
            cda4c8de9804ee9139c0b532c797236bb.EndBatchWrite();
            c073e5f2f5c9aab9e8988277e119da784.Close();

            PrintDrawingAreaBackground(oldBrush);

            if ((preview == false))
            {
                // The dialog is created on first use and kept in a field, so the same instance is
                // reused across print jobs. Its queue is reset to the default printer each time.
                if ((c4c99b7d1d4330e0fa8b0e2145c750f48 == null))
                {
                    c4c99b7d1d4330e0fa8b0e2145c750f48 = new System.Windows.Controls.PrintDialog();
                }

                String paperName = "";
                Boolean usingLandscape = false;
                // Paper name and orientation are filled by reference. If the call leaves them
                // unchanged, the starting values stand, which gives portrait orientation and no
                // paper-size match.
                Module1_ami.oPrintSettings.GetPrinterInfo(ref paperName, ref usingLandscape);
                c4c99b7d1d4330e0fa8b0e2145c750f48.PrintQueue = System.Printing.LocalPrintServer.GetDefaultPrintQueue();

                if (usingLandscape)
                {
                    System.Printing.PrintTicket x = c4c99b7d1d4330e0fa8b0e2145c750f48.PrintTicket;
                    x.PageOrientation = System.Printing.PageOrientation.Landscape;
                }
                else
                {
                    System.Printing.PrintTicket x = c4c99b7d1d4330e0fa8b0e2145c750f48.PrintTicket;
                    x.PageOrientation = System.Printing.PageOrientation.Portrait;
                }

                // The paper name is compared with five looked-up strings in turn. A name that
                // matches none leaves the ticket's current media size as it is.
                if ((paperName == Appharbor.xr(98654)))
                {
                    /*(PAPER_A4)*/
                    c4c99b7d1d4330e0fa8b0e2145c750f48.PrintTicket.PageMediaSize = new System.Printing.PageMediaSize(System.Printing.PageMediaSizeName.ISOA4);
                }
                else if ((paperName == Appharbor.xr(98659)))
                {
                    /*(PAPER_A5)*/
                    System.Printing.PrintTicket x = c4c99b7d1d4330e0fa8b0e2145c750f48.PrintTicket;
                    x.PageMediaSize = new System.Printing.PageMediaSize(System.Printing.PageMediaSizeName.ISOA5);
                }
                else if ((paperName == Appharbor.xr(98664)))
                {
                    /*(PAPER_A6)*/
                    System.Printing.PrintTicket x = c4c99b7d1d4330e0fa8b0e2145c750f48.PrintTicket;
                    x.PageMediaSize = new System.Printing.PageMediaSize(System.Printing.PageMediaSizeName.ISOA6);
                }
                else if ((paperName == Appharbor.xr(98669)))
                {
                    /*(PAPER_LETTER)*/
                    c4c99b7d1d4330e0fa8b0e2145c750f48.PrintTicket.PageMediaSize = new System.Printing.PageMediaSize(System.Printing.PageMediaSizeName.NorthAmericaLetter);
                }
                else if ((paperName == Appharbor.xr(98682)))
                {
                    /*(PAPER_LEGAL)*/
                    System.Printing.PrintTicket x = c4c99b7d1d4330e0fa8b0e2145c750f48.PrintTicket;
                    x.PageMediaSize = new System.Printing.PageMediaSize(System.Printing.PageMediaSizeName.NorthAmericaLegal);
                }
                else
                {
                }

                // ShowDialog returns a nullable bool, so only an explicit true prints. Cancelling
                // or closing the dialog skips printing, and the XPS file is kept on disk.
                if (c4c99b7d1d4330e0fa8b0e2145c750f48.ShowDialog() == true)
                {
                    // The finished file is opened read-only and sent to the queue and ticket held
                    // by the dialog after the user closes it, so the user's choices there override
                    // the defaults set above.
                    XpsDocument doc = new XpsDocument(cc5f8cfe63c43f1628d0edb26325c274b, FileAccess.Read);
                    System.Windows.Xps.XpsDocumentWriter writer = System.Printing.PrintQueue.CreateXpsDocumentWriter(c4c99b7d1d4330e0fa8b0e2145c750f48.PrintQueue);

                    try
                    {
                        // WriteAsync returns before printing has finished. doc.Close then runs
                        // once the write has completed.
                        writer.WritingCompleted += (s, a) => doc.Close();
                        writer.WriteAsync(doc.GetFixedDocumentSequence(), c4c99b7d1d4330e0fa8b0e2145c750f48.PrintTicket);
                    }
                    catch (Exception ex)
                    {
                    }
                }
            }
            else
            {
                // Preview path: the page sequence is shown in a modal viewer fitted to at most
                // three pages across. The package is closed only after the window closes, because
                // the viewer reads its pages from the open document.
                XpsDocument doc = new XpsDocument(cc5f8cfe63c43f1628d0edb26325c274b, FileAccess.Read);
                FixedDocumentSequence imgDoc = doc.GetFixedDocumentSequence();
                WindowDocViewer docV = new WindowDocViewer();

                docV.docViewer1.Document = imgDoc;
                docV.docViewer1.MaxPagesAcross = 3;
                docV.docViewer1.FitToMaxPagesAcross();

                docV.ShowDialog();
                doc.Close();
            }


        }

        /// <summary>
        /// Puts the given brush back as the canvas background. PrintEnd calls it with the brush its
        /// caller passed in, after the batch has been written.
        /// </summary>
        void PrintDrawingAreaBackground(System.Windows.Media.Brush c)
        {
            c158b33cf1ceeb52715bd2d800dc8e595.Background = c;
        }

        /// <summary>
        /// Writes the canvas as it currently looks as one page in the open batch. It returns 0 on
        /// success and 1 on any exception, including a cancelled print. PrintPreviewBegin must have
        /// run first.
        /// </summary>
        public int PrintCanvas1(Boolean preview)
        {
            try
            {
                cda4c8de9804ee9139c0b532c797236bb.Write(c158b33cf1ceeb52715bd2d800dc8e595);
            }
            catch (System.Printing.PrintingCanceledException ex)
            {
                return 1;
            }
            catch (Exception ex)
            {
                return 1;
            }


            return 0;
        }

        /// <summary>
        /// Every scroll change of the viewer is forwarded to MainModule.OnMouseWheel, whatever
        /// caused the scroll.
        /// </summary>
        private void MyScrollViewer_ScrollChanged(object sender, ScrollChangedEventArgs e)
        {
            MainModule.OnMouseWheel();
        }

        /// <summary>
        /// Reacts only to double-clicks. The element is looked up at the click point relative to
        /// the canvas. The empty branches leave the event unhandled for those element and command
        /// pairs, so it passes on to other handlers. Branch order matters: for example, an ellipse
        /// while Indicator is the command never reaches the PropObject check.
        /// </summary>
        private void Canvas1_PreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            if ((e.ClickCount == 2))
            {
                PDElement pE = DiagramModule.GetPDElement(e.GetPosition(c158b33cf1ceeb52715bd2d800dc8e595));
                if ((pE != null))
                {
                    if ((pE.o_type == pd.PDElementType.o_type_ellipse) && (Module1_ami.gCommand == Module1_ami.Cmd.Indicator))
                    {
                    }
                    else if ((pE.IsLatentVariable() == true) && (Module1_ami.gCommand == Module1_ami.Cmd.Rotate))
                    {
                    }
                    else if ((pE.IsLatentVariable() == true) && (Module1_ami.gCommand == Module1_ami.Cmd.Reflect))
                    {
                    }
                    else if ((pE.IsVariable() == true) && (Module1_ami.gCommand == Module1_ami.Cmd.Unique))
                    {
                    }
                    else if ((pE.IsVariable() == true) && (Module1_ami.gCommand == Module1_ami.Cmd.Toggle))
                    {
                    }
                    else if ((pE.IsVariable() == true) && (Module1_ami.gCommand == Module1_ami.Cmd.Pretty))
                    {
                    }
                    else if ((IsCommandActive(Module1_ami.Cmd.PropObject)))
                    {
                        // Only this branch acts: it highlights the element, opens the properties
                        // window, and marks the click handled so it goes no further.
                        pE.Highlighted = true;
                        WindowModule.showWindowDObject(Module1_ami.Cmd.PropObject);
                        e.Handled = true;
                    }
                    else
                    {
                    }
                }
            }
        }

        /// <summary>
        /// With no selection the list box itself gets focus; otherwise focus goes to the selected
        /// item's container, so Tab navigation starts from that item.
        /// </summary>
        private void enableTabFocus(System.Windows.Controls.ListBox l)
        {
            try
            {
                if ((l.SelectedIndex == (-1)))
                {
                    l.Focus();
                }
                else
                {
                    // ContainerFromIndex returns null when no container has been generated for
                    // that index. The exception that follows is caught below, and only a trace
                    // line is written.
                    System.Windows.Controls.ListBoxItem lbi1 = ((System.Windows.Controls.ListBoxItem)(l.ItemContainerGenerator.ContainerFromIndex(l.SelectedIndex)));
                    lbi1.Focus();
                }
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(Appharbor.xr(98693));
            }
        }

        /// <summary>
        /// The Ctrl shortcuts need Control to be the only modifier, because Modifiers is compared
        /// for equality; Ctrl+Shift+1 therefore matches nothing here. Keys are read with
        /// Keyboard.IsKeyDown, not e.Key, and are tested in the order 1 to 7, then F10, so the
        /// first key found held down wins.
        /// </summary>
        private void wpf_Mform_KeyDown(object sender, KeyEventArgs e)
        {
            if ((ModifierKeys.Control == Keyboard.Modifiers))
            {
                if (Keyboard.IsKeyDown(Key.D1))
                {
                    enableTabFocus(GroupListBase);
                    e.Handled = true;
                    return;
                }
                else if (Keyboard.IsKeyDown(Key.D2))
                {
                    enableTabFocus(ModelListBase);
                    e.Handled = true;
                    return;
                }
                else if (Keyboard.IsKeyDown(Key.D3))
                {
                    enableTabFocus(StyleListBase);
                    e.Handled = true;
                    return;
                }
                else if (Keyboard.IsKeyDown(Key.D4))
                {
                    enableTabFocus(wpfListBoxRemark);
                    e.Handled = true;
                    return;
                }
                else if (Keyboard.IsKeyDown(Key.D5))
                {
                    enableTabFocus(ListboxAmwFiles);
                    e.Handled = true;
                    return;
                }
                else if (Keyboard.IsKeyDown(Key.D6))
                {
                    // The tab control gets focus first; in syntax view, focus then moves on into
                    // the editor.
                    TabControlView.Focus();
                    if ((IsSyntaxView()))
                    {
                        editor.Focus();
                    }
                    e.Handled = true;
                    return;
                }
                else if (Keyboard.IsKeyDown(Key.D7))
                {
                    Cmd101_Observed_Button.Focus();
                    e.Handled = true;
                    return;
                }
                else if (Keyboard.IsKeyDown(Key.F10))
                {
                    // Which toggle runs depends on whether ButtonInput is checked, and each branch
                    // calls its toggle twice in a row. The key is marked handled even when
                    // ButtonOutput is disabled and nothing is toggled.
                    if (ButtonOutput.IsEnabled)
                    {
                        if ((ButtonInput).IsChecked == true)
                        {
                            ToggleFastSlow();
                            ToggleFastSlow();
                        }
                        else
                        {
                            ToggleSlowFast();
                            ToggleSlowFast();
                        }
                    }
                    e.Handled = true;
                    return;
                }
            }


            // An unmatched Ctrl combination falls through to here. For example, Ctrl+F1 is not
            // exactly Shift, so it takes the context-help search below rather than opening the
            // fixed help file.
            if (e.Key == Key.F1)
            {
                if (ModifierKeys.Shift == Keyboard.Modifiers)
                {
                    String pathfn = Appharbor.xr(98746);
                    ClassLibrary1.Su.ShowHelpByFileName(pathfn);
                }
                else
                {
                    // Search order within each top-level menu: hovered second-level items, then
                    // their hovered third-level leaves, then the second-level item itself, and
                    // finally the top-level item. The deepest hovered entry with a non-empty Tag
                    // wins, and showing help ends the handler.
                    foreach (System.Windows.Controls.MenuItem Item1 in c4233cf6498d7fbadfc6f6bda6b4facab.Items)
                    {
                        foreach (object oItem2 in Item1.Items)
                        {
                            System.Windows.Controls.MenuItem Item2 = oItem2 as System.Windows.Controls.MenuItem;
                            if ((Item2 != null) && (Item2.IsMouseOver == true))
                            {
                                // A ContextHelp tag is checked before the leaf test, so such an
                                // item opens the fixed help file even if it has children.
                                if (Item2.Tag is Zenrara.contextHelper_CxHID.ContextHelp)
                                {
                                    String pathfn = Appharbor.xr(98763);
                                    ClassLibrary1.Su.ShowHelpByFileName(pathfn);
                                    return;
                                }

                                if (Item2.Items.Count == 0)
                                {
                                    if (Item2.Tag != null)
                                    {
                                        if (!String.IsNullOrEmpty(Item2.Tag.ToString()))
                                        {
                                            MainModule.oContextHelper.ShowByContextID(Item2.Tag.ToString());
                                            return;
                                        }
                                    }
                                }
                                else
                                {
                                    foreach (object oItem3 in Item2.Items)
                                    {
                                        System.Windows.Controls.MenuItem Item3 = oItem3 as System.Windows.Controls.MenuItem;
                                        // The as-cast leaves Item3 null for items that are not
                                        // menu items, such as separators, and this check skips
                                        // them.
                                        if (Item3 is System.Windows.Controls.MenuItem)
                                        {
                                            if (Item3.IsMouseOver == true)
                                            {
                                                if (Item3.Items.Count == 0)
                                                {
                                                    if (Item3.Tag != null)
                                                    {
                                                        if (!String.IsNullOrEmpty(Item3.Tag.ToString()))
                                                        {
                                                            MainModule.oContextHelper.ShowByContextID(Item3.Tag.ToString());
                                                            return;
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                    }

                                    // The submenu's own Tag is used only when none of its hovered
                                    // children gave help.
                                    if ((Item2.IsMouseOver == true))
                                    {
                                        if (Item2.Tag != null)
                                        {
                                            if (!String.IsNullOrEmpty(Item2.Tag.ToString()))
                                            {
                                                MainModule.oContextHelper.ShowByContextID(Item2.Tag.ToString());
                                                return;
                                            }
                                        }
                                    }
                                }
                            }
                        }

                        // The top-level item's Tag is tried last, after all of its children have
                        // been scanned.
                        if ((Item1.IsMouseOver == true))
                        {
                            if (Item1.Tag != null)
                            {
                                if (!String.IsNullOrEmpty(Item1.Tag.ToString()))
                                {
                                    MainModule.oContextHelper.ShowByContextID(Item1.Tag.ToString());
                                    return;
                                }
                            }
                        }
                    }


                    // Each toolbar is given focus as it is scanned, so focus ends on the last
                    // toolbar scanned unless a match returns earlier.
                    foreach (System.Windows.Controls.ToolBar t in ToolBarTray1.ToolBars)
                    {
                        t.Focus();
                        // Only toolbar items that are ToggleButtons are checked; items of any
                        // other type, and hovered buttons with a null Tag, are skipped.
                        foreach (object oItem in t.Items)
                        {
                            System.Windows.Controls.Primitives.ToggleButton oCtrl = oItem as System.Windows.Controls.Primitives.ToggleButton;
                            if ((oCtrl != null) && (oCtrl.IsMouseOver == true) && (oCtrl.Tag != null))
                            {
                                if (!String.IsNullOrEmpty(oCtrl.Tag.ToString()))
                                {
                                    MainModule.oContextHelper.ShowByContextID(oCtrl.Tag.ToString());
                                    return;
                                }
                            }
                        }
                    }


                    // isSelectedTabIndex shows help itself and returns true on success. The ||
                    // chain therefore stops at the first control that shows help, and only when
                    // none does is the default help file opened. A hovered control with an empty
                    // Tag returns false, so the chain carries on past it.
                    if ((isSelectedTabIndex(GroupListBase)) || (isSelectedTabIndex(ModelListBase)) || (isSelectedTabIndex(StyleListBase)) || (isSelectedTabIndex(wpfListBoxRemark)) || (isSelectedTabIndex(ListboxAmwFiles)) || (isSelectedTabIndex(ButtonInput)) || (isSelectedTabIndex(ButtonOutput)) || (isSelectedTabIndex(ToolBarTray1)) || (isSelectedTabIndex(StatusBar1)) || (isSelectedTabIndex(TabPathDiagram)) || (isSelectedTabIndex(editor)) || (isSelectedTabIndex(errorListView)) || (isSelectedTabIndex(TabSyntax)))
                    {
                    }
                    else if ((ClassLibrary1.Su.ShowHelpByFileName(Appharbor.xr(98746))))
                    {
                    }
                }

            }
        }

        /// <summary>
        /// Returns true only when the control exists, is hovered, has a Tag whose text is not
        /// empty, and the help call reports success. Every other case returns false.
        /// </summary>
        private Boolean isSelectedTabIndex(System.Windows.FrameworkElement c)
        {
            Boolean isSelected;
            if ((c != null))
            {
                isSelected = c.IsMouseOver;
            }
            else
            {
                isSelected = false;
            }
            if ((isSelected == true))
            {
                if ((c.Tag != null))
                {
                    if (!String.IsNullOrEmpty(c.Tag.ToString()))
                    {
                        return ClassLibrary1.HelpHelper.ShowByFileNameOrContextID(c.Tag.ToString());
                    }
                }
            }

            return false;
        }
    }

}
