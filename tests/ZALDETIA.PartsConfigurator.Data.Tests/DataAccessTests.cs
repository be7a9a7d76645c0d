using System.IO;
using TormeVex.Brands;
using Xunit;

namespace ZALDETIA.PartsConfigurator.Data.Tests
{
    public class DataAccessTests
    {
        [Fact]
        public void InitializeRefusesAMissingPartsDatabase()
        {
            IDataAccess partsDataAccess = new LocalDataAccess();
            string path = Path.Combine(Path.GetTempPath(), "missing", "ParadigmPlusParts.mdb");

            FileNotFoundException error = Assert.Throws<FileNotFoundException>(() => partsDataAccess.Initialize(
                sNewDalConnectionString: path, bDebugMode: false, oUserObject: null, appConfig: null, sUserSecurityXML: string.Empty,
                BrandID: 0, oBrands: new BrandList(), enableBrands: false, fnetCustomAllowedBrand: null, oClientInfo: null,
                arrDiscounts: null, Token: string.Empty, vendorPKUsesVendorClients: false, configuratorInfoByPKVendorInformation: null));
            Assert.Contains(path, error.Message);
        }

        [Fact]
        public void ALocalPartsDatabaseIsSearchedInJetSql()
        {
            // LocalDataAccess marks its parts databases Jet; the search clause asks them in Jet's SQL.
            PartsDatabaseInfo local = new PartsDatabaseInfo { DataProviderType = DataProviderType.Jet };

            string where = DataAccessCommon.GetBasePartSearchWhereClause(true, 0, false, string.Empty, "3,4", local).ToString();

            Assert.Contains("Parts.PartStatus = false", where);
            Assert.Contains("(Parts.ObsoleteDate > Now() OR Parts.ObsoleteDate IS NULL)", where);
            Assert.Contains("Parts.AvailableForPartsOnlyDealer = true", where);
            Assert.Contains("Parts.BrandID IN (3,4)", where);
        }

        [Fact]
        public void OnHandQuantityIsFalseWhenTheInventoryDatabaseCannotBeReached()
        {
            Part part = new Part(0) { PartNumber = "P-1", OnHandQuantity = 7 };

            Assert.False(new ApplicationRemoteDataAccess(string.Empty).GetOnHandQuantity(part));
            Assert.False(new ApplicationRemoteDataAccess("Server=127.0.0.1,1;Database=Inventory;User ID=u;Password=p;Connect Timeout=2").GetOnHandQuantity(part));
            Assert.Equal(7, part.OnHandQuantity);
        }
    }
}
