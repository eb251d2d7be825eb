using System;
using System.Globalization;

/// <summary>
/// A collection of numeric methods that resemble VB6 methods.
/// </summary>
public static class NumericHelper
{
    /// <summary>
    /// Returns a Boolean value indicating whether an expression can be evaluated as a number.
    /// </summary>
    /// <param name="expression">Any numeric, string, or object expression</param>
    /// <returns>True if expression is recognized as a number; otherwise false.</returns>
    public static bool IsNumeric(object expression)
    {
        // Strings are tried as a decimal first and then as hex with a "0x" or "&H" prefix. Other
        // objects go through ToString with the current culture. "True" and "False" also count as
        // numeric.
        if (expression == null) return false;

        if (expression is string)
        {
            string subject = (string)expression;
            // A leading "$" selects en-US so the dollar sign parses as currency. Otherwise the
            // invariant culture is used, where a comma is a group separator and never a decimal
            // point.
            var provider = Provider(subject);

            double parsed;

            if (double.TryParse(subject, NumberStyles.Any, provider, out parsed))
                return true;

            if (subject.StartsWith("0x", StringComparison.OrdinalIgnoreCase))
            {
                long hexvalue;
                if (long.TryParse(subject.Substring("0x".Length), NumberStyles.AllowHexSpecifier, provider, out hexvalue))
                    return true;
            }
            else if (subject.StartsWith("&H", StringComparison.OrdinalIgnoreCase))
            {
                long hexvalue;
                if (long.TryParse(subject.Substring("&H".Length), NumberStyles.AllowHexSpecifier, provider, out hexvalue))
                    return true;
            }
        }
        else
        {
            double result;
            if (double.TryParse(expression.ToString(), out result))
                return true;
        }

        bool boolpass;
        if (bool.TryParse(expression.ToString(), out boolpass))
            return true;

        return false;
    }


    /// <summary>
    /// The number contained in a string.
    /// </summary>
    /// <param name="expression">String expression containing numbers.</param>
    /// <returns>Returns the numbers contained in the string with an optional number base prefix.
    /// 
    /// Number Base       Prefix
    ///      8               &O
    ///      10             None
    ///      16              &H</returns>
    public static double Val(string expression)
    {
        if (expression == null) return 0d;

        // If the hex digits fail to parse, control falls through to the prefix scan, so "0xZZ"
        // returns 0 from its leading "0".
        if (expression.StartsWith("0x", StringComparison.OrdinalIgnoreCase))
        {
            var provider = Provider(expression);

            long hexvalue;
            if (long.TryParse(expression.Substring("0x".Length), NumberStyles.AllowHexSpecifier, provider, out hexvalue))
                return hexvalue;
        }
        else if (expression.StartsWith("&H", StringComparison.OrdinalIgnoreCase))
        {
            var provider = Provider(expression);

            long hexvalue;
            if (long.TryParse(expression.Substring("&H".Length), NumberStyles.AllowHexSpecifier, provider, out hexvalue))
                return hexvalue;
        }

        // Tries ever shorter leading substrings and keeps the longest that parses, so "12.5abc"
        // gives 12.5. An empty string skips the loop and returns 0.
        for (int i = expression.Length; i > 0; i--)
        {
            double value;
            if (double.TryParse(expression.Substring(0, i), NumberStyles.Any, CultureInfo.InvariantCulture, out value))
                return value;
        }
        return 0d;
    }

    
    /// <summary>
    /// The number contained in an object.
    /// </summary>
    /// <param name="expression">Object expression containing numbers.</param>
    /// <returns>Returns the numbers contained in the object.</returns>
    public static double Val(object expression)
    {
        if (expression == null) return 0d;

        double num;
        // Unlike Val(string), this parses with the current culture. True maps to -1, as in VB. A
        // date string yields its day of month.
        if (double.TryParse(expression.ToString(), out num))
            return num;

        bool boo;
        if (bool.TryParse(expression.ToString(), out boo))
            return boo ? -1 : 0;

        DateTime dt;
        if (DateTime.TryParse(expression.ToString(), out dt))
            return dt.Day;

        return 0d;
    }


    /// <summary>
    /// The number contained in a character.
    /// </summary>
    /// <param name="expression">Character expression containing a number</param>
    /// <returns>Returns the number contained in the character.</returns>
    public static int Val(char expression)
    {
        int result;
        // Only a digit character gives a nonzero result. A sign or letter gives 0.
        if (int.TryParse(expression.ToString(), out result))
            return result;
        return 0;
    }


    private static CultureInfo Provider(string subject)
    {
        if (subject.StartsWith("$")) return new CultureInfo("en-US");
        return CultureInfo.InvariantCulture;
    }
}
