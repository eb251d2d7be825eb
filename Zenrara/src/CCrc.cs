using System;
using System.Text;
using System.Security.Cryptography;


namespace Zenrara
{
	/// <summary>
	/// Accumulates text and returns its SHA-1 as 40 uppercase hex characters.
	/// </summary>
	internal class CCrc
	{
		private StringBuilder buffer;

		private void Class_Initialize_Renamed()
		{
			buffer = new StringBuilder();

		}

		public CCrc() : base()
		{
			Class_Initialize_Renamed();
		}

		public string HashValue()
		{
			// Converts the strings in buffer to an array of bytes with the Unicode Encoding. These two lines
			// DO NOT WORK with the Microsoft.VisualBasic.Strings.StrConv()
			// because that function will convert each double-byte character to a single ANSI character! We want Unicode!
			byte[] array = Encoding.Unicode.GetBytes(buffer.ToString() + "\0");
			// The provider is not disposed here.
			SHA1CryptoServiceProvider sha1Crypto = new SHA1CryptoServiceProvider();

			string string1 = ClassLibrary1.Su.Replace_every_string(BitConverter.ToString(sha1Crypto.ComputeHash(array)), "-", "");
			return string1;
		}

		public void Update(string S)
		{
			buffer.Append(S);
		}
	}
}
