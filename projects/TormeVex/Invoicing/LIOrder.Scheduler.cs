using System.Collections.Generic;

namespace TormeVex.Invoicing
{
    /// <summary>
    /// A sales order line as an invoice sees it: its quantities (ordered, shipped, canceled,
    /// invoiced before, in this invoice and to invoice now), its installation charges and the
    /// work orders that build it.
    /// </summary>
    public class LIOrder
    {
        public int LineItemMasterNumber { get; set; }
        public int LineNumber { get; set; }
        public ConfiguratorTypes ConfiguratorType { get; set; }
        public double Quantity { get; set; }
        public double QuantityShipped { get; set; }
        public double QuantityCanceled { get; set; }
        public double QuantityInvoiced { get; set; }
        public double QuantityInThisInvoice { get; set; }
        public double CurrentQuantityInvoiced { get; set; }
        public decimal InstallChargesInThisInvoice { get; set; }
        public decimal InvoicedInstallCharges { get; set; }
        public decimal InstallChargesToBeInvoiced { get; set; }
        public List<WorkOrderInfoForInvoicing> WorkOrders { get; set; } = new List<WorkOrderInfoForInvoicing>();
    }

    /// <summary>A work order of an invoiced line: its quantity, status and whether this invoice bills it.</summary>
    public class WorkOrderInfoForInvoicing
    {
        public int WorkOrderID { get; set; }
        public double WorkOrderQuantity { get; set; }
        public WorkOrderInfoEnum Status { get; set; }
        public bool Invoiced { get; set; }
    }

    public enum WorkOrderInfoEnum
    {
        NotCompleted = 0,
        Completed = 1,
    }
}
