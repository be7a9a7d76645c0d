using System;
using System.Data.SqlClient;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.UserManagement;

namespace ZALDETIA.UserManagement.Tests
{
    // SQL Server can't be had here: every call opens its connection before it builds its command.
    public class UserManagementDataAccessTests
    {
        private const string Unreachable = "Data Source=127.0.0.1,1;Connect Timeout=2;User ID=sa;Password=none";

        [Fact]
        public void AUsersInfoFromAServerThatDoesNotAnswerFailsRatherThanReadingNone()
        {
            UserManagementDataAccessGeneral access = new UserManagementDataAccessGeneral(Unreachable, new clsApplicationConfiguration());

            Assert.Throws<SqlException>(() => access.GetUserInfo(Guid.NewGuid()));
        }
    }
}
