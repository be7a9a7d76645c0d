/*
 * Holds a list of MasterScheduleAssembly objects plus one extra MasterScheduleAssembly kept
 * outside the list, and turns both into XML and back. GetSerialization writes a
 * masterscheduleassemblylist root with a Version attribute and the base-serialized properties. It
 * then writes every item under a masterscheduleassemblys wrapper and the extra instance under
 * masterscheduleassemblyproperty. LoadSerialization clears the list, builds one item for each
 * element in the first wrapper, and replaces the extra instance from the second. A new
 * BaseSerialization helper serves each call and is dropped when the call ends.
 */
using TormeVex;
using System.Collections.Generic;
using System.Text;
using System.Xml;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// A list to hold a MasterScheduleAssemblyList.
    /// </summary>
    public class MasterScheduleAssemblyList : List<MasterScheduleAssembly>
    {
        #region "Members"

        /// <summary>
        /// Created in the constructor, so a new list writes a masterscheduleassemblyproperty
        /// element unless this is set to null.
        /// </summary>
        private MasterScheduleAssembly m_oMasterScheduleAssembly;
        
        #endregion

        private BaseSerialization m_BaseSerialization;

        /// <summary>
        /// Gets the MasterScheduleAssembly object.
        /// </summary>
        public MasterScheduleAssembly oMasterScheduleAssembly
        {
            get { return m_oMasterScheduleAssembly; }
            set { m_oMasterScheduleAssembly = value; }
        }

        /// <summary>
        /// Class constructor.
        /// </summary>
        public MasterScheduleAssemblyList()
        {
            m_oMasterScheduleAssembly = new MasterScheduleAssembly();
        }


        /// <summary>        
        /// Loads the serializaton from an xml string.        
        /// </summary>        
        /// <param name="sXML">The serialized object.</param>        
        public void LoadSerialization(string sXML)
        {
            if (m_BaseSerialization == null) m_BaseSerialization = new BaseSerialization();

            System.Reflection.PropertyInfo[] aPropInfo = this.GetType().GetProperties();

            // List elements and the extra instance are read only when the base load reports
            // success; otherwise both are left untouched.
            if (m_BaseSerialization.LoadSerialization(sXML,
                                                    this.GetType(),
                                                    this,
                                                    aPropInfo))
            {
                System.Xml.XmlDocument oXmlDoc = new System.Xml.XmlDocument();
                oXmlDoc.LoadXml(sXML);

                // The extra instance sits under masterscheduleassemblyproperty, not under
                // masterscheduleassemblys, so this path does not pick it up as a list item.
                System.Xml.XmlNodeList oXmlNodeLst = oXmlDoc.SelectNodes("//masterscheduleassemblylist/masterscheduleassemblys/masterscheduleassembly");
                // Loading replaces the items here instead of appending to them as the other list
                // classes do.
                base.Clear();

                for (int iindex = 0; iindex < oXmlNodeLst.Count; iindex++)
                {
                    System.Xml.XmlNode oXmlNode = oXmlNodeLst[iindex];
                    MasterScheduleAssembly o = new MasterScheduleAssembly();
                    // Each item receives its node's OuterXml, whose root is
                    // masterscheduleassembly, as the item's absolute root path requires.
                    o.LoadSerialization(oXmlNode.OuterXml);
                    base.Add(o);
                }

                System.Xml.XmlNode o1 = oXmlDoc.SelectSingleNode("//masterscheduleassemblylist/masterscheduleassemblyproperty");

                // When the property element is absent, the previous instance is kept rather than
                // reset.
                if (o1 != null)
                {
                    //clear the previous instance
                    oMasterScheduleAssembly = new MasterScheduleAssembly();
                    //Load the instance with value
                    oMasterScheduleAssembly.LoadSerialization(o1.InnerXml);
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

            oXmlTextWriter.WriteStartElement("masterscheduleassemblylist");
            oXmlTextWriter.WriteAttributeString("Version", m_BaseSerialization.Version.ToString());

            System.Reflection.PropertyInfo[] aPropInfo = this.GetType().GetProperties();

            m_BaseSerialization.GetSerialization(oXmlTextWriter,
                                                 this.GetType(),
                                                 this,
                                                 aPropInfo);

            //write list objects
            oXmlTextWriter.WriteStartElement("masterscheduleassemblys", null);
            foreach (MasterScheduleAssembly o in this)
            {               
                o.GetSerialization(oXmlTextWriter);
            }
            oXmlTextWriter.WriteEndElement();

            if (m_oMasterScheduleAssembly != null)
            {
                oXmlTextWriter.WriteStartElement("masterscheduleassemblyproperty", null);
                m_oMasterScheduleAssembly.GetSerialization(oXmlTextWriter);
                oXmlTextWriter.WriteEndElement();
            }

            oXmlTextWriter.WriteEndElement();

            // End the document.
            oXmlTextWriter.Flush();
            // Flush and Close run before sb.ToString() so all buffered output is in the builder.
            oXmlTextWriter.Close();

            m_BaseSerialization = null;

            return sb.ToString();
        }

    }
}
