using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>Written from its caller, ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised's PendingControl (its release).</summary>
    public partial class BaseDataAccess
    {
        /// <summary>The pending list's current view, as the schedules screen fills it (null while none is; ID 0: not stored).
        /// The pending release drops the released rows from this view's cached copy.</summary>
        public IView CurrentSchedulesViewPending { get; set; }
    }
}
