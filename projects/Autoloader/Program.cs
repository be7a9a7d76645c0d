using System;
using System.IO;
using System.Net;
using System.Windows.Forms;
using ZALDETIA.AutoloaderLib;

namespace ZALDETIA.Autoloader
{
    /// <summary>
    /// Start of Autoloader.exe. Its callers pass the user name and password, then "BC" or "Me",
    /// "1" and optionally "skipuserinteractionui", "terminalserver", "--scheduledtask". The exit
    /// code is the AutoloaderReturnCode of the run.
    /// </summary>
    public static class Program
    {
        [STAThread]
        public static int Main(string[] args)
        {
            return (int)Run(Path.GetDirectoryName(Application.ExecutablePath), args);
        }

        public static AutoloaderLib.AutoloaderReturnCode Run(string rootDirectory, string[] args)
        {
            AutoloaderLib.AutoloaderLib oAutoloaderLib = new AutoloaderLib.AutoloaderLib(rootDirectory);
            try
            {
                bool newConfigFile = false;
                oAutoloaderLib.ParseConfigFile(rootDirectory, ref newConfigFile);
            }
            catch (Exception ex)
            {
                oAutoloaderLib.PostMessageToLogFile("Cannot read the configuration: " + ex.Message, "Autoloader.Run");
                return AutoloaderLib.AutoloaderReturnCode.SystemError;
            }
            oAutoloaderLib.Authenticate_Server = oAutoloaderLib.Remote_Server1 + oAutoloaderLib.Secure_Service;
            if (args.Length > 1)
            {
                oAutoloaderLib.Username = args[0];
                oAutoloaderLib.Password = args[1];
            }

            string localManifest = oAutoloaderLib.GenerateLocalManifest(rootDirectory);
            clsMachineInfo oMachineInfo = oAutoloaderLib.GetMachineInformation();
            oAutoloaderLib.PostMessageToLogFile("Checking updates for " + oMachineInfo.MachineName + " (" + oMachineInfo.EnvVersion + ")", "Autoloader.Run");

            string serverManifest = "";
            try
            {
                if (!oAutoloaderLib.GetServerManifest(ref serverManifest))
                    return AutoloaderLib.AutoloaderReturnCode.InvalidSessionID;
            }
            catch (WebException ex)
            {
                oAutoloaderLib.PostMessageToLogFile("Cannot reach the update server: " + ex.Message, "Autoloader.Run");
                return AutoloaderLib.AutoloaderReturnCode.NetworkProblems;
            }

            string changes = oAutoloaderLib.CompareManifests(localManifest, serverManifest, rootDirectory);
            oAutoloaderLib.PostMessageToLogFile("Files to update: " + changes, "Autoloader.Run");
            return AutoloaderLib.AutoloaderReturnCode.Success;
        }
    }
}
