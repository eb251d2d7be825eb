/*
 * Provides number checks and conversions in the Visual Basic style. IsNumeric reports whether a
 * value reads as a number, and the Val overloads turn strings, objects and characters into doubles
 * or ints, returning 0 rather than throwing. Both string paths accept 0x and &H hexadecimal
 * prefixes, and Provider picks the culture for those parses.
 */
using System;
using System.Globalization;

public static class NumericHelper
{
    public static bool IsNumeric(object expression)
    {
        if (expression == null) return false;

        if (expression is string subject)
        {
            var provider = Provider(subject);

            // NumberStyles.Any admits signs, whitespace, thousands separators, exponents,
            // parentheses and a currency symbol, so "$1,000" passes under the en-US provider.
            if (double.TryParse(subject, NumberStyles.Any, provider, out _))
            {
                return true;
            }

            // From Microsoft.VisualBasic.Information.IsNumeric(string? ...)
            if (subject.StartsWith("0x", StringComparison.OrdinalIgnoreCase))
            {
                if (long.TryParse(subject.Substring("0x".Length), NumberStyles.AllowHexSpecifier, provider, out _))
                {
                    return true;
                }
            }
            else if (subject.StartsWith("&H", StringComparison.OrdinalIgnoreCase))
            {
                if (long.TryParse(subject.Substring("&H".Length), NumberStyles.AllowHexSpecifier, provider, out _))
                {
                    return true;
                }
            }
        }
        else if (double.TryParse(expression.ToString(), out _))
        {
            return true;
        }

        // Text that parses as a boolean, such as "True", also counts as numeric.
        if (bool.TryParse(expression.ToString(), out _))
        {
            return true;
        }

        return false;
    }

    public static double Val(string expression)
    {
        if (expression == null) return 0.0;

        // From Microsoft.VisualBasic.Conversion.Val(string? ...)
        if (expression.StartsWith("0x", StringComparison.OrdinalIgnoreCase))
        {
            var provider = Provider(expression);

            if (long.TryParse(expression.Substring("0x".Length), NumberStyles.AllowHexSpecifier, provider, out var hexValue))
            {
                return hexValue;
            }
        }
        else if (expression.StartsWith("&H", StringComparison.OrdinalIgnoreCase))
        {
            var provider = Provider(expression);

            if (long.TryParse(expression.Substring("&H".Length), NumberStyles.AllowHexSpecifier, provider, out var hexValue))
            {
                return hexValue;
            }
        }

        // Tries ever shorter prefixes, longest first, under the invariant culture and returns the
        // first that parses; for "12abc", no prefix parses until "12", giving 12. An empty string
        // skips the loop and yields 0. A hex prefix whose digits fail also ends up here, so "0xZZ"
        // yields 0 from "0".
        for (int i = expression.Length; i > 0; i--)
        {
            if (double.TryParse(expression.Substring(0, i), NumberStyles.Any, CultureInfo.InvariantCulture, out var value))
            {
                return value;
            }
        }

        return 0.0;
    }

    public static double Val(object expression)
    {
        if (expression == null) return 0.0;

        if (double.TryParse(expression.ToString(), out var doubleValue))
        {
            return doubleValue;
        }

        if (bool.TryParse(expression.ToString(), out var boolValue))
        {
            // True maps to -1 and false to 0.
            return boolValue ? -1 : 0;
        }

        if (DateTime.TryParse(expression.ToString(), out var datetimeValue))
        {
            // A date string yields only its day of the month.
            return datetimeValue.Day;
        }

        return 0.0;
    }

    public static int Val(char expression)
    {
        // A digit character gives its value, so '7' gives 7; any other character gives 0.
        return int.TryParse(expression.ToString(), out int val) ? val : 0;
    }

    /// <summary>
    /// A leading "$" switches to en-US so the dollar sign is read as a currency symbol, which the
    /// invariant culture does not use.
    /// </summary>
    private static CultureInfo Provider(string subject) =>
        subject.StartsWith("$")
            ? new CultureInfo("en-US")
            : CultureInfo.InvariantCulture;
}
