/*
 * Runs a compiled part under mono from the test output folder, gives it the supplied text as
 * stdin, and returns what it printed: stdout, then stderr.
 */
using System.Diagnostics;
using System.IO;

namespace Tests
{
    // Runs one of the parts as a user does: mono, its own stdin, what it prints.
    static class Programma
    {
        public static string Esegui(string exe, string input = "")
        {
            var info = new ProcessStartInfo("mono", Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, exe))
            {
                RedirectStandardInput = true,
                RedirectStandardOutput = true,
                RedirectStandardError = true,
                UseShellExecute = false,
            };
            using (var p = Process.Start(info))
            {
                p.StandardInput.Write(input);
                // Closing stdin gives the part end of input once the supplied text is read.
                p.StandardInput.Close();
                string error = p.StandardError.ReadToEndAsync().Result;
                string output = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                // stderr goes after stdout, so an unhandled exception report comes last.
                return output + error;
            }
        }
    }
}
