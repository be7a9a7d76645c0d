using System;
using System.IO;
using System.Reflection;
using System.ServiceProcess;
using System.Threading;
using BaseCampCommon;

namespace BaseCampService
{
    public static class Program
    {
        /// <summary>
        /// Runs MainService for the Base Camp folder given as the argument (else the program's own folder):
        /// by the service control manager as a Windows service; started from a console, through the same
        /// OnStart/OnStop until Ctrl+C.
        /// </summary>
        public static void Main(string[] args)
        {
            string sAppPath = Path.GetFullPath(args.Length > 0 ? args[0] : AppDomain.CurrentDomain.BaseDirectory).TrimEnd('\\', '/');
            Directory.CreateDirectory(Path.Combine(sAppPath, "ServiceLogs"));
            MainService oService = new MainService(new LogFile(Path.Combine(Path.Combine(sAppPath, "ServiceLogs"), "error.log")), sAppPath);

            if (!Environment.UserInteractive && Environment.OSVersion.Platform == PlatformID.Win32NT)
            {
                ServiceBase.Run(oService);
                return;
            }

            ManualResetEvent oStop = new ManualResetEvent(false);
            Console.CancelKeyPress += (s, e) => { e.Cancel = true; oStop.Set(); };

            typeof(ServiceBase).GetMethod("OnStart", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(oService, new object[] { args });
            Console.WriteLine(oService.ServiceName + " started for " + sAppPath + "; Ctrl+C stops it.");
            oStop.WaitOne();
            typeof(ServiceBase).GetMethod("OnStop", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(oService, null);
            Console.WriteLine(oService.ServiceName + " stopped.");
        }
    }
}
