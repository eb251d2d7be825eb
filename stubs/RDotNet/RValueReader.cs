// Part of the R.NET stand-in: the R code that writes a value to a file, and the reader of that file.
// Layout: "data.frame", columns, rows, then per column its name, its type and one line per value;
// or a vector's type, its length and one line per value (a factor's labels; other values, dates too, as numbers).
// A line holding only \u0001 is NA.
using System.Collections.Generic;
using System.Globalization;
using RDotNet.Internals;

namespace RDotNet
{
    internal static class RValueReader
    {
        private const string NA = "\u0001";

        internal const string WriterScript =
            ".zenrara_put <- function(x) { y <- gsub(\"[\\r\\n]\", \" \", as.character(if (is.factor(x)) x else unclass(x))); y[is.na(x)] <- \"\\001\"; writeLines(y, .zenrara_out) }\n" +
            ".zenrara_type <- function(x) if (is.factor(x)) \"character\" else typeof(x)\n" +
            "if (is.data.frame(.zenrara_value)) {\n" +
            "  writeLines(c(\"data.frame\", ncol(.zenrara_value), nrow(.zenrara_value)), .zenrara_out)\n" +
            "  for (i in seq_along(.zenrara_value)) { writeLines(c(names(.zenrara_value)[i], .zenrara_type(.zenrara_value[[i]])), .zenrara_out); .zenrara_put(.zenrara_value[[i]]) }\n" +
            "} else if (is.atomic(.zenrara_value) || is.null(.zenrara_value)) {\n" +
            "  writeLines(c(.zenrara_type(.zenrara_value), length(.zenrara_value)), .zenrara_out); .zenrara_put(.zenrara_value)\n" +
            "} else writeLines(c(typeof(.zenrara_value), \"0\"), .zenrara_out)";

        internal static SymbolicExpression Read(string[] lines)
        {
            int at = 0;
            if (lines[0] == "data.frame")
            {
                int columns = int.Parse(lines[1], CultureInfo.InvariantCulture);
                int rows = int.Parse(lines[2], CultureInfo.InvariantCulture);
                at = 3;
                var names = new string[columns];
                var vectors = new SymbolicExpression[columns];
                for (int c = 0; c < columns; c++)
                {
                    names[c] = lines[at];
                    vectors[c] = ReadVector(lines[at + 1], rows, lines, at + 2);
                    at += 2 + rows;
                }
                return new DataFrame(names, vectors, rows);
            }
            return ReadVector(lines[0], int.Parse(lines[1], CultureInfo.InvariantCulture), lines, 2);
        }

        private static SymbolicExpression ReadVector(string rType, int length, string[] lines, int at)
        {
            SymbolicExpressionType type = TypeOf(rType);
            var values = new List<object>(length);
            for (int i = 0; i < length; i++) values.Add(Value(type, lines[at + i]));
            return new SymbolicExpression(type, values);
        }

        private static SymbolicExpressionType TypeOf(string rType)
        {
            switch (rType)
            {
                case "double": return SymbolicExpressionType.NumericVector;
                case "integer": return SymbolicExpressionType.IntegerVector;
                case "logical": return SymbolicExpressionType.LogicalVector;
                case "character": return SymbolicExpressionType.CharacterVector;
                case "NULL": return SymbolicExpressionType.Null;
                // Lists, functions and other non-atomic values come back as an empty Other
                // expression, because the writer script gives them a length of 0. R.NET gives
                // their contents instead, for example a list as a GenericVector.
                default: return SymbolicExpressionType.Other;
            }
        }

        private static object Value(SymbolicExpressionType type, string text)
        {
            // NA becomes null for every type here. R.NET instead hands back NaN for a numeric NA
            // and int.MinValue for an integer NA.
            if (text == NA) return null;
            switch (type)
            {
                case SymbolicExpressionType.NumericVector:
                    if (text == "Inf") return double.PositiveInfinity;
                    if (text == "-Inf") return double.NegativeInfinity;
                    if (text == "NaN") return double.NaN;
                    return double.Parse(text, CultureInfo.InvariantCulture);
                case SymbolicExpressionType.IntegerVector: return int.Parse(text, CultureInfo.InvariantCulture);
                case SymbolicExpressionType.LogicalVector: return text == "TRUE";
                default: return text;
            }
        }
    }
}
