namespace Zenrara
{
	using System;

	/// <summary>
	/// A set of built-in routines taking string arguments.
	/// </summary>
	public interface IBuiltIn
	{
		/// <summary>
		/// Single string argument interface.
		/// </summary>
		string FFF(string s);
		/// <summary>
		/// A two-string argument interface.
		/// </summary>
		string FFF(string s1, string s2);
		/// <summary>
		/// A three-string argument interface.
		/// </summary>
		string FFF(string s1, string s2, string s3);
		/// <summary>
		/// A four-string argument interface.
		/// </summary>
		string FFF(string s1, string s2, string s3, string s4);
		/// <summary>
		/// A multiple-string argument interface, result determined by the
		/// length of the input string array.
		/// </summary>
		string FFF(string[] sa);
	}
}
