/*
 * Holds the settings the data-access classes need: a SQL connection string and an optional
 * blob-storage setting, all fixed at construction. The blob setting judges its own usability
 * through IsConfigured, which other code checks before enabling blob storage. A NotSpecified
 * provider is never configured. An Azure provider needs a non-empty Location and Token. Any other
 * provider value throws.
 */
using System;
using ZALDETIA.ApplicationConfiguration;

namespace FENMERO.UnitConfigurationDataAccess
{
    public class Configuration
    {
        /// <summary>
        /// Passes null for the blob setting, so BlobConfig is null here rather than an unconfigured
        /// object; callers must handle both cases.
        /// </summary>
        public Configuration(SqlConfiguration configuration) : this(configuration, null)
        {
        }
        public Configuration(SqlConfiguration configuration, BlobConfiguration blobConfiguration)
        {
            SqlConfig = configuration;
            BlobConfig = blobConfiguration;
        }

        public SqlConfiguration SqlConfig { get; }
        public BlobConfiguration BlobConfig { get; }

        public class BlobConfiguration
        {
            public BlobConfiguration(ProviderTypes type, string location, string token, string key)
            {
                ProviderType = type;
                Location = location;
                Token = token;
                Key = key;
            }

            public string Location { get; }
            public string Token { get;  }
            public string Key { get; }
            public ProviderTypes ProviderType { get; }
            public bool IsConfigured
            {
                get
                {
                    switch (ProviderType)
                    {
                        case ProviderTypes.NotSpecified:
                            return false;
                        case ProviderTypes.Azure:
                            // Key is not checked, so an Azure setting with an empty Key still
                            // counts as configured.
                            return !string.IsNullOrEmpty(Location) && !string.IsNullOrEmpty(Token);
                        default:
                            // Reached only by an enum value beyond the two declared ones, for
                            // example a cast integer.
                            throw new NotImplementedException($"{ProviderType}");
                    }
                }
            }

            public enum ProviderTypes
            {
                NotSpecified,
                Azure
            }
        }

        public class SqlConfiguration
        {
            public SqlConfiguration(string sqlConnection)
            {
                SqlConnectionString = sqlConnection;
            }

            public string SqlConnectionString { get; }
        }
    }
}
