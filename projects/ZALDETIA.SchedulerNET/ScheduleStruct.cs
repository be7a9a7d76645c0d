namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// A class to hold a Schedule and optionally, a Batch for that schedule.
    /// </summary>
    public class ScheduleStruct
    {
        /// <summary>
        /// All three fields start as null, null and false, so the schedule and batch must be
        /// assigned before use.
        /// </summary>
        private Schedule m_oSchedule;
        private Batch m_oBatch;
        /// <summary>
        /// Unbatched is stored separately from BatchObj. Nothing here stops a batch from being set
        /// while the flag is true.
        /// </summary>
        private bool m_bUnbatched;

        public ScheduleStruct()
        {
            m_oSchedule = null;
            m_oBatch = null;
            m_bUnbatched = false;
        }

        /// <summary>
        /// The Schedule in this container.
        /// </summary>
        public Schedule ScheduleObj
        {
            get
            {
                return m_oSchedule;
            }
            set
            {
                m_oSchedule = value;
            }
        }


        /// <summary>
        /// The Batch in this container.
        /// </summary>
        public Batch BatchObj
        {
            get
            {
                return m_oBatch;
            }
            set
            {
                m_oBatch = value;
            }
        }


        /// <summary>
        /// A flag to show that the WorkOrders and associated SchedulingDetails
        /// should not be batched when they are scheduled.
        /// </summary>
        public bool Unbatched
        {
            get
            {
                return m_bUnbatched;
            }
            set
            {
                m_bUnbatched = value;
            }
        }
    }
}
