/*
 * Groups integer codes into named constants: three error levels in EngineLib, and in Constants two
 * IPDMC codes, three ITYPE codes and sixteen MA codes.
 */
using System.Windows.Forms;

namespace SyleLia
{
	internal static class EngineLib
	{
		/// <summary>
		/// The error levels take the values 0, 1 and 2.
		/// </summary>
		public const int QERRORLEVEL_NONE = 0;

		public const int QERRORLEVEL_FIXABLE = 1;

		public const int QERRORLEVEL_FATAL = 2;
	}

	internal static class Constants
	{
		/// <summary>
		/// IPDMC and ITYPE codes start at 1, so zero matches none of them.
		/// </summary>
		public const int IPDMC_PCV = 1;

		public const int IPDMC_MEAN_INTERCEPT = 2;

		public const int ITYPE_MEAN_VARIANCE = 1;

		public const int ITYPE_COVARIANCE = 2;

		public const int ITYPE_PATH = 3;

		/// <summary>
		/// MA codes run without gaps from 0 to 15.
		/// </summary>
		public const int MA_PATHS_MEANS_INTERCEPTS = 0;

		public const int MA_COVARIANCES_VARIANCES = 1;

		public const int MA_STANDARDIZED_PATHS = 2;

		public const int MA_STANDARDIZED_COVARIANCES = 3;

		public const int MA_SMCS = 4;

		public const int MA_TOTALEFFECTS = 5;

		public const int MA_FACTORSCOREWEIGHTS = 6;

		public const int MA_ALLIMPLIEDCOVARIANCES = 7;

		public const int MA_ALLIMPLIEDCORRELATIONS = 8;

		public const int MA_ALLIMPLIEDMEANS = 9;

		public const int MA_IMPLIEDCOVARIANCES = 10;

		public const int MA_IMPLIEDCORRELATIONS = 11;

		public const int MA_IMPLIEDMEANS = 12;

		public const int MA_SAMPLECOVARIANCES = 13;

		public const int MA_SAMPLECORRELATIONS = 14;

		public const int MA_SAMPLEMEANS = 15;
	}
}
