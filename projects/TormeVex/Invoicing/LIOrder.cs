using System.Collections;
using System.Collections.Generic;

namespace TormeVex.Invoicing
{
    /// <summary>The state of a work order of an invoiced line item.</summary>
    public enum WorkOrderInfoEnum
    {
        Open,
        Completed,
        Shipped,
        Invoiced,
        Canceled
    }

    /// <summary>A work order of an invoiced line item: its quantity and state.</summary>
    public class WorkOrderInfoForInvoicing
    {
        public int WorkOrderID { get; set; }
        public string WorkOrderNumber { get; set; } = string.Empty;
        public double WorkOrderQuantity { get; set; }
        public WorkOrderInfoEnum Status { get; set; }
    }

    /// <summary>
    /// A line item of a sales order on an invoice: its quantities (ordered, shipped, affirmed,
    /// invoiced, canceled, on this invoice), the dealer's and the customer's prices with their
    /// discounts and charges, and its work orders.
    /// </summary>
    public class LIOrder
    {
        public System.Guid LineItemID { get; set; }
        public string LineItemMasterNumber { get; set; } = string.Empty;
        public int LineNumber { get; set; }
        public string Description { get; set; } = string.Empty;
        public ConfiguratorTypes ConfiguratorType { get; set; }
        public bool IsReturn { get; set; }
        public bool ManufacturingNotRequired { get; set; }
        public bool HasBeenAffirmed { get; set; }
        public bool HasAdjustedReturnUnits { get; set; }
        public List<WorkOrderInfoForInvoicing> WorkOrders { get; set; } = new List<WorkOrderInfoForInvoicing>();

        public double Quantity { get; set; }
        public double QuantityShipped { get; set; }
        public double QuantityAffirmed { get; set; }
        public double QuantityInvoiced { get; set; }
        public double QuantityCanceled { get; set; }
        public double QuantityInThisInvoice { get; set; }
        /// <summary>The quantity this invoice bills (negative for a return).</summary>
        public double CurrentQuantityInvoiced { get; set; }

        public double DealerPrice { get; set; }
        public double DealerExtendedPrice { get; set; }
        public double DealerPriceDiscount { get; set; }
        public bool DealerTaxExempt { get; set; }
        public double DealerFreight { get; set; }
        public double DealerShippingChargeDiscount { get; set; }
        public TaxCalculationTypes DealerFreightTaxable { get; set; }
        public double DealerHandling { get; set; }
        public double DealerHandlingChargeDiscount { get; set; }
        public TaxCalculationTypes DealerHandlingTaxable { get; set; }
        public double DealerMisc { get; set; }
        public double DealerMiscChargeDiscount { get; set; }
        public TaxCalculationTypes DealerMiscTaxable { get; set; }

        public double CustomerPrice { get; set; }
        public double CustomerExtendedPrice { get; set; }
        public double CustomerPriceDiscount { get; set; }
        public double CustomerPriceDiscountForChargeCalculation { get; set; }
        public bool IsCustomerTaxExempt { get; set; }
        public double FreightCharge { get; set; }
        public double FreightPct { get; set; }
        public bool IsFreightTaxable { get; set; }
        public double CustomerFreightAmountDiscount { get; set; }
        public double LaborCharge { get; set; }
        public double LaborPct { get; set; }
        public bool IsLaborTaxable { get; set; }
        public double CustomerLaborAmountDiscount { get; set; }
        public double ExtraCharges { get; set; }
        public double Tax3 { get; set; }
        public double Tax4 { get; set; }
        public double UnitRetention { get; set; }

        public double TotalCustomerInstallCharges { get; set; }
        public double TotalDealerInstallCharges { get; set; }
        public double InvoicedInstallCharges { get; set; }
        public double InstallChargesInThisInvoice { get; set; }
        public decimal InstallChargesToBeInvoiced { get; set; }

        /// <summary>
        /// What the returned units come to: the customer's or the dealer's price times the quantity
        /// on this invoice, or times the whole returned quantity (a return's quantities are negative).
        /// </summary>
        public double ReturnPrice(bool CurrentInvoiceOnly, bool UseCustomerPrice)
        {
            double price = UseCustomerPrice ? CustomerPrice : DealerPrice;
            return price * (CurrentInvoiceOnly ? CurrentQuantityInvoiced : Quantity);
        }
    }

    /// <summary>An invoice's line items: the list the invoicing screens index and cast as they read it.</summary>
    public class LIOrderList : ArrayList
    {
        public new LIOrder this[int index]
        {
            get { return (LIOrder)base[index]; }
            set { base[index] = value; }
        }
    }
}
