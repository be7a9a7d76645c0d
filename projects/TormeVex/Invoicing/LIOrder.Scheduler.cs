using System.Collections;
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
        public string Description { get; set; } = string.Empty;
        public bool IsReturn { get; set; }
        public bool HasBeenAffirmed { get; set; }
        public bool HasAdjustedReturnUnits { get; set; }
        public bool ManufacturingNotRequired { get; set; }
        public double QuantityAffirmed { get; set; }
        public double CustomerPrice { get; set; }
        public double CustomerPriceDiscount { get; set; }
        public double CustomerPriceDiscountForChargeCalculation { get; set; }
        public double CustomerExtendedPrice { get; set; }
        public double DealerPrice { get; set; }
        public double DealerPriceDiscount { get; set; }
        public double DealerExtendedPrice { get; set; }
        public double ExtraCharges { get; set; }
        public double UnitRetention { get; set; }
        public double FreightPct { get; set; }
        public double FreightCharge { get; set; }
        public double CustomerFreightAmountDiscount { get; set; }
        public double LaborPct { get; set; }
        public double LaborCharge { get; set; }
        public double CustomerLaborAmountDiscount { get; set; }
        public bool IsFreightTaxable { get; set; }
        public bool IsLaborTaxable { get; set; }
        public double DealerFreight { get; set; }
        public double DealerShippingChargeDiscount { get; set; }
        public TaxCalculationTypes DealerFreightTaxable { get; set; }
        public double DealerHandling { get; set; }
        public double DealerHandlingChargeDiscount { get; set; }
        public TaxCalculationTypes DealerHandlingTaxable { get; set; }
        public double DealerMisc { get; set; }
        public double DealerMiscChargeDiscount { get; set; }
        public TaxCalculationTypes DealerMiscTaxable { get; set; }
        public bool IsCustomerTaxExempt { get; set; }
        public bool DealerTaxExempt { get; set; }
        public double Tax1 { get; set; }
        public double Tax2 { get; set; }
        public double Tax3 { get; set; }
        public double Tax4 { get; set; }
        public decimal TotalCustomerInstallCharges { get; set; }
        public decimal TotalDealerInstallCharges { get; set; }
        public List<WorkOrderInfoForInvoicing> WorkOrders { get; set; } = new List<WorkOrderInfoForInvoicing>();
        /// <summary>The price credited for one returned unit.</summary>
        public double ReturnUnitPrice { get; set; }

        /// <summary>
        /// The credit of a return line: the unit return price (PerUnit), or that price times the
        /// units this invoice takes (CurrentInvoiceOnly) or all the units affirmed returned.
        /// </summary>
        public double ReturnPrice(bool CurrentInvoiceOnly, bool PerUnit)
        {
            if (PerUnit)
                return ReturnUnitPrice;
            return ReturnUnitPrice * (CurrentInvoiceOnly ? CurrentQuantityInvoiced : QuantityAffirmed);
        }
    }

    /// <summary>An invoice's line orders; the indexer gives them typed.</summary>
    public class LIOrderCollection : ArrayList
    {
        public new LIOrder this[int index]
        {
            get { return (LIOrder)base[index]; }
            set { base[index] = value; }
        }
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
