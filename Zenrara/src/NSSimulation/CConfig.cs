/*
 * Holds the data simulation settings and persists them as indented JSON in a file in the config
 * folder. DataSimulationConfig is loaded once, when the class is first used, and the program reads
 * and updates that shared instance. Changes reach disk only when WriteConfiguration is called.
 */
using System.Collections.Generic;

using System.IO;
using static ClassLibrary1.Su;
using static System.IO.File;
using System.Text.Json;
using System;

using System.Resources;

namespace Zenrara.NSSimulation
{
    /// <summary>
    /// Settings serialized as JSON. Only public properties are round-tripped, and the
    /// initializers below apply to a new file or to fields missing from it.
    /// </summary>
    class CConfig
    {
        private static string ConfigFilePath =  GetConfigFilesFolder() + "Simlation.ZenraraConfig2" ;

        // set defaults
        public int SeparateFiles { get; set; } = 1;
        public List<string> SampleSizes { get; set; } = new List<string>();
        public int ObservedOnly { get; set; } = 1;
        public string OutputPath { get; set; } = "";
        public int FilterIndex { get; set; } = 1;
        public int DecimalPlaces { get; set; } = 3;
        public int Nsamples { get; set; } = 50;
        
        public CConfig()
        {
        }
        /// <summary>
        /// Static initializers run in textual order, so ConfigFilePath is already set when this
        /// load runs.
        /// </summary>
        internal static CConfig DataSimulationConfig = GetConfiguration();

        /// <summary>
        /// A missing, unreadable or unparsable file yields a default instance instead of an error.
        /// </summary>
        internal static CConfig GetConfiguration()
        {
            
            if (File.Exists(ConfigFilePath))
            {
                try
                {
                    var jsonstr = File.ReadAllText(ConfigFilePath);
                    var x1 = JsonSerializer.Deserialize<CConfig>(jsonstr);
                    return x1;
                }
                catch (Exception ex)
                {
                    return new CConfig();
                }
            }
            else
                return new CConfig();
        }

        internal void WriteConfiguration()
        {
            var options = new JsonSerializerOptions
            {
                WriteIndented = true
            };

            string jsonString = JsonSerializer.Serialize(this, options);

            // Overwrites the whole file with the current values.
            File.WriteAllText(ConfigFilePath, jsonString);
        }


    }
}
