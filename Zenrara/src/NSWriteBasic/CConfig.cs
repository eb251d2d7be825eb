/*
 * Keeps the write-program dialog's chosen syntax and output language in a JSON file in the config
 * folder. It is loaded once into the shared static Config and saved back on demand. A missing or
 * unreadable file gives the defaults: equation syntax and Python.
 */
using System;
using System.IO;
using System.Text.Json;

namespace Zenrara.NSWriteBasic
{
	internal class CConfig
	{
		private static readonly string ConfigFilePath = ClassLibrary1.Su.GetConfigFilesFolder() + "WriteProgram.ZenraraConfig2";

		public ModWriteBasic.syntaxEnum Syntax { get; set; } = ModWriteBasic.syntaxEnum.EQUATION;
		public ModWriteBasic.languageEnum Language { get; set; } = ModWriteBasic.languageEnum.PYTHON;

		internal static CConfig GetConfiguration()
		{
			if (File.Exists(ConfigFilePath))
			{
				try
				{
					// Deserialize the JSON back to a C# object.
					string json = File.ReadAllText(ConfigFilePath);
					CConfig restoredObject1 = JsonSerializer.Deserialize<CConfig>(json);
					return restoredObject1;
				}
				catch (Exception)
				{
					return new CConfig();
				}
			}
			else
			{
				return new CConfig();
			}
		}

		/// <summary>
		/// ConfigFilePath is declared earlier, so static initialization sets it before this load
		/// runs.
		/// </summary>
		internal static CConfig Config = GetConfiguration();

		internal void WriteConfiguration()
		{
			JsonSerializerOptions options = new JsonSerializerOptions { WriteIndented = true };
			// Serialize the passed-in object to a JSON string.
			string a = JsonSerializer.Serialize(this, options);
			File.WriteAllText(ConfigFilePath, a);
		}
	}
}
