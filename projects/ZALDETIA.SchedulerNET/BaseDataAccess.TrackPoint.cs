using ZALDETIA.User;

namespace ZALDETIA.SchedulerNET
{
    public partial class BaseDataAccess
    {
        /// <summary>Sets up the data access on the configuration's connection strings for the user (TrackPointMaintenance's history save).</summary>
        public void Initialize(SchedulerConfiguration SchedulerConfig, clsUser User)
        {
            Initialize(string.Empty, string.Empty, string.Empty, System.Guid.Empty, SchedulerConfig, User, string.Empty);
        }

        /// <summary>
        /// Set by callers that want a failed call to reach them rather than be reported here; the
        /// calls of this data access always pass their errors on to the caller.
        /// </summary>
        public bool PropagateExceptions { get; set; }
    }
}
