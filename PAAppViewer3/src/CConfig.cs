using System;
using System.Diagnostics;
using System.IO;
using System.Text.Json;
using ClassLibrary1;

namespace PAAppViewer3
{
	/// <summary>
	/// The output viewer's settings: window geometry, names or labels, text case, the last folder
	/// opened and the decimal places, kept in OutputViewer.ZenraraConfig2 (the packager reads its
	/// DecimalPlaces). Each setter saves the whole file as soon as its value changes. A size or
	/// position of -1 means "no value".
	/// </summary>
	internal class CConfig
	{
		private static readonly string ConfigFilePath = Su.GetConfigFilesFolder() + "OutputViewer.ZenraraConfig2";

		private int _Top = -1;
		private int _Left = -1;
		private int _Height = -1;
		private int _Width = -1;
		private int _WindowState = 0;
		private int _NamesLabels = 0;
		private int _Case = 0;
		private string _InitDir = "";
		private int _DecimalPlaces = 3;

		public int Top { get { return _Top; } set { if (_Top != value) { _Top = value; WriteConfiguration(); } } }
		public int Left { get { return _Left; } set { if (_Left != value) { _Left = value; WriteConfiguration(); } } }
		public int Height { get { return _Height; } set { if (_Height != value) { _Height = value; WriteConfiguration(); } } }
		public int Width { get { return _Width; } set { if (_Width != value) { _Width = value; WriteConfiguration(); } } }
		public int WindowState { get { return _WindowState; } set { if (_WindowState != value) { _WindowState = value; WriteConfiguration(); } } }
		public int NamesLabels { get { return _NamesLabels; } set { if (_NamesLabels != value) { _NamesLabels = value; WriteConfiguration(); } } }
		public int Case { get { return _Case; } set { if (_Case != value) { _Case = value; WriteConfiguration(); } } }
		public string InitDir { get { return _InitDir; } set { if (_InitDir != value) { _InitDir = value; WriteConfiguration(); } } }
		public int DecimalPlaces { get { return _DecimalPlaces; } set { if (_DecimalPlaces != value) { _DecimalPlaces = value; WriteConfiguration(); } } }

		internal static CConfig GetConfiguration()
		{
			if (File.Exists(ConfigFilePath))
			{
				try
				{
					return JsonSerializer.Deserialize<CConfig>(File.ReadAllText(ConfigFilePath));
				}
				catch (Exception)
				{
					// A malformed or unreadable file falls back to defaults.
				}
			}
			return new CConfig();
		}

		public void WriteConfiguration()
		{
			try
			{
				File.WriteAllText(ConfigFilePath, JsonSerializer.Serialize(this, new JsonSerializerOptions { WriteIndented = true }));
			}
			catch (Exception ex)
			{
				Trace.WriteLine("A configuration file cannot be written: " + ConfigFilePath);
				Trace.WriteLine(ex.ToString());
			}
		}
	}
}
