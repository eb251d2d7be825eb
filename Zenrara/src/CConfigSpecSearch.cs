using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows;
using ClassLibrary1;

namespace Zenrara
{
	using NSSpecSearch;

    /// <summary>
    /// System.Text.Json reads and writes the public read-write properties under their exact names.
    /// Renaming one makes older files silently lose that setting, and properties absent from a file
    /// keep their initializer values. ColumnVisibility holds thirteen entries by default, with the
    /// seventh and thirteenth hidden.
    /// </summary>
    internal class CConfigSpecSearch
    {
        /// <summary>
        /// The file name is appended directly, so the folder string has to end with a path
        /// separator.
        /// </summary>
        static string ConfigFilePath = Su.GetConfigFilesFolder() + "SpecificationSearch.ZenraraConfig2";
        /// <summary>
        /// Static initializers run in textual order, so ConfigFilePath is already set when this
        /// loads the file. Placed above it, File.Exists would get null and the defaults would
        /// always be used.
        /// </summary>
        internal static CConfigSpecSearch ConfigSpecSearch = GetConfiguration();
        internal static CConfigSpecSearch GetConfiguration()
        {
            if (File.Exists(ConfigFilePath))
            {
                // Any read or parse failure falls back to defaults instead of stopping start-up.
                try
                {
                    var jsonData = File.ReadAllText(ConfigFilePath);
                    // A file holding just the JSON literal null deserializes to null, and that
                    // null is what the caller receives.
                    return System.Text.Json.JsonSerializer.Deserialize<CConfigSpecSearch>(jsonData);
                }
                catch (Exception)
                {
					return new CConfigSpecSearch();
				}
            }
            // With no file yet the defaults are used, and nothing is saved until
            // WriteConfiguration runs.
            return new CConfigSpecSearch();
        }
        internal void WriteConfiguration()
        {
            // Always writes the shared ConfigSpecSearch instance, whichever instance this is
            // called on.
            var options = new System.Text.Json.JsonSerializerOptions { WriteIndented = true };
            string jsonString = System.Text.Json.JsonSerializer.Serialize(ConfigSpecSearch, options);
            // Replaces any existing file. An I/O failure here is not caught.
            File.WriteAllText(ConfigFilePath, jsonString);
        }
        /// <summary>
        /// Number of decimal to be shown; used as rounding
        /// </summary>
        public int DecimalPlaces { get; set; } = 3;
        /// <summary>
        /// specification search normally concerns the data series are of same dimensions; hence ignoring admissibility is safe and time-saving
        /// </summary>
        public bool IgnoreAdmiss { get; set; } = true;
        /// <summary>
        /// stableness of the solution is determined by Jaccobi matrix analysis; if Zenrara cannot do that analysis correctly, it result in an unstable flag, which would instead deter Zenrara from considering the solution list
        /// </summary>
        public bool IgnoreStable { get; set; } = true;
        /// <summary>
        /// value would be one of two types: AIC (Akaike's Information Criteria) or C-AIC (Conditional AIC), with C-AIC being default
        /// </summary>
        public short OptionAIC { get; set; } = 1;
        /// <summary>
        /// maximum number of optional paths we want to consider from user supplied antecedent model
        /// </summary>
        public int MaxOptional { get; set; } = 0;
        /// <summary>
        /// might be ApproximationAlgorithm, Heurisric, or BranchingAndPruning
        /// </summary>
        public int Algorithm { get; set; } = 2;
        /// <summary>
        /// number of best model in the solution list we want to consider; specification search would not show more than this number
        /// </summary>
        public int NBest { get; set; } = 10;
        /// <summary>
        /// Optional color used to draw optional paths not in antecedent model
        /// </summary>
        public string OptionalColor { get; set; } = ModSpecSearch.INITIAL_MAGICCOLOR;
        /// <summary>
        /// Only change this on your OWN RISK; as Zenrara doese NOT keep track of this font
        /// </summary>
        public string Font { get; set; } = "Arial";
        /// <summary>
        /// as the ARGB for foreground color
        /// </summary>
        public int ForeColor { get; set; } = Color.FromKnownColor(KnownColor.WindowText).ToArgb();
        /// <summary>
        /// as the ARGB for background color
        /// </summary>
        public int BackColor { get; set; } = Color.FromKnownColor(KnownColor.Window).ToArgb();
        /// <summary>
        /// whether the specification search window should stay above Zenrara' main window or not
        /// </summary>
        public bool KeepOnTop { get; set; } = true; //Default
        /// <summary>
        /// Whether to display subject to restriction model in the search result list
        /// </summary>
        public bool ShowSaturated { get; set; } = true; //Default
        /// <summary>
        /// Whether to display null hypothesis type 1 model in the search result list
        /// </summary>
        public bool ShowNull { get; set; } = true; //Default
        /// <summary>
        /// Whether to display null hypothesis type 2 model in the search result list
        /// </summary>
        public bool Null1 { get; set; } = true; //Default
        /// <summary>
        /// Whether to display null hypothesis type 3 model in the search result list
        /// </summary>
        public bool Null2 { get; set; } = true; //Default
        /// <summary>
        /// Whether to display null hypothesis type 4 model in the search result list
        /// </summary>
        public bool Null3 { get; set; } = true; //Default
        /// <summary>
        /// Whether to display another type of null hypothesis model in the search result list
        /// </summary>
        public bool Null4 { get; set; } = true; //Default
        /// <summary>
        /// Whether to display subject to restriction model AGAIN in the additional fit list
        /// </summary>
        public bool Saturated { get; set; } = true; //Default
        /// <summary>
        /// Whether to display fitting result from other strategy for optional paths selection in the additional fit list
        /// </summary>
        public bool OtherFit { get; set; } = false; //Default
        /// <summary>
        /// the Width of specification search main window; -1 value indicates default
        /// </summary>
        public int Width { get; set; } = -1; //Default
        /// <summary>
        /// the Height of specification search main window; -1 value indicates default
        /// </summary>
        public int Height { get; set; } = -1; //Default
        /// <summary>
        /// Whether the specification search window should remain open
        /// </summary>
        public bool chkClose { get; set; } = true; //Default

        /// <summary>
        /// The following boolean flags must be array with false and true entries, 
        /// as follow, to show the corresponding entries in specs searech grid
        /// to show/hide the columns in specs searech grid
        /// separated by comma false,false,false,false,false,false,false,false,false,false,false,false,false
        /// The default configuration shows every column except the seventh and the last
        /// </summary>
        public List<bool> ColumnVisibility { get; set; } = new() { true, true, true, true, true, true, false, true, true, true, true, true, false };
    }
}
