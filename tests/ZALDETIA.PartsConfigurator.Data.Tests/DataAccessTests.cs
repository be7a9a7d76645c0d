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
        public void OnHandQuantityIsFalseWhenTheInventoryDatabaseCannotBeReached()
        {
            Part part = new Part(0) { PartNumber = "P-1", OnHandQuantity = 7 };

            Assert.False(new ApplicationRemoteDataAccess(string.Empty).GetOnHandQuantity(part));
            Assert.False(new ApplicationRemoteDataAccess("Server=127.0.0.1,1;Database=Inventory;User ID=u;Password=p;Connect Timeout=2").GetOnHandQuantity(part));
            Assert.Equal(7, part.OnHandQuantity);
        }
    }
}
