// Stand-in for R.NET's values (SymbolicExpression, CharacterVector, DataFrame): R is a host program; these
// hold a copy of what Rscript wrote back for one evaluated expression.
using System.Collections.Generic;
using RDotNet.Internals;

namespace RDotNet.Internals
{
    public enum SymbolicExpressionType
    {
        Null,
        LogicalVector,
        IntegerVector,
        NumericVector,
        CharacterVector,
        /// <summary>
        /// R.NET has no Other member, and its members carry R's own type codes, unlike these.
        /// </summary>
        Other
    }
}

namespace RDotNet
{
    public class SymbolicExpression
    {
        internal readonly List<object> Values;

        internal SymbolicExpression(SymbolicExpressionType type, List<object> values)
        {
            Type = type;
            Values = values;
        }

        public SymbolicExpressionType Type { get; }

        public virtual bool IsDataFrame()
        {
            return false;
        }

        public DataFrame AsDataFrame()
        {
            return this as DataFrame;
        }

        public CharacterVector AsCharacter()
        {
            var texts = new List<string>();
            // Logicals come out as True and False here, while R.NET, which converts through R,
            // gives TRUE and FALSE.
            foreach (object value in Values) texts.Add(value == null ? null : System.Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture));
            return new CharacterVector(texts);
        }
    }

    public class CharacterVector
    {
        private readonly List<string> texts;

        internal CharacterVector(List<string> texts)
        {
            this.texts = texts;
        }

        public int Length => texts.Count;

        public string this[int index] => texts[index];
    }

    public class DataFrame : SymbolicExpression
    {
        private readonly SymbolicExpression[] columns;

        internal DataFrame(string[] names, SymbolicExpression[] columns, int rows)
            : base(SymbolicExpressionType.Other, new List<object>())
        {
            ColumnNames = names;
            this.columns = columns;
            RowCount = rows;
        }

        public override bool IsDataFrame()
        {
            return true;
        }

        public string[] ColumnNames { get; }

        public int ColumnCount => columns.Length;

        public int RowCount { get; }

        public SymbolicExpression this[int column] => columns[column];

        public object this[int row, int column] => columns[column].Values[row];
    }
}
