/*
 * Tests QuoteServiceOrderHelper.ApplyBrandFiltering against a SQLite local database in a fresh
 * temporary folder. The quote's BrandsAllowed stays null while the UsersToBrands table holds no
 * row for the user. After one row links the user to brand 4, BrandsAllowed becomes exactly {4}.
 * The finally block releases pooled connections and deletes the folder.
 */
using System;
using System.Data.Common;
using System.IO;
using TormeVex.Brands;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.HelperClasses;
using ZALDETIA.LocalDataAccess;
using ZALDETIA.User;

namespace ZALDETIA.UpdatePK.Tests
{
    public class BrandFilteringTests
    {
        [Fact]
        public void AQuoteCopiedOrServicedByAUserOfEveryBrand_LeavesTheConfiguratorAllBrands_ElseTheUsersOnes()
        {
            // The path ends in a separator because the folder and the database file name are
            // joined by plain concatenation below.
            string folder = Path.Combine(Path.GetTempPath(), "updatepk" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            try
            {
                clsDataAccess localData = new clsDataAccess(BrandDatabaseType.SqlLite, folder + "BrabeRen.db3", folder, Guid.Empty, new LocalDataAccessConfiguration(), new CacheOptions());
                clsApplicationObject appObject = new clsApplicationObject { User = new clsUser { UserID = Guid.NewGuid() }, LocalDataAccess = localData };
                using (DbConnection connection = localData.GetDBConnection())
                using (DbCommand command = connection.CreateCommand())
                {
                    // IF NOT EXISTS lets this run whether or not the local data access has already
                    // created the table.
                    command.CommandText = "CREATE TABLE IF NOT EXISTS UsersToBrands (UserID TEXT, BrandID INT)";
                    command.ExecuteNonQuery();
                }
                clsQuotation quote = new clsQuotation();

                QuoteServiceOrderHelper.ApplyBrandFiltering(appObject, quote);
                // The configurator (WeltaRia.Client) loads every brand for a null list and only the line's own for an empty one.
                Assert.Null(quote.BrandsAllowed);

                using (DbConnection connection = localData.GetDBConnection())
                using (DbCommand command = connection.CreateCommand())
                {
                    command.CommandText = "INSERT INTO UsersToBrands VALUES (@UserID, 4)";
                    // The Guid goes in through DBFactory for the SQLite provider rather than as
                    // hand-written text.
                    DBFactory.AddParameterGuid(command, "@UserID", appObject.User.UserID, TormeVex.DataProviderType.SQLite);
                    command.ExecuteNonQuery();
                }
                // The same quote is filtered again, so the earlier null is replaced by the user's
                // brands.
                QuoteServiceOrderHelper.ApplyBrandFiltering(appObject, quote);
                Assert.Equal(new[] { 4 }, quote.BrandsAllowed);
            }
            finally
            {
                // Pooled connections can keep the database file open, and clearing them lets the
                // folder be deleted.
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
            }
        }
    }
}
