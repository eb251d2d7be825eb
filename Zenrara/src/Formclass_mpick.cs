/*
 * A WPF dialog that copies the main window's group, model and style lists into its own list boxes,
 * lets the user select combinations, and prints or previews one page for each accepted group,
 * model and style combination. Printing runs the printer and selection checks in PrintBegin,
 * paints the main canvas white, tests every index triple in PrintPage, and finally hands the brush
 * captured at construction to PrintEnd to restore. Row 0 of List2 is an added input-spec entry, so
 * real models sit one row later than in the main window. F1 opens help chosen from the Tag of the
 * control under the mouse.
 */
#nullable disable
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace Zenrara;

internal partial class Formclass_mpick : Window
{
    private bool MeIsLoaded = false;
    private bool MeHasBeenActivatedOnce;
    /// <summary>
    /// The main canvas background is captured once, when the form is constructed, so that PrintEnd
    /// can put it back after printing has painted the canvas white.
    /// </summary>
    private readonly Brush oldCanvas1BackgroundBrush = ADRAW.mf_wpf.Canvas1.Background;

    public Formclass_mpick()
    {
        // Reset before the first Activated, which WPF raises before Loaded, so that the lists get
        // filled from the current main-window state.
        this.MeHasBeenActivatedOnce = false;
        this.InitializeComponent();
    }

    /// <summary>
    /// Only item strings and a single selected index are copied, so a multi-selection in the old
    /// list is not carried over.
    /// </summary>
    public void DuplicateListbox(ListBox NewList, CMyListBox OldList)
    {
        NewList.Items.Clear();
        for (int index = 0; index < OldList.ItemsCount(); index = checked(index + 1))
        {
            NewList.Items.Add(OldList.ItemString(index));
        }
        int selectedIndex = OldList.SelectedIndex;
        NewList.SelectedIndex = selectedIndex;
    }

    private void Command2_Click(object sender, RoutedEventArgs e)
    {
        try
        {
            MPicturePD.UnHighlightHighlightedObject();
            this.Close();
        }
        catch (Exception ex)
        {
            ClassLibrary1.GEHandlerModule.GEHandler(ex);
        }
    }

    private void Window_Activated(object sender, EventArgs e)
    {
        // The lists are filled on the first activation only, so later activations of the window
        // keep the user's selections.
        if (this.MeHasBeenActivatedOnce)
            return;
        try
        {
            this.DuplicateListbox(this.List1, ADRAW.cmf.MFGroupList);
            this.DuplicateListbox(this.StyleList, ADRAW.cmf.MFstyleList);
            this.List2.Items.Clear();
            // This synthetic row 0 shifts every model down by one, and PrintPage passes the row
            // index unchanged, so row 0 stands for the input spec.
            this.List2.Items.Add(ClassLibrary1.Rr.Xr("224_Model spec (input)"));
            for (int num2 = 0; num2 < ADRAW.cmf.MFmodelList.ItemsCount(); num2 = checked(num2 + 1))
            {
                this.List2.Items.Add(ADRAW.cmf.MFmodelList.ItemString(num2));
            }
            // When ButtonInput is checked, the input row is preselected; otherwise the main list's
            // selection is shifted by one, so main index 2 becomes List2 index 3.
            this.List2.SelectedIndex = !ADRAW.mf_wpf.ButtonInput.IsChecked.GetValueOrDefault() ? checked(ADRAW.cmf.MFmodelList.SelectedIndex + 1) : 0;
            // The flag is set only after all lists are filled, so if filling throws, the next
            // activation tries again.
            this.MeHasBeenActivatedOnce = true;
        }
        catch (Exception ex)
        {
            ClassLibrary1.GEHandlerModule.GEHandler(ex);
        }
    }

    private void Window_Loaded(object sender, RoutedEventArgs e)
    {
        try
        {
            ClassLibrary1.Rr.LocalizeControlsOnWindow(this);
            try
            {
                // A failure to focus is ignored so that the window is still marked as loaded.
                this.printc.Focus();
            }
            catch (Exception)
            {
            }

            this.MeIsLoaded = true;
        }
        catch (Exception ex)
        {
            ClassLibrary1.GEHandlerModule.GEHandler(ex);
        }
    }

    private void Window_Closing(object sender, CancelEventArgs e)
    {
        try
        {
            GRAPHOUT.ShowCurrentModelGroup();
            MPicturePD.UnHighlightHighlightedObject();
        }
        catch (Exception ex)
        {
            ClassLibrary1.GEHandlerModule.GEHandler(ex);
        }
    }

    private void Window_PreviewKeyDown(object sender, KeyEventArgs e)
    {
        string str = null;
        if (e.Key != Key.F1)
            return;
        
        // Get position relative to this window control
        var positionRelativeToWindow = Mouse.GetPosition(relativeTo: this);
        // HitTest, i.e. check if the mouse is directly over the current window
        HitTestResult result = VisualTreeHelper.HitTest(reference: this, positionRelativeToWindow);
        
        // Look for a nearby element
        // https://learn.microsoft.com/en-us/dotnet/api/system.windows.media.visualtreehelper.hittest
        // https://stackoverflow.com/questions/42051684/tree-walking-using-visualtreehelper
        if (result is not null)
        {
            var node = result.VisualHit;
            // The walk climbs from the element hit up through its visual parents; the first
            // FrameworkElement whose Tag string contains "/" and yields a number other than 0 or
            // 999 picks the help topic, and otherwise topic 44 is shown.
            while (node is not null)
            {
                var feNode = node as FrameworkElement;
                if (feNode is not null)
                {
                    str = feNode.Tag as string;
                    if (str != null && str.Contains("/"))
                    {
                        int num = ClassLibrary1.CContextHelper.SplitIntegerFromObject((object)str, 2);
                        if (num != 0 && num != 999)
                        {
                            DRAW1.Show_help(num);
                            e.Handled = true;
                            return;
                        }
                    }
                }

                node = VisualTreeHelper.GetParent(reference: node);
            }
        }


        DRAW1.Show_help(44);
        e.Handled = true;
    }

    /// <summary>
    /// Shows a message and returns true when MODULE2 has no print queue, which stops printing
    /// before anything else runs.
    /// </summary>
    private bool ThereIsNoDefaultPrinter()
    {
        if (MODULE2.ThePrintQueue is null)
        {
            int num = (int)MessageBox.Show(ClassLibrary1.Rr.Xr("11715_There is no default printer."));
            return true;
        }
        return false;
    }

    private void Printc_Click(object sender, RoutedEventArgs e)
    {
        this.PrintOrPrintPreviewClick(false);
    }

    private void PrintOrPrintPreviewClick(bool preview)
    {
        try
        {
            if (this.ThereIsNoDefaultPrinter())
                return;
            Module1c.UpdatePrinterResolution();
            if (!this.PrintBegin())
                return;
            // The canvas is painted white only after PrintBegin has succeeded, so a rejected start
            // leaves the background unchanged.
            ADRAW.mf_wpf.Canvas1.Background = Brushes.White;
            // Every triple is tried, with groups in the outer loop and styles in the inner one;
            // for example 3 groups, 4 List2 rows and 2 styles give 24 PrintPage calls, and
            // PrintPage decides which of them print.
            for (int index1 = 0; index1 < this.List1.Items.Count; index1 = checked(index1 + 1))
            {
                for (int index2 = 0; index2 < this.List2.Items.Count; index2 = checked(index2 + 1))
                {
                    for (int index3 = 0; index3 < this.StyleList.Items.Count; index3 = checked(index3 + 1))
                    {
                        this.PrintPage(index1, index2, index3, preview);
                    }
                }
            }
            this.PrintEnd(preview);
        }
        catch (Exception ex)
        {
            this.DisplayPrintError(ex);
        }
    }

    private int PrintPage(int ListI, int ListJ, int ListK, bool preview)
    {
        try
        {
            // A page prints when both the group and the model row are selected; for model rows
            // other than 0 the style must also be selected, while row 0 prints only with style
            // index 0, so the input spec prints once per group. The style is passed 1-based, and
            // the model index comes before the group index.
            if (this.List1.SelectedItems.Contains(this.List1.Items[ListI]) && this.List2.SelectedItems.Contains(this.List2.Items[ListJ]) && (ListJ != 0 ? (this.StyleList.SelectedItems.Contains(this.StyleList.Items[ListK]) ? 1 : 0) : (ListK == 0 ? 1 : 0)) != 0)
                return Module1e.Print_model_group(ListJ, ListI, checked(1 + ListK), preview);
        }
        catch (Exception ex)
        {
            ClassLibrary1.GEHandlerModule.GEHandler(ex);
            // Returns 1 after an error, 0 when the triple is skipped, and otherwise the result of
            // Print_model_group; the printing loop ignores this value.
            return 1;
        }
        return 0;
    }

    private bool PrintBegin()
    {
        try
        {
            // A style must be selected even when only the input row is chosen, although that row
            // ignores the style selection.
            if (this.List1.SelectedItems.Count < 1 || this.List2.SelectedItems.Count < 1 || this.StyleList.SelectedItems.Count < 1)
            {
                ClassLibrary1.Rr.XrMsgBox("225_You must pick at least one group, one model and one style.");
                return false;
            }
            // The orientation is set before the paper size check.
            MODULE2.gPrinterDummy.Orientation = ADRAW.gGraphicOrientation;
            if (MODULE2.Paper_too_small())
                return false;
            Module1e.UpdateCaptionDateTime();
            // Pages are produced only when the main window's PrintPreviewBegin returns true.
            return ADRAW.mf_wpf.PrintPreviewBegin();
        }
        catch (Exception ex)
        {
            ClassLibrary1.GEHandlerModule.GEHandler(ex);
            return false;
        }
    }

    private void PrintEnd(bool preview)
    {
        ADRAW.mf_wpf.PrintEnd(preview, this.oldCanvas1BackgroundBrush);
    }

    private void BtnPrintPreview_Click(object sender, RoutedEventArgs e)
    {
        this.PrintOrPrintPreviewClick(true);
    }

    private void List2_SelectionChanged(object sender, SelectionChangedEventArgs e)
    {
        this.DeselectNonexistentPathDiagrams();
    }

    private void List2_KeyUp(object sender, KeyEventArgs e)
    {
        this.DeselectNonexistentPathDiagrams();
    }

    private void DeselectNonexistentPathDiagrams()
    {
        // The loop starts at 1 so that the input row is never deselected; any model row whose text
        // lacks the "OK: " prefix is unselected.
        for (int index = 1; index < this.List2.Items.Count; index = checked(index + 1))
        {
            string str = Convert.ToString(this.List2.Items[index]);
            if (!str.StartsWith("OK: "))
            {
                DependencyObject objectForItem = this.List2.ItemContainerGenerator.ContainerFromIndex(index: index);
                // ContainerFromIndex returns null for items whose containers have not been
                // generated, and those rows are skipped.
                if (objectForItem != null)
                    ((ListBoxItem)objectForItem).IsSelected = false;
            }
        }
    }

    private void DisplayPrintError(Exception ex)
    {
        // The localized message is followed by a blank line and the exception's own message.
        int num = (int)MessageBox.Show(ClassLibrary1.Rr.Xr("11711_An error occurred while attempting to print.") + "\r\n\r\n" + ex.Message);
    }

    /// <summary>
    /// The focused list box gets a darker border, and the LostKeyboardFocus handler below restores
    /// the control colour.
    /// </summary>
    private void ListBox_GotKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
    {
        ((Control)sender).BorderBrush = (Brush)SystemColors.ControlDarkDarkBrush;
    }

    private void ListBox_LostKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
    {
        ((Control)sender).BorderBrush = (Brush)SystemColors.ControlBrush;
    }
}
