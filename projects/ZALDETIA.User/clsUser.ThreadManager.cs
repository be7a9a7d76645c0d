namespace ZALDETIA.User
{
    /// <summary>Written from WeltaRia.ThreadManager's ThreadManager.</summary>
    public partial class clsUser
    {
        /// <summary>The user's quote cache options, which the threads' local data access takes.</summary>
        public ZALDETIA.LocalDataAccess.CacheOptions CacheOptions { get; set; } = new ZALDETIA.LocalDataAccess.CacheOptions();
    }
}
