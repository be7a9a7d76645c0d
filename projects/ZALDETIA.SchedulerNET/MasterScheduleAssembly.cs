/*
 * Bundles a Batch, an AssemblySequencesList and a MasterSchedule with this object's own
 * properties, and moves the bundle to and from XML. GetSerialization writes a
 * masterscheduleassembly element holding the base-serialized properties, then one wrapper element
 * for each sub-object that is not null. The batchobj and assemblysequencesobj wrappers get the raw
 * string each sub-object builds for itself, while masterscheduleobj gets the MasterSchedule
 * element written through the same writer. LoadSerialization reads those wrappers back and hands
 * the inner XML of each to a new instance of the matching type.
 */
using TormeVex;
using TormeVex.Scheduling;
using System.Xml;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// A class to hold a MasterScheduleObj
    /// </summary>
    public class MasterScheduleAssembly : BaseSerialization
    {
        #region Members

        private Batch m_oBatchObj;
        /// <summary>
        /// Stays null after construction, unlike the other two sub-objects, so its wrapper is
        /// written only once something assigns or loads it.
        /// </summary>
        private MasterSchedule m_MasterScheduleObj;
        private AssemblySequencesList m_AssemblySequencesObj;

        #endregion

        /// <summary>
        /// Gets or sets the BatchObj object.
        /// </summary>
        [Serialization(false)]
        public Batch BatchObj
        {
            get { return m_oBatchObj; }
            set { m_oBatchObj = value; }
        }

        /// <summary>        
        /// Gets or sets the AssemblySequencesObj object.        
        /// </summary>        
        [Serialization(false)]
        public AssemblySequencesList AssemblySequencesObj
        {
            get { return m_AssemblySequencesObj; }
            set { m_AssemblySequencesObj = value; }
        }

        /// <summary>
        /// Gets or sets the MasterScheduleObj object.
        /// </summary>
        [Serialization(false)]
        public MasterSchedule MasterScheduleObj
        {
            get { return m_MasterScheduleObj; }
            set { m_MasterScheduleObj = value; }
        }

        /// <summary>
        /// Class construtor.
        /// </summary>
        public MasterScheduleAssembly()
        {
            // Both start non-null, so a new instance writes batchobj and assemblysequencesobj
            // wrappers even when nothing was assigned. On load, any wrapper absent from the XML
            // leaves these defaults in place.
            AssemblySequencesObj = new AssemblySequencesList();
            m_oBatchObj = new Batch();
        }

        /// <summary>
        /// Loads the serializaton from an xml string.
        /// </summary>
        /// <param name="sXml"></param>
        public void LoadSerialization(string sXml)
        {
            System.Reflection.PropertyInfo[] aPropInfo = this.GetType().GetProperties();

            System.Xml.XmlDocument doc = new XmlDocument();
            doc.LoadXml(sXml);
            System.Xml.XmlElement root = doc.DocumentElement;

            // The path starts at the document root, so the XML must have masterscheduleassembly as
            // its root element. The bool returned by the base load is not checked, so the
            // sub-objects below are read either way.
            System.Xml.XmlNode node = root.SelectSingleNode("/masterscheduleassembly");
            if (node != null) { base.LoadSerialization(node.OuterXml, this.GetType(), this, aPropInfo); }

            node = root.SelectSingleNode("/masterscheduleassembly/batchobj");
            if (node != null)
            {
                this.BatchObj = new Batch();
                // InnerXml strips the batchobj wrapper, so Batch receives exactly the string its
                // own GetSerialization produced.
                this.BatchObj.LoadSerialization(node.InnerXml);
            }

            node = root.SelectSingleNode("/masterscheduleassembly/assemblysequencesobj");
            if (node != null)
            {
                AssemblySequencesObj = new AssemblySequencesList();
                // The inner XML is the assemblysequenceslist document, which AssemblySequencesList
                // finds by its own root path.
                AssemblySequencesObj.LoadSerialization(node.InnerXml);
            }

            node = root.SelectSingleNode("/masterscheduleassembly/masterscheduleobj");
            if (node != null)
            {
                this.MasterScheduleObj = new MasterSchedule();
                // Its inner XML is the masterschedule element written below, which MasterSchedule
                // locates through its //masterschedule path.
                this.MasterScheduleObj.LoadSerialization(node.InnerXml);
            }
        }

        /// <summary>
        /// Gets the xml serial.
        /// </summary>
        /// <param name="oXmlTextWriter"></param>
        public void GetSerialization(XmlWriter oXmlTextWriter)
        {
            // Write start element
            oXmlTextWriter.WriteStartElement("masterscheduleassembly");

            System.Reflection.PropertyInfo[] aPropInfo = this.GetType().GetProperties();

            base.GetSerialization(oXmlTextWriter,
                                  this.GetType(),
                                  this,
                                  aPropInfo);

            if (this.BatchObj != null)
            {
                // Write startelement
                oXmlTextWriter.WriteStartElement("batchobj");
                oXmlTextWriter.WriteRaw(BatchObj.GetSerialization());
                oXmlTextWriter.WriteEndElement();
            }

            if (this.AssemblySequencesObj != null)
            {
                // Write startelement
                oXmlTextWriter.WriteStartElement("assemblysequencesobj");
                // WriteRaw inserts the string unescaped, so the nested list appears as real
                // elements rather than as text.
                oXmlTextWriter.WriteRaw(AssemblySequencesObj.GetSerialization());
                oXmlTextWriter.WriteEndElement();
            }

            if (this.MasterScheduleObj != null)
            {
                // Write startelement
                oXmlTextWriter.WriteStartElement("masterscheduleobj");
                // Unlike the two sub-objects above, the MasterSchedule writes straight into this
                // writer instead of returning a string.
                this.MasterScheduleObj.GetSerialization(oXmlTextWriter);
                oXmlTextWriter.WriteEndElement();
            }

            // Write close the aboject element
            oXmlTextWriter.WriteEndElement();
        }
    }
}
