/*
 * Checks that, with UseProductGroupDates on, a brand's local SQLite database hides window sets and
 * product tree nodes linked only to a product group whose dates have run out. The constructor
 * builds a small database in a fresh temp folder. It has three window sets and three child tree
 * nodes: one of each is linked to an open group, one to a closed group, and one to no group. Open
 * creates a LocalDataAccess over that file, and each test reads through it and expects only the
 * open and unlinked items. Dispose releases pooled connections before deleting the folder.
 */
using System;
using System.Collections;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using TormeVex;
using TormeVex.Brands;
using TormeVex.CentralizedProductFiltering;
using TormeVex.ProductGroups;
using WeltaRia;
using WeltaRia.Data;
using Xunit;

/// <summary>With UseProductGroupDates on, the window sets and tree nodes of a brand's local database pass
/// through its product groups (GetAllProductGroups, then the helper's filter type as 140 reads it).</summary>
public class ProductGroupDatesTests : IDisposable
{
    /// <summary>
    /// Each test instance gets its own folder, named by a Guid without hyphens, so tests never
    /// share a database file.
    /// </summary>
    private readonly string m_sDir = Path.Combine(Path.GetTempPath(), "WeltaRiaDataTests", Guid.NewGuid().ToString("N"));
    private readonly string m_sDatabase;

    public ProductGroupDatesTests()
    {
        Directory.CreateDirectory(m_sDir);
        m_sDatabase = Path.Combine(m_sDir, "paradigmplus.db3");
        using (var connection = new SQLiteConnection("Data Source=" + m_sDatabase))
        {
            connection.Open();
            // The statements run in order, so each table exists before its rows go in. The
            // Inclusions SELECT makes window set 2 include 7, 8 and 9. Group 1's quote dates run
            // from 2000 to 2999 and so cover today. Group 2 stopped in 2001 and is closed. Window
            // set 9 and tree node 4 get no link at all.
            foreach (string sql in new[] {
                "CREATE TABLE DBSchema (SchemaVersion int)",
                "INSERT INTO DBSchema VALUES (4)",
                "CREATE TABLE WindowSets (WindowSetID int, DispName text, fldOrder int, TreeID int, Icon blob)",
                "INSERT INTO WindowSets VALUES (7, 'Open', 1, 3, NULL)",
                "INSERT INTO WindowSets VALUES (8, 'Closed', 2, 3, NULL)",
                "INSERT INTO WindowSets VALUES (9, 'No group', 3, 3, NULL)",
                "CREATE TABLE Inclusions (WindowSetID int, WindowSetIncluded int)",
                "INSERT INTO Inclusions SELECT 2, WindowSetID FROM WindowSets",
                "CREATE TABLE ProductGroups (ID INTEGER, Name TEXT, IsInclude INTEGER, Type INTEGER, StartQuoteDate DATETIME, StopQuoteDate DATETIME, StartOrderDate DATETIME, StopOrderDate DATETIME, StartShipDate DATETIME, StopShipDate DATETIME)",
                "CREATE TABLE ProductGroupsToBusinessSegments (ProductGroupID INTEGER, BusinessSegment TEXT)",
                "CREATE TABLE ProductGroupsToClients (ProductGroupID INTEGER, ClientID TEXT)",
                "CREATE TABLE ProductGroupLinks (ProductGroupID INTEGER, ObjectIDGuid TEXT, ObjectIDInt INTEGER, LinkType INTEGER, ObjectID2Guid TEXT, ObjectID2Int INTEGER, ObjectID3Guid TEXT, ObjectID3Int INTEGER, ObjectID4Guid TEXT, ObjectID4Int INTEGER, ObjectID5Guid TEXT, ObjectID5Int INTEGER)",
                "INSERT INTO ProductGroups VALUES (1, 'Current', 0, 0, '2000-01-01 00:00:00', '2999-01-01 00:00:00', NULL, NULL, NULL, NULL)",
                "INSERT INTO ProductGroups VALUES (2, 'Retired', 0, 0, '2000-01-01 00:00:00', '2001-01-01 00:00:00', NULL, NULL, NULL, NULL)",
                "INSERT INTO ProductGroupLinks (ProductGroupID, ObjectIDInt, LinkType) VALUES (1, 7, @WindowSet)",
                "INSERT INTO ProductGroupLinks (ProductGroupID, ObjectIDInt, LinkType) VALUES (2, 8, @WindowSet)",
                "CREATE TABLE Tree (ID int, Parent int, Name text, TreeOrder int, Icon blob)",
                "INSERT INTO Tree VALUES (1, 0, 'Windows', 1, NULL)",
                "INSERT INTO Tree VALUES (2, 1, 'Current', 1, NULL)",
                "INSERT INTO Tree VALUES (3, 1, 'Retired', 2, NULL)",
                "INSERT INTO Tree VALUES (4, 1, 'No group', 3, NULL)",
                // The editor links a tree node to its product groups as TreeNode (the editor's frmTreeNode).
                "INSERT INTO ProductGroupLinks (ProductGroupID, ObjectIDInt, LinkType) VALUES (1, 2, @TreeNode)",
                "INSERT INTO ProductGroupLinks (ProductGroupID, ObjectIDInt, LinkType) VALUES (2, 3, @TreeNode)" })
            {
                // Both parameters are bound on every statement, so the link rows store the enum's
                // integer values rather than numbers written into the SQL.
                using (var command = new SQLiteCommand(sql, connection))
                {
                    command.Parameters.AddWithValue("@WindowSet", (int)LinkedObjectsForProductGroups.WindowSet);
                    command.Parameters.AddWithValue("@TreeNode", (int)LinkedObjectsForProductGroups.TreeNode);
                    command.ExecuteNonQuery();
                }
            }
        }
    }

    public void Dispose()
    {
        // Pooled connections can keep the database file open; clearing them first lets the folder
        // be deleted, and an IOException during cleanup is ignored so it cannot fail a test.
        SQLiteConnection.ClearAllPools();
        try { Directory.Delete(m_sDir, true); } catch (IOException) { }
    }

    private LocalDataAccess Open()
    {
        // Turning UseProductGroupDates on is what makes the reads below filter by the groups'
        // dates.
        var config = new ParadigmPlusAppConfig(string.Empty, m_sDir) { UseProductGroupDates = true };
        var data = new LocalDataAccess();
        data.WorkingPath = m_sDir;
        // Apart from the database path, the config and a client with a fresh Guid, the arguments
        // are empty, null, zero-like or today's date.
        data.Initialize(m_sDatabase, null, null, string.Empty, null, null, new ClientInfo { ClientID = Guid.NewGuid() }, new ParadigmPerformanceList(),
            PKDataMethods.PKDLLDataMethod, config, 5, new Hashtable(), DateTime.Today, DateTime.Today, false,
            null, new BrandList(), 1, ManufacturerMeasurementTypes.Imperial, ManufacturerMeasurementTypes.Imperial, string.Empty, null, null,
            null, null, null, null, DateTime.Today, null, string.Empty, new CentralizedProductFilterRuleSet(), WebConfiguratorContext.Unknown);
        data.PKPath = m_sDir;
        return data;
    }

    [Fact]
    public void GetWindowSetImagesKeepsTheWindowSetsOfOpenGroupsAndDropsThoseOfClosedOnes()
    {
        using (LocalDataAccess data = Open())
        {
            // Tree 3 through window set 2: 7 is linked to the open group and kept, 8 to the closed
            // group and dropped, and 9 has no group and is kept, in that order.
            Assert.Equal(new[] { 7, 9 }, data.GetWindowSetImages(3, 2).Select(ws => ws.WindowSetID).ToArray());
        }
    }

    [Fact]
    public void BuildProductTreeListDropsTheNodesOfClosedGroups()
    {
        using (LocalDataAccess data = Open())
        {
            // The only root is node 1 (parent 0). Of its children, 2 (open group) and 4 (no group)
            // remain, and 3 (closed group) is gone.
            TreeNode root = Assert.Single(data.BuildProductTreeList(false, 0, false, null).Cast<TreeNode>());
            Assert.Equal(new[] { 2, 4 }, ((NormalTreeNode)root).Children.Cast<TreeNode>().Select(node => node.ID).ToArray());
        }
    }
}
