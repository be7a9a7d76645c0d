/*
 * Serializes a scheduling batch to and from XML: its name, status, dates, notes and a list of
 * order Guids. GetSerialization() writes a batch root with a Version attribute. Inside it go a
 * batchproperty element, filled by the inherited reflection-based writer, and an orders element
 * with one order child per Guid. LoadSerialization(string) reads the same shape back. The
 * enum-typed Status is turned back from its stored number in the OnEventLoadSerialization
 * override.
 */
using System;
using System.Text;
using System.Xml;
using System.Collections.Generic;

using TormeVex;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    public class Batch : BaseSerialization
    {
        /// <summary>
        /// Written as the Version attribute on the batch root.
        /// </summary>
        private const int SERIALIZATION_VERSION = 1;

        private int m_iID;
        private string m_sName;
        private List<Guid> m_oOrderIDs;
        private ScheduleStatus m_eStatus;
        private DateTime m_dtStartDate;
        private DateTime m_dtCompletionDate;
        private string m_sNotes;

        /// <summary>
        /// ID 0 and the name "Unnamed" mark a batch not yet given real values. Status and the dates
        /// keep their type defaults.
        /// </summary>
        public Batch()
        {
            m_iID = 0;
            m_sName = "Unnamed";
            m_oOrderIDs = new List<Guid>();
            m_sNotes = "";
        }

        public Batch(string Name)
        {
            m_iID = 0;
            m_sName = Name;
            m_oOrderIDs = new List<Guid>();
            m_sNotes = "";
        }

        public Batch(int BatchID, string Name)
        {
            m_iID = BatchID;
            m_sName = Name;
            m_oOrderIDs = new List<Guid>();
            m_sNotes = "";
        }

        public int ID
        {
            get {return m_iID;}
            set {m_iID = value;}
        }

        public string Name
        {
            get {return m_sName;}
            set {m_sName = value;}
        }

        /// <summary>
        /// The order IDs go to XML by hand under the orders element in GetSerialization(), and they
        /// come back in LoadSerialization(string).
        /// </summary>
        [SerializationAttribute(false)]
        public List<Guid> OrderIDs
        {
            get {return m_oOrderIDs;}
            set { m_oOrderIDs = value;}
        }

        public ScheduleStatus Status
        {
            get {return m_eStatus;}
            set {m_eStatus = value;}
        }

        public DateTime StartDate
        {
            get {return m_dtStartDate;}
            set {m_dtStartDate = value;}
        }

        public DateTime CompletionDate
        {
            get {return m_dtCompletionDate;}
            set {m_dtCompletionDate = value;}
        }

        public string Notes
        {
            get { return m_sNotes; }
            set { m_sNotes = value; }
        }
        #region Serialization

        /// <summary>
        /// Expects the root to contain a batchproperty child. Its outer XML goes to the inherited
        /// loader together with the public property list. An orders element is optional.
        /// </summary>
        public void LoadSerialization(string sXml)
        {
            System.Reflection.PropertyInfo[] oProperties =
                this.GetType().GetProperties();

            XmlDocument oXmlDoc = new XmlDocument();
            oXmlDoc.LoadXml(sXml);
            XmlElement oRootNode = oXmlDoc.DocumentElement;

            XmlNode oNode = oRootNode.SelectSingleNode("batchproperty");
            this.LoadSerialization(oNode.OuterXml, this.GetType(), this, oProperties);

            oNode = oRootNode.SelectSingleNode("orders");
            // Without an orders element, the current OrderIDs are kept. With one, the list is
            // cleared first, so loaded IDs replace rather than append, and an empty orders element
            // leaves it empty.
            if (oNode != null)
            {
                this.OrderIDs.Clear();
                foreach (XmlNode oChildNode in oNode.ChildNodes)
                {
                    // Each order text must parse as a Guid. A malformed value makes the Guid
                    // constructor throw partway through, after the list was already cleared.
                    this.OrderIDs.Add(new Guid(oChildNode.InnerText));
                }
            }

        }

        /// <summary>
        /// Uses the element name batchproperty, the same name LoadSerialization(string) selects, so
        /// the two must stay in step.
        /// </summary>
        public void GetSerialization(System.Xml.XmlWriter oXmlTextWriter)
        {
            oXmlTextWriter.WriteStartElement("batchproperty");

            System.Reflection.PropertyInfo[] oProperties =
                this.GetType().GetProperties();
            this.GetSerialization(oXmlTextWriter, this.GetType(), this, oProperties);

            oXmlTextWriter.WriteEndElement();
        }

        protected override void OnEventLoadSerialization(object Object,
            System.Type ClassName, string PropertyType,
            string PropertyName, SerializationType eSerializationType, 
            string Value)
        {
            if (eSerializationType == SerializationType.Properties)
            {
                // Only ScheduleStatus properties are handled here. The text is parsed as an
                // integer and cast, so "2" becomes (ScheduleStatus)2.
                if (PropertyType == "ZALDETIA.SchedulerNET.ScheduleStatus")
                {
                    ClassName.GetProperty(PropertyName).SetValue(Object, (ScheduleStatus)Convert.ToInt32(Value), null);
                }
            }
        }

        public string GetSerialization()
        {
            StringBuilder oSB = new StringBuilder();
            XmlWriter oXmlTextWriter = XmlWriter.Create(oSB, XmlSettingHelper.GetSettings());

            oXmlTextWriter.WriteStartElement("batch");
            oXmlTextWriter.WriteAttributeString("Version", SERIALIZATION_VERSION.ToString());

            this.GetSerialization(oXmlTextWriter);

            oXmlTextWriter.WriteStartElement("orders");

            foreach(Guid oID in this.OrderIDs)
            {
                oXmlTextWriter.WriteStartElement("order");
                // Guid.ToString() gives the hyphenated form that new Guid(string) parses back on
                // load.
                oXmlTextWriter.WriteString(oID.ToString());
                oXmlTextWriter.WriteEndElement();
            }

            oXmlTextWriter.WriteEndElement();//orders

            oXmlTextWriter.WriteEndElement();//batch

            // Closing the writer before ToString puts all buffered output into the StringBuilder.
            oXmlTextWriter.Flush();
            oXmlTextWriter.Close();

            return oSB.ToString();
        }
        #endregion


    } //END class SchedulerNET.Batch
}
