using System;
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
            db.Execute("INSERT INTO BrandVersions (ConfiguratorType, PKVersion, BrandID, PublishVersion) VALUES (1, 100, 5, 7), (1, 101, 5, NULL), (1, 100, 6, 9)");
            ZALDETIA.IDataAccess.IDataAccess access = db.Open();

            Assert.Equal(7, access.GetPublishVersion(5, 100));
            Assert.Equal(9, access.GetPublishVersion(6, 100));
            // A brand without a publish version, or not in the PK version, has none.
            Assert.Equal(-1, access.GetPublishVersion(5, 101));
            Assert.Equal(-1, access.GetPublishVersion(5, 102));
        }
    }
}
