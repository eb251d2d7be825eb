/*
 * Holds the imputer's window and chart settings. GetConfiguration loads them from a JSON file in
 * the config folder and falls back to the defaults below when the file is absent or unreadable.
 * WriteConfiguration saves the current values back to that file.
 */
using System;
using System.Drawing;
using System.IO;
using System.Text.Json;
using ClassLibrary1;

namespace PImputerMC;

/// <summary>Settings of the imputer's windows; a missing file gives these defaults.</summary>
internal class CConfig
{
    /// <summary>
    /// Colors are stored as ARGB integers rather than Color values.
    /// </summary>
    public int ChartBackColor { get; set; } = Color.White.ToArgb();
    public int ChartForeColor { get; set; } = Color.Black.ToArgb();
    public int ChartShadeColor { get; set; } = Color.LightSteelBlue.ToArgb();
    public int DecimalPlaces { get; set; } = 2;
    public int MaxScatterplotPoints { get; set; } = 1000;
    public int TraceNPoints { get; set; } = 500;
    public int DensityNPoints { get; set; } = 100;
    public int BivariateNPoints { get; set; } = 20;
    public bool UseKernel { get; set; } = true;
    public double KernelWidth { get; set; } = 1.0;
    public Rectangle PosteriorRectangle { get; set; } = new Rectangle(120, 120, 560, 440);
    public Rectangle PickVariablesRectangle { get; set; } = new Rectangle(60, 60, 580, 500);
    
    private static readonly string ConfigFilePath = Su.GetConfigFilesFolder() + "Imputer.ZenraraConfig2";
    
    internal static CConfig GetConfiguration()
    {
        if (File.Exists(ConfigFilePath))
        {
            try
            {
                string readText = File.ReadAllText(ConfigFilePath);
                // Properties absent from the file keep the initializer defaults above, because the
                // deserializer builds a new CConfig and sets only the properties it finds.
                return JsonSerializer.Deserialize<CConfig>(readText);
            }
            
#pragma warning disable RCS1075
            catch (Exception e)
#pragma warning restore RCS1075
            {
                // Any read or parse failure silently yields defaults, without logging.
                return new CConfig();
            }
        }

        return new CConfig();
    }
    
    internal void WriteConfiguration()
    {
        try
        {
            var options = new JsonSerializerOptions { WriteIndented = true };
            string jsonString = JsonSerializer.Serialize(this, options);
            // Replaces the whole file on each save.
            File.WriteAllText(ConfigFilePath, jsonString);
        }
        catch (Exception e)
        {
            // A failed save is only logged, so the caller gets no signal and the settings are
            // simply lost for the next run.
            string logMessage = "Could not write the configuration file, " + ConfigFilePath;
            logMessage += Environment.NewLine;
            logMessage += e.Message;
            LogWriter.WriteLog(logMessage);
        }
    }
}
