/*
 * Starts drag-and-drop from list controls and refills the parameter tree. Each drag start first
 * stores the dragged text in ADRAW.Dragging_String and the caller's kind code in
 * ADRAW.dragging_what, so drop handlers can read both. ParmlistLoad rebuilds a TreeView from
 * ADRAW.MakeSymbolList, grouping symbols under category nodes by their type code, then tries to
 * restore the selection that existed before.
 */
using System;
using System.Linq;
using System.Windows.Forms;

namespace Zenrara
{
    static class DATA
    {


        /// <summary>
        /// WinForms overload. It does nothing without a selection, and it reads the selected text
        /// twice: once for the shared field and once for the drag data.
        /// </summary>
        public static void List_mousedown(ListBox List1, int x_dragging_what)
        {
            if (List1.SelectedIndex == -1)
                return;
            ADRAW.Dragging_String = SelectedTextFromListbox(List1);
            ADRAW.dragging_what = x_dragging_what;
            List1.DoDragDrop(SelectedTextFromListbox(List1), DragDropEffects.All);
        }

        /// <summary>
        /// WPF overload. A null selected item becomes an empty string, so the drag data is never
        /// null.
        /// </summary>
        public static void List_mousedown(System.Windows.Controls.ListBox list1, int x_dragging_what)
        {
            if (list1.SelectedIndex == -1)
                return;
            string selectedValue = list1.SelectedItem?.ToString() ?? "";
            ADRAW.Dragging_String = selectedValue;
            ADRAW.dragging_what = x_dragging_what;

            System.Windows.DragDrop.DoDragDrop(list1, selectedValue, System.Windows.DragDropEffects.All);
        }

        public static void Listview_mousedown(ListView ListView1, int x_dragging_what)
        {
            // A drag starts only when exactly one row is selected; multiple selections are
            // ignored.
            if (ListView1.SelectedIndices.Count == 1)
            {
                if (!(ListView1.SelectedIndices[0] == -1))
                {
                    ADRAW.Dragging_String = SelectedTextFromListView(ListView1);

                    if (ADRAW.mf_wpf.IsSyntaxView())
                    {
                        // use only the first column, not the values, if syntax view is active. Values could be
                        // interfered with regard to commas and semicolons in path diagram mode

                        // find first tab

                        int place = ADRAW.Dragging_String.IndexOf("\t");
                        // For example, "Name\tValue" becomes "Name". With no tab present, the
                        // whole text is kept.
                        if (place != -1)
                            ADRAW.Dragging_String = ADRAW.Dragging_String.Substring(0, place).Trim();
                    }
                    ADRAW.dragging_what = x_dragging_what;
                    ListView1.DoDragDrop(ADRAW.Dragging_String, DragDropEffects.All);
                }
            }
        }

        private static string SelectedTextFromListbox(ListBox ListBox1)
        {
            int topSelectedIndex = ListBox1.SelectedIndex;
            if (topSelectedIndex >= 0)
            {
                // A null item yields null, and that null is what the caller stores as the dragging
                // string.
                return ListBox1.Items[topSelectedIndex] == null ? null : Convert.ToString(ListBox1.Items[topSelectedIndex]);
            }

            return "";
        }

        private static string SelectedTextFromListView(ListView ListView1)
        {
            // The caller has already checked for exactly one selection. The row must have a second
            // subitem, because the result is the item text, a tab, then SubItems[1].
            int SelectedIndexX = ListView1.SelectedIndices[0];
            if (SelectedIndexX >= 0)
                return ListView1.Items[SelectedIndexX].Text + "\t" + ListView1.Items[SelectedIndexX].SubItems[1].Text;
            return "";
        }

        public static void ParmlistLoad(ref TreeView Tree1)
        {
            // reads the type of parameter. Default is unknown

            string priorselected = "";
            // When no node is selected, SelectedNode is null; the resulting exception is caught
            // and leaves the prior selection empty.
            try
            {
                priorselected = Tree1.SelectedNode.Text;
            }
            catch
            {
                priorselected = "";
            }

            Tree1.Nodes.Clear();
            // With Sorted on, categories and their children appear in alphabetical order of their
            // labels, so Nodes[0] below is whichever category sorts first.
            Tree1.Sorted = true;

            var weights = Tree1.Nodes.Add(ClassLibrary1.Rr.Xr("203_Weights"));
            var covariances = Tree1.Nodes.Add(ClassLibrary1.Rr.Xr("204_Covariances"));
            var variances = Tree1.Nodes.Add(ClassLibrary1.Rr.Xr("205_Variances"));
            var means = Tree1.Nodes.Add(ClassLibrary1.Rr.Xr("206_Means"));
            var intercepts = Tree1.Nodes.Add(ClassLibrary1.Rr.Xr("207_Intercepts"));
            var unknown = Tree1.Nodes.Add(ClassLibrary1.Rr.Xr("208_Unknown"));

            var symbolList = ADRAW.MakeSymbolList(true);

            for (int i = 0; i < symbolList.Count; i++)
            {
                System.Windows.Forms.TreeNode theTreeViewNodeToInsertWhateverIsJustRead;
                // Each type code is matched exactly against 1, 2, 4, 8 and 16; any other value,
                // such as 3, goes under Unknown.
                switch (symbolList[i].Type)
                {
                    case 1:
                        {
                            theTreeViewNodeToInsertWhateverIsJustRead = weights;
                            break;
                        }
                    case 2:
                        {
                            theTreeViewNodeToInsertWhateverIsJustRead = covariances;
                            break;
                        }
                    case 4:
                        {
                            theTreeViewNodeToInsertWhateverIsJustRead = variances;
                            break;
                        }
                    case 8:
                        {
                            theTreeViewNodeToInsertWhateverIsJustRead = means;
                            break;
                        }
                    case 16:
                        {
                            theTreeViewNodeToInsertWhateverIsJustRead = intercepts;
                            break;
                        }
                    default:
                        {
                            theTreeViewNodeToInsertWhateverIsJustRead = unknown;
                            break;
                        }
                }

                // Blank symbols are skipped, but the category nodes remain even when they end up
                // empty.
                if (!string.IsNullOrWhiteSpace(symbolList[i].Symbol))
                {
                    theTreeViewNodeToInsertWhateverIsJustRead.Nodes.Add(symbolList[i].Symbol);
                }
            }

            for (int i = 0; i < Tree1.Nodes.Count; i++)
            {
                Tree1.Nodes[i].Expand();
            }

            Tree1.SelectedNode = Tree1.Nodes[0];

            // attempt to reselect any previously selected item
            if (!string.IsNullOrEmpty(priorselected))
            {
                // Only second-level nodes are searched, ignoring case. The break leaves only the
                // inner loop, so a match in a later category overrides an earlier one.
                foreach (TreeNode aNode in Tree1.Nodes)
                {
                    foreach (TreeNode aChildNode in aNode.Nodes)
                    {
                        if (string.Equals(aChildNode.Text, priorselected, StringComparison.OrdinalIgnoreCase))
                        {
                            Tree1.SelectedNode = aChildNode;
                            break;
                        }
                    }
                }
            }

        }
    }
}
