using System.Collections;
using ZALDETIA.User;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// The name AddSchedule's Paperwork tab gives its report grid, which no given file holds: the cut list
    /// control's grid, over the schedule's paperwork reports.
    /// </summary>
    public class ScheduleReportsControl : ScheduleCutListControl
    {
        public void Initialize(ArrayList AllReports, ArrayList SelectedReports, BaseDataAccess oDA, clsUser oclsUser,
            SchedulerConfiguration oSchedulerConfiguration, bool CutList)
        {
            Initialize(AllReports, SelectedReports, oDA, oclsUser, oSchedulerConfiguration);
        }
    }
}
