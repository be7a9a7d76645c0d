using System.Collections.Generic;
using System;
using System.Xml;
using TormeVex.NameValue;

namespace TormeVex
{
    /// <summary>The client a configurator works for, written as one clientinfo element.</summary>
    public partial class ClientInfo
    {
        private readonly string[] m_sExtraFields = new string[25];

        /// <summary>Sets the client's extra field number index (1 to 25).</summary>
        public void set_ExtraField(int index, string value)
        {
            m_sExtraFields[index - 1] = value;
        }

        public Guid ClientID { get; set; }
        public string IntegrationID { get; set; }
        public string IntegrationID2 { get; set; }

        /// <summary>The client groupings the client belongs to.</summary>
        public ClientGroupingList Groupings { get; set; }

        /// <summary>The client's parent clients.</summary>
        public NameGUIDList ParentClientIDs { get; set; } = new NameGUIDList();

        public void GetSerialization(XmlWriter myXmlTextWriter)
        {
            myXmlTextWriter.WriteStartElement("clientinfo");
            new BaseSerialization().GetSerialization(myXmlTextWriter, GetType(), this, GetType().GetProperties());
            if (Groupings != null)
                myXmlTextWriter.WriteRaw(ModelData.ToXml(Groupings));
            myXmlTextWriter.WriteEndElement();
        }

        /// <summary>Reads a clientinfo element GetSerialization wrote: its simple members and groupings.</summary>
        public void LoadSerialization(XmlNode RootNode)
        {
            new BaseSerialization().LoadSerialization(RootNode.OuterXml, GetType(), this, GetType().GetProperties());
            XmlNode groupings = RootNode.SelectSingleNode("ArrayOfClientGrouping");
            if (groupings != null)
                ModelData.FromXml(Groupings = new ClientGroupingList(), groupings.OuterXml);
        }
    }
}
