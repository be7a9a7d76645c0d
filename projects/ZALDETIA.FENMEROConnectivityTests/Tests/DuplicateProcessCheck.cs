using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;

namespace ZALDETIA.FENMEROConnectivityTests.Tests
{
    /// <summary>
    /// A simple test to see if an iNetworkAR process is trying to run on the machine that the FENMERO Connectivity Tool is being
    /// run on if so test fails as it gives the user a network connectivity problem report (datamanager for example would not run)
    /// </summary>
    public class DuplicateProcessCheck : AConnectivityTest
    {
        public override string Title
        {
            get { return FENMEROConnectivityTestsResources.Strings.DuplicateProcessCheckTitle; }
        }

        /// <summary>
        /// Returns that the test failed if there is an iNetworkAR process running
        /// </summary>
        /// <returns></returns>
        public override bool RunTest()
        {

            // Holds matching processes from our install directory other than this one. Any entry
            // fails the test.
            List<Process> iAR_Procs = new List<Process>();

            try
            {
                TestPerformed = "Enumerated processes on your computer and compare them to a list of FENMERO applications that require process exclusion";
                ErrorCode = (int)FENMEROConnectivityTestErrorCodes.NoErrors;

                // Upper-cased so the directory comparison below ignores case.
                string sPath = Path.GetDirectoryName(Process.GetCurrentProcess().MainModule.FileName).ToUpper();

                foreach (Process oProc in Process.GetProcesses())
                {
                    //this specified processing is run for the specified applications under iAR bin directory only, therefore, arbitrary processes of the same names would not be impacted
                    switch (oProc.ProcessName.ToUpper())
                    {
                        // Names are compared upper-cased and without the ".exe" extension.
                        case "AUTOLOADER":
                        case "AUTOLOADERUPDATER":
                        case "AUTOLOADERUPDAT":   //AutoLoader running from commandline
                        case "PARADIGMPLUS":
                        case "PARADIGMPLUS.VSHOST":
                            ProcessModule mainModule = null;

                            // Some processes result in an exception when accessing their MainModule, so just skip those. If
                            // we get off target because of this, we could look at the details of the Process and try to
                            // exactly match the processes we expect to find in the install directory (this is harder because
                            // some have MainModule, some have MainWindow, but not both)
                            try
                            {
                                mainModule = oProc.MainModule;
                            }
                            catch { }

                            // A name match alone is not enough. The module must sit in this tool's
                            // directory, and the process must not be this one. A process whose
                            // MainModule could not be read is never counted.
                            if (mainModule != null)
                            {
                                string directory = Path.GetDirectoryName(mainModule.FileName).ToUpper();

                                // If the main module for the process is in our install directory and it's not the current process, add it
                                // into the list. This ought to take into account different install directories.
                                if (sPath.Equals(directory) && oProc.Id != Process.GetCurrentProcess().Id)
                                {
                                    iAR_Procs.Add(oProc);
                                }
                            }
                            break;

                    }
                }

            }
            catch (Exception ex)
            {
                // A failure while enumerating processes fails the test with
                // UnableToLocateAliveProcesses, even if matches were already found.
                ResultMessage = string.Format(FENMEROConnectivityTestsResources.Strings.DuplicateProcessCheckException, Environment.NewLine + ex.Message);
                ErrorCode = (int)FENMEROConnectivityTestErrorCodes.UnableToLocateAliveProcesses;
                return false;
            }

            if (iAR_Procs.Count > 0)
            {
                ResultMessage = string.Format(FENMEROConnectivityTestsResources.Strings.DuplicateProcessCheckFailure, Environment.NewLine + ListOfProcesses(iAR_Procs));
                ErrorCode = (int)FENMEROConnectivityTestErrorCodes.ProcessRunning;
                return false;
            }

            ResultMessage = FENMEROConnectivityTestsResources.Strings.DuplicateProcessCheckSuccess;
            ErrorCode = (int)FENMEROConnectivityTestErrorCodes.NoErrors;
            return true;
        }

        /// <summary>
        /// Lists out running processes on the user's machine, based off of a list of processes that use the iAR infrastructure.
        /// </summary>
        /// <param name="processList"></param>
        /// <returns></returns>
        private string ListOfProcesses(List<Process> processList)
        {
            // One full module path per line, each followed by a newline.
            string sProcList = string.Empty;

            foreach (Process oProc in processList)
            {
                sProcList += oProc.MainModule.FileName + Environment.NewLine;
            }

            return sProcList;
        }
    }
}
