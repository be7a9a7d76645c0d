using System;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using WeltaRia.WebCommon;
using TormeVex.Credentials;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Start of Scheduler.exe, which no given file holds: <c>&lt;user&gt; &lt;password&gt; _ [SkipAutoloader]
    /// [credentialsserver:&lt;id&gt;]</c>, read by AlternateMPLoginProcessData. Unless SkipAutoloader is
    /// given, the folder's Autoloader brings the client folder up to date first; a credentials server
    /// hands the user name and password over its named pipe. The scheduler configuration of the folder
    /// loads the programming points, whose login hook runs before the user signs in through the quote
    /// web service (as the client programs sign in); the main window then offers the top-level screens.
    /// </summary>
    public static class Program
    {
        /// <summary>How long the credentials server is waited for (milliseconds).</summary>
        private const int CredentialsTimeout = 10000;

        [STAThread]
        public static int Main(string[] args)
        {
            Application.EnableVisualStyles();
            FormScheduler mainWindow;
            string error = Start(args, Path.GetDirectoryName(Application.ExecutablePath), out mainWindow);
            if (error != null)
            {
                MessageBox.Show(error, "Scheduler", MessageBoxButtons.OK, MessageBoxIcon.Stop);
                return 1;
            }
            Application.Run(mainWindow);
            return 0;
        }

        /// <summary>
        /// Everything before the main window runs: returns why the start stops, or null with the main
        /// window made for the signed-in user.
        /// </summary>
        public static string Start(string[] args, string folder, out FormScheduler mainWindow)
        {
            mainWindow = null;
            // The client folder is the current one, where the scheduler's parts read their settings by name (ScheduleBinLogic's, VelveRel's MilenixSettings.config.enc).
            Directory.SetCurrentDirectory(folder);
            AlternateMPLoginProcessData loginData = new AlternateMPLoginProcessData(args);
            try
            {
                if (loginData.AuthorizationServer != null)
                {
                    UserInfo credentials = new NamedPipesCredentialsExchangeClient().ReadData(loginData.AuthorizationServer, CredentialsTimeout);
                    loginData.UserName = credentials.UserName;
                    loginData.Password = credentials.Password;
                }
            }
            catch (Exception ex)
            {
                return "The credentials server " + loginData.AuthorizationServer + " did not answer: " + ex.Message;
            }
            if (!loginData.SkipAutoloader)
            {
                string autoloader = Path.Combine(folder, "Autoloader.exe");
                if (!File.Exists(autoloader))
                    return "The Autoloader is missing from " + folder + ": start the scheduler from the client folder, or with SkipAutoloader.";
                using (Process process = Process.Start(new ProcessStartInfo(autoloader, BaseCampCommon.FENMEROProcess.Quote(loginData.UserName) + " " + BaseCampCommon.FENMEROProcess.Quote(loginData.Password))
                    { UseShellExecute = false, WorkingDirectory = folder }))
                {
                    process.WaitForExit();
                }
            }

            SchedulerConfiguration config = new SchedulerConfiguration(folder, folder);
            ACalnovioProgrammingPoints.Initialize(config);
            ACalnovioProgrammingPoints.Instance.AlternateCalnovioLoginProcess(loginData);

            clsApplicationObject appObject = new clsApplicationObject();
            appObject.AppConfig = new clsApplicationConfiguration(folder);
            appObject.AppPath = folder;
            appObject.User = new clsUser { UserName = loginData.UserName, Password = loginData.Password };
            appObject.RemoteDataAccess = new ZALDETIA.RemoteDataAccess.RemoteDataAccess(appObject.AppConfig, appObject.User);
            ReturnCodes signIn;
            TormeVex.GroupList groups = new TormeVex.GroupList();
            try
            {
                signIn = appObject.RemoteDataAccess.FillUserClass();
                if (signIn == ReturnCodes.SUCCESSFUL)
                    signIn = appObject.RemoteDataAccess.FillGroupsClass(ref groups, appObject.User.UserID, null);
            }
            catch (Exception ex)
            {
                return "The sign-in server " + appObject.AppConfig.RemoteServer1 + " could not be reached: " + ex.Message;
            }
            if (signIn != ReturnCodes.SUCCESSFUL)
                return "The user name or password is not valid (" + signIn + ").";
            // The user's own settings are kept as its differences from its group's (ZALDETIA.UserManagement), so its rights are its group's with its own merged over them (as WeltaRia.BaseCampDealerIntegration signs in).
            if (groups.Count > 0)
                appObject.User.SecurityXML = new TormeVex.XMLMerger(groups[0].SecurityXML, appObject.User.SecurityXML).MergeXML();
            // The machine ID the Autoloader has just read or made in the folder's local database, which the user's history and transactions carry.
            appObject.FillUserMachineID();

            BaseDataAccess dataAccess = CreateDataAccess(config);
            dataAccess.Initialize(config.BraberenConnectionString, config.SchedulerConnectionString, config.ParadigmPlusConnectionString,
                Guid.Empty, config, appObject.User, config.FENMEROConnectionString);
            dataAccess.ApplicationConfig = appObject.AppConfig;
            mainWindow = new FormScheduler(appObject, dataAccess, config);
            return null;
        }

        /// <summary>The configuration's DataAccessClass (a class deriving from BaseDataAccess, such as ZENDETODataAccess), else BaseDataAccess.</summary>
        private static BaseDataAccess CreateDataAccess(SchedulerConfiguration config)
        {
            if (string.IsNullOrEmpty(config.DataAccessClass))
                return new BaseDataAccess();
            return (BaseDataAccess)typeof(BaseDataAccess).Assembly.CreateInstance(config.DataAccessClass, true);
        }
    }
}
