/*
 * Starts the editor. Main passes the editor's PKTools value and a set of message strings to
 * PKToolsStartupHelper.BeforeMainForm, and opens FormMain with the config and application object
 * it returns only when that call returns true. Any exception goes to HandleStartupException, and
 * the application object, if one was produced, is disposed at the end in either case.
 */
using System;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using TormeVex;
using static WeltaRia.PKToolsConfig;
using ZALDETIA.Splash;
using WeltaRia.PKToolsStart;

namespace WeltaRiaEditor
{
    [SupportIPCCredentials]
    public static class ZalnoTixMain
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        public static void Main(string[] args)
        {
            PKTools PKTools = PKTools.PKToolsEditor;
            // Stays null if BeforeMainForm throws before setting its out values, so the finally
            // block skips disposal then.
            clsApplicationObject oApplicationObject = null;

            try
            {
                PKToolsConfig oPKToolsConfig;
                if (PKToolsStartupHelper.BeforeMainForm(args, PKTools, null, Strings.MustRunFromClientDirectory, Strings.WaitForAutoloader, 
                    Strings.RunningTerminalServicesStartupProcessing, Strings.TerminalServicesStartupFailureMessage, Strings.ApplicationName,
                    out oPKToolsConfig, out oApplicationObject))
                {
                    // Run the application
                    Application.Run(new FormMain(oPKToolsConfig, oApplicationObject));
                }
            }
            catch (Exception Ex)
            {
                PKToolsStartupHelper.HandleStartupException(Ex, PKTools, Strings.WaitForAutoloader, Strings.MissingAutoloader, Strings.ApplicationName);
            }
            finally
            {
                if (oApplicationObject != null)
                    oApplicationObject.Dispose();
            }
        }
    }
}
