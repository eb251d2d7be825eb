/*
 * Two integer offsets: 20000 for tooltips and 40000 for source strings.
 */
using SyleLia;

namespace SyleLia
{
	internal static class MLanguageManagerConstants
	{
		public const int TOOLTIP_OFFSET = 20000;

		public const int SOURCE_STRING_OFFSET = 40000;
	}
}
