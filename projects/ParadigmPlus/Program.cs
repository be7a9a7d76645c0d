using System;
using System.Reflection;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Brands;
using WeltaRia.ProgrammingPoints;
using WeltaRia.WebCommon;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;

namespace WeltaRia.ClientApplication
{
    /// <summary>
    /// ParadigmPlus.exe, the quoting client. Base Camp's service starts it as
    /// "ParadigmPlus.exe UserName Password CS" (cold start) or "ParadigmPlus.exe UserName Password
    /// SyncInternalUsers" and waits for its exit code; a user starts it with the user name and password.
    /// </summary>
    public static class Program
    {
        [STAThread]
        public static int Main(string[] args)
        {
            // As RunUnitTestTemplate's and PKTestAutomation's programs: the client folder is the current one, where the programming points read their settings by name.
            System.IO.Directory.SetCurrentDirectory(System.IO.Path.GetDirectoryName(typeof(Program).Assembly.Location));
            string sUserName = args.Length > 0 ? args[0] : string.Empty;
            string sPassword = args.Length > 1 ? args[1] : string.Empty;
            bool bQuiet = Array.IndexOf(args, "CS") > 1 || Array.IndexOf(args, "SyncInternalUsers") > 1;

            LoginState eLoginState;
            clsApplicationObject oAppObject = SignIn(new clsApplicationConfiguration(null), sUserName, sPassword, out eLoginState);
            if (eLoginState != LoginState.Authenticated)
            {
                if (!bQuiet)
                    MessageBox.Show("Sign-in failed: " + eLoginState, "ParadigmPlus", MessageBoxButtons.OK, MessageBoxIcon.Error);
                else
                    Console.Error.WriteLine("Sign-in failed: " + eLoginState);
                return 1;
            }

            // The sync of the internal users is not written: Base Camp's service logs the error code.
            if (Array.IndexOf(args, "SyncInternalUsers") > 1)
                return 1;

            AProgrammingPoints oProgrammingPoints = LoadProgrammingPoints(oAppObject.AppConfig);
            oProgrammingPoints.BeforeLaunchBraberen(new BeforeLaunchBraberenInfo(oAppObject));
            if (bQuiet)
                return 0;

            // The client's performance records, which Form1 and the line edit (ZALDETIA.UpdatePK) write unguarded.
            TormeVex.PerformanceData.AddPerformanceDataStatic.AddPerformanceDataObject = new TormeVex.PerformanceData.AddPerformanceData();
            Application.EnableVisualStyles();
            Form1 oForm = new Form1(oAppObject, oProgrammingPoints);
            oProgrammingPoints.AfterLaunchBraberen(new AfterLaunchBraberenInfo(oAppObject));
            // An exception a handler leaves (Tools > Braberen Views without the server) reaches Application.ThreadException; with no handler,
            // Mono, which takes this program as not interactive, ends it (Application.Exit): as WinForms does, it is shown, and Ignore goes on.
            Application.ThreadException -= ShowThreadException;
            Application.ThreadException += ShowThreadException;
            // The client's background threads (WeltaRia.ThreadManager): PK cache, preload, translations, messages, quote upload and cache.
            WeltaRia.ThreadManager.ThreadManager oThreads = new WeltaRia.ThreadManager.ThreadManager(oAppObject, oProgrammingPoints);
            oThreads.Initialize();
            oThreads.StartThreads(oThreads.CreateAllThreads());
            Application.Run(oForm);
            oThreads.ForceRunUploadQuoteThreadOnClosing();
            oThreads.Dispose();
            return 0;
        }

        private static void ShowThreadException(object sender, System.Threading.ThreadExceptionEventArgs e)
        {
            using (ThreadExceptionDialog dialog = new ThreadExceptionDialog(e.Exception))
                if (dialog.ShowDialog() == DialogResult.Abort)
                    Application.Exit();
        }

        /// <summary>
        /// Signs the user in at the quote service (its user, then its groups' security merged in) and
        /// makes the application object over the local database and the server's data access;
        /// null, with the reason in LoginState, when the service refuses the user or cannot be reached.
        /// </summary>
        public static clsApplicationObject SignIn(clsApplicationConfiguration AppConfig, string UserName, string Password, out LoginState LoginState)
        {
            clsUser oUser = new clsUser { UserName = UserName, Password = Password };
            ZALDETIA.RemoteDataAccess.RemoteDataAccess oRemoteDataAccess = new ZALDETIA.RemoteDataAccess.RemoteDataAccess(AppConfig, oUser);

            ReturnCodes eResult;
            GroupList oGroups = new GroupList();
            try
            {
                eResult = oRemoteDataAccess.FillUserClass();
                if (eResult == ReturnCodes.Success)
                    eResult = oRemoteDataAccess.FillGroupsClass(ref oGroups, oUser.UserID, null);
            }
            catch (System.Net.WebException)
            {
                eResult = ReturnCodes.NetworkProblems;
            }
            if (eResult != ReturnCodes.Success)
            {
                LoginState = eResult == ReturnCodes.NetworkProblems ? LoginState.ServerUnavailable : LoginState.BadUserNameOrPassword;
                return null;
            }
            if (oGroups.Count > 0)
                oUser.SecurityXML = new XMLMerger(oGroups[0].SecurityXML, oUser.SecurityXML).MergeXML();
            // The preferences saved in an earlier session (ZALDETIA.BraberenUI's report options); a terminal-server
            // login reads them again from the profile folder (ZALDETIA.ApplicationObject's TerminalServicesStartup).
            oUser.ApplicationPreferences.Load();

            clsApplicationObject oAppObject = new clsApplicationObject { AppConfig = AppConfig, User = oUser, RemoteDataAccess = oRemoteDataAccess, NetworkIsAvailable = true };
            oAppObject.CreateLocalDataAccess(oUser.UserID);
            oAppObject.VendorProcessList = new DealerVendorProcessList();
            if (!string.IsNullOrEmpty(AppConfig.SQLServerConnectionString))
                oAppObject.CreateRemoteDataAccessSQL(true);
            LoginState = LoginState.Authenticated;
            return oAppObject;
        }

        /// <summary>The customer's programming points (see ProgrammingPointsHelper.CreateProgrammingPoints).</summary>
        public static AProgrammingPoints LoadProgrammingPoints(clsApplicationConfiguration AppConfig)
        {
            return ProgrammingPointsHelper.CreateProgrammingPoints(AppConfig);
        }
    }
}
