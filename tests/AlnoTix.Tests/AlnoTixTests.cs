/*
 * Checks that AlnoTix's QueryLocalData reads a Braberen.sdf SQLite database from the folder
 * current when AlnoTix was made, and that on failure it returns a table with a single ERROR column
 * holding the message. Each test gets its own empty temp folder, which the constructor creates and
 * Dispose deletes.
 */
using System;
using System.Data.SQLite;
using System.IO;
using Xunit;

namespace AlnoTix.Tests
{
    public class AlnoTixTests : IDisposable
    {
        /// <summary>
        /// The Guid in "N" format adds 32 hex digits without hyphens, so tests running side by side
        /// never share a folder.
        /// </summary>
        private readonly string folder = Path.Combine(Path.GetTempPath(), "AlnoTixTests" + Guid.NewGuid().ToString("N"));

        public AlnoTixTests()
        {
            Directory.CreateDirectory(folder);
        }

        public void Dispose()
        {
            // Recursive, so any database file a test left in the folder goes with it.
            Directory.Delete(folder, true);
        }

        // AlnoTix takes its database path from the current folder when it is made.
        private AlnoTix MadeInFolder()
        {
            string oldFolder = Environment.CurrentDirectory;
            // The folder is switched only while the constructor runs; the finally puts the old one
            // back even if the constructor throws.
            Environment.CurrentDirectory = folder;
            try { return new AlnoTix(); }
            finally { Environment.CurrentDirectory = oldFolder; }
        }

        [Fact]
        public void QueryLocalData_ReadsTheBraberenDatabaseInTheCurrentFolder()
        {
            using (var c = new SQLiteConnection("Data Source=" + Path.Combine(folder, "Braberen.sdf")))
            {
                c.Open();
                // Two rows go in so that the filter on Id 2 must pick out one of them: "South".
                using (var cmd = new SQLiteCommand("CREATE TABLE Dealer (Id INTEGER, Name TEXT); INSERT INTO Dealer VALUES (1, 'North'), (2, 'South');", c))
                    cmd.ExecuteNonQuery();
            }

            var dt = MadeInFolder().QueryLocalData("SELECT Name FROM Dealer WHERE Id = 2");

            // The column name is the one the SELECT named.
            Assert.Equal("Name", dt.Columns[0].ColumnName);
            Assert.Single(dt.Rows);
            Assert.Equal("South", dt.Rows[0]["Name"]);
        }

        [Fact]
        public void QueryLocalData_OnFailure_ReturnsOnlyAnErrorColumnWithTheMessage()
        {
            // No braberen.sdf in the current folder: the open fails.
            var dt = MadeInFolder().QueryLocalData("SELECT 1");

            Assert.Single(dt.Columns);
            Assert.Equal("ERROR", dt.Columns[0].ColumnName);
            Assert.Single(dt.Rows);
            Assert.False(string.IsNullOrEmpty((string)dt.Rows[0]["ERROR"]));
        }
    }
}
