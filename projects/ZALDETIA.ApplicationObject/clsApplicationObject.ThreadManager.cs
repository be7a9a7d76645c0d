namespace ZALDETIA.ApplicationObject
{
    /// <summary>Written from 118's ThreadManager; in no part.</summary>
    public partial class clsApplicationObject
    {
        /// <summary>The background threads' own connection to the local database.</summary>
        public ZALDETIA.LocalDataAccess.clsDataAccess ThreadDataAccess { get; set; }

        /// <summary>A new data access on the local database (the threads' own), which the caller initializes.</summary>
        public ZALDETIA.LocalDataAccess.clsDataAccess CreateLocalDataAccess()
        {
            string sDatabase = AppConfig.LocalBrabeRenDatabase;
            TormeVex.Brands.BrandDatabaseType eDatabaseType = ZALDETIA.LocalDataAccess.DBFactory.GetDataProviderType(sDatabase) == TormeVex.DataProviderType.SQLite
                ? TormeVex.Brands.BrandDatabaseType.SqlLite : TormeVex.Brands.BrandDatabaseType.Access;
            return new ZALDETIA.LocalDataAccess.clsDataAccess(eDatabaseType, sDatabase, AppPath, System.Guid.Empty, AppConfig, new ZALDETIA.LocalDataAccess.CacheOptions());
        }

        /// <summary>Gives back the local database's processing lock that an earlier run left held.</summary>
        public void ClearProcessingLockID()
        {
            ZALDETIA.LocalDataAccess.clsDataAccess.ClearProcessingLockID(LocalDataAccess);
        }
    }
}
