using System.Security.Cryptography;

namespace SyleLia
{
    public class EngineProperties
    {
        /// <summary>
        /// Returns the temporary-files folder from GetPaths.ZenraraTemp, unchanged.
        /// </summary>
        public string GetTempPath()
        {
            return ClassLibrary1.GetPaths.ZenraraTemp();
        }
    }
}
