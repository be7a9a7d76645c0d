/*
 * Checks that LocalDataAccess.Initialize, given a database path with no file, throws
 * FileNotFoundException reading "Database <path> is missing".
 */
using System;
using System.IO;
using Xunit;

namespace ZALDETIA.NonConfiguredParts.Data.Tests
{
    public class LocalDataAccessTests
    {
        [Fact]
        public void Initialize_WithAMissingDatabaseFile_ThrowsBeforeConnecting()
        {
            // A new GUID name in the temp folder, so no file has it.
            var missing = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".mdb");
            using (var data = new LocalDataAccess())
            {
                var ex = Assert.Throws<FileNotFoundException>(() => data.Initialize(missing, null, null, DateTime.Today));
                Assert.Equal("Database " + missing + " is missing", ex.Message);
            }
        }
    }
}
