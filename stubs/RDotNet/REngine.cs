// Stand-in for R.NET's REngine: R is a host program and is not rebuilt here.
// GetInstance gives an engine only when Debian's Rscript is installed; otherwise null, which callers report as "R not found".
// Each Evaluate hands the session's earlier statements and the new one to Rscript, which writes the value back
// (see RValueReader); a statement that fails throws with R's message and is not kept in the session.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Text;

namespace RDotNet
{
    public class REngine
    {
        public static string RscriptPath = "/usr/bin/Rscript";

        private static REngine instance;
        private readonly List<string> session = new List<string>();

        public static REngine GetInstance()
        {
            if (!File.Exists(RscriptPath)) return null;
            return instance ?? (instance = new REngine());
        }

        public SymbolicExpression Evaluate(string statement)
        {
            SymbolicExpression value = Run(statement);
            session.Add(statement);
            return value;
        }

        public SymbolicExpression GetSymbol(string name)
        {
            return Run("get(\"" + name.Replace("\\", "\\\\").Replace("\"", "\\\"") + "\")");
        }

        private SymbolicExpression Run(string expression)
        {
            string script = Path.GetTempFileName();
            string output = Path.GetTempFileName();
            try
            {
                var text = new StringBuilder();
                foreach (string statement in session) text.AppendLine(statement);
                text.AppendLine(".zenrara_value <- (" + expression + ")");
                text.AppendLine(".zenrara_out <- file(\"" + output.Replace("\\", "/") + "\", open = \"w\", encoding = \"UTF-8\")");
                text.AppendLine(RValueReader.WriterScript);
                text.AppendLine("close(.zenrara_out)");
                File.WriteAllText(script, text.ToString(), new UTF8Encoding(false));

                var start = new ProcessStartInfo(RscriptPath, "--vanilla \"" + script + "\"")
                {
                    UseShellExecute = false,
                    RedirectStandardError = true,
                    RedirectStandardOutput = true,
                    CreateNoWindow = true
                };
                using (Process r = Process.Start(start))
                {
                    r.OutputDataReceived += (s, e) => { };
                    r.BeginOutputReadLine();
                    string errors = r.StandardError.ReadToEnd();
                    r.WaitForExit();
                    if (r.ExitCode != 0) throw new Exception("R: " + errors.Trim());
                }
                return RValueReader.Read(File.ReadAllLines(output, Encoding.UTF8));
            }
            finally
            {
                File.Delete(script);
                File.Delete(output);
            }
        }
    }
}
