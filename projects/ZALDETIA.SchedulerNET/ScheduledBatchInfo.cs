/*
 * Holds the settings of a scheduled batch: schedule and view references, order counts, reports and
 * machines, start date and time, recurrence, date-offset values, two weekend flags, paperwork
 * output settings and per-key child paperwork. Every member is a plain field-backed property with
 * no validation, and nothing here ties one value to another. Dates and times are kept as strings.
 * Collections start as empty, non-null instances that the getters hand out directly and the
 * setters replace outright.
 */
using System.Collections;
using System.Collections.Generic;
using TormeVex;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    public class ScheduledBatchInfo
    {
        //Local variable definitions
        private int m_iBatchID = 0;
        /// <summary>
        /// String fields start empty rather than null, so they can be compared or concatenated
        /// without null checks until a setter stores null.
        /// </summary>
        private string m_sName = "";
        private string m_sEmail = "";
        private int m_sScheduleID = 0;
        private string m_sScheduleName = "";
        private int m_sViewID = 0;
        private string m_sViewName = "";
        /// <summary>
        /// Both counts default to 0. Nothing here rejects negatives or keeps OrdersPerBatch at or
        /// below MaxOrders.
        /// </summary>
        private int m_iMaxOrders = 0;
        private int m_iOrdersPerBatch = 0;
        private bool m_KeepWOInBatch = false;
        private bool m_KeepSOInBatch = false;
        /// <summary>
        /// An untyped ArrayList accepts entries of any type. When it is passed to
        /// ScheduledBatchChildScheduleInfo, only exact SchedulerActiveReport and ActiveReport
        /// entries are kept.
        /// </summary>
        private ArrayList m_oReports = new ArrayList();
        private List<Machine> m_oMachines = new List<Machine>();
        /// <summary>
        /// Start date and time are raw strings; no parsing or format is enforced here.
        /// </summary>
        private string m_sStartDate = "";
        private string m_sStartTime = "";
        /// <summary>
        /// A new batch takes its date from the system date and has no recurrence.
        /// </summary>
        private FilterTypeDateSchedule m_eDateType = FilterTypeDateSchedule.SystemDate;
        private ScheduledBatchRecurrenceType m_eRecurrenceType = ScheduledBatchRecurrenceType.None;
        /// <summary>
        /// NumDays defaults to 0 and is stored without range checks.
        /// </summary>
        private int m_iNumDays = 0;
        private string m_sLastProcessed = "";
        /// <summary>
        /// Each increment is paired with a Use flag. Both flags default to false, and the flags and
        /// increments are set independently of each other.
        /// </summary>
        private bool m_UseFromDate = false;
        private int m_iFromDateIncrement = 0;
        private bool m_UseToDate = false;
        private int m_iToDateIncrement = 0;
        // ECO 367
        private bool m_ReleaseChildSchedules = false;
        // ECO 367 - End
        private Dictionary<int, ScheduledBatchChildScheduleInfo> m_oChildPaperwork = new Dictionary<int, ScheduledBatchChildScheduleInfo>();

        /// <summary>
        /// New batches start active.
        /// </summary>
        private bool m_IsActive = true;

        // ECO 594
        //Paperwork Directory Save
        private string m_sPaperworkDirectory = "";
        //Paperwork File Name Save
        private string m_sPaperworkFileName = "";
        // ECO 737
        //Email list
        private string m_sPaperworkEmailList = "";
        
        // ECO 367
        private bool m_bIncludeSaturdays = false;
        /// <summary>
        /// Both weekend flags default to false.
        /// </summary>
        private bool m_bIncludeSundays = false;

        /// <summary>
        /// The constructor does nothing; every default comes from the field initializers above.
        /// </summary>
        public ScheduledBatchInfo()
        {
        }

        //Global public properties
        public int BatchID
        {
            get
            {
                return m_iBatchID;
            }
            set
            {
                m_iBatchID = value;
            }
        }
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
        public string Email
        {
            get
            {
                return m_sEmail;
            }
            set
            {
                m_sEmail = value;
            }
        }
        public int ScheduleID
        {
            get
            {
                // The value is returned and stored as is, with 0 as its default.
                return m_sScheduleID;
            }
            set
            {
                m_sScheduleID = value;
            }
        }
        public string ScheduleName
        {
            get
            {
                return m_sScheduleName;
            }
            set
            {
                m_sScheduleName = value;
            }
        }
        public int ViewID
        {
            get
            {
                return m_sViewID;
            }
            set
            {
                m_sViewID = value;
            }
        }
        public string ViewName
        {
            get
            {
                return m_sViewName;
            }
            set
            {
                m_sViewName = value;
            }
        }
        public int MaxOrders
        {
            get
            {
                return m_iMaxOrders;
            }
            set
            {
                m_iMaxOrders = value;
            }
        }
        public int OrdersPerBatch
        {
            get
            {
                return m_iOrdersPerBatch;
            }
            set
            {
                m_iOrdersPerBatch = value;
            }
        }
        public bool KeepWOInBatch
        {
            get
            {
                return m_KeepWOInBatch;
            }
            set
            {
                m_KeepWOInBatch = value;
            }
        }
        public bool KeepSOInBatch
        {
            get
            {
                return m_KeepSOInBatch;
            }
            set
            {
                m_KeepSOInBatch = value;
            }
        }
        public FilterTypeDateSchedule DateType
        {
            get
            {
                return m_eDateType;
            }
            set
            {
                m_eDateType = value;
            }
        }
        public ScheduledBatchRecurrenceType RecurrenceType
        {
            get
            {
                return m_eRecurrenceType;
            }
            set
            {
                m_eRecurrenceType = value;
            }
        }
        public ArrayList Reports
        {
            get
            {
                // Returns the stored list itself, so callers adding to it change this batch
                // directly. The setter may store null, which later readers then receive.
                return m_oReports;
            }
            set
            {
                m_oReports = value;
            }
        }
        public List<Machine> Machines
        {
            get
            {
                // The same shared-instance behavior as Reports applies to the machine list.
                return m_oMachines;
            }
            set
            {
                m_oMachines = value;
            }
        }
        public string StartDate
        {
            get
            {
                return m_sStartDate;
            }
            set
            {
                m_sStartDate = value;
            }
        }
        public string StartTime
        {
            get
            {
                return m_sStartTime;
            }
            set
            {
                m_sStartTime = value;
            }
        }
        public bool IsActive
        {
            get
            {
                return m_IsActive;
            }
            set
            {
                m_IsActive = value;
            }
        }
        public int NumDays
        {
            get
            {
                return m_iNumDays;
            }
            set
            {
                m_iNumDays = value;
            }
        }
        public string LastProcessed
        {
            get
            {
                // Kept as a string with an empty default; no date format is checked here.
                return m_sLastProcessed;
            }
            set
            {
                m_sLastProcessed = value;
            }
        }
        public bool UseFromDate
        {
            get
            {
                return m_UseFromDate;
            }
            set
            {
                m_UseFromDate = value;
            }
        }
        public int FromDateIncrement
        {
            get
            {
                return m_iFromDateIncrement;
            }
            set
            {
                m_iFromDateIncrement = value;
            }
        }
        public bool UseToDate
        {
            get
            {
                return m_UseToDate;
            }
            set
            {
                m_UseToDate = value;
            }
        }
        public int ToDateIncrement
        {
            get
            {
                return m_iToDateIncrement;
            }
            set
            {
                m_iToDateIncrement = value;
            }
        }
        public bool ReleaseChildSchedules
        {
            get
            {
                return m_ReleaseChildSchedules;
            }
            set
            {
                m_ReleaseChildSchedules = value;
            }
        }   // ECO 367 - End

        public bool IncludeSaturdays
        {
            get
            {
                return m_bIncludeSaturdays;
            }
            set
            {
                m_bIncludeSaturdays = value;
            }
        }
        public bool IncludeSundays
        {
            get
            {
                return m_bIncludeSundays;
            }
            set
            {
                m_bIncludeSundays = value;
            }
        }
        public Dictionary<int, ScheduledBatchChildScheduleInfo> ChildPaperwork
        {
            get
            {
                // Hands out the shared dictionary, so callers that add or remove entries change
                // this batch.
                return m_oChildPaperwork;
            }
            set
            {
                m_oChildPaperwork = value;
            }
        }

        //  ECO 594
        /// <summary>
        /// Last saved directory for paperwork 
        /// </summary>
        public string PaperworkDirectory
        {
            get
            {
                return m_sPaperworkDirectory;
            }
            set
            {
                m_sPaperworkDirectory = value;
            }
        }   //  End of ECO 594
        /// <summary>
        /// Last saved file name for paperwork 
        /// </summary>
        public string PaperworkFileName
        {
            get
            {
                return m_sPaperworkFileName;
            }
            set
            {
                m_sPaperworkFileName = value;
            }
        }

        /// <summary>
        /// ECO 737
        /// This will contain an e-mail list for automated sending of Paperwork
        /// </summary>
        public string PaperworkEmailList
        {
            get
            {
                // Held as one string; no splitting or address checking happens here.
                return m_sPaperworkEmailList;
            }
            set
            {
                m_sPaperworkEmailList = value;
            }
        }
    }
}
