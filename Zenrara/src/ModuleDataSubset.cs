namespace Zenrara
{
	using System;

	/// <summary>
	/// Holds the current version of the data subset format and its file extension, which is written
	/// without a leading period.
	/// </summary>
	internal static class ModuleDataSubset
	{
		/// <summary>
		/// Version number of the current data subset format.
		/// </summary>
		public const int DataSubsetCurrentVersion = 5;
		/// <summary>
		/// Extension (without period) for high-level data subset format.
		/// </summary>
		public const string DATASUBSET_EXTENSION = "ZenraraP";
	}
}
