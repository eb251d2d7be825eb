/*
 * Holds a grid of doubles with a name and an integer number for each row and column, read through
 * index accessors. SetDimensions must run first: until then the grid is 0 by 0 and the name and
 * number arrays are null.
 */
namespace SyleLia
{
    public class ZenraraMatrix
    {
        private int m_NRows;
        private int m_NColumns;
        
        public int NRows { get { return m_NRows; } }
        public int NColumns { get { return m_NColumns; } }
        internal double[,] m_X = new double[0, 0];
        internal string[] m_RowNames;
        internal string[] m_ColumnNames;
        internal int[] m_RowNumbers;
        internal int[] m_ColumnNumbers;

        /// <summary>
        /// Indexes are zero-based, and out-of-range values throw.
        /// </summary>
        public double X(int i, int j)
        {
            return m_X[i, j];
        }
        public string RowName(int i)
        {
            return m_RowNames[i];
        }
        public string ColumnName(int i)
        {
            return m_ColumnNames[i];
        }
        public int RowNumber(int i)
        {
            return m_RowNumbers[i];
        }
        public int ColumnNumber(int i)
        {
            return m_ColumnNumbers[i];
        }
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public void SetDimensions(int rows, int columns)
        {
            m_NRows = rows;
            m_NColumns = columns;
            // Each call discards all earlier values, names and numbers. A negative size throws
            // here, after the counts are already stored.
            m_X = new double[rows, columns];
            m_RowNames = new string[rows];
            m_ColumnNames = new string[columns];
            m_RowNumbers = new int[rows];
            m_ColumnNumbers = new int[columns];
        }
    }
}
