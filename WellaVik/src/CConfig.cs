/*
 * Keeps the data viewer's window rectangle, list and grid fonts, and back colours. The static
 * Config is loaded once from a JSON file, and WriteConfiguration saves it back.
 */
using ClassLibrary1;
using System;
using System.Drawing;
using System.IO;

using System.Text.Json;

namespace WellaVik
{
  internal class CConfig
  {
    public Rectangle DataViewerRectangle { get; set; } = new Rectangle(0, 0, 400, 400);
    public ZenraraFont ListFont { get; set; } = new ZenraraFont();
    public ZenraraFont GridFont { get; set; } = new ZenraraFont();
    public int ListBackColor { get; set; } = SystemColors.Window.ToArgb();
    public int GridBackColor { get; set; } = SystemColors.Window.ToArgb();

    private static readonly string ConfigFilePath = Su.GetConfigFilesFolder() + @"DataViewer.ZenraraConfig2";

    /// <summary>
    /// ConfigFilePath is declared above this field, so it is already set when GetConfiguration runs
    /// during static initialization.
    /// </summary>
    internal static CConfig Config = GetConfiguration();

    internal static CConfig GetConfiguration()
    {
      if (File.Exists(ConfigFilePath))
      {
        try
        {
          var fileContents = File.ReadAllText(ConfigFilePath);
          return JsonSerializer.Deserialize<CConfig>(fileContents);
        }
        catch (Exception)
        {
          // If the file can't be read or its JSON doesn't parse, defaults are used instead of an
          // error.
          return new CConfig();
        }
      }
      else
      {
        return new CConfig();
      }
    }

    internal void WriteConfiguration()
    {
      var jsonOptions = new JsonSerializerOptions { WriteIndented = true };
      // This saves the static Config, whichever instance the method is called on.
      var jsonString = JsonSerializer.Serialize(Config, jsonOptions);
      File.WriteAllText(ConfigFilePath, jsonString);
    }
  }
}
