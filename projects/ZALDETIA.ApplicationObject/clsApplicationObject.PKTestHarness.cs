using System.Globalization;
using FENMERO.UnitConfigurationDataAccess;
using TormeVex.Quotation;

namespace ZALDETIA.ApplicationObject
{
    /// <summary>The application members the PK test harness (WeltaRia.PKTestHarness) calls at its start.</summary>
    public partial class clsApplicationObject
    {
        /// <summary>
        /// The server's translated preferences (preferences) or global changes (otherwise) of the window and door
        /// configurator for the current culture, the one the translator reads; null without the server database.
        /// </summary>
        public string GetTranslationXml(bool preferences)
        {
            if (RemoteDataAccessSQL == null || LocalDataAccess == null)
                return null;
            return RemoteDataAccessSQL.GetTranslatedPrefsGlobalChanges(CultureInfo.CurrentCulture.LCID, !preferences,
                LocalDataAccess.GetConfiguratorID(TormeVex.ConfiguratorTypes.WindowAndDoor));
        }

        /// <summary>
        /// Line item masters read their unit configurations from the server database (and the blob storage the configuration
        /// names), as CreateRemoteDataAccessSQL's flag, the option is not read.
        /// </summary>
        public void CreateRemoteUnitConfigurationDataAccess(bool option)
        {
            var blob = AppConfig.UnitConfigurationBlobStorageConfiguration;
            clsLineItemMaster.UnitConfigurationDataAccess = new RemoteUnitConfigurationDataAccess(new RemoteUnitConfigurationDataAccessConfiguration(
                AppConfig.SQLServerConnectionString, AppConfig.EnablePOFunctionality,
                blob != null && blob.StorageLocation == ZALDETIA.ApplicationConfiguration.UnitConfigurationStorageLocation.Azure
                    ? global::FENMERO.UnitConfigurationDataAccess.Configuration.BlobConfiguration.ProviderTypes.Azure
                    : global::FENMERO.UnitConfigurationDataAccess.Configuration.BlobConfiguration.ProviderTypes.NotSpecified,
                blob?.UnitConfigurationLocation, blob?.UnitConfigurationToken, blob?.UnitConfigurationKey));
        }
    }
}
