/*
 * Builds a path with a new extension from a file name, using CPathDivide's directory and name-only
 * parts. ForcedExtension does this only when the current extension, case ignored, is one of those
 * listed below and otherwise returns an empty string; SubstituteExtension swaps the extension for
 * any file name.
 */
using Microsoft.VisualBasic;
using System;
using System.IO;
using System.Windows.Forms;

namespace Zenrara
{
    static class Lib_ForcedExtension
    {
        public static string ForcedExtension(string FileName, string NewExtension)
        {
            ClassLibrary1.CPathDivide pd = new ClassLibrary1.CPathDivide(FileName);
            string EXT = pd.Extension;
            // Example: d\run.amw with amp gives d\run.amp, while d\run.txt gives "".
            string ret_val = (string.Equals(EXT, "amw", StringComparison.OrdinalIgnoreCase)
                || string.Equals(EXT, "amp", StringComparison.OrdinalIgnoreCase)
                || string.Equals(EXT, "ZenraraOutput", StringComparison.OrdinalIgnoreCase)
                || string.Equals(EXT, "amp", StringComparison.OrdinalIgnoreCase)
                || string.Equals(EXT, "ami", StringComparison.OrdinalIgnoreCase)
                || string.Equals(EXT, "ZenraraTN", StringComparison.OrdinalIgnoreCase)
                || string.Equals(EXT, "ZenraraTNP", StringComparison.OrdinalIgnoreCase)
                || string.Equals(EXT, "zenraraMatrices", StringComparison.OrdinalIgnoreCase))
                ? pd.Directory + "\\" + pd.NameOnly + "." + NewExtension
                : "";
            return ret_val;
        }

        public static string SubstituteExtension(string FileName, string NewExtension)
        {
            ClassLibrary1.CPathDivide pd = new ClassLibrary1.CPathDivide(FileName);
            return pd.Directory + "\\" + pd.NameOnly + "." + NewExtension;
        }
    }
}
