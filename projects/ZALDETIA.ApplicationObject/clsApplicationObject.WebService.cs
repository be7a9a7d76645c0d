using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.User;

namespace ZALDETIA.ApplicationObject
{
    /// <summary>What an application object is made with outside the client's start (a web service, a configurator's copy).</summary>
    public class ApplicationObjectCreationParams
    {
        public clsApplicationConfiguration AppConfig { get; set; }
        public clsUser User { get; set; }
        public string AppPath { get; set; }
        /// <summary>The local store is not opened: the object works on the server database only.</summary>
        public bool SkipLocalDataAccessInitialization { get; set; }
        public bool FromWebService { get; set; }
    }

    public partial class clsApplicationObject
    {
        public clsApplicationObject()
        {
        }

        /// <summary>Made without the local store: the server's data access, made afterwards, is its data access.</summary>
        private bool m_bServerOnly;

        /// <summary>An application object on the configuration, user and folder given; the data access is made afterwards.</summary>
        public clsApplicationObject(ApplicationObjectCreationParams CreationParams)
        {
            m_bServerOnly = CreationParams.SkipLocalDataAccessInitialization;
            AppConfig = CreationParams.AppConfig;
            User = CreationParams.User;
            if (!string.IsNullOrEmpty(CreationParams.AppPath))
            {
                AppPath = CreationParams.AppPath;
            }
        }

        /// <summary>Sets the process-wide settings the quote code reads from this object's configuration.</summary>
        public void SetStaticVariables()
        {
            TormeVex.Preferences.QuotingPreferences.CheckForTranslation = AppConfig != null && AppConfig.CheckForTranslatedPrefsGlobalChanges;
        }
    }
}
