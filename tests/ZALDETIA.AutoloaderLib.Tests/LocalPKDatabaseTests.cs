using System;
using System.Data.SQLite;
using System.IO;
using Xunit;

namespace ZALDETIA.AutoloaderLib.Tests
{
    public class LocalPKDatabaseTests : IDisposable
    {
        private readonly string m_sRoot = Path.Combine(Path.GetTempPath(), "localpkdb_" + Guid.NewGuid().ToString("N"));

        public LocalPKDatabaseTests()
        {
            Directory.CreateDirectory(m_sRoot);
        }

        public void Dispose()
        {
            Directory.Delete(m_sRoot, true);
        }

        /// <summary>
        /// A new PK whose source version is unknown (0) takes its local PK database from the newest
        /// lower PK version the local database records for the configurator (AutoloaderLib's "select top (1)",
        /// SQL Server Compact's row limit, which the local database's stand-in runs).
        /// </summary>
        [Fact]
        public void ANewPKWithAnUnknownSourceCopiesTheDatabaseOfTheNewestLowerPKVersion()
        {
            Guid configuratorID = Guid.NewGuid();
            using (SQLiteConnection connection = new SQLiteConnection("Data Source=" + Path.Combine(m_sRoot, "Braberen.sdf")))
            {
                connection.Open();
                SQLiteCommand command = new SQLiteCommand("CREATE TABLE Versions (ConfiguratorID uniqueidentifier, PKVersion int);"
                    + "INSERT INTO Versions VALUES (@ID, 98); INSERT INTO Versions VALUES (@ID, 99);"
                    + "INSERT INTO Versions VALUES (@ID, 101)", connection);
                command.Parameters.AddWithValue("@ID", configuratorID.ToString());
                command.ExecuteNonQuery();
            }
            foreach (int pk in new[] { 98, 99 })
            {
                Directory.CreateDirectory(Path.Combine(m_sRoot, "W", "pk" + pk));
                File.WriteAllText(Path.Combine(m_sRoot, "W", "pk" + pk, "ParadigmPlus.db3"), "pk" + pk);
            }
            AutoloaderLib lib = new AutoloaderLib(string.Empty, string.Empty, string.Empty, string.Empty, configuratorID, m_sRoot);

            Assert.True(lib.PerformParadigmPlusLocalDatabaseProcessing(100, "W", string.Empty, 0, 0, 100, DateTime.MinValue));
            Assert.Equal("pk99", File.ReadAllText(Path.Combine(m_sRoot, "W", "pk100", "ParadigmPlus.db3")));
        }
    }
}
