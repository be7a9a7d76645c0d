using System;
using System.Diagnostics;

namespace RunShellCommand
{
    /// <summary>
    /// Runs a console program and returns what it printed.
    /// </summary>
    public class RunShellCommand
    {
        /// <summary>
        /// Starts Command with Arguments in WorkingDirectory, writes StandardInput (if any) to it,
        /// waits at most TimeoutMilliseconds and returns its standard output and error text.
        /// Throws when it cannot start or does not end in time.
        /// </summary>
        public string Run(string Command, string Arguments, string StandardInput, string WorkingDirectory, int TimeoutMilliseconds)
        {
            ProcessStartInfo psi = new ProcessStartInfo(Command, Arguments);
            psi.UseShellExecute = false;
            psi.CreateNoWindow = true;
            psi.RedirectStandardInput = true;
            psi.RedirectStandardOutput = true;
            psi.RedirectStandardError = true;
            if (WorkingDirectory != null && WorkingDirectory.Length > 0)
                psi.WorkingDirectory = WorkingDirectory;

            using (Process oProcess = Process.Start(psi))
            {
                var oError = oProcess.StandardError.ReadToEndAsync();
                var oOutput = oProcess.StandardOutput.ReadToEndAsync();
                if (StandardInput != null && StandardInput.Length > 0)
                    oProcess.StandardInput.Write(StandardInput);
                oProcess.StandardInput.Close();
                if (!oProcess.WaitForExit(TimeoutMilliseconds))
                {
                    oProcess.Kill();
                    throw new TimeoutException(Command + " did not finish within " + TimeoutMilliseconds + " ms.");
                }
                return oOutput.Result + oError.Result;
            }
        }
    }
}
