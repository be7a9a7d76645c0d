using System;
using TormeVex;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.User;

namespace ZALDETIA.UserManagement
{
    /// <summary>
    /// Written from its callers: the user management data access a screen calls, by the members ZALDETIA.AdministrativeUI's client
    /// form calls; ZALDETIA.UserManagement's UserManagementDataAccessGeneral implements it over the server database.
    /// </summary>
    public interface IUserManagementDataAccess
    {
        void SetReportsForClient(Guid ClientID, ReportList reports);
        DiscountInfoList GetDiscountsForClientLimitedInfo(Guid clientID);
    }

    /// <summary>Written from its callers: makes the user management data access over the configured server database.</summary>
    public static class ClassLibrary
    {
        public static IUserManagementDataAccess CreateDataAccess(clsApplicationConfiguration AppConfig, clsUser User)
        {
            return new UserManagementDataAccessGeneral(AppConfig.SQLServerConnectionString, AppConfig);
        }
    }
}
