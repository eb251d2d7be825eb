using System;
using System.Text.Json;
using System.Windows;
using System.Windows.Forms;

namespace DorviRia
{
    static class ModuleDataSubset
    {
        // DataSubset file format version.
        // Version 4 adds:
        // Standard error vars for all parameters, doses, concentrations, and response values
        //
        // Version 5 changes MD and other special values.
        // Version 4. MD values may be VV_MD or VV_MISSING.
        // Version 5. MD fields stored as doubles, may be VV_MISSING, VV_MD or real values.
        public const int DataSubsetCurrentVersion = 5;

        // Original EXT and extension CONSTS here to allow re-use
        // The TOLOWER should really always be used as this is case-sensitive, but
        // this deals with the cases where the extension varies by case (thanks Linux!)
        public const string DATASUBSET_EXTENSION = "ZenraraP";
        /// <summary>
        /// Lowercase extension for case-insensitive matching.
        /// </summary>
        public const string DATASUBSET_EXTENSION_TOLOWER = "zenrarap";

        /// <summary>
        /// Numeric values 0 to 2 are stored in subset files, so order must not change.
        /// </summary>
        public enum EnumHasFit
        {
            HF_NeverTried, // = 0
            HF_TriedAndFailed, // = 1
            HF_TriedAndSucceeded // = 2
        }

        /// <summary>
        /// Stored as 0 to 3; append new members only, never reorder.
        /// </summary>
        public enum EnumHasMissing
        {
            HM_NeverTried, // = 0
            HM_CantTell, // = 1
            HM_Yes, // = 2
            HM_No // = 3
        }
    }

}
