using System;
using System.Collections.Generic;
using System.Data;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The work calendar's calls: the master schedules and the dates excluded from them.</summary>
    public partial class BaseDataAccess
    {
        public virtual List<MasterSchedule> GetMasterSchedules()
        {
            return FillList<MasterSchedule>(Query("GetMasterSchedules"));
        }

        /// <summary>Each excluded date of the range with the schedules it holds for; none means every schedule.</summary>
        public virtual Dictionary<DateTime, List<int>> GetExclusionDatesForMasterSchedules(DateTime StartDate, DateTime EndDate)
        {
            Dictionary<DateTime, List<int>> dates = new Dictionary<DateTime, List<int>>();
            foreach (DataRow row in Query("GetExclusionDatesForMasterSchedules", "@StartDate", StartDate, "@EndDate", EndDate).Rows)
            {
                DateTime date = Convert.ToDateTime(row["ExclusionDate"]).Date;
                if (!dates.ContainsKey(date))
                    dates.Add(date, new List<int>());
                if (row["MasterScheduleID"] != DBNull.Value)
                    dates[date].Add(Convert.ToInt32(row["MasterScheduleID"]));
            }
            return dates;
        }

        /// <summary>The dates of the range excluded for the whole organization.</summary>
        public virtual List<DateTime> GetExclusionDates(DateTime StartDate, DateTime EndDate)
        {
            List<DateTime> dates = new List<DateTime>();
            foreach (DataRow row in Query("GetExclusionDates", "@StartDate", StartDate, "@EndDate", EndDate).Rows)
                dates.Add(Convert.ToDateTime(row["ExclusionDate"]).Date);
            return dates;
        }

        public virtual DataTable GetExclusionDateHistory()
        {
            return Query("GetExclusionDateHistory");
        }

        /// <summary>
        /// Includes (Include) or excludes one date, or the given week days (1 Sunday .. 7 Saturday) of a
        /// range, for the given schedules (none: every schedule).
        /// </summary>
        public virtual void UpdateExclusionDates(bool Include, DateTime Date, DateTime StartDate, DateTime EndDate, string Days, Guid UserID, List<int> ScheduleIDs)
        {
            Execute("UpdateExclusionDates", "@Include", Include, "@Date", Date == DateTime.MinValue ? (object)DBNull.Value : Date,
                "@StartDate", StartDate == DateTime.MinValue ? (object)DBNull.Value : StartDate,
                "@EndDate", EndDate == DateTime.MinValue ? (object)DBNull.Value : EndDate,
                "@Days", Days, "@UserID", UserID, "@MasterScheduleIDs", string.Join(",", ScheduleIDs));
        }
    }
}
