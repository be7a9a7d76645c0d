/*
 * Checks when DataAccess turns blob storage on, and how it refuses a location that lacks a
 * sub-folder. In these cases, blob access is enabled only when the provider is Azure and a token
 * is given; the key may be null.
 */
using System;
using FENMERO.UnitConfigurationDataAccess;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ProviderTypes = FENMERO.UnitConfigurationDataAccess.Configuration.BlobConfiguration.ProviderTypes;

namespace FENMERO.UnitConfigurationDataAccess.Tests
{
    public class DataAccessTests
    {
        private static readonly Configuration.SqlConfiguration Sql = new Configuration.SqlConfiguration("Data Source=127.0.0.1;Initial Catalog=Paradigm");

        [Fact]
        public void BlobStorage_IsUsedOnlyForAzureWithLocationAndToken()
        {
            // The cases, in order: no blob settings; Azure with an empty token; a location that is
            // not specified; and Azure with a token and a null key, which is the one enabled case.
            Assert.False(new DataAccess(new Configuration(Sql)).BlobDataAccess.Enabled);
            Assert.False(new DataAccess(new Configuration(Sql, new Configuration.BlobConfiguration(ProviderTypes.Azure, "https://127.0.0.1/c/f/", "", "k"))).BlobDataAccess.Enabled);
            Assert.False(new DataAccess(Sql, new UnitConfigurationBlobStorageConfiguration(UnitConfigurationStorageLocation.NotSpecified, "https://127.0.0.1/c/f/", "sig", "k")).BlobDataAccess.Enabled);
            Assert.True(new DataAccess(Sql, new UnitConfigurationBlobStorageConfiguration(UnitConfigurationStorageLocation.Azure, "https://127.0.0.1/c/f/", "sig", null)).BlobDataAccess.Enabled);
        }

        [Fact]
        public void BlobLocation_WithoutSubFolder_IsRefused()
        {
            var data = new DataAccess(new Configuration(Sql, new Configuration.BlobConfiguration(ProviderTypes.Azure, "https://127.0.0.1/container/", "?sig", "k")));

            // The location ends at the container with no folder beneath it. The refusal comes as a
            // plain Exception when the hash is looked up.
            var error = Assert.Throws<Exception>(() => data.BlobDataAccess.UnitHashExists("ABC", 1, false));
            Assert.Contains("does not appear to contain a sub-folder", error.Message);
        }
    }
}
