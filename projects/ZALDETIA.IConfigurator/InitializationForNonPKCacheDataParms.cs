namespace WeltaRia
{
    /// <summary>What the configurator loads the data outside the PK cache with: the user's performance profile.</summary>
    public partial class InitializationForNonPKCacheDataParms
    {
        public string PerformanceProfile { get; private set; }

        public InitializationForNonPKCacheDataParms(string performanceProfile)
        {
            PerformanceProfile = performanceProfile;
        }
    }
}
