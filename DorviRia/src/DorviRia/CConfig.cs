/*
 * Loads window size, background colour and font settings from a JSON file once, when the class is
 * first used, and exposes them through the static Config field. WriteConfiguration saves the
 * current values back to the same file. A missing or unreadable file yields the defaults instead
 * of an error.
 */
using ClassLibrary1;
using System;
using System.Text.Json;

namespace DorviRia
{
    internal class CConfig
    {
        private static string ConfigFilePath = Su.GetConfigFilesFolder() + "FileManager.ZenraraConfig2";

        public Int32 Height { get; set; } = 400;
        public Int32 Width { get; set; } = 600;
        /// <summary>
        /// The colour is kept as a 32-bit ARGB integer, so it is stored in the JSON as a plain
        /// number.
        /// </summary>
        public Int32 BackColor { get; set; } = System.Drawing.Color.White.ToArgb();


        public ZenraraFont Afont { get; set; } = new ZenraraFont();

        static internal CConfig GetConfiguration()
        {
            if (System.IO.File.Exists(ConfigFilePath))
            {
                try
                {
                    string jsonString = System.IO.File.ReadAllText(ConfigFilePath);

                    CConfig conf = JsonSerializer.Deserialize<CConfig>(jsonString);

                    return conf;
                }
                catch (Exception)
                {
                    CConfig conf = new CConfig();

                    return conf;
                }
            }
            else
            {
                CConfig conf = new CConfig();

                return conf;
            }
        }

        /// <summary>
        /// This is declared after ConfigFilePath, so static initialization sets the path before
        /// GetConfiguration reads it.
        /// </summary>
        internal static CConfig Config = GetConfiguration();

        internal void WriteConfiguration()
        {
            var options = new JsonSerializerOptions
            {
                WriteIndented = true
            };

            string jsonString = JsonSerializer.Serialize(this, options);

            // Replaces the whole file, and errors here are not caught.
            System.IO.File.WriteAllText(ConfigFilePath, jsonString);
        }
    }
}
