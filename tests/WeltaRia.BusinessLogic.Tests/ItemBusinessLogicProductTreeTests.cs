/*
 * Builds a small SQLite database per brand in a fresh temp folder, wraps each in an initialized
 * LocalDataAccess, and checks that ItemBusinessLogic.GetProductTree over a MultiBrandDataAccess
 * joins the brands' trees or returns a single brand's. Brand writes a schema version table and a
 * Tree table holding one root category named by the argument, then initializes data access on that
 * file. Every data access opened is kept in _opened so that Dispose can close them all. Dispose
 * then clears SQLite's connection pools before deleting the folder, since pooled connections can
 * keep the database files open.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using TormeVex;
using TormeVex.Brands;
using TormeVex.CentralizedProductFiltering;
using WeltaRia.Data;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    /// <summary>The product tree and product selection of the session's item business logic, over brands' local databases.</summary>
    public class ItemBusinessLogicProductTreeTests : IDisposable
    {
        /// <summary>
        /// A folder named by a new Guid for each instance keeps one run's brand databases apart
        /// from another's.
        /// </summary>
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "WeltaRiaBusinessLogicTests", Guid.NewGuid().ToString("N"));
        private readonly List<LocalDataAccess> _opened = new List<LocalDataAccess>();

        public void Dispose()
        {
            _opened.ForEach(d => d.Dispose());
            SQLiteConnection.ClearAllPools();
            // An IOException on delete is ignored, which leaves the folder behind in temp.
            try { Directory.Delete(_dir, true); } catch (IOException) { }
        }

        /// <summary>A brand's database holding a product tree of one category of that name.</summary>
        private LocalDataAccess Brand(int brandID, string category)
        {
            // Each brand gets its own subfolder named by its ID, holding a database file called
            // paradigmplus.db3.
            var folder = Path.Combine(_dir, brandID.ToString());
            Directory.CreateDirectory(folder);
            var database = Path.Combine(folder, "paradigmplus.db3");
            using (var connection = new SQLiteConnection("Data Source=" + database))
            {
                connection.Open();
                // The statements run in order on one connection; every command is given both
                // parameters, though only the Tree insert uses them.
                foreach (var sql in new[]
                {
                    "CREATE TABLE DBSchema (SchemaVersion int)",
                    "INSERT INTO DBSchema VALUES (4)",
                    "CREATE TABLE Tree (ID int, Parent int, Name text, TreeOrder int, Icon blob)",
                    "INSERT INTO Tree VALUES (@ID, 0, @Name, 1, NULL)",
                })
                {
                    using (var command = new SQLiteCommand(sql, connection))
                    {
                        // The node ID is ten times the brand ID, so 10 for brand 1 and 20 for
                        // brand 2, keeping the two trees' nodes apart; its parent is 0 and its
                        // order 1.
                        command.Parameters.AddWithValue("@ID", brandID * 10);
                        command.Parameters.AddWithValue("@Name", category);
                        command.ExecuteNonQuery();
                    }
                }
            }

            var data = new LocalDataAccess { WorkingPath = folder };
            // The brand's own folder serves as both the working path and the config's path, and
            // the brand ID is among the arguments.
            data.Initialize(database, null, null, string.Empty, null, null, null, new ParadigmPerformanceList(),
                PKDataMethods.PKDLLDataMethod, new ParadigmPlusAppConfig(string.Empty, folder), 5, new Hashtable(), DateTime.Today, DateTime.Today, false,
                null, new BrandList(), brandID, ManufacturerMeasurementTypes.Imperial, ManufacturerMeasurementTypes.Imperial, string.Empty, null, null,
                null, null, null, null, DateTime.Today, null, string.Empty, new CentralizedProductFilterRuleSet(), WebConfiguratorContext.Unknown);
            _opened.Add(data);
            return data;
        }

        /// <summary>The session's product tree holds every brand's tree, or one brand's when it is named.</summary>
        [Fact]
        public void ProductTreeJoinsTheBrandsTrees()
        {
            var brands = new MultiBrandDataAccess(new Dictionary<int, IAppDataAccess> { { 1, Brand(1, "Windows") }, { 2, Brand(2, "Doors") } });
            var logic = new ItemBusinessLogic(brands, null, null);

            // With 0 as the last argument both brands' roots come back, Windows before Doors; with
            // 2 only brand 2's Doors is returned.
            Assert.Equal(new[] { "Windows", "Doors" }, logic.GetProductTree(null, false, false, true, null, false, false, 0).Select(n => n.DisplayName));
            Assert.Equal(new[] { "Doors" }, logic.GetProductTree(null, false, false, true, null, false, false, 2).Select(n => n.DisplayName));
        }
    }
}
