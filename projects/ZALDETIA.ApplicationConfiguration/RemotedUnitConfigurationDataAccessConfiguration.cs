/*
 * Immutable holder pairing a connection string with an EnablePOFunctionality flag; the constructor
 * sets both once, with no validation or null checks, and afterwards they can only be read.
 */
namespace ZALDETIA.ApplicationConfiguration
{
    public class RemotedUnitConfigurationDataAccessConfiguration
    {
        public RemotedUnitConfigurationDataAccessConfiguration(string connectionString, bool enablePOFunctionality)
        {
            this.ConnectionString = connectionString;
            this.EnablePOFunctionality = enablePOFunctionality;
        }

        public string ConnectionString { get; }

        public bool EnablePOFunctionality { get; }
    }
}
