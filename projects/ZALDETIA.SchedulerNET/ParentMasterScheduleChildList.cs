/*
 * Serializes a list of child MasterSchedule objects to XML and back, in the same shape as the
 * master schedule list but under a parentmasterschedulechildlist root. Each schedule writes its
 * own masterschedule element inside a masterschedules wrapper, and loading creates one
 * MasterSchedule for each such element. The BaseSerialization helper lasts only for one call.
 */
using TormeVex;
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// A list of child masterschedules
    /// </summary>
    public class ParentMasterScheduleChildList : List<MasterSchedule>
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

            if (m_BaseSerialization.LoadSerialization(sXML, this.GetType(), this, aPropInfo))
            {
                System.Xml.XmlDocument oXmlDoc = new System.Xml.XmlDocument();
                oXmlDoc.LoadXml(sXML);

                // The path names the parentmasterschedulechildlist root, so XML written by
                // MasterScheduleList matches no nodes here, even though the wrapper and item names
                // are the same.
                System.Xml.XmlNodeList oXmlNodeLst = oXmlDoc.SelectNodes("//parentmasterschedulechildlist/masterschedules/masterschedule");

                for (int iindex = 0; iindex < oXmlNodeLst.Count; iindex++)
                {
                    System.Xml.XmlNode oXmlNode = oXmlNodeLst[iindex];
                    MasterSchedule o = new MasterSchedule();
                    o.LoadSerialization(oXmlNode.OuterXml);
                    // Loaded schedules are appended and existing entries stay.
                    base.Add(o);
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

            oXmlTextWriter.WriteStartElement("parentmasterschedulechildlist");
            // The Version attribute comes from the helper created at the start of this call.
            oXmlTextWriter.WriteAttributeString("Version", m_BaseSerialization.Version.ToString());

            System.Reflection.PropertyInfo[] aPropInfo = this.GetType().GetProperties();

            m_BaseSerialization.GetSerialization(oXmlTextWriter,
                                                 this.GetType(),
                                                 this,
                                                 aPropInfo);

            oXmlTextWriter.WriteStartElement("masterschedules", null);
            foreach (MasterSchedule o in this)
            {
                o.GetSerialization(oXmlTextWriter);
            }

            oXmlTextWriter.WriteEndElement();

            oXmlTextWriter.WriteEndElement();

            // End the document.
            oXmlTextWriter.Flush();
            oXmlTextWriter.Close();

            // Dropping the helper means the next call starts with a new one.
            m_BaseSerialization = null;

            return sb.ToString();
        }

        #endregion
    }
}
