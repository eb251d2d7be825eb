/*
 * Truncates a string at its first null character, keeping only the text before it, or the whole
 * string when none occurs.
 */
using System;
namespace PZenraraOutputComparer
{
	internal static class Lib_shorten_cstring
	{
		public static string shorten_cstring(string x)
		{
			string output = null;
			int I = checked((x.IndexOf("\0") + 1));
			if (I > 1)
			{
				output = x.Substring(0, checked((I - 1)));
			}
			else if (I == 1)
			{
				output = "";
			}
			else
			{
				output = x;
			}
			return output;
		}
	}
}
