using System.Collections.Generic;
using System.Text;
using System.Xml;

namespace TormeVex.Scheduling
{
    /// <summary>The work order groups of a shipment. Serialized as "workordergroups" holding one
    /// "workordergroup" element per group, each with its orders under "workorders".</summary>
    public class WorkOrderGroupList : List<WorkOrderGroup>
    {
        public WorkOrderGroupList CloneMe()
        {
            WorkOrderGroupList clone = new WorkOrderGroupList();
            foreach (WorkOrderGroup group in this)
                clone.Add(group.CloneMe());
            return clone;
        }

        public string GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            XmlWriter writer = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
            writer.WriteStartElement("workordergroups");
            foreach (WorkOrderGroup group in this)
            {
                writer.WriteStartElement("workordergroup");
                group.GetSerialization(writer, group.GetType(), group, group.GetType().GetProperties());
                writer.WriteStartElement("workorders");
                foreach (WorkOrder order in group.WorkOrders)
                    writer.WriteRaw(order.GetSerialization());
                writer.WriteEndElement();
                writer.WriteEndElement();
            }
            writer.WriteEndElement();
            writer.Flush();
            writer.Close();
            return sb.ToString();
        }

        /// <summary>Adds the groups of a "workordergroups" element written by GetSerialization.</summary>
        public void LoadSerialization(string sXml)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(sXml);
            foreach (XmlNode node in doc.DocumentElement.SelectNodes("workordergroup"))
            {
                WorkOrderGroup group = new WorkOrderGroup();
                group.LoadSerialization(node.OuterXml, group.GetType(), group, group.GetType().GetProperties());
                foreach (XmlNode orderNode in node.SelectNodes("workorders/workorder"))
                {
                    WorkOrder order = new WorkOrder();
                    order.LoadSerialization(orderNode.OuterXml);
                    group.WorkOrders.Add(order);
                }
                Add(group);
            }
        }
    }
}
