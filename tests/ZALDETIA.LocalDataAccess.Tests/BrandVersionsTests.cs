/*
 * Checks how the local store reads brand and PK version data from SQLite tables that each test
 * creates itself: publish versions per brand, each configurator's newest version, version ids, the
 * brands of a PK version, and transformation releases. The LocalDatabase is created for each test
 * and deleted in Dispose, so tables and rows do not carry over between tests.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using TormeVex;
using Xunit;

namespace ZALDETIA.LocalDataAccess.Tests
{
    public class BrandVersionsTests : IDisposable
    {
        private readonly LocalDatabase db = new LocalDatabase();

        public void Dispose() { db.Dispose(); }

        [Fact]
        public void PublishVersionIsTheBrandsInThatPKVersion()
        {
            db.Execute("CREATE TABLE BrandVersions (ConfiguratorType INT, PKVersion INT, BrandID INT, BrandPKVersion INT, BrandName TEXT, PublishVersion INT, CanPurge INT)");
            // Brand 5 has publish version 7 in PK version 100 and NULL in 101; brand 6 has 9 in PK
            // version 100.
            db.Execute("INSERT INTO BrandVersions (ConfiguratorType, PKVersion, BrandID, PublishVersion) VALUES (1, 100, 5, 7), (1, 101, 5, NULL), (1, 100, 6, 9)");
            // Open returns clsDataAccess, which is used here through the IDataAccess interface.
            ZALDETIA.IDataAccess.IDataAccess access = db.Open();

            Assert.Equal(7, access.GetPublishVersion(5, 100));
            Assert.Equal(9, access.GetPublishVersion(6, 100));
            // A brand without a publish version, or not in the PK version, has none.
            Assert.Equal(-1, access.GetPublishVersion(5, 101));
            Assert.Equal(-1, access.GetPublishVersion(5, 102));
        }

        [Fact]
        public void EachConfiguratorsNewestVersionIsListedAndAPKVersionHoldsOnlyItsBrands()
        {
            Guid windows = Guid.NewGuid(), doors = Guid.NewGuid(), v100 = Guid.NewGuid(), v101 = Guid.NewGuid(), v7 = Guid.NewGuid();
            db.Execute("CREATE TABLE Configurators (ConfiguratorID TEXT, ConfiguratorType INT, ConfiguratorName TEXT, AssemblyName TEXT, ClassName TEXT)");
            db.Execute("CREATE TABLE Versions (VersionID TEXT, ConfiguratorID TEXT, PKVersion INT, IncrementalPKType INT, WorkingPath TEXT)");
            db.Execute("CREATE TABLE BrandVersions (ConfiguratorType INT, PKVersion INT, BrandID INT, BrandPKVersion INT)");
            // The ? placeholders are bound in order from Execute's values, so the two Guids fill
            // ConfiguratorID for Windows (type 1) and Doors (type 3).
            db.Execute("INSERT INTO Configurators VALUES (?, 1, 'Windows', 'a.dll', 'A'), (?, 3, 'Doors', 'b.dll', 'B')", windows, doors);
            // Windows has PK versions 101 and 100 and Doors has 7. The Windows row for 101 goes in
            // first, so the newest version is not simply the last row inserted.
            db.Execute("INSERT INTO Versions VALUES (?, ?, 101, 2, 'PK101'), (?, ?, 100, 2, 'PK100'), (?, ?, 7, 2, 'PK7')", v101, windows, v100, windows, v7, doors);
            // Brands 5 and 6 sit under type 1 in PK version 101, brand 6 with no BrandPKVersion;
            // brand 8 sits under type 3 in the same PK version.
            db.Execute("INSERT INTO BrandVersions VALUES (1, 101, 5, 101), (1, 101, 6, NULL), (3, 101, 8, 101)");
            clsDataAccess access = db.Open();

            // Each configurator yields its highest PKVersion: 101 for Windows and 7 for Doors.
            // OrderBy(v == v7) puts v7 last because false sorts before true, so the assertion does
            // not depend on the order of the returned list.
            Assert.Equal(new[] { v101, v7 }, access.GetAllConfigurators(false).Select(c => c.Version).OrderBy(v => v == v7));
            // PK version 100 with configurator type 1 gives v100.
            Assert.Equal(v100, access.GetVersionID(100, (ConfiguratorTypes)1));
            // The brands of a PK version are those of its configurator's type; a brand's own PK version defaults to the version's.
            Assert.Equal(new Dictionary<int, int> { { 5, 101 }, { 6, 101 } }, access.GetBrandPKVersions(1, 101));
            // Brands 5 and 6 belong to Windows in PK version 101. Brand 8 is in 101 only under
            // type 3, so it does not count for Windows, and PK version 102 has no Versions row at
            // all.
            Assert.True(access.CheckForPKVersion(windows, 101, false, false, new List<int> { 5, 6 }));
            Assert.False(access.CheckForPKVersion(windows, 101, false, false, new List<int> { 8 }));
            Assert.False(access.CheckForPKVersion(windows, 102, false, false, null));
        }

        [Fact]
        public void OnlyTheBrandsTransformationReleasesAreListedAsTheServerListsThem()
        {
            db.Execute("CREATE TABLE TransformationPKInfo (PKVersion INT, BrandID INT, IsTransformationRelease INT, DateReleased TEXT)");
            // Brand 3 has one row flagged as a transformation release and one that is not.
            db.Execute("INSERT INTO TransformationPKInfo VALUES (101, 3, 1, '2024-05-01'), (102, 3, 0, '2024-06-01')");

            // CallOldParadigm's edit and PK update take each listed row as a transformation release of its brand.
            TormeVex.Brands.TransformationPKInfo release = Assert.Single(db.Open().GetTransformationPKInfo());
            // The row with IsTransformationRelease 0 is left out, and the release date text comes
            // back as a DateTime.
            Assert.Equal(101, release.PKVersion);
            Assert.Equal(new DateTime(2024, 5, 1), release.DateReleased);
        }
    }
}
