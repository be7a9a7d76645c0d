using System;
using System.Data.SqlClient;
using System.Data.SQLite;
using System.IO;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;

namespace ZALDETIA.RemoteDataAccessSQL.Tests
{
    /// <summary>The programs' start: the application object makes the server data access from its configuration and reads its user through it.</summary>
    public class ApplicationObjectTests
    {
        [Fact]
        public void UserIsReadThroughTheConfiguredServerAndAnUnreachableOneFailsTheStart()
        {
            string folder = Path.Combine(Path.GetTempPath(), "rdasql" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                // A SQL Server on this machine where none listens.
                File.WriteAllText(Path.Combine(folder, clsApplicationConfiguration.IPConfigFileName),
                    "<Configuration SQLServerConnectionString=\"Data Source=127.0.0.1,1;Connect Timeout=2;User ID=sa;Password=none\" />");
                clsUser before = new clsUser { UserID = Guid.NewGuid() };
                clsApplicationObject app = new clsApplicationObject { AppConfig = new clsApplicationConfiguration(folder), User = before };

                app.CreateRemoteDataAccessSQL(true);

                Assert.Equal(before.UserID, app.RemoteDataAccessSQL.UserID);
                Assert.Contains("127.0.0.1,1", app.RemoteDataAccessSQL.ConnectionString);
                Assert.Throws<SqlException>(() => app.FillUserFromSqlServer(Guid.NewGuid(), null));
                Assert.Same(before, app.User);
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        /// <summary>
        /// The tools' start (PKTestAutomation, RunUnitTestTemplate): the application object over the client folder's local database
        /// takes the machine ID the Autoloader keeps there, and its server data access writes it on history rows and locks.
        /// </summary>
        [Fact]
        public void TheStartTakesThisMachinesIDFromTheLocalDatabase()
        {
            string folder = Path.GetDirectoryName(typeof(clsApplicationConfiguration).Assembly.Location);
            string database = Path.Combine(folder, "Braberen.sdf");
            try
            {
                using (SQLiteConnection connection = new SQLiteConnection("Data Source=" + database))
                {
                    connection.Open();
                    new SQLiteCommand("CREATE TABLE MachineID (MachineID uniqueidentifier NOT NULL PRIMARY KEY, HasMachineCheckFile int)", connection).ExecuteNonQuery();
                }
                Guid machineID = new ZALDETIA.AutoloaderLib.AutoloaderLib(folder).GetMID();

                clsApplicationObject app = new clsApplicationObject(folder);
                app.CreateRemoteDataAccessSQL(true);

                Assert.NotEqual(Guid.Empty, machineID);
                Assert.Equal(machineID, app.User.MachineID);
                Assert.Equal(machineID, app.RemoteDataAccessSQL.MachineID);
            }
            finally
            {
                SQLiteConnection.ClearAllPools();
                File.Delete(database);
                foreach (string checkFile in Directory.GetFiles(folder, "*.donotcopy"))
                    File.Delete(checkFile);
            }
        }
    }
}
