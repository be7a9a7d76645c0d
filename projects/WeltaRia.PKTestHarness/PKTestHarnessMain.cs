/*
 * Starts the harness: shared startup checks run first, then optional command-line values are
 * parsed and the main form runs until it closes. PKToolsStartupHelper.BeforeMainForm is given
 * SelectCulture and the localized startup messages, and returns the configuration and application
 * object through out parameters. The form is created only when BeforeMainForm returns true. Any
 * exception goes to the helper's startup exception handler. The application object is disposed in
 * every case, including when startup fails after it was created.
 */
using TormeVex;
using WeltaRiaEditor;
using ZALDETIA.PKTesting;
using System;
using System.Drawing;
using System.Globalization;
using System.Reflection;
using System.Windows.Forms;

namespace WeltaRia.PKTestHarness
{
    [SupportIPCCredentials]
    public class PKTestHarnessMain
    {
        [STAThread]
        public static void Main(string[] args)
        {
            var tool = PKToolsConfig.PKTools.PKTestHarness;
            // Starts as null so the finally block disposes it only if BeforeMainForm created it.
            ApplicationObject.clsApplicationObject appObject = null;
            try
            {
                PKToolsConfig configuration;
                if (PKToolsStartupHelper.BeforeMainForm(args, tool, SelectCulture,
                        Resources.Strings.MustRunFromClientDirectory,
                        Resources.Strings.WaitForAutoloader,
                        Resources.Strings.RunningTerminalServicesStartupProcessing,
                        Resources.Strings.TerminalServicesStartupFailureMessage,
                        Resources.Strings.ApplicationName,
                        out configuration,
                        out appObject))
                {
                    int argParsed;
                    // Falls back to the enum's zero value when args[4] is missing or is not an
                    // integer.
                    TestHarnessExecutionMode executionMode = default(TestHarnessExecutionMode);
                    int? splashDelayArg = null;
                    string testHarnessLineData = null;
                    // Only args[3], args[4] and args[6] are read here. For example, "1500" gives a
                    // delay of 1500, while a non-numeric value leaves the delay null.
                    if (args.Length > 3 && int.TryParse(args[3], out argParsed))
                    {
                        splashDelayArg = argParsed;
                    }
                    if (args.Length > 4 && int.TryParse(args[4], out argParsed))
                    {
                        // The cast does not check that the integer matches a defined member, so
                        // any integer is accepted.
                        executionMode = (TestHarnessExecutionMode)argParsed;
                    }
                    if (args.Length > 6)
                    {
                        // Quotes are removed before surrounding whitespace. For example, "\"abc\"
                        // " keeps its last quote, because the trailing space shields it from
                        // TrimEnd.
                        testHarnessLineData = args[6].TrimStart('\"').TrimEnd('\"').Trim();
                    }

                    // Application.Run blocks until the form closes, so disposal in finally happens
                    // only after the harness exits.
                    Application.Run(new FormNewTestHarness(configuration, appObject, splashDelayArg, executionMode, testHarnessLineData));
                }
            }
            catch (Exception exception)
            {
                PKToolsStartupHelper.HandleStartupException(exception, tool, Resources.Strings.WaitForAutoloader, Resources.Strings.MissingAutoloader, Resources.Strings.ApplicationName);
            }
            finally
            {
                appObject?.Dispose();
            }
        }

        /// <summary>
        /// Returns the chosen culture only when the selection dialog is enabled, closed with OK,
        /// and has a selection; otherwise it returns null.
        /// </summary>
        private static CultureInfo SelectCulture(PKToolsConfig config)
        {
            if (config.DisplayCultureSelection)
            {
                using (var selector = new FormCultureInfoSelector(config.CultureOptions, config.DefaultCultureOption))
                {
                    // Reuses the executable's own icon for the dialog.
                    selector.Icon =
                        Icon.ExtractAssociatedIcon(Assembly.GetExecutingAssembly().Location);
                    if (selector.ShowDialog() == DialogResult.OK && selector.SelectedCulture != null)
                    {
                        return selector.SelectedCulture;
                    }
                }
            }

            return null;
        }
    }
}
