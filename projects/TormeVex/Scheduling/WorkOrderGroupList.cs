using System;
using System.Linq;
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
    
        // What a drag of groups out of ZALDETIA.SchedulerNET.ShippingRevised's shipment editor hands back from the drop target: which control took them
        // ("baseShippingControl1", "advancedShippingControl1"), whether it did, and how (StatusMove 1 removed from the
        // shipment, 2 moved to ShipmentID).
        public string DragNDropTo { get; set; } = string.Empty;
        public bool DragNDropSuccess { get; set; }
        public int StatusMove { get; set; }
        public int ShipmentID { get; set; }

        /// <summary>Sorts the groups in place by ship zone, then drop number, then their Ordering (groups equal on all three keep their order).</summary>
        public void SortMe()
        {
            List<WorkOrderGroup> sorted = this.Select((group, index) => new { group, index })
                .OrderBy(x => x.group.ShippingZone2, StringComparer.CurrentCultureIgnoreCase).ThenBy(x => x.group.DropNumber)
                .ThenBy(x => x.group.Ordering).ThenBy(x => x.index).Select(x => x.group).ToList();
            Clear();
            AddRange(sorted);
        }
}
}
