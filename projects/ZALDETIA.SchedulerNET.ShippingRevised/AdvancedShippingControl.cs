using System;
using System.Linq;
using System.Windows.Forms;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    /// <summary>
    /// The shipping screen (written from its callers) that hosts the shipment editor and opens its report selection. The report selection
    /// names it only for the folder of its assembly, where the report data files are written; the shipment editor and its
    /// move dialog for the drop numbers of a shipment's groups.
    /// </summary>
    public class AdvancedShippingControl : UserControl
    {
        /// <summary>The highest drop number on the groups (0 when none), which new drops count up from.</summary>
        public static int FindGlobalDropNumber(WorkOrderGroupList Groups)
        {
            return Groups == null || Groups.Count == 0 ? 0 : Groups.Max(g => g.DropNumber);
        }

        /// <summary>The drop number of the client's group on the shipment; -1 when the client has none there.</summary>
        public static int GetDropNumberByClient(WorkOrderGroupList Groups, Guid ClientID)
        {
            WorkOrderGroup group = Groups == null ? null : Groups.FirstOrDefault(g => g.ClientID == ClientID && g.DropNumber > 0);
            return group == null ? -1 : group.DropNumber;
        }
    }
}
