using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    /// <summary>
    /// The shipping screen that hosts 013's shipment editor and opens its report selection, in no part. The report selection
    /// names it only for the folder of its assembly, where the report data files are written.
    /// </summary>
    public class AdvancedShippingControl : UserControl
    {
    }
}
