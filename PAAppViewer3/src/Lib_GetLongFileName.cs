using System.Runtime.InteropServices;

namespace PAAppViewer3
{
    internal static class Lib_GetLongFileName
    {
        /// <summary>
        /// Returns the name exactly as passed; an omitted argument gives an empty string.
        /// </summary>
        public static string GetLongFilename([System.Runtime.InteropServices.OptionalAttribute, System.Runtime.InteropServices.DefaultParameterValueAttribute("")] string sShortName)
        {
            ///'--- NOTE: NEEDED FOR IF DATA CONTAINS A C: DIRECTIVE - is removed in CheckAndReplaceAbsolutePaths
            return sShortName;

        }
    }
}
