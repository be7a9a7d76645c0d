using ZALDETIA.SchedulerNET;
using ZALDETIA.User;

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>
    /// The name 082's container list (namespace ZALDETIA.ItemMasterControl, where `Reporting` would
    /// name the namespace ZALDETIA.Reporting) prints and views its container reports by: the
    /// transaction journal's report printer (ZALDETIA.TransactionControl.Reporting), which does that work.
    /// </summary>
    public class Reporting : ZALDETIA.TransactionControl.Reporting
    {
        public Reporting(BaseDataAccess DataAccess, string DataSourcePath, clsUser User) : base(DataAccess, DataSourcePath, User)
        {
        }
    }
}
