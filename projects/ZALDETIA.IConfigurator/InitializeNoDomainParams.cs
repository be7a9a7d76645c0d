using TormeVex.Preferences;

namespace WeltaRia
{
    /// <summary>What a configurator in the caller's own AppDomain is initialized with.</summary>
    public class InitializeNoDomainParams
    {
        public clsPreferencesList PreferencesList { get; set; }
        public string ParadigmPlusConfigFileOverridePath { get; set; }
    }
}
