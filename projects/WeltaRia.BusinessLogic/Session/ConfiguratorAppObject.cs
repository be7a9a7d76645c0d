using System;
using ZALDETIA.User;

namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// What the configurator hands its sessions about the running application: where it runs, its
    /// settings and user, the id of the current session and the flags the configurator's caller set.
    /// </summary>
    public class ConfiguratorAppObject : IDisposable
    {
        public ConfiguratorAppObject(string appPath, ParadigmPlusAppConfig appConfig, clsUser user)
        {
            AppPath = appPath;
            AppConfig = appConfig;
            User = user;
        }

        public string AppPath { get; set; }
        public ParadigmPlusAppConfig AppConfig { get; set; }
        public clsUser User { get; set; }
        public Guid ConfiguratorSessionID { get; set; }
        public bool RecordPerformanceData { get; set; }
        /// <summary>Set once a session changed the configuration preferences, so the caller saves them.</summary>
        public bool UpdateConfigurationPreferences { get; set; }
        public bool UpdatePreferencesAvailableOnDEC { get; set; }
        public bool DisableConfiguratorQty { get; set; }

        public void Dispose()
        {
        }
    }
}
