// Stand-in for R.NET's REngine: R is a host program and is not rebuilt here.
// GetInstance gives an engine only when Debian's Rscript is installed; otherwise null, which callers report as "R not found".
using System.IO;

namespace RDotNet
{
    public class REngine
    {
        public static string RscriptPath = "/usr/bin/Rscript";

        public static REngine GetInstance()
        {
            return File.Exists(RscriptPath) ? new REngine() : null;
        }
    }
}
