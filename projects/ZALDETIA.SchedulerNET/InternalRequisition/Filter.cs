/*
 * Holds filters, each an untyped value plus a FilterType, and turns lists of them into XML and
 * back through the reflection-driven BaseSerialization base. FilterList writes a filterlist root
 * with a Version attribute, then its own public properties, then a filters element in which each
 * Filter writes its public properties inside a filter element. Loading reverses this: the list
 * first hands the whole text to BaseSerialization, and only if that succeeds finds every filter
 * element and gives each one's markup to a new Filter. Each list call creates its own
 * BaseSerialization helper and drops it at the end.
 */
using System;
using System.Text;
using TormeVex;
using System.Reflection;
using System.Collections.Generic;
using ZALDETIA.SchedulerNET.InternalRequisition;
using System.Xml;

namespace ZALDETIA.SchedulerNET.InternalRequisition
{
    #region Filter
    public class Filter : BaseSerialization
    {
        public object m_Value;
        public object Value
        {
            get { return this.m_Value; }
            set { this.m_Value = value; }
        }

        public FilterType m_Type;
        public FilterType Type
        {
            get { return this.m_Type; }
            set { this.m_Type = value; }
        }

        #region Serialization
        /// <summary>
        /// Hook called for each entry read back during loading. Only Property entries whose
        /// recorded type name equals FilterType's full name are handled here, by parsing the text
        /// as an int and casting, so "2" becomes (FilterType)2. Non-numeric text makes
        /// Convert.ToInt32 throw a FormatException. Every other entry is left untouched by this
        /// override.
        /// </summary>
        protected override void OnEventLoadSerialization(object Object, Type ClassName, String PropertyType, String PropertyName, SerializationType eSerializationType, string Value)
        {
            if (eSerializationType == SerializationType.Property)
            {
                if (PropertyType == "ZALDETIA.SchedulerNET.InternalRequisition.FilterType") // this is an enum
                    ClassName.GetProperty(PropertyName).SetValue(Object, (FilterType)Convert.ToInt32(Value), null);
            }
        }

        /// <summary>
        /// Passes every public property of the runtime type, so properties that a subclass adds are
        /// loaded too.
        /// </summary>
        public void LoadSerialization(string sXml)
        {
            System.Reflection.PropertyInfo[] pi = this.GetType().GetProperties();
            base.LoadSerialization(sXml, this.GetType(), this, pi);
        }

        public void GetSerialization(System.Xml.XmlWriter oXmlTextWriter)
        {
            // The element name filter is what FilterList.LoadSerialization searches for, so the
            // two must stay in step.
            oXmlTextWriter.WriteStartElement("filter");
            PropertyInfo[] pi = this.GetType().GetProperties();
            base.GetSerialization(oXmlTextWriter, this.GetType(), this, pi);
            oXmlTextWriter.WriteEndElement();
        }
        #endregion
    }
    #endregion

    #region FilterList
    public class FilterList : List<Filter>
    {
        /// <summary>
        /// Created at the start of each serialization call and set back to null at its end, so no
        /// helper outlives a call.
        /// </summary>
        private BaseSerialization m_BaseSerialization;

        /// <summary>
        /// This indexer hides the one on List&lt;Filter&gt; and only forwards to it, so reads and
        /// writes behave exactly as on the base list.
        /// </summary>
        [SerializationAttribute(false)]
        public Filter this[int indexin]
        {
            get { return base[indexin]; }
            set { base[indexin] = value; }
        }

        #region Serialization
        public void LoadSerialization(string sXML)
        {
            if (m_BaseSerialization == null)
                m_BaseSerialization = new BaseSerialization();

            PropertyInfo[] oListPropertyInfo = this.GetType().GetProperties();
            // Filter items are read only when the base load reports success. Loaded filters are
            // appended to whatever the list already holds, so loading into a non-empty list keeps
            // the old entries.
            if (m_BaseSerialization.LoadSerialization(sXML, this.GetType(), this, oListPropertyInfo))
            {
                XmlDocument oXmlDocument = new XmlDocument();
                oXmlDocument.LoadXml(sXML);

                // The leading // matches filter elements at any depth under any filterlist/filters
                // pair, which covers the shape GetSerialization writes.
                XmlNodeList oXmlNodeList = oXmlDocument.SelectNodes("//filterlist/filters/filter");
                for (int iCounter = 0; iCounter < oXmlNodeList.Count; iCounter++)
                {
                    XmlNode _XmlNode = oXmlNodeList[iCounter];
                    Filter oFilter = new Filter();
                    // Each node's OuterXml is reparsed on its own, so the Filter sees a document
                    // whose root is filter.
                    oFilter.LoadSerialization(_XmlNode.OuterXml);

                    base.Add(oFilter);
                }

                oXmlNodeList = null;
            }

            m_BaseSerialization = null;
        }

        public string GetSerialization()
        {
            string sReturn = string.Empty;

            if (m_BaseSerialization == null)
                m_BaseSerialization = new BaseSerialization();

            StringBuilder oStringBuilder = new StringBuilder();
            XmlWriter oXmlTextWriter = System.Xml.XmlWriter.Create(oStringBuilder, XmlSettingHelper.GetSettings());
            oXmlTextWriter.WriteStartElement("filterlist");
            // The root carries a Version attribute taken from the helper, spelled with a capital
            // V.
            oXmlTextWriter.WriteAttributeString("Version", m_BaseSerialization.Version.ToString());
            PropertyInfo[] oListPropertyInfo = this.GetType().GetProperties();
            m_BaseSerialization.GetSerialization(oXmlTextWriter, this.GetType(), this, oListPropertyInfo);

            oXmlTextWriter.WriteStartElement("filters");
            foreach (Filter oFilter in this)
            {
                oFilter.GetSerialization(oXmlTextWriter);
            }
            oXmlTextWriter.WriteEndElement();
            oXmlTextWriter.WriteEndElement();

            // Flushing and closing the writer pushes all buffered output into the StringBuilder;
            // reading the builder before this could return a cut-off document.
            oXmlTextWriter.Flush();
            oXmlTextWriter.Close();
            m_BaseSerialization = null;
            sReturn = oStringBuilder.ToString();

            return sReturn;
        }
        #endregion
    }
    #endregion
}
