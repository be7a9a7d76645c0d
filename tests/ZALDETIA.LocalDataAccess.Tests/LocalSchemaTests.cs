using System;
using TormeVex.Brands;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.ApplicationConfiguration;

namespace ZALDETIA.LocalDataAccess.Tests
{
    /// <summary>The reads of a new local database, whose tables the data access creates when missing (none of them threw "no such table").</summary>
    public class LocalSchemaTests : IDisposable
    {
        private readonly LocalDatabase db = new LocalDatabase();

        public void Dispose() { db.Dispose(); }

        [Fact]
        public void ANewDatabaseHasNoTransformationReleases()
        {
            // CallOldParadigm's edit and PK update.
            Assert.Empty(db.Open().GetTransformationPKInfo());
        }

        [Fact]
        public void ANewDatabaseHasNoDLLListOfAPKVersion()
        {
            // The PK test harness's PK version choice.
            Assert.Equal(string.Empty, db.Open().GetPKVersionXML(1, 100));
        }

        [Fact]
        public void ANewDatabaseHasNoPKVendorsNorSQLiteDatabasesToShare()
        {
            // CallConfigurator's calls and the terminal services login.
            Assert.Empty(db.Open().GetActivePKVendors(true));
            Assert.Empty(clsDataAccessStatic.GetSqlToAccessDatabaseInfoPaths(db.DatabaseFile));
        }

        [Fact]
        public void AQuoteLoadsAgainByItsProjectsNameAndWithItsPromotionalPrices()
        {
            clsDataAccess access = new clsDataAccess(BrandDatabaseType.SqlLite, db.DatabaseFile, db.Folder, db.UserID,
                new LocalDataAccessConfiguration { ShowPromotionalCustomerPricing = true }, new CacheOptions());
            clsQuotation saved = new clsQuotation { QuotationID = Guid.NewGuid(), ProjectName = "Lake house" };
            Guid history;
            Assert.True(access.AddSmartQuote(saved, db.UserID, out history));

            // The first load names the quote's project (it has no project file); loading it again looks the project up by that name.
            clsQuotation quote = new clsQuotation { QuotationID = saved.QuotationID };
            Assert.True(access.LoadQuote(ref quote));
            Assert.True(access.LoadQuote(ref quote));
            Assert.Equal(-1, quote.ProjectInfo.ProjectID);
            Assert.Empty(quote.CustomerPriceItems);
        }
    }
}
