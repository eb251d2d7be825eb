namespace Zenrara
{
	/// <summary>
	/// A plugin must implement a routine of the form int MainSub().
	/// </summary>
	public interface IPlugin
	{
		/// <summary>
		///  Plugin routine.
		/// </summary>
		int MainSub();

		/// <summary>
		/// Gets a printable name for this plugin.
		/// </summary>
		string Name();

		/// <summary>
		/// Gets a description of this plugin.
		/// </summary>
		string Description();
	}
}
