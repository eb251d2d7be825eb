/*
 * Loads window size, editor file, font and status-bar settings from a JSON file in the config
 * folder, and saves them back to the same path. WriteConfiguration depends on ConfigFilePath,
 * which only GetConfiguration sets.
 */
using ClassLibrary1;
using System;
using System.IO;
using System.Text.Json;

namespace CyveTia
{
    public class CConfigGeneral
    {
        public int Height { get; set; } = 400;
        public int Width { get; set; } = 600;
        public string EditorFilePath { get; set; } = "";
        public string EditorFont { get; set; } = "";
        public bool StatusBarShowFullPath { get; set; }
        /// <summary>
        /// Internal, so the default JSON serializer neither reads nor writes it; it is reset after
        /// each load.
        /// </summary>
        internal string ConfigFilePath { get; set; } = "";

        public static CConfigGeneral GetConfiguration(string ConfigFileName)
        {
            // The folder and name are joined by plain concatenation, with no separator added.
            string ConfigFile = Su.GetConfigFilesFolder() + ConfigFileName;

            if (File.Exists(ConfigFile))
            {
                try
                {
                    CConfigGeneral C = JsonSerializer.Deserialize<CConfigGeneral>(File.ReadAllText(ConfigFile));
                    // If the file holds JSON null, C is null and this line throws, which the catch
                    // below handles like a parse error.
                    C.ConfigFilePath = ConfigFile;
                    return C;
                }
                catch (Exception)
                {
                    // Unreadable or malformed files fall back to defaults but keep the path, so a
                    // later WriteConfiguration replaces the file.
                    var x = new CConfigGeneral();
                    x.ConfigFilePath = ConfigFile;
                    return x;
                }
            }
            else
            {
                var x = new CConfigGeneral();
                x.ConfigFilePath = ConfigFile;
                return x;
            }
        }
        public void WriteConfiguration()
        {
            var Opts = new JsonSerializerOptions { WriteIndented = true };
            string JsonString = JsonSerializer.Serialize(this, Opts);
            File.WriteAllText(ConfigFilePath, JsonString);
        }

    }
}
