namespace Zenrara
{
	/// <summary>
	/// Implemented by components that can test themselves.
	/// </summary>
	public interface ISelfTest
	{
		/// <summary>
		/// The argument may be used as a subtest specification, or left null
		/// to indicate "test all methods".
		/// </summary>
		/// <param name="s"> selects subtest or level of testing. </param>
		int SelfTest(string s);
	}
}
