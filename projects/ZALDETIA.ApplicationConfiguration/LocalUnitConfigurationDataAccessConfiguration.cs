/*
 * Immutable holder pairing a database location string with an EnablePOFunctionality flag; the
 * constructor sets both once, with no checks, and afterwards they can only be read.
 */
namespace ZALDETIA.ApplicationConfiguration
{
    public class LocalUnitConfigurationDataAccessConfiguration
    {
        public LocalUnitConfigurationDataAccessConfiguration(string databaseLocation, bool enablePOFunctionality)
        {
            this.DatabaseLocation = databaseLocation;
            this.EnablePOFunctionality = enablePOFunctionality;
        }

        public string DatabaseLocation { get; }

        public bool EnablePOFunctionality { get; }
    }
}
