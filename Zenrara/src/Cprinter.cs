/*
 * Stores a font name shared across the process, set through SetSafeFace. FontTest returns its
 * argument unchanged, and Success stays false because nothing assigns it.
 */
using ClassLibrary1;

namespace Zenrara
{
	internal class CPrinter
	{
		private static string m_SafeFace;
		private static readonly bool m_Success;
		public static bool Success
		{
			get
			{
				return m_Success;
			}
		}

		public static string SafeFace
		{
			get
			{
				return m_SafeFace;
			}
		}

		public static void SetSafeFace(string SuggestedFontName)
		{

			m_SafeFace = SuggestedFontName;
		}

		public static string FontTest(string fontName)
		{
			return fontName;
		}
	}
}
