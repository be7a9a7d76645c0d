using TormeVex;
using System;
using System.Collections.Generic;
namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// A class to hold a masterschedule
    /// </summary>
    public class MasterSchedule : BaseSerialization
    {
        #region Member Variables
        /// <summary>
        /// ItemCount is marked Serialization(false), so it is never saved and comes back as zero
        /// after a load.
        /// </summary>
        private int m_ItemCount;
        private List<LinkToReport> m_LinkToReportLists;
        private List<int> m_ParentMasterScheduleID;
        private string m_gGroupingAssemblyInstruction;
        private int m_iScheduleID;
        private string m_sName;
        private int m_iLeadTime;       
        private bool m_LeadTimeSetByWorkCenter;
        private List<Schedule> m_oSchedules;
        private string m_sBatchingAssembly;
        private string m_sBatchingClass;
        private ScheduleTypes m_stScheduleType;
        private bool m_bHasBatching;
        private int m_iSequence;
        private string m_sBinningAssembly;
        private string m_sBinningClass;
        private int m_iBinsPerCart;
        private int m_iDefaultViewID;
        private bool m_bHasLinealOptimization;
        private bool m_bWOSort;   //SortByWorkOrder
        private bool m_bInvisible;
        private bool m_bReleaseLocked;  //Assign Scheduling:Flag Page
        /// <summary>
        /// BatchObj is written by hand as a nested batchobj element, not by the base property pass.
        /// </summary>
        private Batch m_oBatchObj;
        /// <summary>
        /// AssemblySequencesObj is excluded from serialization and is not rebuilt by
        /// LoadSerialization, so it is null after a load.
        /// </summary>
        private AssemblySequencesList m_AssemblySequencesObj;
        private string m_sSecuritySetting;
        #endregion Member Variables

        [Serialization(false)]
        public int ItemCount
        {
            get { return m_ItemCount; }
            set { m_ItemCount = value; }
        }

        [Serialization(false)]
        public Batch BatchObj
        {
            get { return m_oBatchObj; }
            set { m_oBatchObj = value; }
        }

        [Serialization(false)]
        public AssemblySequencesList AssemblySequencesObj
        {
            get { return m_AssemblySequencesObj; }
            set { m_AssemblySequencesObj = value; }
        }

        /// <summary>
        /// Called from BaseSerialization, for additional code needed to get the serialization of non-base Serialization types assigned as "override" in MasterSchedule custom serialization
        /// </summary>
        protected override void OnEventLoadSerialization(object Object, Type ClassName, string PropertyType, string PropertyName, SerializationType eSerializationType, string Value)
        {
            //Special (Non-base Serialization) types for serialized types, add them here
            if (eSerializationType == SerializationType.Atomic)
            {
                //Custom Classes in masterschedule
                if (PropertyType == "ZALDETIA.SchedulerNET.ScheduleTypes")
                {
                    // ScheduleTypes is stored as its integer value. The text goes through
                    // Convert.ToInt32, so a non-numeric value throws FormatException. An integer
                    // with no matching enum member is still accepted and kept as an undefined
                    // ScheduleTypes value.
                    ClassName.GetProperty(PropertyName).SetValue(Object, (ScheduleTypes)Convert.ToInt32(Value), null);
                }
            }
        }

        public void LoadSerialization(string sXml)
        {
            System.Reflection.PropertyInfo[] aPropInfo = this.GetType().GetProperties();

            // The nested batch is read only when the base load reports success. If it fails,
            // BatchObj keeps whatever value it had before.
            if (base.LoadSerialization(sXml, this.GetType(), this, aPropInfo))
            {
                System.Xml.XmlDocument oXmlDoc = new System.Xml.XmlDocument();
                System.Xml.XmlNode oXmlNode = null;

                // The XML is parsed a second time because the base load does not expose its
                // document.
                oXmlDoc.LoadXml(sXml);

                //Load the other objects
                System.Xml.XmlNodeList xmlNodeLst = oXmlDoc.SelectNodes("//masterschedule/batchobj");

                // Every batchobj node below any masterschedule replaces BatchObj in turn, so when
                // several match, the last one wins. The descendant path can also match batch nodes
                // from other master schedules if sXml contains more than one.
                for (int iindex = 0; iindex < xmlNodeLst.Count; iindex++)
                {
                    oXmlNode = xmlNodeLst[iindex];
                    BatchObj = new Batch();
                    // OuterXml is passed here, so the batchobj wrapper is included.
                    // MasterScheduleAssembly passes InnerXml instead, so the two callers hand
                    // Batch different shapes.
                    BatchObj.LoadSerialization(oXmlNode.OuterXml);
                }

                xmlNodeLst = null;
            }
        }

        public void GetSerialization(System.Xml.XmlWriter oXmlTextWriter)
        {
            // The caller owns the writer. This method writes exactly one masterschedule element
            // and never flushes or closes the writer.
            oXmlTextWriter.WriteStartElement("masterschedule");

            System.Reflection.PropertyInfo[] aPropInfo = this.GetType().GetProperties();

            base.GetSerialization(oXmlTextWriter, this.GetType(), this, aPropInfo);

            if (this.BatchObj != null)
            {
                oXmlTextWriter.WriteStartElement("batchobj");
                // WriteRaw inserts the batch XML without escaping or checking it, so
                // GetSerialization on the batch must return well-formed markup.
                oXmlTextWriter.WriteRaw(BatchObj.GetSerialization());
                oXmlTextWriter.WriteEndElement();
            }

            oXmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Class Constructor
        /// </summary>
        public MasterSchedule()
        {
            m_ParentMasterScheduleID = new List<int>();
            m_gGroupingAssemblyInstruction = "";
            m_iScheduleID = 0;
            m_iDefaultViewID = 0;
            m_sName = "";
            m_iLeadTime = 0;
            // A new master schedule defaults to the Assembly schedule type.
            m_stScheduleType = ScheduleTypes.Assembly;
            m_bHasBatching = false;
            m_iSequence = 0;
            m_bHasLinealOptimization = false;
            m_bWOSort = false;
            // Schedules stays null until a caller assigns it, so callers must check for null
            // before iterating.
            m_oSchedules = null;
            m_bInvisible = false;
            m_bReleaseLocked = false;
            m_LinkToReportLists = new List<LinkToReport>();
            // BinsPerCart starts at -1 rather than 0.
            m_iBinsPerCart = -1;
            ReleaseChildAssembliesByWorkOrder = false;
            IncludeUnscheduledItems = false;
            m_sSecuritySetting = string.Empty;
            // Access is granted by default. This class does nothing to restrict it.
            CurrentUserCanAccess = true;
        }

        /// <summary>
        /// The report links are not serialized, so a saved and reloaded master schedule has an
        /// empty list.
        /// </summary>
        [Serialization(false)]
        public List<LinkToReport> LinkToReportLists
        {
            get
            {
                return m_LinkToReportLists;
            }
            set
            {
                m_LinkToReportLists = value;
            }
        }

        /// <summary>
        /// The parent IDs are not serialized either, so after a load the list is empty but never
        /// null.
        /// </summary>
        [Serialization(false)]
        public List<int> ParentMasterScheduleID
        {
            get
            {
                return m_ParentMasterScheduleID;
            }
            set
            {
                m_ParentMasterScheduleID = value;
            }
        }

        /// <summary>
        /// The instruction fields by which to group the assembly instructions by.
        /// </summary>
        public string GroupingAssemblyInstruction
        {
            get
            {
                return m_gGroupingAssemblyInstruction;
            }
            set
            {
                m_gGroupingAssemblyInstruction = value;
            }
        }

        /// <summary>
        /// A badly named property because it doesn't fit through the entire scheduling engine process
        /// It is used to set the initial Sort Sequence when an item is assigned to a schedule
        /// </summary>
        public bool ApplyWOSort
        {
            get
            {
                return m_bWOSort;
            }
            set
            {
                m_bWOSort = value;
            }
        }

        /// <summary>
        /// The primary key of the schedule for this MasterSchedule.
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
        /// The user-set name of this MasterSchedule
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
        /// The lenth of time that it takes to complete
        /// the work that this MasterSchedule represents
        /// in days.  This is used to calculate the auto-
        /// release target dates for each Schedule in this
        /// MasterSchedule.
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
        /// Flag to determine the lead time dates are set in the individual workcenters
        /// </summary>
        public bool LeadTimeSetInWorkcenters
        {
            get
            {
                return m_LeadTimeSetByWorkCenter;
            }
            set
            {
                m_LeadTimeSetByWorkCenter = value;
            }
        }

        /// <summary>
        /// The list of Schedules scheduled in this MasterSchedule.
        /// </summary>
        [Serialization(false)]
        public List<Schedule> Schedules
        {
            get
            {
                return m_oSchedules;
            }
            set
            {
                m_oSchedules = value;
            }
        }


        /// <summary>
        /// The assembly name which contains the Batching logic
        /// that is used for batch generation in this MasterSchedule.
        /// </summary>
        public string BatchingAssembly
        {
            get
            {
                return m_sBatchingAssembly;
            }
            set
            {
                m_sBatchingAssembly = value;
            }
        }


        /// <summary>
        /// The class name in the BatchingAssembly which contains the
        /// Batching logic.
        /// </summary>
        public string BatchingClass
        {
            get
            {
                return m_sBatchingClass;
            }
            set
            {
                m_sBatchingClass = value;
            }
        }


        /// <summary>
        /// The type of this schedule, one of: Manufacturing or Inspection.
        /// </summary>
        public ScheduleTypes ScheduleType
        {
            get
            {
                return m_stScheduleType;
            }
            set
            {
                m_stScheduleType = value;
            }
        }


        /// <summary>
        /// Flag to indicate if this MasterSchedule has any Batching capabilities.
        /// Batching capabilities must be indicated here in order for the rest to hang
        /// off this MasterSchedule work.
        /// </summary>
        public bool HasBatching
        {
            get
            {
                return m_bHasBatching;
            }
            set
            {
                m_bHasBatching = value;
            }
        }

        /// <summary>
        /// Flag to indicate if this MasterSchedule has any Lineal Optimization.
        /// </summary>
        public bool HasLinealOptimization
        {
            get
            {
                return m_bHasLinealOptimization;
            }
            set
            {
                m_bHasLinealOptimization = value;
            }
        }

        /// <summary>
        /// Indicates whether this schedule is visible in the entrie system.
        /// This is to determine templates which are to be used internally only
        /// </summary>
        public bool Invisible
        {
            get
            {
                return m_bInvisible;
            }
            set
            {
                m_bInvisible = value;
            }
        }

        /// <summary>
        /// Marks this schedule to be release-locked, or that no autorelease
        /// should ever be performed on it.
        /// </summary>
        public bool ReleaseLocked
        {
            get
            {
                return m_bReleaseLocked;
            }
            set
            {
                m_bReleaseLocked = value;
            }
        }

        /// <summary>
        /// Used to sort the MasterSchedules when they are displayed in the UI.
        /// </summary>
        public int Sequence
        {
            get
            {
                return m_iSequence;
            }
            set
            {
                m_iSequence = value;
            }
        }

        /// <summary>
        /// Outputs the name of this MasterSchedule.
        /// </summary>
        public override string ToString()
        {
            return m_sName;
        }

        /// <summary>
        /// The assembly name which contains the binning logic
        /// that is used for rebatching into bins in this MasterSchedule.
        /// </summary>
        public string BinningAssembly
        {
            get { return m_sBinningAssembly; }
            set { m_sBinningAssembly = value; }
        }


        /// <summary>
        /// The class name in the BinningAssembly which contains the
        /// Binning logic.
        /// </summary>
        public string BinningClass
        {
            get { return m_sBinningClass; }
            set { m_sBinningClass = value; }
        }

        /// <summary>
        /// The bins per cart to be used for this master schedule.
        /// </summary>
        public int BinsPerCart
        {
            get { return m_iBinsPerCart; }
            set { m_iBinsPerCart = value; }
        }

        /// <summary>
        /// The default view id to be used for this master schedule.
        /// </summary>
        public int DefaultViewID
        {
            get { return m_iDefaultViewID; }
            set { m_iDefaultViewID = value; }
        }

        /// <summary>        
        /// The flag to release child assemblies by related workorder
        /// </summary>
        public bool ReleaseChildAssembliesByWorkOrder { get; set; }

        /// <summary>        
        /// flag to view/create workorders if not available
        /// </summary>
        public bool IncludeUnscheduledItems { get; set; }

        /// <summary>
        /// Get/Set security settings for master schedule.
        /// </summary>
        public string SecuritySettings
        {
            get { return m_sSecuritySetting; }
            set { m_sSecuritySetting = value; }
        }

        /// <summary>
        /// Defined if the current user has access to this master schedule or not.
        /// </summary>
        public bool CurrentUserCanAccess { get; set; }

        /// <summary>
        /// RelatedParentScheduleId has no constructor default, so it starts at 0.
        /// </summary>
        public int RelatedParentScheduleId { get; set; }

    }
}
