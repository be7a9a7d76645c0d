/*
 * Gives each test its own temp folder and SQLite file, creates the tables the tests insert into,
 * and opens clsDataAccess over that file. Execute runs one statement on a fresh connection with
 * positional ? parameters. Dispose clears the connection pools and removes the folder.
 */
using System;
using System.Data.SQLite;
using System.IO;
using TormeVex.Brands;
using ZALDETIA.ApplicationConfiguration;

namespace ZALDETIA.LocalDataAccess.Tests
{
    /// <summary>A local SQLite database and save folder made for one test.</summary>
    public sealed class LocalDatabase : IDisposable
    {
        /// <summary>
        /// Each contact text column is created twice, plain and with an E prefix; the tests put
        /// encrypted values in the E column, so ShipName gives ShipName and EShipName.
        /// </summary>
        private static readonly string[] ContactText =
        {
            "ShipName", "ShipAddr1", "ShipAddr2", "ShipCity", "ShipCounty", "ShipZip", "ShipState", "ShipCountry", "ShipPhone", "ShipFax", "ShipCustomerInfo",
            "BillName", "BillAddr1", "BillAddr2", "BillCity", "BillCounty", "BillZip", "BillState", "BillCountry", "BillPhone", "BillFax", "BillCustomerInfo"
        };

        /// <summary>
        /// The trailing separator lets DatabaseFile append the file name directly.
        /// </summary>
        public readonly string Folder = Path.Combine(Path.GetTempPath(), "localdata" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
        /// <summary>
        /// The user on whose behalf every clsDataAccess from Open acts.
        /// </summary>
        public readonly Guid UserID = Guid.NewGuid();

        public LocalDatabase()
        {
            Directory.CreateDirectory(Folder);
            string contacts = "ClientID GUID, IntegrationID TEXT, ShipDiscount DOUBLE, ShipPaymentTerm TEXT, Lot TEXT, BillingAsShip INT, HavePreferences INT, Disclaimer TEXT, CustAccountID INT, ShipBrandDiscountsComp BLOB, ShipFirstName TEXT, ShipLastName TEXT, ShipEmail TEXT";
            // Appends each text column's plain and E-prefixed pair to the column list.
            foreach (string column in ContactText)
                contacts += ", " + column + " TEXT, E" + column + " TEXT";
            Execute("CREATE TABLE Contacts (" + contacts + ")");
            Execute("CREATE TABLE AppPreferences (ID GUID PRIMARY KEY, UserID GUID, Name TEXT, Data TEXT)");
            Execute("CREATE TABLE QuoteAppPreferences (ID GUID PRIMARY KEY, QuoteID GUID, Name TEXT, Data TEXT)");
            Execute("CREATE TABLE DeferredConversions (ID INT PRIMARY KEY, Name TEXT, Completed INT)");
            // The quote tables that clsDataAccess creates on its first connection, made here so that rows go in first.
            Open().GetQuoteStatus(Guid.Empty);
        }

        public string DatabaseFile
        {
            get { return Folder + "BrabeRen.db3"; }
        }

        public clsDataAccess Open()
        {
            // Each call builds a new clsDataAccess over the same file and folder, with default
            // configuration and cache options.
            return new clsDataAccess(BrandDatabaseType.SqlLite, DatabaseFile, Folder, UserID, new LocalDataAccessConfiguration(), new CacheOptions());
        }

        public object Execute(string sql, params object[] values)
        {
            // Each call opens a new connection, closed by using, so test SQL never shares a
            // connection with clsDataAccess.
            using (SQLiteConnection connection = new SQLiteConnection(DBFactory.GetConnectionString(BrandDatabaseType.SqlLite, DatabaseFile, null)))
            {
                connection.Open();
                SQLiteCommand command = new SQLiteCommand(sql, connection);
                foreach (object value in values)
                    command.Parameters.Add(new SQLiteParameter { Value = value ?? DBNull.Value, DbType = value is Guid ? System.Data.DbType.Guid : System.Data.DbType.Object });
                // ExecuteScalar returns the first column of the first row, so COUNT(*) gives a
                // long and statements without a result set give null.
                return command.ExecuteScalar();
            }
        }

        public void Dispose()
        {
            // Pooled SQLite connections can keep the database file open, which would stop
            // Directory.Delete; clearing the pools first releases them.
            SQLiteConnection.ClearAllPools();
            Directory.Delete(Folder, true);
        }
    }
}
