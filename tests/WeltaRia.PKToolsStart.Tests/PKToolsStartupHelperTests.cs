/*
 * Drives PKToolsStartupHelper.BeforeMainForm and HandleStartupException with the test's base
 * directory as the program folder. Start prepares that folder: SoapService starts a local HTTP
 * listener that records each request and answers with a fixed AuthenticateUserSimple response, the
 * IP configuration file points RemoteServer1 at it, and an empty Braberen.sdf is created if none
 * exists. Dispose deletes those files and any encrypted tool configuration, stops the listener and
 * removes the ThreadExceptionHandlers entry for the helper type, so the next test finds none of
 * them. The tests check sign-in, the application object, brand loading from the local database,
 * and the messages that MessageBoxCloser captures on failure.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using Xunit;
using WeltaRia;
using WeltaRiaEditor;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.PKToolsStart.Tests
{
    /// <summary>
    /// The PK tools' shared start as its callers (WeltaRiaEditor, the BOM Generator, the PK test
    /// harness) call it: the program's folder is this test's folder, a client folder once it holds
    /// a local Braberen database; its secure service is a local stand-in of the SOAP service.
    /// </summary>
    public class PKToolsStartupHelperTests : IDisposable
    {
        /// <summary>
        /// TrimEnd drops a trailing separator so the path equals appObject.AppPath in the first
        /// test.
        /// </summary>
        private readonly string m_sApp = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar);
        /// <summary>
        /// SoapService appends the text of each request it receives, in order; the first test reads
        /// the sign-in request at index 0.
        /// </summary>
        private readonly List<string> m_lRequests = new List<string>();
        /// <summary>
        /// Set only through Start, so it stays null in tests that never call Start; hence the
        /// null-conditional Stop in Dispose.
        /// </summary>
        private HttpListener m_oService;

        public void Dispose()
        {
            // File.Delete does nothing for a missing file, so Dispose works whatever the test
            // created.
            File.Delete(Path.Combine(m_sApp, clsApplicationConfiguration.IPConfigFileName));
            File.Delete(Path.Combine(m_sApp, "Braberen.sdf"));
            File.Delete(Path.Combine(m_sApp, "pktools.config.enc"));
            m_oService?.Stop();
            ThreadExceptionHandlers.Remove(typeof(WeltaRiaEditor.PKToolsStartupHelper));
        }

        /// <summary>Runs the start in a client folder against a secure service that answers with the given result.</summary>
        private bool Start(string[] args, PKToolsConfig.PKTools tool, Func<PKToolsConfig, CultureInfo> selectCulture, string signInResult, Guid userID,
            out PKToolsConfig config, out clsApplicationObject appObject)
        {
            // signInResult becomes the AuthenticateUserSimpleResult text ('true' or 'false') and
            // userID the returned user ID. The returned port is where the listener answers.
            int port = SoapService.Start(m_lRequests, "<AuthenticateUserSimpleResponse xmlns=\"http://tempuri.org/\"><AuthenticateUserSimpleResult>" + signInResult
                + "</AuthenticateUserSimpleResult><userID>" + userID + "</userID><sessionID>s1</sessionID></AuthenticateUserSimpleResponse>", out m_oService);
            // Only RemoteServer1 and SecureService are set, so the sign-in request goes to the
            // local listener.
            File.WriteAllText(Path.Combine(m_sApp, clsApplicationConfiguration.IPConfigFileName),
                "<Configuration RemoteServer1=\"http://127.0.0.1:" + port + "\" SecureService=\"/SecureServices.asmx\" />");
            // An existing database is kept, so a file the test prepared before calling Start
            // survives; otherwise an empty file is enough for the folder to count as a client
            // folder.
            if (!File.Exists(Path.Combine(m_sApp, "Braberen.sdf")))
                File.WriteAllText(Path.Combine(m_sApp, "Braberen.sdf"), string.Empty);
            // The first message string is the one shown outside a client folder, as
            // StartOutsideAClientFolderOnlySaysSo confirms; the last string names the tool.
            return PKToolsStartupHelper.BeforeMainForm(args, tool, selectCulture, "Run it from the client folder.", "Wait for the Autoloader.",
                "Preparing your profile", "Terminal services failed.", "PK Test Harness", out config, out appObject);
        }

        [Fact]
        public void StartSignsInAndCreatesTheAppObject()
        {
            Guid userID = Guid.NewGuid();
            PKToolsConfig offered = null;
            PKToolsConfig config;
            clsApplicationObject appObject;
            // args start with user name and password. selectCulture records the configuration it
            // is offered and returns null.
            Assert.True(Start(new[] { "demo", "secret", "", "5" }, PKToolsConfig.PKTools.PKTestHarness, c => { offered = c; return null; }, "true", userID, out config, out appObject));

            // The configuration is the one offered to selectCulture, and the app object carries
            // the user ID the service returned, the name from args and the program folder.
            Assert.Equal(PKToolsConfig.PKTools.PKTestHarness, config.ApplicationType);
            Assert.Same(config, offered);
            Assert.Equal(userID, appObject.User.UserID);
            Assert.Equal("demo", appObject.User.UserName);
            Assert.Equal(m_sApp, appObject.AppPath);
            // The first request sent the credentials from args to the service.
            Assert.Contains("<userName>demo</userName>", m_lRequests[0]);
            Assert.Contains("<password>secret</password>", m_lRequests[0]);

            // A main window's handler that reads the server, which this configuration doesn't name, leaves its exception: it is shown in
            // WinForms' dialog (Ignore), and the window stays (Mono ended the program).
            using (System.Windows.Forms.Form window = new System.Windows.Forms.Form())
            {
                // painted limits the server call to the first paint; the assignment inside the
                // condition both sets it and yields true.
                bool painted = false, answered = false;
                window.Paint += delegate { if (!painted && (painted = true)) appObject.RemoteDataAccessSQL.GetUsersToBrands(userID); };
                // Runs on every idle: once a dialog has been answered and no ThreadExceptionDialog
                // is still open, it closes the window, which ends Application.Run.
                EventHandler close = delegate
                {
                    if (answered && !System.Windows.Forms.Application.OpenForms.OfType<System.Windows.Forms.ThreadExceptionDialog>().Any())
                        window.Close();
                };
                // Idle is a static event, so the handler is removed in finally to keep it off
                // later tests even if the run throws.
                System.Windows.Forms.Application.Idle += close;
                List<string> dialogs;
                try
                {
                    // MessageBoxCloser answers each dialog opened during the run and returns the
                    // list of them. A ThreadExceptionDialog gets Ignore so the program continues;
                    // any other dialog gets Cancel.
                    dialogs = MessageBoxCloser.Answer(() => System.Windows.Forms.Application.Run(window), dialog =>
                    {
                        answered = true;
                        return dialog is System.Windows.Forms.ThreadExceptionDialog ? System.Windows.Forms.DialogResult.Ignore : System.Windows.Forms.DialogResult.Cancel;
                    });
                }
                finally
                {
                    System.Windows.Forms.Application.Idle -= close;
                }
                // Exactly one dialog appeared: the one for the failed server read.
                Assert.Single(dialogs);
                // The window is gone because the idle handler closed it after the dialog was
                // answered.
                Assert.True(window.IsDisposed);
            }
        }

        [Fact]
        public void WithBrandFilteringTheUserHasTheLocalStoresBrandsForTheUser()
        {
            Guid userID = Guid.NewGuid();
            // The encrypted tool configuration turns on brands and brand filtering, so the start
            // reads this user's brands.
            new TormeVex.Security.Encryption().Encrypt("<pktools><config EnableBrands=\"true\" EnableBrandFiltering=\"true\" /></pktools>", Path.Combine(m_sApp, "pktools.config.enc"));
            string database = Path.Combine(m_sApp, "Braberen.sdf");
            // UsersToBrands gets one row that gives this user brand 4; the ID is stored in its
            // string form.
            using (var connection = new System.Data.SQLite.SQLiteConnection("Data Source=" + database))
            using (var command = new System.Data.SQLite.SQLiteCommand("CREATE TABLE UsersToBrands (UserID GUID, BrandID INT); INSERT INTO UsersToBrands VALUES (@UserID, 4)", connection))
            {
                connection.Open();
                command.Parameters.AddWithValue("@UserID", userID.ToString());
                command.ExecuteNonQuery();
            }
            // Clearing the pools leaves no pooled connection holding the database file when the
            // start opens it.
            System.Data.SQLite.SQLiteConnection.ClearAllPools();
            PKToolsConfig config;
            clsApplicationObject appObject;
            Assert.True(Start(new[] { "demo", "secret" }, PKToolsConfig.PKTools.PKToolsEditor, null, "true", userID, out config, out appObject));
            // Cleared again after the start, so Dispose can delete the file.
            System.Data.SQLite.SQLiteConnection.ClearAllPools();

            // The user's brand list is exactly the single row written for this user.
            Assert.Equal(new List<int> { 4 }, appObject.User.BrandIDs);
        }

        [Fact]
        public void StartOutsideAClientFolderOnlySaysSo()
        {
            // started begins true, so the assert proves BeforeMainForm returned false.
            bool started = true;
            PKToolsConfig config = null;
            clsApplicationObject appObject = null;
            // Start is not called, so there is no IP configuration or database file and the folder
            // is not a client folder. Run returns the text of the message box that was shown.
            string message = MessageBoxCloser.Run(() => started = PKToolsStartupHelper.BeforeMainForm(new[] { "demo", "secret" }, PKToolsConfig.PKTools.PKToolsEditor, null,
                "Run it from the client folder.", "Wait for the Autoloader.", "Preparing your profile", "Terminal services failed.", "PK Tools Editor", out config, out appObject));

            Assert.False(started);
            Assert.Equal("Run it from the client folder.", message);
            // No application object is created when the start stops at the folder check.
            Assert.Null(appObject);
        }

        [Fact]
        public void RefusedSignInIsReportedAndCancelIsQuiet()
        {
            PKToolsConfig config;
            clsApplicationObject appObject;
            // With 'false' as the sign-in result, the start throws instead of returning false.
            Exception refused = Assert.ThrowsAny<Exception>(() => Start(new[] { "demo", "wrong" }, PKToolsConfig.PKTools.BOMGenerator, null, "false", Guid.Empty, out config, out appObject));

            // A refused sign-in is shown with the exception's own message.
            Assert.Equal(refused.Message, MessageBoxCloser.Run(() => PKToolsStartupHelper.HandleStartupException(refused, PKToolsConfig.PKTools.BOMGenerator,
                "Wait for the Autoloader.", "The Autoloader is missing.", "BOM Generator")));
            // An exception whose message is Cancel shows no message box, so Run returns null.
            Assert.Null(MessageBoxCloser.Run(() => PKToolsStartupHelper.HandleStartupException(new Exception("Cancel"), PKToolsConfig.PKTools.BOMGenerator,
                "Wait for the Autoloader.", "The Autoloader is missing.", "BOM Generator")));
            // The Autoloader check that could not be made (TerminalServicesStartup's "DiagnosticsError") says the Autoloader is missing.
            Assert.Equal("The Autoloader is missing.", MessageBoxCloser.Run(() => PKToolsStartupHelper.HandleStartupException(new Exception("DiagnosticsError"),
                PKToolsConfig.PKTools.BOMGenerator, "Wait for the Autoloader.", "The Autoloader is missing.", "BOM Generator")));
        }
    }
}
