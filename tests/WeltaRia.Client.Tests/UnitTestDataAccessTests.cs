/*
 * Writes a throwaway SQLite database with a schema version, a tree and window sets, opens it with
 * UnitTestLocalDataAccess and checks the version and two window set listings. A second test checks
 * the errors for a missing file, a file of unknown type and a template request.
 */
using System;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using WeltaRia;
using Xunit;

namespace WeltaRia.Client.Tests
{
    public class UnitTestDataAccessTests
    {
        [Fact]
        public void UnitTestRunnerListsTheBrandDatabasesWindowSetsInTreeOrder()
        {
            string folder = Path.Combine(Path.GetTempPath(), "unittestdata" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            string database = Path.Combine(folder, "ParadigmPlus.db3");
            try
            {
                using (SQLiteConnection connection = new SQLiteConnection("Data Source=" + database))
                {
                    connection.Open();
                    using (SQLiteCommand command = connection.CreateCommand())
                    {
                        // Tree 7 (order 1) comes before tree 5 (order 2), and tree 9 is a child of
                        // 7. The expected order is 11, 14, 12, 10, 13: Awning in 9 first, then 7's
                        // sets by fldOrder (Slider 1, Double Hung 2), then Casement in 5, and
                        // Orphan on tree 0 last.
                        command.CommandText = "CREATE TABLE DBSchema (SchemaVersion int); INSERT INTO DBSchema VALUES (46);" +
                            "CREATE TABLE Tree (ID int, Parent int, TreeOrder int); INSERT INTO Tree VALUES (5, 0, 2), (7, 0, 1), (9, 7, 1);" +
                            "CREATE TABLE WindowSets (WindowSetID int, Name text, TreeID int, fldOrder int);" +
                            "INSERT INTO WindowSets VALUES (10, 'Casement', 5, 1), (11, 'Awning', 9, 1), (12, 'Double Hung', 7, 2), (13, 'Orphan', 0, 1), (14, 'Slider', 7, 1);";
                        command.ExecuteNonQuery();
                    }
                }

                UnitTestLocalDataAccess dataAccess = new UnitTestLocalDataAccess();
                dataAccess.Initialize(database);
                try
                {
                    Assert.Equal(46, (int)dataAccess.DBSchemaVersion);
                    Assert.Equal(new[] { "11", "14", "12", "10", "13" }, dataAccess.GetWindowsetsInTreeOrder().Select(ws => ws.Value));
                    // With true, the list follows insertion order and leaves out Orphan, the only
                    // set on tree 0.
                    Assert.Equal(new[] { "Casement", "Awning", "Double Hung", "Slider" }, dataAccess.GetAllWSID(true).Select(ws => ws.Name));
                }
                finally
                {
                    dataAccess.Dispose();
                }
            }
            finally
            {
                // Pooled connections can keep the file open, so they are cleared before the folder
                // is deleted.
                SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void LocalDataAccessRefusesAMissingOrUnknownDatabaseAndTemplates()
        {
            UnitTestLocalDataAccess dataAccess = new UnitTestLocalDataAccess();
            // A path that does not exist fails with FileNotFoundException.
            Assert.Throws<FileNotFoundException>(() => dataAccess.Initialize(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".db3")));

            // GetTempFileName creates an empty file that exists but is no database the type check
            // recognises.
            string file = Path.GetTempFileName();
            try
            {
                Exception unknown = Assert.ThrowsAny<Exception>(() => dataAccess.Initialize(file));
                Assert.StartsWith("Unable to determine local database type", unknown.Message);
            }
            finally
            {
                File.Delete(file);
            }

            // The same instance, never initialized, still refuses templates in local mode.
            NotImplementedException templates = Assert.Throws<NotImplementedException>(() => dataAccess.GetUnitTestTemplate(1));
            Assert.Contains("not supported in local mode", templates.Message);
        }
    }
}
