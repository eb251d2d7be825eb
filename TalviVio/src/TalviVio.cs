/*
 * Formats matrices, vectors and single values as fixed-width text and writes it through
 * System.Diagnostics.Debug.Write, whose calls the DEBUG symbol defined here keeps compiled in. The
 * public PrintX, PrintTranspose and PrintTriangle overloads build their output from private label
 * and number helpers, and those helpers read the shared field width, decimal places and scientific
 * flag. The FieldWidth and DecimalPlaces properties and the Scientific and Fixed methods change
 * that state between calls, so a setting applies to everything printed afterwards. The array and
 * matrix overloads without a title pass an empty one, which still produces the two leading line
 * breaks.
 */
#define DEBUG
namespace TalviVio
{
	public class TalviVio
	{
		/// <summary>
		/// Width in characters of every label and number cell, 10 by default; the FieldWidth and
		/// DecimalPlaces setters keep it at least as wide as the current decimal places require.
		/// </summary>
		private int m_FieldWidth;
		private int m_DecimalPlaces;
		/// <summary>
		/// False by default, so numbers print in fixed-point until Scientific is called.
		/// </summary>
		private bool m_Scientific;
		/// <summary>
		/// Pads with spaces, then cuts to the field width, so text is left-aligned and longer text
		/// keeps only its first characters; with width 10, "abc" becomes "abc" plus seven spaces. A
		/// null string concatenates as empty and gives a blank cell.
		/// </summary>
		private string LeftFormattedLabel(string S)
		{
			return (S + new string((char)0x20, m_FieldWidth)).Substring(0, m_FieldWidth);
		}
		/// <summary>
		/// Prepends a full field of spaces and keeps the last m_FieldWidth characters, so text is
		/// right-aligned and overlong text keeps its end; with width 10, "Row1" becomes six spaces
		/// plus "Row1".
		/// </summary>
		private string RightFormattedLabel(string S)
		{
			return (new string((char)0x20, m_FieldWidth) + S).Substring(checked((new string((char)0x20, m_FieldWidth) + S).Length - m_FieldWidth));
		}
		/// <summary>
		/// Uses the same left alignment and truncation as LeftFormattedLabel and supplies the
		/// header cells of the named matrix printouts.
		/// </summary>
		private string ColumnLabel(string S)
		{
			return S.PadRight(m_FieldWidth).Substring(0, m_FieldWidth);
		}
		/// <summary>
		/// Builds a custom format from a point followed by one zero per decimal place, plus an
		/// exponent part in scientific mode. With 3 places the fixed format is ".000", so 3.14159
		/// becomes "3.142" and 0.5 becomes ".500", because no digit is required before the point.
		/// The result is padded on the left to the field width but never cut, so a wider number
		/// pushes later cells to the right. ToString uses the current culture's decimal separator.
		/// </summary>
		private string FormattedNumber(double x)
		{
			string text = m_Scientific ? x.ToString("." + new string((char)0x30, m_DecimalPlaces) + "e+000") : x.ToString("." + new string((char)0x30, m_DecimalPlaces));
			return text.PadLeft(m_FieldWidth);
		}
		/// <summary>
		/// Sets the default width and decimal places; a width of 10 already meets the fixed-point
		/// minimum of 7 for 3 places.
		/// </summary>
		private void Class_Initialize_Renamed()
		{
			m_FieldWidth = 10;
			m_DecimalPlaces = 3;
		}
		public TalviVio()
		{
			Class_Initialize_Renamed();
		}
		~TalviVio()
		{
		}
		/// <summary>
		/// Prints a header of column names, indented by one blank right-aligned cell so it lines up
		/// over the data. Each row then gets one line that starts with the row name, followed by
		/// that row's values. Rows and columns are addressed from 0 up to NRows and NColumns.
		/// </summary>
		public void PrintX(SyleLia.ZenraraMatrix theMatrix, string title)
		{
			AppendString("\r\n" + title + "\r\n");
			AppendString(RightFormattedLabel(""));
			int headerColumn = 0;
			while (headerColumn < theMatrix.NColumns)
			{
				AppendString(ColumnLabel(theMatrix.ColumnName(headerColumn)));
				headerColumn = checked(headerColumn + 1);
			}
			AppendString("\r\n");
			int row = 0;
			while (row < theMatrix.NRows)
			{
                AppendString(RightFormattedLabel(theMatrix.RowName(row)));
				int column = 0;
				while (column < theMatrix.NColumns)
				{
					AppendString(FormattedNumber(theMatrix.X(row, column)));
					column = checked(column + 1);
				}
				AppendString("\r\n");
				row = checked(row + 1);
			}
		}
		public void PrintX(SyleLia.ZenraraMatrix theMatrix)
		{
			PrintX(theMatrix, "");
		}
		/// <summary>
		/// Prints one value per line, from the lower bound to the upper bound inclusive.
		/// </summary>
		public void PrintX(double[] theVector, string title)
		{
			AppendString("\r\n" + title + "\r\n");
			checked
			{
				int index = theVector.GetLowerBound(0);
				for (;;)
				{
					if (index > theVector.GetUpperBound(0))
					{
						break;
					}
					AppendString(FormattedNumber(theVector[index]));
					AppendString("\r\n");
					index += 1;
				}
			}
		}
		public void PrintX(double[] theVector)
		{
			PrintX(theVector, "");
		}
		/// <summary>
		/// Each array row becomes one text line of number cells, with no row or column labels.
		/// </summary>
		public void PrintX(double[,] theMatrix, string title)
		{
			AppendString("\r\n" + title + "\r\n");
			checked
			{
				int lastRow = theMatrix.GetUpperBound(0);
				int row = theMatrix.GetLowerBound(0);
				while (true)
				{
					int currentRow = row;
					int rowLimit = lastRow;
					if (currentRow > rowLimit)
					{
						break;
					}
					int column = theMatrix.GetLowerBound(1);
					while (true)
					{
						int currentColumn = column;
						int upperBound = theMatrix.GetUpperBound(1);
						if (currentColumn > upperBound)
						{
							break;
						}
						AppendString(FormattedNumber(theMatrix[row, column]));
						column++;
					}
					AppendString("\r\n");
					row++;
				}
			}
		}
		public void PrintX(double[,] theMatrix)
		{
			PrintX(theMatrix, "");
		}
		/// <summary>
		/// Each string is left-aligned in its own cell on its own line.
		/// </summary>
		public void PrintX(string[] theVector, string title)
		{
			AppendString("\r\n" + title + "\r\n");
			checked
			{
				int index = theVector.GetLowerBound(0);
				while (true)
				{
					int current = index;
					int upperBound = theVector.GetUpperBound(0);
					if (current > upperBound)
					{
						break;
					}
					string s = theVector[index];
                    AppendString(LeftFormattedLabel(s));
					AppendString("\r\n");
					index++;
				}
			}
		}
		public void PrintX(string[] theVector)
		{
			PrintX(theVector, "");
		}
		public void PrintX(string[,] theMatrix, string title)
		{
			AppendString("\r\n" + title + "\r\n");
			checked
			{
				int lastRow = theMatrix.GetUpperBound(0);
				int row = theMatrix.GetLowerBound(0);
				while (true)
				{
					int currentRow = row;
					int rowLimit = lastRow;
					if (currentRow > rowLimit)
					{
						break;
					}
					int column = theMatrix.GetLowerBound(1);
					while (true)
					{
						int currentColumn = column;
						int columnLimit = theMatrix.GetUpperBound(1);
						if (currentColumn > columnLimit)
						{
							break;
						}
						string s = theMatrix[row, column];
                        AppendString(LeftFormattedLabel(s));
						column++;
					}
					AppendString("\r\n");
					row++;
				}
			}
		}
		public void PrintX(string[,] theMatrix)
		{
			PrintX(theMatrix, "");
		}
		/// <summary>
		/// The scalar overloads use the default ToString and no padding, so field width and decimal
		/// places do not apply to them.
		/// </summary>
		public void PrintX(double x, string title)
		{
			AppendString(title + " = " + x.ToString() + "\r\n");
		}
		public void PrintX(double x)
		{
			AppendString(x.ToString() + "\r\n");
		}
		public void PrintX(string x, string title)
		{
			AppendString(title + " = " + x + "\r\n");
		}
		public void PrintX(string x)
		{
			AppendString(x + "\r\n");
		}
		/// <summary>
		/// Swaps the layout of PrintX: the header holds the row names, and each output line is one
		/// matrix column, labelled with its column name, listing that column's values down the
		/// rows.
		/// </summary>
		public void PrintTranspose(SyleLia.ZenraraMatrix theMatrix, string title)
		{
			AppendString("\r\n" + title + "\r\n");
			AppendString(RightFormattedLabel(""));
			int headerRow = 0;
			while (headerRow < theMatrix.NRows)
			{
				AppendString(ColumnLabel(theMatrix.RowName(headerRow)));
				headerRow = checked(headerRow + 1);
			}
			AppendString("\r\n");
			int column = 0;
			while (column < theMatrix.NColumns)
			{
				AppendString(RightFormattedLabel(theMatrix.ColumnName(column)));
                int row = 0;
                while (row < theMatrix.NRows)
                {
                    AppendString(FormattedNumber(theMatrix.X(row, column)));
                    row = checked(row + 1);
                }
				AppendString("\r\n");
				column = checked(column + 1);
			}
		}
		public void PrintTranspose(SyleLia.ZenraraMatrix theMatrix)
		{
			PrintTranspose(theMatrix, "");
		}
		/// <summary>
		/// Lays a flat array out as a lower triangle, where row k holds k values in order, so six
		/// values give rows of 1, 2 and 3. When the array ends mid-row, the line is closed and the
		/// method returns, so four values print rows of 1, 2 and then 1. The first element is read
		/// before any bounds check, so the array must not be empty; output also stops after 30000
		/// rows.
		/// </summary>
		public void PrintTriangle(double[] theMatrix, string title)
		{
			AppendString("\r\n" + title + "\r\n");
			int index = theMatrix.GetLowerBound(0);
			checked
			{
				int rowLength = 1;
				while (true)
				{
					int currentLength = rowLength;
					if (currentLength > 30000)
					{
						break;
					}
					int column = 1;
					while (true)
					{
						int currentColumn = column;
						int lengthLimit = rowLength;
						if (currentColumn > lengthLimit)
						{
							break;
						}
						AppendString(FormattedNumber(theMatrix[index]));
						index++;
						if (index > theMatrix.GetUpperBound(0))
						{
							AppendString("\r\n");
							return;
						}
						column++;
					}
					AppendString("\r\n");
					rowLength++;
				}
			}
		}
		public void PrintTriangle(double[] theMatrix)
		{
			PrintTriangle(theMatrix, "");
		}
		/// <summary>
		/// Uses the same triangular layout as the numeric overload, with left-aligned text cells.
		/// </summary>
		public void PrintTriangle(string[] theMatrix, string title)
		{
			AppendString("\r\n" + title + "\r\n");
			int i = theMatrix.GetLowerBound(0);
			checked
			{
				int rowLength = 1;
				while (true)
				{
					int currentLength = rowLength;
					if (currentLength > 30000)
					{
						break;
					}
					int column = 1;
					while (true)
					{
						int currentColumn = column;
						int lengthLimit = rowLength;
						if (currentColumn <= lengthLimit)
						{
							string s = theMatrix[i];
                            AppendString(LeftFormattedLabel(s));
							i++;
							if (i > theMatrix.GetUpperBound(0))
							{
								AppendString("\r\n");
								return;
							}
							column++;
							continue;
						}
						AppendString("\r\n");
						rowLength++;
						break;
					}
				}
			}
		}
		public void PrintTriangle(string[] theMatrix)
		{
			PrintTriangle(theMatrix, "");
		}
		/// <summary>
		/// Each array column becomes one text line, listing its values from the first row to the
		/// last.
		/// </summary>
		public void PrintTranspose(double[,] theMatrix, string title)
		{
			AppendString("\r\n" + title + "\r\n");
			checked
			{
				int lastColumn = theMatrix.GetUpperBound(1);
				int column = theMatrix.GetLowerBound(1);
				while (true)
				{
					int currentColumn = column;
					int columnLimit = lastColumn;
					if (currentColumn > columnLimit)
					{
						break;
					}
					int row = theMatrix.GetLowerBound(0);
					while (true)
					{
						int currentRow = row;
						int upperBound = theMatrix.GetUpperBound(0);
						if (currentRow > upperBound)
						{
							break;
						}
						AppendString(FormattedNumber(theMatrix[row, column]));
						row++;
					}
					AppendString("\r\n");
					column++;
				}
			}
		}
		public void PrintTranspose(double[,] theMatrix)
		{
			PrintTranspose(theMatrix, "");
		}
		public void PrintTranspose(string[,] theMatrix, string title)
		{
			AppendString("\r\n" + title + "\r\n");
			checked
			{
				int lastColumn = theMatrix.GetUpperBound(1);
				int column = theMatrix.GetLowerBound(1);
				while (true)
				{
					int currentColumn = column;
					int columnLimit = lastColumn;
					if (currentColumn > columnLimit)
					{
						break;
					}
					int row = theMatrix.GetLowerBound(0);
					while (true)
					{
						int currentRow = row;
						int rowLimit = theMatrix.GetUpperBound(0);
						if (currentRow > rowLimit)
						{
							break;
						}
						string s = theMatrix[row, column];
                        AppendString(LeftFormattedLabel(s));
						row++;
					}
					AppendString("\r\n");
					column++;
				}
			}
		}
		public void PrintTranspose(string[,] theMatrix)
		{
			PrintTranspose(theMatrix, "");
		}
		/// <summary>
		/// Puts all values on a single line, closed by one line break.
		/// </summary>
		public void PrintTranspose(double[] theVector, string title)
		{
			checked
			{
				AppendString("\r\n" + title + "\r\n");
				int index = theVector.GetLowerBound(0);
				while (true)
				{
					int current = index;
					int upperBound = theVector.GetUpperBound(0);
					if (current > upperBound)
					{
						break;
					}
					AppendString(FormattedNumber(theVector[index]));
					index++;
				}
				AppendString("\r\n");
			}
		}
		public void PrintTranspose(double[] theVector)
		{
			PrintTranspose(theVector, "");
		}
		public void PrintTranspose(string[] theVector, string title)
		{
			AppendString("\r\n" + title + "\r\n");
			checked
			{
				int index = theVector.GetLowerBound(0);
				while (true)
				{
					int current = index;
					int upperBound = theVector.GetUpperBound(0);
					if (current > upperBound)
					{
						break;
					}
					string s = theVector[index];
                    AppendString(LeftFormattedLabel(s));
					index++;
				}
			}
			AppendString("\r\n");
		}
		public void PrintTranspose(string[] theVector)
		{
			PrintTranspose(theVector, "");
		}
		/// <summary>
		/// Every helper sends its text here, so output reaches only the Debug trace listeners;
		/// nothing is buffered or returned.
		/// </summary>
		private void AppendString(string S)
		{
            System.Diagnostics.Debug.Write(S);
		}
		/// <summary>
		/// Raises the width to the decimal places plus 4 in fixed mode, or plus 9 in scientific
		/// mode, and never lowers it; with 3 places that is 7 or 12.
		/// </summary>
		private void MakeFieldWidthConformToDecimalPlaces()
		{
			int minimumWidth = m_Scientific ? checked(m_DecimalPlaces + 9) : checked(m_DecimalPlaces + 4);
			if (m_FieldWidth < minimumWidth)
			{
				m_FieldWidth = minimumWidth;
			}
		}
		public int FieldWidth
		{
			get
			{
				return m_FieldWidth;
			}
			// Values from 6 to 39 are taken and others are ignored, but the minimum is enforced
			// either way; with 3 fixed places, setting 6 ends as 7.
			set
			{
				if (value > 5 && value < 40)
				{
					m_FieldWidth = value;
				}
				MakeFieldWidthConformToDecimalPlaces();
			}
		}
		public int DecimalPlaces
		{
			get
			{
				return m_DecimalPlaces;
			}
			// Values from 0 to 29 are accepted and may widen the field; other values are ignored
			// without adjusting anything.
			set
			{
				if (value >= 0 && value < 30)
				{
					m_DecimalPlaces = value;
					MakeFieldWidthConformToDecimalPlaces();
				}
			}
		}
		/// <summary>
		/// Only switches the flag; the width is rechecked against the scientific minimum on the
		/// next FieldWidth or DecimalPlaces assignment.
		/// </summary>
		public void Scientific()
		{
			m_Scientific = true;
		}
		public void Fixed()
		{
			m_Scientific = false;
		}
		/// <summary>
		/// Hidden from editor member lists; blocks until the user dismisses a standard message box.
		/// </summary>
		[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
		public void Wait()
		{
			ClassLibrary1.Su.WinformsStandardMessageBox(ClassLibrary1.Rr.Xr("999_Click OK to continue"));
		}
	}
}
