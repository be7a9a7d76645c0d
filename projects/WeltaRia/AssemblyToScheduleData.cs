using System;
using System.Data.SqlClient;
using System.Collections.Generic;

using TormeVex;
using TormeVex.Scheduling;

namespace WeltaRia
{
    /// <summary>
    /// Holds one part waiting to be brought into scheduling under an assembly; the constructor
    /// leaves PartSeq and the two code strings non-null, while PartID, WorkStation, MachineGroup
    /// and BOMPartData start null.
    /// </summary>
    public class PartData
    {

        public PartData()
        {
            // Starts empty rather than null so callers can add sequence numbers without checking
            // first.
            PartSeq = new List<Int32>();
            AccountCode = string.Empty;
            WarehouseLocation = string.Empty;
        }

        /// <summary>
        /// Gets or sets the part sequence number of a parent part attached item number
        /// </summary>
        public List<Int32> PartSeq {get;set;}
        /// <summary>
        /// Gets or sets the manufactured type of the part item.
        /// </summary>
        public Int32 ManufacturedType { get; set; }

        /// <summary>
        /// Gets or sets the part ID
        /// </summary>
        public string PartID { get; set; }

        /// <summary>
        /// Gets or sets the value to determine if this is a special order
        /// </summary>
        public bool SpecialOrder { get; set; }

        /// <summary>
        /// Gets or sets the work station assignment for this part.
        /// </summary>
        public TormeVex.Scheduling.Workstation WorkStation { get; set; }

        /// <summary>
        /// Gets or sets the machine group assignment for this part.
        /// </summary>
        public TormeVex.Scheduling.MachineGroup MachineGroup { get; set; }

        /// <summary>
        /// Gets or sets the account code value associated to this part.
        /// </summary>
        public string AccountCode { get; set; }
        
        /// <summary>
        /// Gets or sets the parts warehouse location.
        /// </summary>
        public string WarehouseLocation { get; set; }
        
        /// <summary>
        /// Gets of sets the BOM part data for this part
        /// </summary>
        public MultilevelBomPart BOMPartData { get; set; }

        /// <summary>
        /// Gets or sets if this is a replacement part.
        /// </summary>
        public bool IsReplacement { get; set; }

        /// <summary>
        /// The date this part will be brought into scheduling.
        /// </summary>
        public DateTime AssemblyStartDate { get;set; }

        /// <summary>
        /// Gets or sets the quantity needed of this part.
        /// </summary>
        public Double Quantity { get; set; }

        /// <summary>
        /// Get or sets the assembly ID for multi assembly jobs.
        /// </summary>
        public Int32 AssemblyID { get; set; }



    } //END Class PartData



    /// <summary>
    /// Holds one assembly of a work order together with its instructions and parts; the date fields
    /// use DateTime.MinValue to mean not set.
    /// </summary>
    public class AssemblyToScheduleData
    {
        int m_iMasterScheduleID;
        int m_iAssemblySeqID;
        int m_iWorkOrderID;
        int m_iLeadTime;
        int m_iProductionSequence;
        DateTime m_dtStartDate;
        DateTime m_dtCompletionDate;
        
        /// <summary>
        /// Leaves WorkOrderID at zero and both dates at DateTime.MinValue, so a zero or MinValue
        /// read back means the value was never assigned.
        /// </summary>
        public AssemblyToScheduleData()
        {
            m_iMasterScheduleID = 0;
            m_iAssemblySeqID = 0;
            m_iLeadTime = 0;
            m_iProductionSequence = 0;
            // MinValue stands in for no start date; compare against it before doing date
            // arithmetic, since subtracting from it can go below the DateTime range and throw.
            m_dtStartDate = DateTime.MinValue;
            m_dtCompletionDate = DateTime.MinValue;
            // Both collections start empty so code filling the assembly can add to them straight
            // away; the setters still accept null.
            Instructions = new MultilevelBomInstructionList();
            Parts = new List<PartData>();
            AssemblySequenceNumber = 0;
            MasterScheduleName = string.Empty;

        }

        /// <summary>
        /// Sets every field from its arguments and always starts with empty instruction and part
        /// lists, so parts must be added after construction.
        /// </summary>
        public AssemblyToScheduleData(int iMasterScheduleId, int iAssemblySeqID, int iWorkOrderID, int iLeadTime, 
            int iProductionSequence, DateTime dtStartDate, DateTime dtCompletionDate, int assemblySequenceNumber, string masterScheduleName)
        {
            m_iMasterScheduleID = iMasterScheduleId;
            m_iAssemblySeqID = iAssemblySeqID;
            m_iWorkOrderID = iWorkOrderID;
            m_iLeadTime = iLeadTime;
            m_iProductionSequence = iProductionSequence;
            m_dtStartDate = dtStartDate;
            m_dtCompletionDate = dtCompletionDate;
            Instructions = new MultilevelBomInstructionList();
            Parts = new List<PartData>();
            AssemblySequenceNumber = assemblySequenceNumber;
            MasterScheduleName = masterScheduleName;
        }
        public int MasterScheduleID
        {
            get { return m_iMasterScheduleID; }
            set { m_iMasterScheduleID = value; }
        }
        public int AssemblySeqID
        {
            get { return m_iAssemblySeqID; }
            set { m_iAssemblySeqID = value; }
        }
        public int WorkOrderID
        {
            get { return m_iWorkOrderID; }
            set { m_iWorkOrderID = value; }
        }
        public int LeadTime
        {
            get { return m_iLeadTime; }
            set { m_iLeadTime = value; }
        }
        public int ProductionSequence
        {
            get { return m_iProductionSequence; }
            set { m_iProductionSequence = value; }
        }
        public DateTime StartDate
        {
            get { return m_dtStartDate; }
            set { m_dtStartDate = value; }
        }
        public DateTime CompletionDate
        {
            get { return m_dtCompletionDate; }
            set { m_dtCompletionDate = value; }
        }
        /// <summary>
        /// Gets or sets the list of instructions.
        /// </summary>
        public MultilevelBomInstructionList Instructions { get; set; }
                
        /// <summary>
        /// Gets or sets the list of parts to be added to this assembly.
        /// </summary>
        public List<PartData> Parts { get; set; }
        
        /// <summary>
        /// Gets or sets the assembly sequence number.
        /// </summary>
        public int AssemblySequenceNumber { get; set; }

        /// <summary>
        /// The master schedule name.
        /// </summary>
        public string MasterScheduleName { get; set; }
    }
} // END NameSpace WeltaRia
