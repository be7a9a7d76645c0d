/*
 * Turns a list of AssemblySequenceArray objects into XML and back. GetSerialization writes an
 * assemblysequenceslist root with a Version attribute and the list's own properties, then passes
 * the same writer to each item, which writes its own assemblysequencearray element inside an
 * assemblysequencearrays wrapper. LoadSerialization follows that same path and builds one new item
 * for each element it finds. A BaseSerialization helper is created at the start of each call and
 * dropped at the end, so no helper state carries from one call to the next.
 */
using TormeVex;
using System.Collections.Generic;
using System.Text;
using System.Xml;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// A list to hold AssemblySequenceArrays.
    /// </summary>
    public class AssemblySequencesList : List<AssemblySequenceArray>
    {
        #region "Methods"

        /// <summary>
        /// Non-null only while a load or write is running; each call that finishes normally sets it
        /// back to null.
        /// </summary>
        private BaseSerialization m_BaseSerialization;

        /// <summary>
        /// Loads the serializaton from an xml string.
        /// </summary>
        /// <param name="sXML">The serialized object.</param>
        public void LoadSerialization(string sXML)
        {
            if (m_BaseSerialization == null) m_BaseSerialization = new BaseSerialization();

            System.Reflection.PropertyInfo[] aPropInfo = this.GetType().GetProperties();

            // Item elements are read only when the base load reports success; otherwise the list
            // is left as it was.
            if (m_BaseSerialization.LoadSerialization(sXML, this.GetType(), this, aPropInfo))
            {
                System.Xml.XmlDocument oXmlDoc = new System.Xml.XmlDocument();
                oXmlDoc.LoadXml(sXML);

                System.Xml.XmlNodeList oXmlNodeLst = oXmlDoc.SelectNodes("//assemblysequenceslist/assemblysequencearrays/assemblysequencearray");

                for (int iindex = 0; iindex < oXmlNodeLst.Count; iindex++)
                {
                    System.Xml.XmlNode oXmlNode = oXmlNodeLst[iindex];
                    AssemblySequenceArray o = new AssemblySequenceArray();
                    o.LoadSerialization(oXmlNode.OuterXml);
                    // Items are appended and the list is never cleared first, so loading XML with
                    // 3 items into a list that already holds 2 leaves 5.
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

            oXmlTextWriter.WriteStartElement("assemblysequenceslist");
            oXmlTextWriter.WriteAttributeString("Version", m_BaseSerialization.Version.ToString());

            System.Reflection.PropertyInfo[] aPropInfo = this.GetType().GetProperties();

            m_BaseSerialization.GetSerialization(oXmlTextWriter, this.GetType(), this, aPropInfo);

            oXmlTextWriter.WriteStartElement("assemblysequencearrays", null);
            foreach (AssemblySequenceArray o in this)
            {
                o.GetSerialization(oXmlTextWriter);
            }

            oXmlTextWriter.WriteEndElement();

            oXmlTextWriter.WriteEndElement();

            // End the document.
            oXmlTextWriter.Flush();
            // The writer buffers into sb, so Flush and Close must run before sb.ToString() or the
            // returned string may be cut short.
            oXmlTextWriter.Close();

            m_BaseSerialization = null;

            return sb.ToString();
        }
        #endregion
    }
}
