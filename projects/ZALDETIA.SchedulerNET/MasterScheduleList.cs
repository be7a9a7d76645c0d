/*
 * Serializes a list of MasterSchedule objects to XML and rebuilds the list from it.
 * GetSerialization writes a masterschedulelist root with a Version attribute and the
 * base-serialized properties. It then lets each MasterSchedule write its own masterschedule
 * element into a masterschedules wrapper on the same writer. LoadSerialization finds those
 * elements and loads each one into a new MasterSchedule. A BaseSerialization helper is created for
 * each call and dropped when it ends.
 */
using TormeVex;
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// A List of MasterSchedules.
    /// </summary>
    public class MasterScheduleList : List<MasterSchedule>
    {
        #region "Methods"

        private BaseSerialization m_BaseSerialization;

        /// <summary>
        /// Loads the serializaton from an xml string.
        /// </summary>
        /// <param name="sXML">The serialized object.</param>
        public void LoadSerialization(string sXML)
        {
            if (m_BaseSerialization == null) m_BaseSerialization = new BaseSerialization();

            System.Reflection.PropertyInfo[] aPropInfo = this.GetType().GetProperties();

            // Schedules are read only when the base load reports success; otherwise the list keeps
            // its current contents.
            if (m_BaseSerialization.LoadSerialization(sXML, this.GetType(), this, aPropInfo))
            {
                System.Xml.XmlDocument oXmlDoc = new System.Xml.XmlDocument();
                oXmlDoc.LoadXml(sXML);

                System.Xml.XmlNodeList oXmlNodeLst = oXmlDoc.SelectNodes("//masterschedulelist/masterschedules/masterschedule");

                for (int iindex = 0; iindex < oXmlNodeLst.Count; iindex++)
                {
                    System.Xml.XmlNode oXmlNode = oXmlNodeLst[iindex];
                    MasterSchedule oMasterSchedule = new MasterSchedule();
                    // Passing OuterXml keeps the masterschedule element itself, which
                    // MasterSchedule needs for its //masterschedule/batchobj lookup.
                    oMasterSchedule.LoadSerialization(oXmlNode.OuterXml);
                    // Appends without clearing, so each repeated load adds its schedules to the
                    // ones already held.
                    base.Add(oMasterSchedule);
                }

                oXmlNodeLst = null;
                oXmlDoc = null;

            }

            m_BaseSerialization = null;
        }

        /// <summary>
        /// Gets the xml serial.
        /// </summary>
        public string GetSerialization()
        {
            if (m_BaseSerialization == null) m_BaseSerialization = new BaseSerialization();

            StringBuilder sb = new StringBuilder();
            XmlWriter oXmlTextWriter = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());

            oXmlTextWriter.WriteStartElement("masterschedulelist");
            oXmlTextWriter.WriteAttributeString("Version", m_BaseSerialization.Version.ToString());

            System.Reflection.PropertyInfo[] aPropInfo = this.GetType().GetProperties();

            m_BaseSerialization.GetSerialization(oXmlTextWriter,
                                                 this.GetType(),
                                                 this,
                                                 aPropInfo);

            oXmlTextWriter.WriteStartElement("masterschedules", null);
            foreach (MasterSchedule oMasterSchedule in this)
            {
                oMasterSchedule.GetSerialization(oXmlTextWriter);
            }

            oXmlTextWriter.WriteEndElement();

            oXmlTextWriter.WriteEndElement();

            // End the document.
            oXmlTextWriter.Flush();
            // Closing before ToString ensures sb holds the whole document.
            oXmlTextWriter.Close();

            m_BaseSerialization = null;

            return sb.ToString();
        }

        #endregion
    }
}
