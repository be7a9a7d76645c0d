using System;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// A class to hold a schedule.  A Schedule is the
    /// high-level categorization of a group of WorkOrders.
    /// It is used and displayed in the UI world for high-level
    /// assignment and summarization of work.
    /// </summary>
    public class Schedule
    {
        #region Member Variables
        /// <summary>
        /// Nothing is initialised here. The IDs and LeadTime start at 0, the dates at
        /// DateTime.MinValue, Name and Notes at null, and Status at the enum's zero value.
        /// </summary>
        private int m_iScheduleID;
        private int m_iMasterID;
        private string m_sName;
        /// <summary>
        /// LeadTime is only stored. Nothing in this class derives it from the master schedule.
        /// </summary>
        private int m_iLeadTime;
        /// <summary>
        /// StartDate and CompleteDate are plain stored values. Nothing here checks that the start
        /// date falls before the completion date.
        /// </summary>
        private DateTime m_dtStartDate;
        private DateTime m_dtCompleteDate;
        private DateTime m_dtActualStartDate;
        private DateTime m_dtActualCompleteDate;
        private string m_sNotes;
        private ScheduleStatus m_eStatus;
        #endregion Member Variables

        /// <summary>
        /// Class constructor.
        /// </summary>
        public Schedule()
        {
        }

        /// <summary>
        /// The primary key of this schedule.
        /// </summary>
        public int ScheduleID
        {
            get
            {
                return m_iScheduleID;
            }
            set
            {
                m_iScheduleID = value;
            }
        }


        /// <summary>
        /// The primary key value from the masterschedule of which this schedule is a part.
        /// </summary>
        public int MasterScheduleID
        {
            get
            {
                return m_iMasterID;
            }
            set
            {
                m_iMasterID = value;
            }
        }

        /// <summary>
        /// The name of this schedule (Routing in this system).
        /// </summary>
        public string Name
        {
            get
            {
                return m_sName;
            }
            set
            {
                m_sName = value;
            }
        }

        /// <summary>
        /// The number of days that this schedule will take to complete.
        /// This is calculated from the Leadtime of the MasterSchedule of
        /// which this Schedule is a part
        /// </summary>
        public int LeadTime
        {
            get
            {
                return m_iLeadTime;
            }
            set
            {
                m_iLeadTime = value;
            }
        }

        /// <summary>
        /// The date on which this Schedule should start 
        /// (calculated from Lead time of Masterschedule)
        /// </summary>
        public DateTime StartDate
        {
            get
            {
                return m_dtStartDate;
            }
            set
            {
                m_dtStartDate = value;
            }
        }

        /// <summary>
        /// The date upon which the work related to this schedule
        /// must be complete.
        /// </summary>
        public DateTime CompleteDate
        {
            get
            {
                return m_dtCompleteDate;
            }
            set
            {
                m_dtCompleteDate = value;
            }
        }

        /// <summary>
        /// The actual date on which the work on this schedule started.
        /// </summary>
        public DateTime ActualStartDate
        {
            get
            {
                return m_dtActualStartDate;
            }
            set
            {
                m_dtActualStartDate = value;
            }
        }

        /// <summary>
        /// The actual date on which the work on this schedule finished.
        /// </summary>
        public DateTime ActualCompleteDate
        {
            get
            {
                return m_dtActualCompleteDate;
            }
            set
            {
                m_dtActualCompleteDate = value;
            }
        }

        /// <summary>
        /// Any notes that the user entered about this schedule
        /// </summary>
        public string Notes
        {
            get
            {
                return m_sNotes;
            }
            set
            {
                m_sNotes = value;
            }
        }

        /// <summary>
        /// The Scheduling status of this schedule.
        /// </summary>
        public ScheduleStatus Status
        {
            get
            {
                return m_eStatus;
            }
            set
            {
                m_eStatus = value;
            }
        }

        /// <summary>
        /// Outputs the name of this schedule.
        /// </summary>
        public override string ToString()
        {
            // ToString returns null while Name is unset.
            return Name;
        }
    }
}
