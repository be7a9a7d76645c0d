/*
 * Checks the version rows and discount translations read from the local store.
 * GetConfiguratorVersions returns one configurator's rows from a hand-made Versions table, newest
 * first, and adds Version as -1 and PKType as null. LoadDiscountTranslationData fills the static
 * DiscountTranslations map only once a DiscountTranslations table exists.
 */
using System;
using System.Data;
using Xunit;

namespace ZALDETIA.LocalDataAccess.Tests
{
    /// <summary>The installed versions and discount translations the PK test harness reads from the local store at its start.</summary>
    public class PKTestHarnessVersionsTests : IDisposable
    {
        private readonly LocalDatabase db = new LocalDatabase();

        public void Dispose() { db.Dispose(); }

        [Fact]
        public void ConfiguratorVersionsAreTheConfiguratorsRowsNewestFirstAsTheHarnessCastsThem()
        {
            Guid configuratorID = Guid.NewGuid(), other = Guid.NewGuid(), older = Guid.NewGuid(), newer = Guid.NewGuid();
            // Created by hand with only the columns read here.
            db.Execute("CREATE TABLE Versions (VersionID GUID, ConfiguratorID GUID, PKVersion INT, IncrementalPKType INT, WorkingPath TEXT)");
            // Two rows for the configurator (PK 100 as older, PK 101 as newer) and one for another
            // configurator with PK 102, which must not come back.
            db.Execute("INSERT INTO Versions VALUES (?, ?, 100, 0, 'PK100'), (?, ?, 101, 0, 'PK101'), (?, ?, 102, 0, 'PK102')", older, configuratorID, newer, configuratorID, Guid.NewGuid(), other);

            DataTable versions = db.Open().GetConfiguratorVersions(configuratorID, true, false, true).Tables[0];

            Assert.Equal(2, versions.Rows.Count);
            DataRow row = versions.Rows[0];
            // PK 101 comes first even though 102 is the highest overall, because 102 belongs to
            // the other configurator.
            Assert.Equal(101, (int)row["PKVersion"]);
            Assert.Equal(newer, (Guid)row["VersionID"]);
            Assert.Equal("PK101", (string)row["WorkingPath"]);
            // The store keeps no version number or PK type here: -1 (no version, as the harness skips) and null.
            Assert.Equal(-1, (int)row["Version"]);
            Assert.Equal(DBNull.Value, row["PKType"]);
            Assert.Equal(older, (Guid)versions.Rows[1]["VersionID"]);
        }

        [Fact]
        public void DiscountTranslationsAreTheLocalTablesAndNoneWithoutIt()
        {
            // Without the table the load throws nothing and leaves the map empty.
            clsDataAccessStatic.LoadDiscountTranslationData(db.DatabaseFile);
            Assert.Empty(clsDataAccessStatic.DiscountTranslations);

            Guid discountID = Guid.NewGuid();
            db.Execute("CREATE TABLE DiscountTranslations (DiscountID GUID, LCID INT, TranslatedName TEXT, TranslatedDescription TEXT)");
            db.Execute("INSERT INTO DiscountTranslations VALUES (?, 1036, 'Remise', NULL)", discountID);

            clsDataAccessStatic.LoadDiscountTranslationData(db.DatabaseFile);

            // The map goes from discount ID to LCID to a name and description pair; the NULL
            // description reads back as an empty string.
            Assert.Equal("Remise", clsDataAccessStatic.DiscountTranslations[discountID][1036].Key);
            Assert.Equal(string.Empty, clsDataAccessStatic.DiscountTranslations[discountID][1036].Value);
        }
    }
}
