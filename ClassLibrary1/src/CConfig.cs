/*
 * Holds user settings in one shared instance. That instance is loaded from a JSON file the first
 * time the class is used, and it is written back to that file whenever a setter changes a value.
 * Each property wraps a private field that has a default, and its setter skips the write when the
 * value is unchanged. GetConfiguration uses defaults when the file is missing or cannot be read or
 * parsed. WriteConfiguration reports a failed write to the user and the trace log, then rethrows.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Text.Json;
namespace ClassLibrary1
{
	public class CConfig
	{
		private bool _UseToolTips = true;

		private int _WarningDate = 0;

		private string _PDViewerPath = "";

		private string _PreviousAppDataPath = "";

		private bool _ShowResourceIDs = false;

		private string _InterfaceLanguage = DefaultLanguageNameInEnglish();

		/// <summary>
		/// Static field initializers run in text order, so this path must stay declared above
		/// Config, whose initializer reads it.
		/// </summary>
		private static string ConfigFilePath = Su.GetConfigFilesFolder() + "ClassLibrary.ZenraraConfig2";

		public static CConfig Config = GetConfiguration();

		public bool UseToolTips
		{
			get
			{
				return _UseToolTips;
			}
			set
			{
				if (_UseToolTips != value)
				{
					_UseToolTips = value;
					WriteConfiguration();
				}
			}
		}

		public string PDViewerPath
		{
			get
			{
				return _PDViewerPath;
			}
			set
			{
				if (_PDViewerPath != value)
				{
					_PDViewerPath = value;
					WriteConfiguration();
				}
			}
		}

		public string PreviousAppDataPath
		{
			get
			{
				return _PreviousAppDataPath;
			}
			set
			{
				if (_PreviousAppDataPath != value)
				{
					_PreviousAppDataPath = value;
					WriteConfiguration();
				}
			}
		}

		private static string DefaultLanguageNameInEnglish()
		{
            // When the low byte of the current culture's LCID equals 0x11, the default is
            // Japanese; every other culture gets English.
            if ((CultureInfo.CurrentCulture.LCID & 0xFF) == 0x11)
			{
				return "Japanese";
			}
			return "English";
		}

		public string InterfaceLanguage
		{
			get
			{
				return _InterfaceLanguage;
			}
			set
			{
				if (_InterfaceLanguage != value)
				{
					_InterfaceLanguage = value;
					WriteConfiguration();
				}
			}
		}

		public int WarningDate
		{
			get
			{
				return _WarningDate;
			}
			set
			{
				if (_WarningDate != value)
				{
					_WarningDate = value;
					WriteConfiguration();
				}
			}
		}

		public bool ShowResourceIDs
		{
			get
			{
				return _ShowResourceIDs;
			}
			set
			{
				if (_ShowResourceIDs != value)
				{
					_ShowResourceIDs = value;
					WriteConfiguration();
				}
			}
		}

		internal static CConfig GetConfiguration()
		{
			CConfig result;
			if (File.Exists(ConfigFilePath))
			{
				try
				{
					// Deserialization sets values through the public setters, so each file value
					// that differs from its default calls WriteConfiguration during the load. An
					// exception from that write is caught here just like a parse error, and the
					// result falls back to defaults.
					result = JsonSerializer.Deserialize<CConfig>(File.ReadAllText(ConfigFilePath));
				}
				catch (Exception)
				{
					result = new CConfig();
				}
			}
			else
			{
				result = new CConfig();
			}
			return result;
		}

		public void WriteConfiguration()
		{
			try
			{
				JsonSerializerOptions options = new JsonSerializerOptions
				{
					WriteIndented = true
				};
				string contents = JsonSerializer.Serialize(this, options);
				File.WriteAllText(ConfigFilePath, contents);
			}
			catch (Exception ex)
			{
				Su.StdMsgBox("A configuration file cannot be written. See the log file for more information about this error.");
				Trace.WriteLine("A configuration file cannot be written.");
				Trace.WriteLine("Configuration file name: " + ConfigFilePath);
				Trace.WriteLine(ex.ToString());
				// Rethrowing after the message and trace means a setter that changed a value still
				// fails to its caller, even though the field already holds the new value.
				throw;
			}
		}
	}
}
