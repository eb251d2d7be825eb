namespace PAAppViewer3
{
	/// <summary>
	/// Settings of the document now shown that are not saved: its decimal places (from the
	/// document's Decimals attribute or the decimals list) and the maximum number of table columns
	/// (0 = no limit).
	/// </summary>
	internal class CNonpersist
	{
		public int DecimalPlaces = 3;
		public int columns = 0;
	}
}
