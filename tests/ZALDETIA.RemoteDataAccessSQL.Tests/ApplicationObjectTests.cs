using System;
using System.Data.SqlClient;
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
    }
}
