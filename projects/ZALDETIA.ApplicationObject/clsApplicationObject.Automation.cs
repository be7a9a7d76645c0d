using System;
using TormeVex;
using TormeVex.Brands;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.User;

namespace ZALDETIA.ApplicationObject
{
    /// <summary>The application object of the unattended tools (PKTestAutomation, RunUnitTestTemplate's unit test run).</summary>
    public partial class clsApplicationObject
    {
        /// <summary>
        /// An application object on the configuration in the folder given, with the local database it
        /// names as its data access and no user signed in yet (the caller fills the user afterwards).
        /// </summary>
        public clsApplicationObject(string AppPath)
        {
            this.AppPath = AppPath;
            AppConfig = new clsApplicationConfiguration(AppPath);
            User = new clsUser();
            CreateLocalDataAccess(Guid.Empty);
        }

        /// <summary>The local database the configuration names (SQLite or Access, by its header) as the local data access and the data access, for the user given; the user takes this machine's ID.</summary>
        public void CreateLocalDataAccess(Guid UserID)
        {
            LocalDataAccess = NewLocalDataAccess(UserID);
            DataAccess = LocalDataAccess;
            FillUserMachineID();
        }

        /// <summary>A new data access on the local database the configuration names (SQLite or Access, by its header), for the user given.</summary>
        private ZALDETIA.LocalDataAccess.clsDataAccess NewLocalDataAccess(Guid UserID)
        {
            string sDatabase = AppConfig.LocalBrabeRenDatabase;
            BrandDatabaseType eDatabaseType = ZALDETIA.LocalDataAccess.DBFactory.GetDataProviderType(sDatabase) == DataProviderType.SQLite ? BrandDatabaseType.SqlLite : BrandDatabaseType.Access;
            return new ZALDETIA.LocalDataAccess.clsDataAccess(eDatabaseType, sDatabase, AppPath, UserID, AppConfig, new ZALDETIA.LocalDataAccess.CacheOptions());
        }

        /// <summary>
        /// Gives the user this machine's ID, which the Autoloader keeps in the client folder's local database (ZALDETIA.AutoloaderLib's GetMID);
        /// a local database the Autoloader did not make holds none, and the user keeps Guid.Empty.
        /// </summary>
        public void FillUserMachineID()
        {
            try { User.MachineID = new ZALDETIA.AutoloaderLib.AutoloaderLib(AppPath).GetMID(); }
            catch (Exception ex) { System.Diagnostics.Trace.WriteLine("FillUserMachineID: no machine ID: " + ex.Message); }
        }

        /// <summary>Set by the PK test automation before it runs the rules.</summary>
        public bool RunningFromTestHarness { get; set; }
    }
}
