using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.IO;
using TormeVex;
using WeltaRia.WebCommon;
using ZALDETIA.AutoloaderLib;
using AutoloaderDBFactory = ZALDETIA.AutoloaderLib.DBFactory;
using DataProviderType = ZALDETIA.AutoloaderLib.DataProviderType;

namespace ZALDETIA.LocalDataAccess
{
    /// <summary>
    /// Reads and writes of a local database file named by its path, opened by the provider its
    /// extension gives (ZALDETIA.AutoloaderLib.DBFactory: .sdf SQL Server Compact, .db3 SQLite,
    /// else Access) with the password of the key file beside it.
    /// </summary>
    public static partial class clsDataAccessStatic
    {
        /// <summary>
        /// The schema sets that DBSchemaUpdater.xml lists, each with the database's own version of
        /// it (-1: none); null when the XML file isn't there.
        /// </summary>
        public static VersionsSetList GetBraberenDatabaseSchemaUpdateInformation(string databasePath, string dbSchemaUpdaterXmlFilePath)
        {
            if (!File.Exists(dbSchemaUpdaterXmlFilePath))
                return null;
            bool read;
            return ZALDETIA.AutoloaderLib.AutoloaderLib.GetBraberenDatabaseSchemaUpdateInformation(out read, databasePath, dbSchemaUpdaterXmlFilePath, null);
        }

        /// <summary>Records a set's schema as applied: the DatabaseVersion row holds the next version, one above the highest.</summary>
        public static void AddBraberenDatabaseVersionEntry(string databasePath, VersionsSet version)
        {
            DataProviderType providerType;
            using (DbConnection connection = AutoloaderDBFactory.OpenConnection(databasePath, out providerType))
            {
                DbCommand command = AutoloaderDBFactory.GetCommand(providerType, "INSERT INTO DatabaseVersion (CurrentVersion, SetNumber) VALUES (@CurrentVersion, @SetNumber)", connection);
                command.Parameters.Add(AutoloaderDBFactory.GetParameter(providerType, "@CurrentVersion", version.HighestCurrentVersion + 1));
                command.Parameters.Add(AutoloaderDBFactory.GetParameter(providerType, "@SetNumber", version.SetNumber));
                command.ExecuteNonQuery();
            }
        }

        /// <summary>Whether the Versions table holds the PK version for a configurator of the given type.</summary>
        public static bool MDBHasVersionRecord(string databasePath, ConfiguratorTypes configuratorType, int pkVersion)
        {
            DataProviderType providerType;
            using (DbConnection connection = AutoloaderDBFactory.OpenConnection(databasePath, out providerType))
            {
                DbCommand command = AutoloaderDBFactory.GetCommand(providerType, "SELECT COUNT(*) FROM Versions INNER JOIN Configurators ON Configurators.ConfiguratorID = Versions.ConfiguratorID WHERE Versions.PKVersion = @PKVersion AND Configurators.ConfiguratorType = @ConfiguratorType", connection);
                command.Parameters.Add(AutoloaderDBFactory.GetParameter(providerType, "@PKVersion", pkVersion));
                command.Parameters.Add(AutoloaderDBFactory.GetParameter(providerType, "@ConfiguratorType", (int)configuratorType));
                return Convert.ToInt32(command.ExecuteScalar()) > 0;
            }
        }

        /// <summary>The active vendors (VendorStatus 1) of the PKVendors table; with onlyUsingClientDB, only those with a client database.</summary>
        public static PKVendorList GetActivePKVendors(string databasePath, bool onlyUsingClientDB)
        {
            PKVendorList vendors = new PKVendorList();
            DataProviderType providerType;
            using (DbConnection connection = OpenConnection(databasePath, cPKVendorsTable, out providerType))
            using (DbDataReader reader = AutoloaderDBFactory.GetCommand(providerType, "SELECT ID, BackendName, VendorStatus, DatabaseName FROM PKVendors WHERE VendorStatus = 1", connection).ExecuteReader())
            {
                while (reader.Read())
                {
                    PKVendor vendor = new PKVendor { ID = Convert.ToInt32(reader[0]), BackendName = reader[1].ToString(), VendorStatus = Convert.ToByte(reader[2]) };
                    if (!reader.IsDBNull(3))
                        vendor.RemoteDatabaseName = reader[3].ToString();
                    if (!onlyUsingClientDB || vendor.UsesClientDatabase)
                        vendors.Add(vendor);
                }
            }
            return vendors;
        }

        /// <summary>The server's PK vendors and SQLite database list, which the local database keeps; their reads create them when missing, as the local store's tables (clsDataAccess).</summary>
        private const string cPKVendorsTable = "CREATE TABLE IF NOT EXISTS PKVendors (ID INT, BackendName TEXT, VendorStatus INT, DatabaseName TEXT)";
        private const string cSQLToAccessDatabaseInfoTable = "CREATE TABLE IF NOT EXISTS SQLToAccessDatabaseInfo (DBPath TEXT)";

        private static DbConnection OpenConnection(string databasePath, string createTable, out DataProviderType providerType)
        {
            DbConnection connection = AutoloaderDBFactory.OpenConnection(databasePath, out providerType);
            using (DbCommand create = AutoloaderDBFactory.GetCommand(providerType, createTable, connection))
                create.ExecuteNonQuery();
            return connection;
        }

        /// <summary>The client-relative paths (DBPath) of the SQLite databases that SQLToAccessDatabaseInfo lists.</summary>
        public static List<string> GetSqlToAccessDatabaseInfoPaths(string databasePath)
        {
            List<string> paths = new List<string>();
            DataProviderType providerType;
            using (DbConnection connection = OpenConnection(databasePath, cSQLToAccessDatabaseInfoTable, out providerType))
            using (DbDataReader reader = AutoloaderDBFactory.GetCommand(providerType, "SELECT DBPath FROM SQLToAccessDatabaseInfo", connection).ExecuteReader())
            {
                while (reader.Read())
                    paths.Add(reader[0].ToString());
            }
            return paths;
        }

        /// <summary>
        /// Replaces the rows of a table in the destination database by those of the source
        /// database; false when either database or the table can't be read or written.
        /// </summary>
        public static bool CopyTable(string sourceDatabasePath, string destinationDatabasePath, string tableName)
        {
            try
            {
                DataTable rows = new DataTable();
                DataProviderType sourceType;
                using (DbConnection source = AutoloaderDBFactory.OpenConnection(sourceDatabasePath, out sourceType))
                using (DbDataReader reader = AutoloaderDBFactory.GetCommand(sourceType, "SELECT * FROM [" + tableName + "]", source).ExecuteReader())
                    rows.Load(reader);

                DataProviderType destinationType;
                using (DbConnection destination = AutoloaderDBFactory.OpenConnection(destinationDatabasePath, out destinationType))
                using (DbTransaction transaction = destination.BeginTransaction())
                {
                    DbCommand delete = AutoloaderDBFactory.GetCommand(destinationType, "DELETE FROM [" + tableName + "]", destination);
                    delete.Transaction = transaction;
                    delete.ExecuteNonQuery();

                    List<string> columns = new List<string>();
                    List<string> parameters = new List<string>();
                    for (int i = 0; i < rows.Columns.Count; i++)
                    {
                        columns.Add("[" + rows.Columns[i].ColumnName + "]");
                        parameters.Add("@p" + i);
                    }
                    string insertSql = "INSERT INTO [" + tableName + "] (" + string.Join(", ", columns) + ") VALUES (" + string.Join(", ", parameters) + ")";
                    foreach (DataRow row in rows.Rows)
                    {
                        DbCommand insert = AutoloaderDBFactory.GetCommand(destinationType, insertSql, destination);
                        insert.Transaction = transaction;
                        for (int i = 0; i < rows.Columns.Count; i++)
                            insert.Parameters.Add(AutoloaderDBFactory.GetParameter(destinationType, "@p" + i, row[i]));
                        insert.ExecuteNonQuery();
                    }
                    transaction.Commit();
                }
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>A configurator's GlobalChanges and Preferences columns (empty where null or no row).</summary>
        public static void GetConfiguratorPreferencesGlobalChanges(string databasePath, Guid configuratorID, out string globalChanges, out string preferences)
        {
            globalChanges = string.Empty;
            preferences = string.Empty;
            DataProviderType providerType;
            using (DbConnection connection = AutoloaderDBFactory.OpenConnection(databasePath, out providerType))
            {
                DbCommand command = AutoloaderDBFactory.GetCommand(providerType, "SELECT GlobalChanges, Preferences FROM Configurators WHERE ConfiguratorID = @ConfiguratorID", connection);
                command.Parameters.Add(AutoloaderDBFactory.GetParameter(providerType, "@ConfiguratorID", configuratorID.ToString()));
                using (DbDataReader reader = command.ExecuteReader())
                {
                    if (reader.Read())
                    {
                        globalChanges = reader.IsDBNull(0) ? string.Empty : reader[0].ToString();
                        preferences = reader.IsDBNull(1) ? string.Empty : reader[1].ToString();
                    }
                }
            }
        }
    }
}
