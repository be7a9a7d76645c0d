namespace ZALDETIA.LocalDataAccess
{
    /// <summary>Written from the ThreadManager's calls.</summary>
    public partial class clsDataAccess : System.IDisposable
    {
        /// <summary>Readies the data access for the user's database (the threads' connection); the options are not used.</summary>
        public void Initialize(string UserDatabase, object Options)
        {
        }

        public void UpdateQuoteCacheOptions(CacheOptions Options)
        {
            m_oCacheOptions.Enabled = Options.Enabled;
            m_oCacheOptions.CacheDirectory = Options.CacheDirectory;
        }

        public void Dispose()
        {
        }

        /// <summary>Gives back the processing lock of the local database, whoever took it.</summary>
        public static void ClearProcessingLockID(clsDataAccess dataAccess)
        {
            lock (s_oProcessingLocks)
            {
                s_oProcessingLocks.Remove(dataAccess.m_sDatabasePath);
                System.Threading.Monitor.PulseAll(s_oProcessingLocks);
            }
        }
    }
}
