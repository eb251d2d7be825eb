using System;
using System.IO;
using System.Text.Json;
using ClassLibrary1;

namespace NS_ExportStan
{
    public class CConfigReadOnlyZenrara
    {
        public string CmdStanLocation { get; set; } = "";
        public static CConfigReadOnlyZenrara GetConfiguration()
        {
            CConfigReadOnlyZenrara s;
            if (!File.Exists(ConfigFilePath))
            {
                return new CConfigReadOnlyZenrara();
            }

            // Unreadable or malformed JSON falls back to defaults instead of throwing.
            try
            {
                var jsonString = File.ReadAllText(ConfigFilePath);
                s = JsonSerializer.Deserialize<CConfigReadOnlyZenrara>(jsonString);
            }
            catch (Exception)
            {
                //Serialization of user settings failed, use default settings
                s = new CConfigReadOnlyZenrara();
            }

            return s;
        }

        /// <summary>
        /// Static initializers run in textual order, so this path must stay above
        /// ConfigReadOnlyZenrara; moved below, GetConfiguration would see it unset.
        /// </summary>
        static readonly string ConfigFilePath = ClassLibrary1.Su.GetConfigFilesFolder() + "Zenrara.ZenraraConfig2";
        /// <summary>
        /// Loaded once at type initialization; later edits to the file are not picked up.
        /// </summary>
        public static CConfigReadOnlyZenrara ConfigReadOnlyZenrara = GetConfiguration();
    }
}
