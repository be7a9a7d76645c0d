using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using TormeVex.Credentials;
using WeltaRia;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.Autoloader.sSecureServices;
using ZALDETIA.User;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The start the PK tools share (editor, BOM Generator, test harness): the checks before the
    /// main window, the tool's configuration, the sign-in and the app object. Every message is the
    /// text its caller hands in.
    /// </summary>
    public static class PKToolsStartupHelper
    {
        /// <summary>
        /// Returns true with the tool's configuration and the signed-in app object when the main
        /// window may open; false, after its message, when the program's folder is not a client
        /// folder (no local Braberen database), the Autoloader is updating it, or the
        /// terminal-services startup fails.
        /// The user name and password are the first two arguments, or come through the credentials
        /// pipe when the entry class carries [SupportIPCCredentials]; a refused sign-in throws.
        /// </summary>
        public static bool BeforeMainForm(string[] args, PKToolsConfig.PKTools tool, Func<PKToolsConfig, CultureInfo> selectCulture,
            string mustRunFromClientDirectory, string waitForAutoloader, string runningTerminalServicesStartupProcessing,
            string terminalServicesStartupFailureMessage, string applicationName,
            out PKToolsConfig config, out clsApplicationObject appObject)
        {
            appObject = null;
            config = new PKToolsConfig(tool);
            config.LoadConfiguration();

            // A client folder holds the local Braberen database the configuration points at.
            if (!File.Exists(config.LocalBrabeRenDatabase))
            {
                MessageBox.Show(mustRunFromClientDirectory, applicationName);
                return false;
            }

            string conflictingProcess = null;
            if (TerminalServicesStartup.IsAutoloaderRunning(ref conflictingProcess))
            {
                MessageBox.Show(waitForAutoloader, applicationName);
                return false;
            }

            CultureInfo culture = selectCulture == null ? null : selectCulture(config);
            if (culture != null)
            {
                Thread.CurrentThread.CurrentCulture = culture;
                Thread.CurrentThread.CurrentUICulture = culture;
                config.LoadLocalizedConfiguration(culture.Name);
            }

            string appPath = config.ApplicationPath;
            clsApplicationConfiguration appConfig = new clsApplicationConfiguration(appPath);
            clsUser user = SignIn(args, appConfig);
            appObject = new clsApplicationObject { AppPath = appPath, AppConfig = appConfig, User = user };
            // As the quoting client's sign-in: the local database, and the server's where the
            // configuration names one; without it the user works on the local database only.
            appObject.CreateLocalDataAccess(user.UserID);
            user.LocalMode = string.IsNullOrEmpty(appConfig.SQLServerConnectionString);
            if (!user.LocalMode)
            {
                appObject.CreateRemoteDataAccessSQL(true);
                // The user's details and rights (its group's, its own over them), as the unattended PK tools read theirs (PKTestAutomation, RunUnitTestTemplate): the
                // sign-in gives only its ID, so the user held no right (a test-only user edited freely, the discount editor was refused).
                ((ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL)appObject.RemoteDataAccessSQL).FillUserAndSecurity(user, null);
            }
            // The user's brands, which the tools' brand filters read: the server's, as user management
            // (ZALDETIA.UserManagement) loads a user's, else the local store's, every brand where it lists none for the user.
            if (config.EnableBrands && config.EnableBrandFiltering)
                user.BrandIDs = user.LocalMode ? LocalBrandIDs(appObject.LocalDataAccess, user.UserID) : appObject.RemoteDataAccessSQL.GetUsersToBrands(user.UserID);

            if (!TerminalServicesStartup.DoTerminalServicesStartupProcessing(new TerminalServicesStartup.TerminalServicesStartupParameters(appObject, null),
                    runningTerminalServicesStartupProcessing, applicationName))
            {
                MessageBox.Show(terminalServicesStartupFailureMessage, applicationName);
                return false;
            }
            // An exception a handler of the main window leaves (a screen's server read without SQL Server) reaches Application.ThreadException; with no
            // handler, Mono, which takes these programs as not interactive, ends them (Application.Exit): as WinForms does, it is shown, and Ignore goes on.
            Application.ThreadException -= ShowThreadException;
            Application.ThreadException += ShowThreadException;
            return true;
        }

        private static void ShowThreadException(object sender, ThreadExceptionEventArgs e)
        {
            using (ThreadExceptionDialog dialog = new ThreadExceptionDialog(e.Exception))
                if (dialog.ShowDialog() == DialogResult.Abort)
                    Application.Exit();
        }

        private static List<int> LocalBrandIDs(ZALDETIA.LocalDataAccess.clsDataAccess localDataAccess, Guid userID)
        {
            localDataAccess.GetUserBrandAccess(userID, out bool allBrands, out List<int> brandIDs);
            return allBrands ? localDataAccess.GetAllBrands(true).Select(b => b.BrandID).ToList() : brandIDs;
        }

        /// <summary>
        /// Reports what stopped the start: nothing for a cancelled start ("Cancel"), the missing
        /// Autoloader message when the Autoloader check could not be made, else the error's text.
        /// </summary>
        public static void HandleStartupException(Exception ex, PKToolsConfig.PKTools tool, string waitForAutoloader, string missingAutoloader, string applicationName)
        {
            if (ex.Message == "Cancel")
                return;
            MessageBox.Show(ex.Message == "DiagnosticsError" ? missingAutoloader : ex.Message, applicationName);
        }

        /// <summary>
        /// Signs the user in at the client's secure service (RemoteServer1 + SecureService) and
        /// returns the user it names.
        /// </summary>
        private static clsUser SignIn(string[] args, clsApplicationConfiguration appConfig)
        {
            string userName = args.Length > 0 ? args[0] : string.Empty;
            string password = args.Length > 1 ? args[1] : string.Empty;
            MethodInfo entry = Assembly.GetEntryAssembly()?.EntryPoint;
            string server = args.Select(a => a.Trim().ToLower()).FirstOrDefault(a => a.StartsWith(NamedPipesCredentialsExchangeServer.CommandLineParamName));
            if (server != null && entry != null && entry.DeclaringType.IsDefined(typeof(SupportIPCCredentialsAttribute), false))
            {
                UserInfo credentials = new NamedPipesCredentialsExchangeClient().ReadData(server.Substring(NamedPipesCredentialsExchangeServer.CommandLineParamName.Length), 10000);
                userName = credentials.UserName;
                password = credentials.Password;
            }

            SecureServices services = new SecureServices { Url = appConfig.RemoteServer1 + appConfig.SecureService };
            Guid userID;
            string sessionID;
            if (!services.AuthenticateUserSimple(userName, password, out userID, out sessionID))
                throw new UnauthorizedAccessException("The user name or password is not valid.");
            return new clsUser { UserID = userID, UserName = userName, Password = password };
        }
    }
}
