namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// A class to hold an assembly batch
    /// </summary>
    public class AssemblyBatch
    {
        /// <summary>
        /// Nothing is initialised. The integer fields start at 0 and BatchNumber starts as null.
        /// </summary>
        private int m_AssemblySequenceID;
        private int m_AssemblyID;
        private string m_BatchNumber;
        private int m_MasterScheduleID;
        /// <summary>
        /// BatchOrder is only stored. Nothing in this class sorts by it or checks it against other
        /// batches.
        /// </summary>
        private int m_iBatchOrder;

        /// <summary>
        /// Gets or sets the assembly ID.
        /// </summary>
        /// <value>The assembly ID.</value>
        public int AssemblyID
        {
            get { return m_AssemblyID; }
            set { m_AssemblyID = value; }
        }

        /// <summary>
        /// Gets or sets the assembly sequence ID.
        /// </summary>
        /// <value>The assembly sequence ID.</value>
        public int AssemblySequenceID
        {
            get { return m_AssemblySequenceID; }
            set { m_AssemblySequenceID = value; }
        }

        /// <summary>
        /// Gets or sets the batch number.
        /// </summary>
        /// <value>The batch number.</value>
        public string BatchNumber
        {
            get { return m_BatchNumber; }
            set { m_BatchNumber = value; }
        }

        /// <summary>
        /// Gets or sets the master schedule ID.
        /// </summary>
        /// <value>The master schedule ID.</value>
        public int MasterScheduleID
        {
            get { return m_MasterScheduleID; }
            set { m_MasterScheduleID = value; }
        }
        /// <summary>
        /// Gets or sets the batch order.
        /// </summary>
        /// <value>The batch order.</value>
        public int BatchOrder
        {
            get { return m_iBatchOrder; }
            set { m_iBatchOrder = value; }
        }
    }
}
