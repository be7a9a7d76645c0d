using TormeVex;
using TormeVex.Scheduling;
using System.Xml;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// All the Scheduling information for a Wrokorder.
    /// </summary>
    public class AssemblySequenceArray : BaseSerialization
    {
        #region "Members"

        private int m_SequenceNumber;
        private AssemblyStatus m_AssemblyStatus;
        private string m_WorkOrderNumber = string.Empty;
        /// <summary>
        /// The instruction list is created in the constructor, so it is never null unless a caller
        /// assigns null.
        /// </summary>
        private AssemblyInstructionList m_AssemblyInstructions;

        #endregion

        /// <summary>
        /// Called from BaseSerialization for the types it cannot load by itself.
        /// </summary>
        protected override void OnEventLoadSerialization(object Object, System.Type ClassName, string PropertyType, string PropertyName, SerializationType eSerializationType, string Value)
        {
            if (eSerializationType == SerializationType.Atomic)
            {
                if (PropertyType == "TormeVex.Scheduling.AssemblyStatus")
                {
                    // AssemblyStatus is stored as its integer value. Non-numeric text throws
                    // FormatException, and an integer with no matching member is still accepted as
                    // an undefined status value.
                    ClassName.GetProperty(PropertyName).SetValue(Object, (AssemblyStatus)System.Convert.ToInt32(Value), null);
                }
            }
        }

        /// <summary>
        /// Loads the serialization.
        /// </summary>
        /// <param name="sXml">The s XML.</param>
        public void LoadSerialization(string sXml)
        {
            System.Reflection.PropertyInfo[] aPropInfo = this.GetType().GetProperties();
 
            if (base.LoadSerialization(sXml, this.GetType(), this, aPropInfo))
            {
                System.Xml.XmlDocument oXmlDoc = new System.Xml.XmlDocument();
                System.Xml.XmlNode oXmlNode = null;

                oXmlDoc.LoadXml(sXml);

                //Load of assemblyinstruction
                System.Xml.XmlNodeList xmlNodeLst = oXmlDoc.SelectNodes("//assemblysequencearray/assemblysequencearrayassemblyinstruction");

                // Each matching instruction node replaces the previous one, so only the last is
                // kept. If no node matches, the list from the constructor is left in place.
                for (int i = 0; i < xmlNodeLst.Count; i++)
                {
                    oXmlNode = xmlNodeLst[i];
                    AssemblyInstructionList o = new AssemblyInstructionList();
                    // This overload takes the XmlNode itself, not its XML string.
                    o.LoadSerialization(oXmlNode);
                    this.AssemblyInstructions = o;
                }

                xmlNodeLst = null;
            }
        }

        /// <summary>
        /// Gets the serialization.
        /// </summary>
        /// <param name="oXmlTextWriter">The o XML text writer.</param>
        public void GetSerialization(XmlWriter oXmlTextWriter)
        {
            //Write start element
            oXmlTextWriter.WriteStartElement("assemblysequencearray");

            System.Reflection.PropertyInfo[] aPropInfo = this.GetType().GetProperties();

            base.GetSerialization(oXmlTextWriter, this.GetType(), this, aPropInfo);

            // Because the constructor creates an instruction list, this element is written even
            // when the list is empty.
            if (AssemblyInstructions != null)
            {
                // Write startelement
                oXmlTextWriter.WriteStartElement("assemblysequencearrayassemblyinstruction");
                // WriteRaw inserts the instruction XML without escaping it, so that output must be
                // well formed.
                oXmlTextWriter.WriteRaw(AssemblyInstructions.GetSerialization());
                oXmlTextWriter.WriteEndElement();
            }

            oXmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Gets or sets the parent assembly instance ID.
        /// </summary>
        /// <value>The parent assembly instance ID.</value>
        public int ParentAssemblyInstanceID { get; set; }

        ///class constructor
        public AssemblySequenceArray()
        {
            m_AssemblyInstructions = new AssemblyInstructionList();
        }

        /// <summary>
        /// assemblystatus is an enum for the status of the manufecturing of the object (complete,pending)
        /// </summary>
        public AssemblyStatus AssemblyStatus
        {
            get { return m_AssemblyStatus; }
            set { m_AssemblyStatus = value; }
        }

        /// <summary>
        /// define the assembly sequence number
        /// </summary>
        public int SequenceNumber
        {
            get { return m_SequenceNumber; }
            set { m_SequenceNumber = value; }
        }

        ///<summary>
        /// From External Work order arrangment (Primary Key for GetAssembly)
        /// </summary> 
        public string WorkOrderNumber
        {
            get { return m_WorkOrderNumber; }
            set { m_WorkOrderNumber = value; }
        }

        private int m_iMasterScheduleID;
        /// <summary>
        /// Gets or sets the master schedule ID.
        /// </summary>
        /// <value>The master schedule ID.</value>
        public int MasterScheduleID
        {
            get { return m_iMasterScheduleID; }
            set { m_iMasterScheduleID = value; }
        }

        private int m_iAssemblySequenceID;
        /// <summary>
        /// Gets or sets the assembly sequence ID.
        /// </summary>
        /// <value>The assembly sequence ID.</value>
        public int AssemblySequenceID
        {
            get { return m_iAssemblySequenceID; }
            set { m_iAssemblySequenceID = value; }
        }

        private int m_iWorkOrderID;
        /// <summary>
        /// Gets or sets the work order ID.
        /// </summary>
        /// <value>The work order ID.</value>
        public int WorkOrderID
        {
            get { return m_iWorkOrderID; }
            set { m_iWorkOrderID = value; }
        }

        //<summary>
        ///In Progress Instruction
        ///</summary> 
        [Serialization(false)]
        public AssemblyInstructionList AssemblyInstructions
        {
            get { return m_AssemblyInstructions; }
            set { m_AssemblyInstructions = value; }
        }

        /// <summary>        
        /// buffered data described by its owner window ID
        ///</summary>
        public System.Guid WindowID { get; set; }

        /// <summary>        
        /// Flag to release child assemblies by related workorder.
        /// </summary>
        public bool ReleaseChildAssembliesByWorkOrder { get; set; }
    }
}
