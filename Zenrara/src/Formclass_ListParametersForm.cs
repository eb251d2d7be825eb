/*
 * A WPF tool window that lists the model's parameters in a tree, grouped by parameter kind.
 * MakeVisible rebuilds the tree from ADRAW.MakeSymbolList and shows the window, owned by
 * ADRAW.mf_wpf, on first display. Closing the window or pressing Escape hides it and unchecks its
 * menu button, so the same instance is reused. Dragging a parameter leaf writes the shared ADRAW
 * dragging fields before the drag starts. The window's bounds are read from
 * CConfig.ConfigZenrara.RectangleParameters on load and written back after every move or resize.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace Zenrara
{
    internal partial class Formclass_ListParametersForm : Window
    {
        public Formclass_ListParametersForm()
        {
            InitializeComponent();
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            try
            {
                ClassLibrary1.Rr.LocalizeControlsOnWindow(this);
                Rectangle rectangle = CConfig.ConfigZenrara.RectangleParameters;
                this.Left = rectangle.Left;
                this.Top = rectangle.Top;
                this.Width = (double)rectangle.Width;
                this.Height = (double)rectangle.Height;
                Tree1.ToolTip = ClassLibrary1.Rr.Xr("List of parameters in the model");
                // The handlers are attached only after the stored bounds are applied, so restoring
                // the bounds does not immediately write them back through
                // Window_SizeOrLocationChanged.
                this.SizeChanged += new SizeChangedEventHandler(this.Window_SizeOrLocationChanged);
                this.LocationChanged += new EventHandler(this.Window_SizeOrLocationChanged);
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        private void Window_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                // The WPF key and modifiers are turned into a WinForms Keys value plus
                // Shift/Control/Alt flags for SwitchForms. For example, Ctrl+Shift+X gives
                // keysValue X and none_flags Shift|Control.
                System.Windows.Forms.Keys keysValue = (System.Windows.Forms.Keys)System.Windows.Input.KeyInterop.VirtualKeyFromKey(e.Key);
                System.Windows.Forms.Keys none_flags = System.Windows.Forms.Keys.None;
                if ((Keyboard.Modifiers & ModifierKeys.Shift) != ModifierKeys.None)
                    none_flags |= System.Windows.Forms.Keys.Shift;
                if ((Keyboard.Modifiers & ModifierKeys.Control) != ModifierKeys.None)
                    none_flags |= System.Windows.Forms.Keys.Control;
                if ((Keyboard.Modifiers & ModifierKeys.Alt) != ModifierKeys.None)
                    none_flags |= System.Windows.Forms.Keys.Alt;
                Zenrara.Module1e.SwitchForms(keysValue, none_flags);
                // SwitchForms has already seen every key, including F1 and Escape. Escape hides
                // the window only when no modifier is held, so Shift+Escape is not handled here.
                if (e.Key == System.Windows.Input.Key.F1)
                {
                    this.ShowContextHelp();
                    e.Handled = true;
                }
                else if ((e.Key == System.Windows.Input.Key.Escape) && (Keyboard.Modifiers == ModifierKeys.None))
                {
                    this.MakeInvisible();
                    e.Handled = true;
                }
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// Walks up from the element under the mouse to the root of the visual tree. The first
        /// FrameworkElement whose string Tag contains "/" and yields a topic other than 0 or 999
        /// selects the help topic. Tags that yield 0 or 999 are skipped and the walk continues
        /// upward. If nothing matches, the window's fixed default topic is shown.
        /// </summary>
        private void ShowContextHelp()
        {
            string text;
            System.Windows.Point position = System.Windows.Input.Mouse.GetPosition(this);
            HitTestResult hitTestResult = VisualTreeHelper.HitTest(this, position);
            if (hitTestResult != null)
            {
                for (DependencyObject dependencyObject = hitTestResult.VisualHit; dependencyObject != null; dependencyObject = VisualTreeHelper.GetParent(dependencyObject))
                {
                    if (dependencyObject is FrameworkElement frameworkElement)
                    {
                        text = frameworkElement.Tag as string;
                        if ((text != null) && text.Contains("/"))
                        {
                            int num = ClassLibrary1.CContextHelper.SplitIntegerFromObject(text, 2);
                            if ((num != 0) && (num != 999))
                            {
                                Zenrara.DRAW1.Show_help(num);
                                return;
                            }
                        }
                    }
                }
            }
            Zenrara.DRAW1.Show_help(0x5B);
        }

        private void Window_Closing(object sender, CancelEventArgs e)
        {
            try
            {
                // Cancelling the close keeps the window object alive, so MakeVisible can show the
                // same instance again.
                e.Cancel = true;
                this.MakeInvisible();
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        public void MakeInvisible()
        {
            MControls.NewLog(typeof(M.View.Parameters), "Hide", null);
            this.Hide();
            // Unchecking the ListParameters menu button keeps the button state matched to the
            // window's visibility.
            Module1d.ButtonOutMenuUncheck(ADRAW.Cmd.ListParameters);
        }

        public void MakeVisible()
        {
            MControls.NewLog(typeof(M.View.Parameters), "Show", null);
            Tree1.FontFamily = new System.Windows.Media.FontFamily(CConfig.ConfigZenrara.Afont.Name);
            // Converts the configured point size to WPF device-independent units at 96 per inch.
            // For example, 9 pt becomes 9 * 96 / 72 = 12.
            Tree1.FontSize = (double)CConfig.ConfigZenrara.Afont.Size * 96 / 72;

            // Load parameter tree with localized headers
            LoadParameterTree();

            if (!this.IsVisible)
            {
                this.Owner = ADRAW.mf_wpf;
                this.Show();
            }
        }

        private void LoadParameterTree()
        {
            // Preserve currently selected parameter (by header)
            string prevSelectedHeader = "";
            var curSel = Tree1.SelectedItem as System.Windows.Controls.TreeViewItem;
            // Only a leaf whose parent is a TreeViewItem, that is a parameter and not a category,
            // is remembered for reselection after the rebuild.
            if (curSel != null && curSel.Parent is System.Windows.Controls.TreeViewItem)
            {
                prevSelectedHeader = curSel.Header?.ToString() ?? "";
            }

            Tree1.Items.Clear();

            // Each category has a single flag value. A symbol's Type is matched exactly against
            // these values, so a Type of 3 or 32 lands in the Unknown category.
            var typeMapping = new[]
            {
                ("203_Weights", 1),
                ("204_Covariances", 2),
                ("205_Variances", 4),
                ("206_Means", 8),
                ("207_Intercepts", 16)
            };

            var headerToType = new System.Collections.Generic.Dictionary<int, System.Windows.Controls.TreeViewItem>();
            var categoryItems = new System.Collections.Generic.List<System.Windows.Controls.TreeViewItem>();

            foreach (var t in typeMapping)
            {
                string resourceKey = t.Item1;
                int typeFlag = t.Item2;

                var item = new System.Windows.Controls.TreeViewItem();
                item.Header = ClassLibrary1.Rr.Xr(resourceKey);
                headerToType[typeFlag] = item;
                categoryItems.Add(item);
            }

            // The Unknown category is always created. Like the others, it is shown even when it is
            // empty.
            var unknownItem = new System.Windows.Controls.TreeViewItem();
            unknownItem.Header = ClassLibrary1.Rr.Xr("208_Unknown");
            categoryItems.Add(unknownItem);

            var symbolList = ADRAW.MakeSymbolList(true);
            var groups = new System.Collections.Generic.Dictionary<System.Windows.Controls.TreeViewItem, System.Collections.Generic.List<string>>();

            foreach (var s in symbolList)
            {
                // Blank symbols are dropped. Duplicate symbols are kept, and each one becomes its
                // own leaf.
                if (string.IsNullOrWhiteSpace(s.Symbol)) continue;
                System.Windows.Controls.TreeViewItem targetHeader;
                if (!headerToType.TryGetValue(s.Type, out targetHeader)) targetHeader = unknownItem;
                if (!groups.ContainsKey(targetHeader)) groups[targetHeader] = new System.Collections.Generic.List<string>();
                groups[targetHeader].Add(s.Symbol);
            }

            foreach (var cat in categoryItems)
            {
                System.Collections.Generic.List<string> vars;
                if (groups.TryGetValue(cat, out vars))
                {
                    // Parameters are sorted case-insensitively within each category before their
                    // leaves are created.
                    vars.Sort(StringComparer.OrdinalIgnoreCase);
                    foreach (var v in vars)
                    {
                        var childItem = new System.Windows.Controls.TreeViewItem();
                        childItem.Header = v;
                        cat.Items.Add(childItem);
                    }
                }
                cat.IsExpanded = true;
                Tree1.Items.Add(cat);
            }
            // Sort top-level categories alphabetically by their displayed header
            var topLevels = new System.Collections.Generic.List<System.Windows.Controls.TreeViewItem>(categoryItems);
            // Categories are ordered by their localized header text, not by flag value, so the
            // order changes with the display language. Each category keeps the children it was
            // given above when the tree is cleared and refilled.
            topLevels.Sort((a, b) => string.Compare(a.Header.ToString(), b.Header.ToString(), StringComparison.OrdinalIgnoreCase));
            Tree1.Items.Clear();
            foreach (var it in topLevels) Tree1.Items.Add(it);
            System.Windows.Controls.TreeViewItem firstParameter = null;
            System.Windows.Controls.TreeViewItem previousParameter = null;
            // Both the first leaf in displayed order and the leaf whose header matches the
            // previous selection, ignoring case, are recorded here. If several leaves match, the
            // last one wins.
            foreach (System.Windows.Controls.TreeViewItem topLevel in Tree1.Items)
            {
                foreach (System.Windows.Controls.TreeViewItem child in topLevel.Items)
                {
                    if (firstParameter == null) firstParameter = child;
                    if (!System.String.IsNullOrEmpty(prevSelectedHeader) && System.String.Equals(child.Header?.ToString(), prevSelectedHeader, StringComparison.OrdinalIgnoreCase))
                    {
                        previousParameter = child;
                    }
                }
            }
            // Selection falls back in this order: the previously selected parameter, then the
            // first parameter, then the first category, then nothing when the tree is empty.
            var itemToSelect = previousParameter ?? firstParameter ?? (Tree1.Items.Count > 0 ? (System.Windows.Controls.TreeViewItem)Tree1.Items[0] : null);
            if (itemToSelect != null) itemToSelect.IsSelected = true;
        }

        private void Tree1_MouseMove(object sender, MouseEventArgs e)
        {
            try
            {
                // A drag starts only while the left button is held and ShowOutputPD reports false.
                if ((e.LeftButton != MouseButtonState.Pressed) || GRAPHOUT.ShowingOutputPD()) return;
                DependencyObject depObj = e.OriginalSource as DependencyObject;
                System.Windows.Controls.TreeViewItem child = null;
                System.Windows.Controls.TreeViewItem parentTreeViewItem = null;

                // Walks up from the element under the mouse to the nearest TreeViewItem and stops
                // at the TreeView itself.
                while (depObj != null && !(depObj is System.Windows.Controls.TreeView))
                {
                    var tv = depObj as System.Windows.Controls.TreeViewItem;
                    if (tv != null)
                    {
                        child = tv;
                        break;
                    }
                    depObj = System.Windows.Media.VisualTreeHelper.GetParent(depObj);
                }

                if (child == null) return;
                parentTreeViewItem = child.Parent as System.Windows.Controls.TreeViewItem;
                // Category headers have no TreeViewItem parent, so only parameter leaves can be
                // dragged.
                if (parentTreeViewItem == null) return;

                // The localized category header is compared with the same resource strings to
                // recover the flag. A leaf under Unknown matches none of them and leaves
                // ADRAW.Dragging_Int unchanged.
                string topHeader = parentTreeViewItem.Header?.ToString() ?? "";
                // Map localized top-level header back to an integer type for dragging
                if (string.Equals(topHeader, ClassLibrary1.Rr.Xr("203_Weights"), StringComparison.OrdinalIgnoreCase)) ADRAW.Dragging_Int = 1;
                else if (string.Equals(topHeader, ClassLibrary1.Rr.Xr("204_Covariances"), StringComparison.OrdinalIgnoreCase)) ADRAW.Dragging_Int = 2;
                else if (string.Equals(topHeader, ClassLibrary1.Rr.Xr("206_Means"), StringComparison.OrdinalIgnoreCase)) ADRAW.Dragging_Int = 8;
                else if (string.Equals(topHeader, ClassLibrary1.Rr.Xr("205_Variances"), StringComparison.OrdinalIgnoreCase)) ADRAW.Dragging_Int = 4;
                else if (string.Equals(topHeader, ClassLibrary1.Rr.Xr("207_Intercepts"), StringComparison.OrdinalIgnoreCase)) ADRAW.Dragging_Int = 16;

                // The shared drag fields are set before DoDragDrop, which blocks until the drop
                // finishes, so the drop target can read them during the drop.
                ADRAW.Dragging_String = (child.Header?.ToString() ?? "");
                ADRAW.dragging_what = 3;
                child.IsSelected = true;
                System.Windows.DragDrop.DoDragDrop(Tree1, ADRAW.Dragging_String, DragDropEffects.All);
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        private void Window_SizeOrLocationChanged(object sender, EventArgs e)
        {
            // Bounds are truncated to int, so a Left of 100.7 is stored as 100. Because the
            // conversion is checked, a value outside the int range raises OverflowException, and
            // nothing in this handler catches it.
            CConfig.ConfigZenrara.RectangleParameters = checked(new System.Drawing.Rectangle((int)this.Left, (int)this.Top, (int)this.Width, (int)this.Height));
        }
    }
}
