using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace BaseCampCommon
{
    /// <summary>Starts a FENMERO client program of a client folder.</summary>
    public static class FENMEROProcess
    {
        public enum Application
        {
            Braberen,
            Autoloader,
            AutoloaderUpdater
        }

        /// <summary>The program's file name in a client folder.</summary>
        private static string GetExecutableName(Application TargetApp)
        {
            switch (TargetApp)
            {
                case Application.Autoloader:
                    return "Autoloader.exe";
                case Application.AutoloaderUpdater:
                    return "AutoloaderUpdater.exe";
                default:
                    return "ParadigmPlus.exe";
            }
        }

        /// <summary>Starts the program with the arguments: user name, password, then the additional parameters.</summary>
        public static FENMEROLaunchProcessResult Launch(FENMEROLaunchProcessParams Params)
        {
            List<string> oArgs = new List<string>();
            oArgs.Add(Quote(Params.UserName));
            oArgs.Add(Quote(Params.Password));
            oArgs.AddRange(Params.AdditionalParamaters);

            Process oProcess = new Process();
            oProcess.StartInfo.FileName = LocalPath(Params.LocationOfExecutable + "\\" + GetExecutableName(Params.TargetApp));
            oProcess.StartInfo.WorkingDirectory = LocalPath(Params.LocationOfExecutable);
            oProcess.StartInfo.Arguments = string.Join(" ", oArgs.ToArray());
            oProcess.StartInfo.UseShellExecute = false;
            oProcess.Start();

            FENMEROLaunchProcessResult oResult = new FENMEROLaunchProcessResult();
            if (Params.IncludeProcessInResults)
                oResult.Process = oProcess;
            else
                oProcess.Dispose();
            return oResult;
        }

        /// <summary>
        /// Always in double quotes: Mono reads an apostrophe or backslash outside them as a shell would.
        /// A double quote inside, and the backslashes before one or before the closing quote, are
        /// escaped (both Windows and Mono read them back so), else the value ended there or ran on.
        /// </summary>
        public static string Quote(string Value)
        {
            return "\"" + System.Text.RegularExpressions.Regex.Replace(Value, "(\\\\*)(\"|$)", m => m.Groups[1].Value + m.Groups[1].Value + (m.Groups[2].Length > 0 ? "\\\"" : "")) + "\"";
        }

        /// <summary>The Windows path as this machine names it (a new process does not see Mono's path mapping).</summary>
        private static string LocalPath(string WindowsPath)
        {
            return System.IO.Path.DirectorySeparatorChar == '\\' ? WindowsPath : WindowsPath.Replace('\\', '/');
        }
    }
}
