/*
 * Carries one boneyard queue entry as plain auto-properties, with nothing computed: queue, item
 * and work-order IDs; quote, line and work-order numbers; a description; original and selected
 * item-location IDs; a location list string; and a part code.
 */
using System.Data.SqlClient;

using TormeVex;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    public class BoneyardQueueInfo
    {
        public BoneyardQueueInfo()
        {
        }

        public int BoneyardQueueID { get; set; }
        public int ItemMasterID { get; set; }
        public int WorkOrderID { get; set; }
        public string QuoteNumber { get; set; }
        public string LineNumber { get; set; }
        public string WorkOrderNumber { get; set; }
        public string Description { get; set; }
        public int OriginalItemLocationID { get; set; }
        public int SelectedItemLocationID { get; set; }
        public string ItemLocationsList { get; set; }

        public string PartCode { get; set; }
    }
}
