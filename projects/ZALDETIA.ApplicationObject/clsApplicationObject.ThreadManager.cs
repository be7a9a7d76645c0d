namespace ZALDETIA.ApplicationObject
{
    /// <summary>Written from WeltaRia.ThreadManager's ThreadManager.</summary>
    public partial class clsApplicationObject
    {
        /// <summary>The background threads' own connection to the local database.</summary>
        public ZALDETIA.LocalDataAccess.clsDataAccess ThreadDataAccess { get; set; }

        /// <summary>A new data access on the local database (the threads' own), which the caller initializes.</summary>
        public ZALDETIA.LocalDataAccess.clsDataAccess CreateLocalDataAccess()
        {
            return NewLocalDataAccess(System.Guid.Empty);
        }

        /// <summary>Gives back the local database's processing lock that an earlier run left held.</summary>
        public void ClearProcessingLockID()
        {
            ZALDETIA.LocalDataAccess.clsDataAccess.ClearProcessingLockID(LocalDataAccess);
        }
    }
}
