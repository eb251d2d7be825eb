/*
 * Loads a read-only settings object once from a JSON file, falling back to defaults when the file
 * is absent or cannot be read or parsed.
 */
using System;
using System.IO;
using System.Text.Json;
using ClassLibrary1;

namespace PXMLPackager3
{
    public class CConfigReadOnly
    {
        /// <summary>
        /// The path is built by plain concatenation, with no separator added.
        /// </summary>
        private static readonly string ConfigFilePath = Su.GetConfigFilesFolder() + "OutputViewer.ZenraraConfig2";
        /// <summary>
        /// Static initializers run in textual order, so the path above is set before this load
        /// runs.
        /// </summary>
        public static CConfigReadOnly ConfigReadOnly = GetConfiguration();

        public static CConfigReadOnly GetConfiguration()
        {
            if (File.Exists(ConfigFilePath))
            {
                try
                {
                    string jsonString = File.ReadAllText(ConfigFilePath);
                    return JsonSerializer.Deserialize<CConfigReadOnly>(jsonString);
                }
                catch (Exception)
                {
                    // Any read or parse failure yields defaults instead of an exception.
                    return new CConfigReadOnly();
                }
            }
            return new CConfigReadOnly();
        }

        /// <summary>
        /// Keeps 3 when the JSON lacks this property.
        /// </summary>
        public int DecimalPlaces { get; set; } = 3;
    }
}
