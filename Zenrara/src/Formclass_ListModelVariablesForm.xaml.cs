/*
 * A tool window that lists the model's rectangle and ellipse elements by name, with the long label
 * after a tab, sorted case-insensitively. Its bounds are read from the configuration rectangle on
 * load and written back on every move or resize. Closing or pressing Escape only hides it and
 * unchecks its output-menu button, and MakeVisible refreshes the list and shows it again, so one
 * instance is reused. Clicking an entry selects it and hands the list to DATA.List_mousedown, and
 * F1 picks help from the Tag of the element under the mouse.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Rectangle = System.Drawing.Rectangle;
using Keys = System.Windows.Forms.Keys;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows;
using System.Windows.Controls;
using static Zenrara.ADRAW;
using C = ClassLibrary1.Rr;
using static Zenrara.DRAW1;
using static Zenrara.GRAPHOUT;
using Zenrara;
using static Zenrara.Pd;
using static Zenrara.MODULE1;
using static Zenrara.Module1a;
using static Zenrara.Module1b;
using static Zenrara.Module1d;
using static Zenrara.Module1e;
using static ClassLibrary1.GEHandlerModule;

namespace Zenrara
{
    partial class Formclass_ListModelVariablesForm : Window
    {
        public Formclass_ListModelVariablesForm()
        {
            InitializeComponent();
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            try
            {
                C.LocalizeControlsOnWindow(this);
                // The saved bounds are applied before the size and location handlers are attached,
                // so restoring them does not write intermediate values back to the configuration.
                Rectangle z = CConfig.ConfigZenrara.RectangleModelVariables;
                Left = z.Left;
                Top = z.Top;
                Width = z.Width;
                Height = z.Height;

                List1.ToolTip = C.Xr("List of variables in the model");


                SizeChanged += Window_SizeOrLocationChanged;
                LocationChanged += Window_SizeOrLocationChanged;
            }
            catch (Exception ex)
            {
                GEHandler(ex);
            }
        }

        private void Window_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                // WPF keys are converted to WinForms Keys through the virtual-key code, with
                // modifiers rebuilt as flags, because SwitchForms takes WinForms values; it runs
                // for every key before F1 and Escape are checked.
                Keys key = (Keys)KeyInterop.VirtualKeyFromKey(e.Key);
                Keys modifiers = Keys.None;
                if ((Keyboard.Modifiers & ModifierKeys.Shift) != 0) modifiers |= Keys.Shift;
                if ((Keyboard.Modifiers & ModifierKeys.Control) != 0) modifiers |= Keys.Control;
                if ((Keyboard.Modifiers & ModifierKeys.Alt) != 0) modifiers |= Keys.Alt;
                SwitchForms(key, modifiers);
                if (e.Key == Key.F1)
                {
                    ShowContextHelp();
                    e.Handled = true;
                }
                else if (e.Key == Key.Escape && Keyboard.Modifiers == ModifierKeys.None)
                {
                    MakeInvisible();
                    e.Handled = true;
                }
                

            }
            catch (Exception ex)
            {
                GEHandler(ex);
            }
        }
        private void ShowContextHelp()
        {
            // Try to get Tag from the element under the mouse
            Point mouse = Mouse.GetPosition(this);
            HitTestResult hit = VisualTreeHelper.HitTest(this, mouse);
            if (hit != null)
            {
                // Walks from the hit element up through its visual parents and uses the first
                // element whose string Tag contains "/" and gives a help number other than 0 or
                // 999; if none qualifies, the fallback topic is shown.
                for (DependencyObject d = hit.VisualHit; d != null; d = VisualTreeHelper.GetParent(d))
                {
                    if (d is FrameworkElement fe && fe.Tag is string tag && tag.Contains("/"))
                    {
                        int k = ClassLibrary1.CContextHelper.SplitIntegerFromObject(tag, 2);
                        if (k != 0 && k != 999)
                        {
                            Show_help(k);
                            return;
                        }
                    }
                }
            }

            // Default help
            Show_help(89);
        }

        private void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            try
            {
                // Cancelling the close keeps the window object alive so MakeVisible can show it
                // again with its state intact.
                e.Cancel = true;
                MakeInvisible();
            }
            catch (Exception ex)
            {
                GEHandler(ex);
            }
        }

        private void List1_MouseDown(object sender, MouseButtonEventArgs e)
        {
            try
            {
                if (ShowingOutputPD()) return;

                // Find ListBoxItem under the mouse
                DependencyObject originalSource = e.OriginalSource as DependencyObject;
                // A click usually lands on the text inside an item, so parents are climbed until a
                // ListBoxItem is found; a click on empty list space finds none and does nothing.
                while (originalSource != null && !(originalSource is ListBoxItem))
                {
                    originalSource = VisualTreeHelper.GetParent(originalSource);
                }

                ListBoxItem clickedItem = originalSource as ListBoxItem;
                if (clickedItem != null)
                {
                    List1.SelectedItem = clickedItem.Content; // text is the item
                    DATA.List_mousedown(List1, 2);
                }
            }
            catch (Exception ex)
            {
                GEHandler(ex);
            }
        }


        public void MakeInvisible()
        {
            MControls.NewLog(typeof(M.View.VariablesInModel), "Hide", null);
            Hide();
            // Keeps the menu button's checked state in step with the window being hidden.
            ButtonOutMenuUncheck(Cmd.ListModelVariables);
        }

        public void MakeVisible()
        {
            MControls.NewLog(typeof(M.View.VariablesInModel), "Show", null);

            List1.FontFamily = new FontFamily(CConfig.ConfigZenrara.Afont.Name);
            // The configured font size is in points and WPF uses 96 units per inch, so a 9-point
            // font becomes 9 * 96 / 72 = 12.
            List1.FontSize = CConfig.ConfigZenrara.Afont.Size * 96d / 72d;

            List<string> modelVarsWPF = new List<string>();
            // Elements are read from qq using indices 1 through NObjects.
            for (int i = 1; i <= NObjects; i += 1)
            {
                PDElement q = qq[i];
                if (q.o_type == PDElementType.o_type_rect || q.o_type == PDElementType.o_type_ellipse)
                {
                    if (!string.IsNullOrWhiteSpace(q.NameOrCaption))
                    {
                        // Line breaks in a name are turned into spaces so each variable stays on
                        // one list row.
                        if (!string.IsNullOrWhiteSpace(q.LongLabel))
                            modelVarsWPF.Add(ReplaceCrLfWithSpace(q.NameOrCaption) + "\t" + q.LongLabel);
                        else
                            modelVarsWPF.Add(ReplaceCrLfWithSpace(q.NameOrCaption));
                    }
                }
            }
            modelVarsWPF.Sort(StringComparer.OrdinalIgnoreCase);
            var existing = List1.Items.Cast<string>().ToList();
            // The list is rebuilt only when the new entries differ from the current ones in count
            // or in case-insensitive text, so an unchanged model keeps the current selection and
            // scroll position.
            bool same = modelVarsWPF.Count == existing.Count;
            if (same)
            {
                for (int i = 0; i < modelVarsWPF.Count; i++)
                {
                    if (!string.Equals(modelVarsWPF[i], existing[i], StringComparison.OrdinalIgnoreCase))
                    {
                        same = false;
                        break;
                    }
                }
            }
            if (!same)
            {
                List1.Items.Clear();
                foreach (string item in modelVarsWPF) List1.Items.Add(item);
            }

            if (IsVisible == false)
            {
                // The owner is set before Show so the window stays attached to the main drawing
                // window.
                Owner = ADRAW.mf_wpf;
                Show();
            }
        }

        private void Window_SizeOrLocationChanged(object sender, EventArgs e)
        {
            // Bounds are truncated to whole pixels and saved on each change, so the last position
            // survives hiding and later loads.
            CConfig.ConfigZenrara.RectangleModelVariables = new System.Drawing.Rectangle((int)Left, (int)Top, (int)Width, (int)Height);
        }
    }
}
