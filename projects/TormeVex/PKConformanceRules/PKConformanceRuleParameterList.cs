using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace TormeVex.PKConformanceRules
{
    /// <summary>
    /// A rule's parameters: their values by name for the rules that look a value up, and, to a
    /// foreach, the parameters themselves, as the editor's data access saves them. In a rule list's
    /// XML each is a Parameter element with its name and value (XmlSerializer writes no dictionary).
    /// </summary>
    public class PKConformanceRuleParameterList : Dictionary<string, decimal>, IXmlSerializable
    {
        private readonly Dictionary<string, PKConformanceRuleParameter> m_oParameters = new Dictionary<string, PKConformanceRuleParameter>();

        public void Add(PKConformanceRuleParameter parameter)
        {
            this[parameter.Name] = parameter.Value;
            m_oParameters[parameter.Name] = parameter;
        }

        /// <summary>Each name's parameter, the one added under it or one made from the name, holding the value set last.</summary>
        public new IEnumerator<PKConformanceRuleParameter> GetEnumerator()
        {
            foreach (KeyValuePair<string, decimal> entry in (Dictionary<string, decimal>)this)
            {
                PKConformanceRuleParameter parameter;
                if (!m_oParameters.TryGetValue(entry.Key, out parameter))
                    parameter = new PKConformanceRuleParameter { Name = entry.Key };
                parameter.Value = entry.Value;
                yield return parameter;
            }
        }
    
        public XmlSchema GetSchema()
        {
            return null;
        }

        public void ReadXml(XmlReader reader)
        {
            bool empty = reader.IsEmptyElement;
            reader.ReadStartElement();
            if (empty)
                return;
            while (reader.MoveToContent() == XmlNodeType.Element)
            {
                Add(new PKConformanceRuleParameter { Name = reader.GetAttribute("Name"), Value = XmlConvert.ToDecimal(reader.GetAttribute("Value")) });
                reader.Skip();
            }
            reader.ReadEndElement();
        }

        public void WriteXml(XmlWriter writer)
        {
            foreach (KeyValuePair<string, decimal> entry in (Dictionary<string, decimal>)this)
            {
                writer.WriteStartElement("Parameter");
                writer.WriteAttributeString("Name", entry.Key);
                writer.WriteAttributeString("Value", XmlConvert.ToString(entry.Value));
                writer.WriteEndElement();
            }
        }
    }
}
