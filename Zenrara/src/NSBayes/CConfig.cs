/*
 * Keeps the sampler settings and saved window rectangles in one static instance,
 * BayesConfiguration, which is loaded from and saved to a JSON file. GetConfiguration has to run
 * before any setting is read or WriteConfiguration is called, because both work on that static
 * field. A missing or unreadable file falls back to the property initializers. Any property absent
 * from the JSON also keeps its initializer value. Both loading and setting BayesNBatches push the
 * batch count to FrmPosterior.
 */
using System;
using System.IO;
using System.Text.Json;
using static Zenrara.NSBayes.CBayesPersist;

namespace Zenrara.NSBayes
{
	internal class CConfig
	{
		/// <summary>
		/// The file name is appended directly with no separator added, so the folder string has to
		/// end with one.
		/// </summary>
		private static readonly string ConfigFilePath = ClassLibrary1.Su.GetConfigFilesFolder() + @"Bayes.ZenraraConfig2";
		/// <summary>
		/// Replaced wholesale by GetConfiguration and read by CPoint for every setting, so it is
		/// null until that call.
		/// </summary>
		public static CConfig BayesConfiguration;
		// All values loaded from configuration file have to have default
		// values here

		public double Converge1 { get; set; } = 1.002;

		public double ProposalScale { get; set; } = 0.70;

		public double HamiltonianEpsilon { get; set; } = 0.15;

		public int InitialThinningRatio { get; set; } = 1;

		public int BurnIn { get; set; } = 500;

		public int Difficulty { get; set; } = 3;

		public int MaxRetain { get; set; } = 100000;

		public int MetropolisSteps { get; set; } = 20;
		public int HamiltonianSteps { get; set; } = 15;
		public int GibbsSteps { get; set; } = 1;

		public int SampleSplit { get; set; } = 1;

		public int SnapshotEveryObservation { get; set; } = 1000;

		public int SnapshotEverySecond { get; set; } = 1;

		public int SnapshotRule { get; set; } = 1;

		public CBayesPersist.ALG MetropolisAlgorithm { get; set; } = CBayesPersist.ALG.RandomWalk;

		// recommend default as TRUE
		public bool AutomaticDiscard { get; set; } = true;
		public bool PauseUponSnapshot { get; set; } = false;
		public bool CheckAdmissibility { get; set; } = false;
		public bool CheckStability { get; set; } = false;
		public bool CheckMean { get; set; } = true;
		public bool CheckSE { get; set; } = true;
		public bool CheckSD { get; set; } = true;
		public bool CheckCS { get; set; } = true;
		public bool CheckMedian { get; set; } = false;
		public bool CheckCredibleInterval { get; set; } = false;
		public bool CheckSkewness { get; set; } = true;
		public bool CheckKurtosis { get; set; } = true;
		public bool CheckMinMax { get; set; } = true;
		public bool CheckParameterName { get; set; } = true;
		public double ConfidenceLevel { get; set; } = 50;

		public int BayesNBatches
		{
			get { return _BayesNBatches; }
			// Runs on every assignment, including when the JSON deserializer fills this property,
			// so the form sees each new value.
			set
			{
				_BayesNBatches = value;
				// need to set this in forms for possible main page pushpin display
				PImputerMC.FrmPosterior.SetNBatches(_BayesNBatches);
			}
		}
		/// <summary>
		/// Initialized on the field so the default of 20 does not pass through the setter.
		/// </summary>
		private int _BayesNBatches = 20;

		public bool StartPaused { get; set; } = false;

		public int OptionsCurrTab { get; set; } = 0;

		// instantiate saved sizes & locations for windows
		public System.Drawing.Rectangle PriorRectangle { get; set; } =
			new System.Drawing.Rectangle(0, 0, 200, 200);

		public System.Drawing.Rectangle DerivedEstimatesRectangle { get; set; } =
			new System.Drawing.Rectangle(0, 0, 200, 200);
		public System.Drawing.Rectangle CustomEstimatesRectangle { get; set; } =
			new System.Drawing.Rectangle(0, 0, 200, 200);
		public System.Drawing.Rectangle BayesRectangle { get; set; } =
			new System.Drawing.Rectangle(0, 0, 200, 200);

		public System.Drawing.Rectangle BayesOptionsRectangle { get; set; } =
			new System.Drawing.Rectangle(0, 0, 200, 200);

		internal static void GetConfiguration()
		{
			// Whichever way the instance is obtained, the batch count is forwarded to the form
			// afterwards, because the defaults, and a JSON file lacking BayesNBatches, never run
			// its setter.
			if (File.Exists(ConfigFilePath))
			{
				try
				{
					// Any exception from reading or parsing is caught below and replaced by a
					// fresh default instance.
					string ConfigJson = File.ReadAllText(ConfigFilePath);
					BayesConfiguration = JsonSerializer.Deserialize<CConfig>(ConfigJson);
				}
				catch (Exception)
				{
					BayesConfiguration = new CConfig();
				}
			}
			else
			{
				BayesConfiguration = new CConfig();
			}
			// need to trigger to get rid of garbage initial values
			// in free zenrara json config file
			// Must occur before forms opened.
			PImputerMC.FrmPosterior.SetNBatches(BayesConfiguration.BayesNBatches);
		}

		internal static void WriteConfiguration()
		{
			// Indented output keeps the saved file readable, and File.WriteAllText replaces
			// whatever the file held before.
			JsonSerializerOptions Settings
				= new JsonSerializerOptions { WriteIndented = true };
			string ConfigJson = JsonSerializer.Serialize<CConfig>(
				BayesConfiguration, Settings);
			File.WriteAllText(ConfigFilePath, ConfigJson);
		}
	}
}
