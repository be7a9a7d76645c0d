/*
 * Checks the parts configurator's data layer piece by piece. It covers LocalDataAccess.Initialize
 * on a database file that does not exist, and the Jet SQL and brand clauses DataAccessCommon
 * builds for part searches and the category tree. It also covers how spacer and part nodes are
 * reshaped or read, and that an on-hand quantity lookup returns false when the inventory server
 * cannot be reached. The tests work on in-memory tables and nodes; only the last one tries a
 * network connection.
 */
using System;
using System.Collections.Generic;
using System.Data;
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
            // The "missing" subfolder of the temp directory is never created, so the file cannot
            // exist.
            string path = Path.Combine(Path.GetTempPath(), "missing", "ParadigmPlusParts.mdb");

            // The call fails on the path alone, with most other arguments null or empty, and the
            // FileNotFoundException's message carries the full path.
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

            // The brand list "3,4" goes verbatim into an IN clause. The clause also keeps out
            // parts whose status is set, parts already obsolete, and parts not available to
            // parts-only dealers. Jet's dialect shows in the Now() call and the true and false
            // literals.
            string where = DataAccessCommon.GetBasePartSearchWhereClause(true, 0, false, string.Empty, "3,4", local).ToString();

            Assert.Contains("Parts.PartStatus = false", where);
            Assert.Contains("(Parts.ObsoleteDate > Now() OR Parts.ObsoleteDate IS NULL)", where);
            Assert.Contains("Parts.AvailableForPartsOnlyDealer = true", where);
            Assert.Contains("Parts.BrandID IN (3,4)", where);
        }

        [Fact]
        public void ALocalPartsDatabaseTakesAClientIDAsText()
        {
            // As LocalDataAccess binds its client IDs (PartsToClients), the client groups' query does.
            Guid client = Guid.NewGuid();
            // The SqlCommand only serves as a parameter container; no connection is opened.
            using (var command = new System.Data.SqlClient.SqlCommand())
            {
                DataAccessCommon.AddParameterGuid(command, "@ClientID", client, DataProviderType.Jet);
                // For Jet, the GUID is bound as fixed-length text in its default string form.
                Assert.Equal(DbType.StringFixedLength, command.Parameters[0].DbType);
                Assert.Equal(client.ToString(), command.Parameters[0].Value);
            }
        }

        [Fact]
        public void AllowedBrandsAreTheSecurityBrandsTheCustomListAlsoAllows()
        {
            const string security = "<User><Configurators><Configurator Name=\"ParadigmPlusParts\"><Brands><Brand>3</Brand><Brand>4</Brand><Brand>5</Brand></Brands></Configurator></Configurators></User>";
            string forSearch;

            // The result is the security brands (3, 4, 5) that the custom list (9, 5, 4) also
            // contains, in the custom list's order. 3 is not in the custom list and 9 is not in
            // the security XML, which leaves 5,4. The tree form wraps the list in a subquery on
            // Brands.TreeID; the search form is the bare list.
            string forTree = DataAccessCommon.BrandRestriction(security, false, false, null, out forSearch, () => new List<int> { 9, 5, 4 });
            Assert.Equal(" AND ID IN (SELECT B.TreeID FROM Brands B WHERE B.ID IN (5,4))", forTree);
            Assert.Equal("5,4", forSearch);

            // A PK brand whose file maps to no part brand allows none.
            Assert.Equal(" AND ID=-1", DataAccessCommon.BrandRestriction(null, false, true, new List<int>(), out forSearch, null));
            // The search form carries the same -1 as the tree form.
            Assert.Equal("-1", forSearch);
        }

        [Fact]
        public void SpacerNodesAreDroppedAndTheirChildrenMovedToTheirParent()
        {
            List<PartTreeNode> nodes = new List<PartTreeNode>
            {
                new PartTreeNode(PartTreeNodeType.Category, 0) { ID = 5, Label = "Oak", ParentID = 1 },
                new PartTreeNode { ID = 8, Label = "All Products", ParentID = 5 },
                new PartTreeNode { ID = 20, Label = "Frames", ParentID = 8 },
            };

            // The list is changed in place. Node 8 is removed, and its child, node 20, is
            // re-parented to node 8's parent, 5.
            DataAccessCommon.FlattenSpacerNodes(nodes);

            Assert.Equal(new[] { 5, 20 }, nodes.ConvertAll(n => n.ID));
            Assert.Equal(5, nodes[1].ParentID);
            // The dropped node's ID is kept on its parent, so ParentRestrictionForTree asks for
            // children of both 5 and 8. It therefore still finds rows stored under the dropped
            // node.
            Assert.Equal(new List<int> { 8 }, nodes[0].HiddenSiblings);
            Assert.Equal(" ParentID in (5,8)", DataAccessCommon.ParentRestrictionForTree(nodes[0]));
        }

        [Fact]
        public void APartNodeIsLabelledByItsDescriptionAndMarkedObsoleteFromItsDate()
        {
            DataTable parts = new DataTable();
            parts.Columns.Add("ID", typeof(int));
            parts.Columns.Add("PartNumber", typeof(string));
            parts.Columns.Add("PartExtendedDescription", typeof(string));
            parts.Columns.Add("ObsoleteDate", typeof(DateTime));
            parts.Columns.Add("Stock", typeof(bool));
            parts.Rows.Add(1, "H-1", "Hinge", DateTime.Today, true);
            // The second row has DBNull for both its description and its stock flag.
            parts.Rows.Add(2, "L-2", DBNull.Value, DateTime.Today.AddDays(1), DBNull.Value);

            // Each row becomes one node, and the second argument is stamped on every node as its
            // AdditionalDatabaseID.
            List<PartTreeNode> nodes = DataAccessCommon.ReadPartNodes(parts.CreateDataReader(), 3);

            // An obsolete date of today already counts as obsolete and prefixes the label;
            // tomorrow's date does not. Without a description, the label falls back to the part
            // number and the tooltip drops its " - description" part. A DBNull stock flag reads as
            // false.
            Assert.Equal(new[] { "(Obsolete)Hinge", "L-2" }, nodes.ConvertAll(n => n.Label));
            Assert.Equal(new[] { "Part number H-1 - Hinge", "Part number L-2" }, nodes.ConvertAll(n => n.ToolTip));
            Assert.Equal(new[] { true, false }, nodes.ConvertAll(n => n.StockItem));
            Assert.All(nodes, n => Assert.Equal(3, n.AdditionalDatabaseID));
        }

        [Fact]
        public void OnHandQuantityIsFalseWhenTheInventoryDatabaseCannotBeReached()
        {
            // OnHandQuantity starts at 7 so the test can see that a failed lookup leaves it
            // untouched.
            Part part = new Part(0) { PartNumber = "P-1", OnHandQuantity = 7 };

            // Two cases both make the lookup return false: an empty connection string, and a
            // server on port 1 with a two-second connect timeout.
            Assert.False(new ApplicationRemoteDataAccess(string.Empty).GetOnHandQuantity(part));
            Assert.False(new ApplicationRemoteDataAccess("Server=127.0.0.1,1;Database=Inventory;User ID=u;Password=p;Connect Timeout=2").GetOnHandQuantity(part));
            Assert.Equal(7, part.OnHandQuantity);
        }
    }
}
