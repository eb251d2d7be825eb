using System;
using System.Drawing;
using System.IO;
using System.Text.Json;
using ClassLibrary1;

namespace PImputerMC;

internal class CConfig
{
    public int ChartBackColor { get; set; }
    public int ChartForeColor { get; set; }
    public int ChartShadeColor { get; set; }
    public int DecimalPlaces { get; set; }
    public int MaxScatterplotPoints { get; set; }
    public int TraceNPoints { get; set; }
    public int DensityNPoints { get; set; }
    public int BivariateNPoints { get; set; }
    public bool UseKernel { get; set; }
    public double KernelWidth { get; set; }
    public Rectangle PosteriorRectangle { get; set; }
    public Rectangle PickVariablesRectangle { get; set; }
    
    private static readonly string ConfigFilePath = Su.GetConfigFilesFolder() + "Imputer.ZenraraConfig2";
    
    /// <summary>
    /// Any read or parse failure falls back to a default configuration, so a damaged file never
    /// stops startup.
    /// </summary>
    internal static CConfig GetConfiguration()
    {
        if (File.Exists(ConfigFilePath))
        {
            try
            {
                string readText = File.ReadAllText(ConfigFilePath);
                return JsonSerializer.Deserialize<CConfig>(readText);
            }
            
#pragma warning disable RCS1075
            catch (Exception e)
#pragma warning restore RCS1075
            {
                return new CConfig();
            }
        }

        return new CConfig();
    }
    
    /// <summary>
    /// A failed write is logged rather than thrown, so settings are lost silently apart from the
    /// log.
    /// </summary>
    internal void WriteConfiguration()
    {
        try
        {
            var options = new JsonSerializerOptions { WriteIndented = true };
            string jsonString = JsonSerializer.Serialize(this, options);
            File.WriteAllText(ConfigFilePath, jsonString);
        }
        catch (Exception e)
        {
            string logMessage = "Could not write the configuration file, " + ConfigFilePath;
            logMessage += Environment.NewLine;
            logMessage += e.Message;
            LogWriter.WriteLog(logMessage);
        }
    }
}
