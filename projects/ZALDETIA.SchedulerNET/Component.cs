using System;
using System.Text;
using System.Xml;
using TormeVex;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>A component of a line item scheduled on its own (a part built for an assembly);
    /// serialized as one "component" element of simple properties.</summary>
    public class Component : BaseSerialization
    {
        public Guid ComponentID { get; set; }
        public Guid LineItemID { get; set; }
        public string Name { get; set; } = string.Empty;
        public string Description { get; set; } = string.Empty;
        public double Quantity { get; set; }

        public string GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            XmlWriter writer = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
            writer.WriteStartElement("component");
            GetSerialization(writer, GetType(), this, GetType().GetProperties());
            writer.WriteEndElement();
            writer.Flush();
            writer.Close();
            return sb.ToString();
        }

        public void LoadSerialization(XmlNode node)
        {
            LoadSerialization(node.OuterXml);
        }

        public void LoadSerialization(string sXml)
        {
            LoadSerialization(sXml, GetType(), this, GetType().GetProperties());
        }
    }
}
