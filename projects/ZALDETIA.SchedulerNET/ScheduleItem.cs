using System;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// A class to hold an item on the schedule
    /// </summary>
    public class ScheduleItem
    {
        #region Member Variables
        private Guid m_gLineItemID;
        private int m_iWorkOrderID;
        private string m_sWONumber;
        /// <summary>
        /// The Status field is not set in the constructor, so it starts at the enum's zero value.
        /// </summary>
        private ScheduleStatus m_eStatus;
        /// <summary>
        /// CompletionDate starts as DateTime.MinValue until it is set.
        /// </summary>
        private DateTime m_dtCompletionDate;
        /// <summary>
        /// BatchID starts at 0. Batch holds the display name, and nothing in this class keeps the
        /// two in step.
        /// </summary>
        private int m_iBatchID;
        private string m_sBatch;
        private bool m_bPullFromStock;
        #endregion Member Variables

        /// <summary>
        /// Class Constructor
        /// </summary>
        public ScheduleItem()
        {
            // Both strings start empty rather than null, so they can be displayed and compared
            // without a null check.
            m_sWONumber = "";
            m_sBatch = "";
            m_bPullFromStock = false;
        }

        /// <summary>
        /// The unique key associated with the item scheduled
        /// </summary>
        public Guid LineItemID
        {
            get
            {
                return m_gLineItemID;
            }
            set
            {
                m_gLineItemID = value;
            }
        }

        /// <summary>
        /// The workorder database key by which to indenfity this item
        /// </summary>
        public int WorkOrderID
        {
            get
            {
                return m_iWorkOrderID;
            }
            set
            {
                m_iWorkOrderID = value;
            }
        }

        /// <summary>
        /// the workoder number that is recieved from the external WorkOrderRetrieval assembly
        /// </summary>
        public string WorkOrderNumber
        {
            get
            {
                return m_sWONumber;
            }
            set
            {
                m_sWONumber = value;
            }
        }

        /// <summary>
        /// The scheduling status of this WorkOrder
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
        /// The date on which this item will be complete
        /// </summary>
        public DateTime CompletionDate
        {
            get
            {
                return m_dtCompletionDate;
            }
            set
            {
                m_dtCompletionDate = value;
            }
        }

        /// <summary>
        /// The batchid of the batch to which this item belongs.
        /// </summary>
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

        /// <summary>
        /// The display name of the batch to which this item belongs.
        /// </summary>
        public string Batch
        {
            get
            {
                return m_sBatch;
            }
            set
            {
                m_sBatch = value;
            }
        }

        /// <summary>
        /// A flag to inidcate that if workorders are available that workorder is not used
        /// Workorders will only be pulled from stock if they are uncommitted.
        /// </summary>
        public bool PullFromStock
        {
            get
            {
                return m_bPullFromStock;
            }
            set
            {
                m_bPullFromStock = value;
            }
        }
    }
}
