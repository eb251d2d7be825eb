/*
 * Compares two ListView items by the text of one subitem column, read as dates, decimals or plain
 * strings, with the order optionally reversed.
 */
using System;
using System.Windows.Forms;
using System.Collections;
using System.ComponentModel;

namespace ClassLibrary1
{
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public class ListViewItemComparer : IComparer
    {
        /// <summary>
        /// Column can change after construction to sort by another column; data type and direction
        /// are fixed, so changing either needs a new comparer.
        /// </summary>
        int m_Column;
        readonly bool m_SortBackwards;

        public int Column { get => m_Column; set => m_Column = value; }

        // --------------------------------------
        // Declarations
        // --------------------------------------

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public enum DataType
        {
            xString = 0,
            xNumeric = 1,
            xDate = 2
        }

        readonly DataType m_DataType;

        // --------------------------------------
        // Constructor
        // --------------------------------------

        public ListViewItemComparer(int columnIndex, DataType dt, bool SortBackwards)
        {
            Column = columnIndex;
            m_DataType = dt;
            m_SortBackwards = SortBackwards;
        }

        // --------------------------------------
        // The magic "Compare" function for
        // the ListView.
        // --------------------------------------

        public int Compare(object x, object y)
        {
            ListViewItem li_x = (ListViewItem)x;
            ListViewItem li_y = (ListViewItem)y;

            // Both arguments must be ListViewItems with a subitem at Column; otherwise the cast or
            // the SubItems index throws.
            string s_x = li_x.SubItems[Column].Text;
            string s_y = li_y.SubItems[Column].Text;

            int intResult = 0;

            // A DataType value outside the three cases leaves the result at 0, so all items
            // compare equal.
            switch (m_DataType)
            {
                case DataType.xDate:

                    // Parse dates from the two ListItems
                    DateTime dt_x;
                    try
                    {
                        dt_x = DateTime.Parse(s_x);
                    }
                    catch
                    {
                        // A date that does not parse, blank included, sorts as today's date, so
                        // such cells fall among current dates instead of at one end.
                        dt_x = DateTime.Today;
                    }
                    DateTime dt_y;
                    try
                    {
                        dt_y = DateTime.Parse(s_y);
                    }
                    catch
                    {
                        dt_y = DateTime.Today;
                    }
                    intResult = DateTime.Compare(dt_x, dt_y);
                    break;

                case DataType.xNumeric:

                    // Parse numerics from the two ListItems
                    decimal n_x;
                    try
                    {
                        n_x = decimal.Parse(s_x);
                    }
                    catch
                    {
                        // Numbers that do not parse count as 0; numeric parsing puts "9" before
                        // "10", which a string compare would reverse.
                        n_x = 0m;
                    }
                    decimal n_y;
                    try
                    {
                        n_y = decimal.Parse(s_y);
                    }
                    catch
                    {
                        n_y = 0m;
                    }
                    intResult = decimal.Compare(n_x, n_y);
                    break;

                case DataType.xString:

                    // string.Compare with no options is culture-sensitive and case-sensitive.
                    intResult = string.Compare(s_x, s_y);
                    break;
            }

            if (m_SortBackwards)
            {
                // Negating swaps the order, so -1 becomes 1 and the same comparer sorts
                // descending.
                intResult = checked(0 - intResult); // invert result
            }

            return intResult;
        }
    }
}
