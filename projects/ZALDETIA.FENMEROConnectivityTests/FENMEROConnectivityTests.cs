using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using ZALDETIA.FENMEROConnectivityTests.Tests;

namespace ZALDETIA.FENMEROConnectivityTests
{
    /// <summary>
    /// Runs the fixed set of connectivity tests and writes each result to a per-application log
    /// file in the temp folder. Results are either shown in a form or handed back through
    /// callbacks.
    /// </summary>
    public class FENMEROConnectivityTests
    {
        #region Data Members

        /// <summary>
        /// Static, so every instance and the form share it. A setting is read through reflection
        /// once, and that value is returned for the rest of the process.
        /// </summary>
        private static Dictionary<string, object> AppConfigCache;

        private string m_sApplicationName = String.Empty;

        private string m_sFENMEROUsername = String.Empty;

        private string m_sFENMEROPassword = String.Empty;

        private bool m_bShowUI = true;

        #endregion

        #region Log File Data Definition

        /// <summary>
        /// The {0} is filled with the application name in the constructor, so "Foo" gives
        /// FENMEROConnectivityTests-Foo.log in the temp folder. If no name resolves, the result is
        /// FENMEROConnectivityTests-.log.
        /// </summary>
        private string m_sLogFile = Path.GetTempPath() + "FENMEROConnectivityTests-{0}.log";

        #endregion

        #region  Constructors

        /// <summary>
        /// Handles creation of FENMEROConnectivityTests with an application name.
        /// </summary>
        /// <param name="applicationName"></param>
        public FENMEROConnectivityTests(string applicationName)
            : this(applicationName, String.Empty, String.Empty, false)
        { }

        /// <summary>
        /// Handles creation of FENMEROConnectivityTests with a showUI parameter.
        /// </summary>
        /// <param name="showUI"></param>
        public FENMEROConnectivityTests(bool showUI)
            : this(String.Empty, String.Empty, String.Empty, showUI)
        { }

        /// <summary>
        /// Main Constructor
        /// </summary>
        /// <param name="applicationName"></param>
        /// <param name="fenmeroUsername"></param>
        /// <param name="fenmeroPassword"></param>
        /// <param name="showUI"></param>
        public FENMEROConnectivityTests(string applicationName, string fenmeroUsername, string fenmeroPassword, bool showUI)
        {
            if (String.IsNullOrEmpty(applicationName))
            {
                //No application name supplied.  Try to retrieve it from the ApplicationConfiguration dll.  If it fails, log to file
                string sError;
                if (!TryGetAppConfigSetting<string>("ApplicationName", ref m_sApplicationName, out sError))
                {
                    m_sLogFile = string.Format(m_sLogFile, m_sApplicationName);
                    LogToFile(sError);
                }
            }
            else
            {
                m_sApplicationName = applicationName;
            }
            m_sFENMEROUsername = fenmeroUsername;
            m_sFENMEROPassword = fenmeroPassword;
            m_bShowUI = showUI;
            // This has to run after the application name is settled, because the name becomes part
            // of the file name.
            m_sLogFile = string.Format(m_sLogFile, m_sApplicationName);
        }
        #endregion

        #region RunAllTests

        /// <summary>
        /// Lets the private overload run through BeginInvoke on a thread-pool thread, so the form
        /// stays responsive while the tests run.
        /// </summary>
        private delegate void RunAllTestsNonUIThread(List<IConnectivityTest> allTests, Action<bool> callbackAfterTestsComplete, Action<Int32[]> logErrorCodesToBasecampMetrics);
        /// <summary>
        /// This method should be called by the FENMERO Framework.  If asynchronous is required, a callback method must be provided.
        /// </summary>
        /// <param name="callbackAfterTestsComplete"></param>
        public void RunAllTests(Action<Boolean> callbackAfterTestsComplete, Action<Int32[]> logErrorCodesToBasecampMetrics)
        {
            List<IConnectivityTest> allTests = LoadTests();

            // With UI, callbackAfterTestsComplete is ignored and the form's OnTestsComplete gets
            // the result instead, and this returns before the tests finish. Without UI, the tests
            // run on the caller's thread and the callback fires before this returns.
            if (m_bShowUI)
            {
                FormConnectivityTests formConnectivityTests = new FormConnectivityTests();
                formConnectivityTests.LogFile = m_sLogFile;
                // The form must receive every test before the worker starts, because it holds the
                // same instances the worker runs.
                allTests.ForEach(formConnectivityTests.AddTest);
                formConnectivityTests.Show();

                // Run the tests on another thread (fire-and-forget, EndInvoke is not needed)
                new RunAllTestsNonUIThread(this.RunAllTests).BeginInvoke(allTests, new Action<bool>(formConnectivityTests.OnTestsComplete), logErrorCodesToBasecampMetrics, null, null);

            }
            else
            {
                RunAllTests(allTests, callbackAfterTestsComplete, logErrorCodesToBasecampMetrics);
            }
        }

        /// <summary>
        /// Synchronous, with no UI and no log file. It gives one "SUCCESS|title|message" or "ERROR
        /// |title|message" line per test and returns true only if every test passed.
        /// </summary>
        public bool RunAllTests( out List<string> lResults )
        {
            List<IConnectivityTest> allTests = LoadTests();
            lResults = new List<string>();

            bool overallSuccess = true;
            foreach( IConnectivityTest test in allTests )
            {
                test.Run();
                var ss = $"{(test.Success?"SUCCESS":"ERROR  ")}|{test.Title}|{test.ResultMessage}";
                overallSuccess &= test.Success;
                // Only failure codes from 9000 to 9999 inclusive are appended. Any other failure
                // still makes the overall result false.
                if( !test.Success && test.ErrorCode >= 9000 && test.ErrorCode <= 9999 )
                {
                    ss += " Error Code: " + test.ErrorCode;
                }
                lResults.Add( ss );
            }
           return overallSuccess;
        }

        /// <summary>
        /// Asks the user whether the connectivity tests should be run, unless the prompt is disabled in the configuration.
        /// </summary>
        public static void TryPromptToRunTests(string applicationName, string fenmeroUsername, string fenmeroPassword, Action<Int32[]> logErrorCodesToBasecampMetrics, bool defaultYes)
        {
            // The prompt is shown unless the setting reads true. A missing setting or a failed
            // read leaves this false.
            bool bDisablePrompt = false;
            string sError = String.Empty;

            //If the DisableConnectivityTestPrompt control is false or non existent in the app.config, we show the prompt
            TryGetAppConfigSetting<Boolean>("DisableConnectivityTestPrompt", ref bDisablePrompt, out sError);
            if (!bDisablePrompt)
            {
                //BrabeRen is closing with an error code.  Ask if we should run the Connectivity Tests
                if (DialogResult.Yes == MessageBox.Show(FENMEROConnectivityTestsResources.Strings.TryPromptToRunTestsMessage,
                    FENMEROConnectivityTestsResources.Strings.TryPromptToRunTestsTitle,
                    MessageBoxButtons.YesNo,
                    MessageBoxIcon.None,
                    defaultYes ? MessageBoxDefaultButton.Button1 : MessageBoxDefaultButton.Button2))
                {
                    //Run Connectivity Tests if the user wanted to
                    FENMEROConnectivityTests fenmeroTest = new FENMEROConnectivityTests(applicationName, fenmeroUsername, fenmeroPassword, true);
                    // A null callback is fine here, because in UI mode the form supplies its own
                    // completion callback.
                    fenmeroTest.RunAllTests(null, logErrorCodesToBasecampMetrics);
                }
            }
        }

        #endregion

        #region LogFile Methods

        /// <summary>
        /// Attempts to add a message to the end of the log file
        /// </summary>
        /// <param name="message"></param>
        private void LogToFile(string message)
        {
            try
            {
                // Month/day/year with a 24-hour clock, so 2:05:09 PM is written as 14:05:09. Any
                // write failure is swallowed.
                File.AppendAllText(m_sLogFile, string.Format("[{0}] {1}{2}", DateTime.Now.ToString("MM/dd/yyyy H:mm:ss"), message, Environment.NewLine));
            }
            catch
            {
                /* who cares if we weren't able to log - connectivity tests is not all that important right now */
            }
        }

        /// <summary>
        /// Only manages a 7-day history of the log file.
        /// </summary>
        private void StartLogFile()
        {
            try
            {
                if (File.Exists(m_sLogFile))
                {
                    // Once the file's creation time is more than 7 days old it is deleted, and the
                    // next append starts a new file. Until then, each run is appended to the
                    // earlier ones.
                    if (DateTime.Now > File.GetCreationTime(m_sLogFile).AddDays(7))
                    {
                        File.Delete(m_sLogFile);
                    }
                }
            }
            catch
            {
                /* who cares if we weren't able to log - connectivity tests is not all that important right now */
            }

            LogToFile(".-= Begin FENMERO Connectivity Tests =-.");
            LogToFile("");
        }

        private void EndLogFile()
        {
            LogToFile("");
            LogToFile(".-= End FENMERO Connectivity Tests =-.");
            LogToFile("");
        }
        #endregion

        #region Helper Methods

        /// <summary>
        /// In UI mode this runs on the worker thread. The footer is written before the callbacks,
        /// so the log is complete by the time the form enables Email, which reads it.
        /// </summary>
        private void RunAllTests(List<IConnectivityTest> allTests, Action<bool> callbackAfterTestsComplete, Action<Int32[]> logErrorCodesToBasecampMetrics)
        {
            bool overallSuccess = true;
            List<Int32> lErrorCodes = new List<Int32>();
            StartLogFile();

            foreach (IConnectivityTest test in allTests)
            {
                test.Run();
                LogToFile(string.Format("{0}\t{1}\t\t{2}", test.Success ? "SUCCESS" : "ERROR  ", test.Title, test.ResultMessage));
                overallSuccess &= test.Success;
                if (!test.Success && test.ErrorCode >= 9000 && test.ErrorCode <= 9999)
                {
                    lErrorCodes.Add(test.ErrorCode);
                }
            }

            EndLogFile();

            if (logErrorCodesToBasecampMetrics != null)
            {
                // Called even when no codes were collected, with an empty array.
                logErrorCodesToBasecampMetrics(lErrorCodes.ToArray());
            }
            if (callbackAfterTestsComplete != null)
            {
                callbackAfterTestsComplete(overallSuccess);
            }
        }


        /// <summary>
        /// The four base tests always run. The account tests are added only when a username is
        /// given. List order is the run, log and display order.
        /// </summary>
        private List<IConnectivityTest> LoadTests()
        {
            List<IConnectivityTest> allTests = new List<IConnectivityTest>() { 
                new DNSLookup(), 
                new WebServiceIsAlive(), 
                new BandwidthTest(),
                new DuplicateProcessCheck()
            };

            if (!string.IsNullOrEmpty(m_sFENMEROUsername))
            {
                allTests.Add(new ValidUser(m_sFENMEROUsername, m_sFENMEROPassword));
                allTests.Add(new AutoloaderRequired(m_sFENMEROUsername, m_sFENMEROPassword));

                string error = string.Empty;
                bool performAutoloaderDatabaseSyncTest = false;
                //Check if the AllowDataCaching config flag can be read
                if (!TryGetAppConfigSetting<Boolean>("AllowDataCaching", ref performAutoloaderDatabaseSyncTest, out error))
                {
                    LogToFile(error);
                }
            }

            return allTests;
        }

        /// <summary>
        /// Attempts to load the AppConfigCache if it hasn't already been done.  Then tries to get the config setting by config name
        /// from the dll.  If the config name does not exist, returns false and sets the error.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="configName"></param>
        /// <param name="outConfigValue"></param>
        /// <returns></returns>
        public static bool TryGetAppConfigSetting<T>(string configName, ref T outConfigValue, out string outError)
        {
            bool bSuccess = false;
            outError = string.Empty;

            //Performance - Load cache for AppConfig values.
            if (AppConfigCache == null)
            {
                AppConfigCache = new Dictionary<string, object>();
            }

            //Try to find the config name in the cache.  If it's there, get the value
            if (AppConfigCache.ContainsKey(configName))
            {
                // The cached object is cast to the caller's T outside the try, so each setting
                // name must always be read with the same type.
                outConfigValue = (T)AppConfigCache[configName];
                bSuccess = true;
            }
            else
            {
                //Try to find the config name in the app.config.  Lot of reflection going on here, but this will not change much over time, so reflection should be okay here
                try
                {
                    string sLocation = Assembly.GetExecutingAssembly().Location;

                    // Loads ApplicationConfiguration.dll from this assembly's folder and reads the
                    // property named configName. A missing dll, type or property, or a wrong type,
                    // ends in the catch with the value left as passed in.
                    object oInstance = Assembly.LoadFile(Path.Combine(Path.GetDirectoryName(sLocation), "ApplicationConfiguration.dll")).CreateInstance("ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration");
                    outConfigValue = (T)oInstance.GetType().GetProperty(configName).GetValue(oInstance, null);

                    //Configuration settings can never be changed, so we can cache them here to be reused.
                    AppConfigCache.Add(configName, outConfigValue);

                    bSuccess = true;
                }
                catch (Exception ex)
                {
                    //If the config name doesn't exist in the app.config, we just report the error
                    outError = ex.Message;
                }
            }

            return bSuccess;
        }
        #endregion
    }
}
