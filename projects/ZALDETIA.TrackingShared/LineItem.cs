using System;
using System.Collections.Generic;
using TormeVex;
using TormeVex.Scheduling;

namespace ZALDETIA.TrackingShared
{
    /// <summary>Written from its callers (ZALDETIA.SchedulerNET's tracking display, its unlock and attribute dialogs): a
    /// line item of a sales order as tracking shows it, with its work orders.</summary>
    public class LineItem
    {
        public Guid LineItemID { get; set; }
        public Guid QuoteID { get; set; }
        public string SalesOrderNumber { get; set; } = string.Empty;
        public Guid LineItemMasterID { get; set; }
        public int LineItemMasterNumber { get; set; }
        public string LineItemMasterName { get; set; } = string.Empty;
        public int LineNumber { get; set; }
        public string Description { get; set; } = string.Empty;
        public ConfiguratorTypes ConfiguratorType { get; set; }
        public int Quantity { get; set; }
        public List<WorkOrder> WorkOrders { get; set; } = new List<WorkOrder>();

        /// <summary>The line item's number as the tracking crumbs show it: master and line joined by a dash ("100-1").</summary>
        public override string ToString()
        {
            return LineItemMasterNumber + "-" + LineNumber;
        }
    }
}
