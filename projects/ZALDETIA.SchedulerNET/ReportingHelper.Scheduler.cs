/*
 * Adapts the user-object overloads of two reporting helpers to their user-name overloads, passing
 * an empty name when the user is null.
 */
using ZALDETIA.SchedulerNET;
using ZALDETIA.User;

namespace ReportingShared
{
    public partial class ReportingHelper
    {
        /// <summary>As the overload with the user's name, for callers that hand the signed-in user.</summary>
        public static void SaveReportDataSourceAndAddDataSourceInfo(SchedulerActiveReport report, string reportDataSourcePath, string existingFilePath, clsUser user, BaseDataAccess oDA)
        {
            SaveReportDataSourceAndAddDataSourceInfo(report, reportDataSourcePath, existingFilePath, user == null ? string.Empty : user.UserName, oDA);
        }

        /// <summary>
        /// Takes xml by reference and passes it on the same way, so any change the name-based
        /// overload makes to it reaches the caller.
        /// </summary>
        public static void AddDataSourceInfo(ref string xml, SchedulerActiveReport report, clsUser user, BaseDataAccess oDA)
        {
            AddDataSourceInfo(ref xml, report, user == null ? string.Empty : user.UserName, oDA);
        }
    }
}
