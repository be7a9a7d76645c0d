using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>A line item's installation charges and their dealer and customer totals.</summary>
    public class InstallationChargeList : List<Charge>
    {
        /// <summary>Sum of the charges' dealer extended prices, set by ComputePricing.</summary>
        public decimal DealerTotal { get; private set; }
        /// <summary>Sum of the charges' customer extended prices, set by ComputePricing.</summary>
        public decimal CustomerTotal { get; private set; }

        /// <summary>
        /// Prices every charge for the line: per unit of the line its dealer price times its quantity,
        /// extended by the line's quantity; the customer price takes the line's markup percent as a
        /// markup on the dealer price or, for MarkupTypes.Margin, as the margin of the customer price.
        /// A canceled line prices to nothing unless IncludeCanceled; RoundToCents rounds each price to
        /// two places. The totals are the same in every user context.
        /// </summary>
        public void ComputePricing(clsLineItem LineItem, bool IncludeCanceled, MarkupTypes MarkupType, bool RoundToCents, UserContexts Context)
        {
            DealerTotal = 0;
            CustomerTotal = 0;
            if (!IncludeCanceled && LineItem.Canceled == CanceledStatus.Canceled)
            {
                return;
            }
            decimal mMarkup = (decimal)LineItem.MarkupPct / 100m;
            foreach (Charge oCharge in this)
            {
                oCharge.TotalDealerPrice = oCharge.DealerPrice * oCharge.Quantity;
                oCharge.DealerExtendedPrice = oCharge.TotalDealerPrice * (decimal)LineItem.Quantity;
                if (MarkupType == MarkupTypes.Margin)
                {
                    oCharge.TotalCustomerPrice = mMarkup < 1 ? oCharge.TotalDealerPrice / (1 - mMarkup) : oCharge.TotalDealerPrice;
                }
                else
                {
                    oCharge.TotalCustomerPrice = oCharge.TotalDealerPrice * (1 + mMarkup);
                }
                oCharge.CustomerExtendedPrice = oCharge.TotalCustomerPrice * (decimal)LineItem.Quantity;
                if (RoundToCents)
                {
                    oCharge.TotalDealerPrice = decimal.Round(oCharge.TotalDealerPrice, 2);
                    oCharge.DealerExtendedPrice = decimal.Round(oCharge.DealerExtendedPrice, 2);
                    oCharge.TotalCustomerPrice = decimal.Round(oCharge.TotalCustomerPrice, 2);
                    oCharge.CustomerExtendedPrice = decimal.Round(oCharge.CustomerExtendedPrice, 2);
                }
                DealerTotal += oCharge.DealerExtendedPrice;
                CustomerTotal += oCharge.CustomerExtendedPrice;
            }
        }
    }
}
