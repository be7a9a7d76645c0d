using System;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET.Tracking
{
    /// <summary>A line item of a sales order as tracking shows it.</summary>
    public class LineItem
    {
        public Guid QuoteID { get; set; }
        public string SalesOrderNumber { get; set; } = string.Empty;
        public Guid LineItemMasterID { get; set; }
        public int LineItemMasterNumber { get; set; }
        public string LineItemMasterName { get; set; } = string.Empty;
        public Guid LineItemID { get; set; }
        public int LineNumber { get; set; }
        public string Description { get; set; } = string.Empty;
        public TormeVex.ConfiguratorTypes ConfiguratorType { get; set; }
    }
}
