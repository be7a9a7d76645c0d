/*
 * Builds a throwaway SQLite file with the four product-group tables, seeds two groups that both
 * link the same question 42, and reads them back through
 * clsProductGroupsHelper.GetAllProductGroups. The test then checks the returned Hashtable, the
 * name dictionary and the link-type flags, and runs the same data through GetObjectFilterType and
 * AmIVisible. Execute binds the same three parameters to each seeding statement, so any statement
 * can name them.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO;
using TormeVex.ProductGroups;
using Xunit;

namespace TormeVex.Tests
{
    public class ProductGroupDatabaseTests
    {
        private static readonly Guid Client = new Guid("bbbbbbbb-0000-0000-0000-000000000001");

        [Fact]
        public void GetAllProductGroups_ReadsGroupsClientsAndLinksFromALocalDatabase()
        {
            // A new Guid in the name gives each run its own database file.
            string path = Path.Combine(Path.GetTempPath(), "TormeVexPG" + Guid.NewGuid().ToString("N") + ".db");
            try
            {
                using (var conn = new SQLiteConnection("Data Source=" + path + ";"))
                {
                    conn.Open();
                    Execute(conn,
                        "CREATE TABLE ProductGroups (ID INTEGER, Name TEXT, IsInclude INTEGER, Type INTEGER, StartQuoteDate DATETIME, StopQuoteDate DATETIME, StartOrderDate DATETIME, StopOrderDate DATETIME, StartShipDate DATETIME, StopShipDate DATETIME)",
                        "CREATE TABLE ProductGroupsToBusinessSegments (ProductGroupID INTEGER, BusinessSegment TEXT)",
                        "CREATE TABLE ProductGroupsToClients (ProductGroupID INTEGER, ClientID TEXT)",
                        "CREATE TABLE ProductGroupLinks (ProductGroupID INTEGER, ObjectIDGuid TEXT, ObjectIDInt INTEGER, LinkType INTEGER, ObjectID2Guid TEXT, ObjectID2Int INTEGER, ObjectID3Guid TEXT, ObjectID3Int INTEGER, ObjectID4Guid TEXT, ObjectID4Int INTEGER, ObjectID5Guid TEXT, ObjectID5Int INTEGER)",
                        "INSERT INTO ProductGroups VALUES (1, 'Summer', 1, 0, '2024-01-01 00:00:00', '2024-06-01 00:00:00', NULL, NULL, NULL, NULL)",
                        "INSERT INTO ProductGroups VALUES (2, 'Others', 0, 0, NULL, NULL, NULL, NULL, NULL, NULL)",
                        "INSERT INTO ProductGroupsToBusinessSegments VALUES (1, 'RES')",
                        "INSERT INTO ProductGroupsToClients VALUES (1, @Client)",
                        "INSERT INTO ProductGroupsToClients VALUES (2, @Other)",
                        "INSERT INTO ProductGroupLinks (ProductGroupID, ObjectIDInt, LinkType) VALUES (1, 42, @Question)",
                        "INSERT INTO ProductGroupLinks (ProductGroupID, ObjectIDInt, LinkType) VALUES (2, 42, @Question)");

                    // The compare date, 1 July 2024, lies after Summer's stop quote date of 1
                    // June.
                    var helper = new clsProductGroupsHelper(new DateTime(2024, 7, 1));
                    IDictionary<string, clsProductGroup> byName;
                    LinkedObjectsForProductGroupsFlags used;
                    // Returns a Hashtable from ProductGroupKey to lists of groups, and fills
                    // byName and the flags of the link types seen.
                    Hashtable hash = helper.GetAllProductGroups(conn, Client, true, out byName, out used, false, null);

                    var key = new ProductGroupKey();
                    key.SetData(LinkedObjectsForProductGroups.Question, 42, null, null, null, null, false);
                    // A new key instance finds the entry only because keys holding the same data
                    // hash and compare alike.
                    var groups = (List<clsProductGroup>)hash[key];
                    // Both groups link question 42, so one key gathers them, in ID order 1 then 2.
                    Assert.Equal(new[] { 1, 2 }, groups.ConvertAll(g => g.ID));
                    Assert.Equal(new[] { Client }, byName["Summer"].ClientList);
                    // Others' only client row names another client, so no Guid survives into its
                    // list.
                    Assert.Empty(byName["Others"].ClientList);
                    Assert.Equal(new[] { "RES" }, byName["Summer"].BusinessSegmentsThisAppliesTo);
                    // The DATETIME text is read back as a DateTime.
                    Assert.Equal(new DateTime(2024, 6, 1), byName["Summer"].StopQuoteDate);
                    Assert.True(LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.Question, used));

                    // Summer names the client but closed on 1 June; Others excludes other clients only, so it is open.
                    Assert.Equal(FilteringTypes.NotFiltered, helper.GetObjectFilterType(hash, key, Client, "RES", null));
                    // Alone, Summer is hidden, because the compare date is past its stop quote
                    // date.
                    Assert.False(clsProductGroupsHelper.AmIVisible(true, new List<clsProductGroup> { byName["Summer"] }, helper.CompareDate, Client, "RES"));
                }
            }
            finally
            {
                // Releases pooled connections so none keeps the file open when it is deleted.
                SQLiteConnection.ClearAllPools();
                File.Delete(path);
            }
        }

        private static void Execute(SQLiteConnection conn, params string[] statements)
        {
            foreach (string sql in statements)
            {
                using (var command = new SQLiteCommand(sql, conn))
                {
                    command.Parameters.AddWithValue("@Client", Client.ToString());
                    // A fresh Guid goes to each statement, and only the row for group 2 uses it.
                    command.Parameters.AddWithValue("@Other", Guid.NewGuid().ToString());
                    command.Parameters.AddWithValue("@Question", (int)LinkedObjectsForProductGroups.Question);
                    command.ExecuteNonQuery();
                }
            }
        }
    }
}
