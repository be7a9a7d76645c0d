using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>A line item's installation charges and their dealer and customer totals.</summary>
    public partial class ChargeList : List<Charge>
    {
        public ChargeList Clone()
        {
            ChargeList copy = new ChargeList();
            copy.AddRange(this);
            copy.WidthOverride = WidthOverride;
            copy.HeightOverride = HeightOverride;
            return copy;
        }

        /// <summary>Sum of the charges' dealer extended prices, set by ComputePricing.</summary>
        public decimal DealerTotal { get; private set; }
        /// <summary>Sum of the charges' customer extended prices, set by ComputePricing.</summary>
        public decimal CustomerTotal { get; private set; }

        /// <summary>
        /// Prices every charge for the line, per unit of the line and extended by the line's quantity:
        /// the dealer pays the parts its dealer charge type picks; the customer the parts its customer
        /// charge type picks, with the line's markup fraction (0.25 for 25%) as a markup on that dealer price or, for
        /// MarkupTypes.Margin, as the margin of the customer price. A canceled line prices to nothing
        /// unless IncludeCanceled; RoundToCents rounds each price to two places. The totals are the
        /// same in every user context.
        /// </summary>
        public void ComputePricing(clsLineItem LineItem, bool IncludeCanceled, MarkupTypes MarkupType, bool RoundToCents, UserContexts Context)
        {
            DealerTotal = 0;
            CustomerTotal = 0;
            if (!IncludeCanceled && LineItem.Canceled == CanceledStatus.Canceled)
            {
                return;
            }
            decimal mMarkup = (decimal)LineItem.MarkupPct;
            foreach (Charge oCharge in this)
            {
                oCharge.TotalDealerPrice = oCharge.PriceFor(oCharge.DealerChargeType);
                decimal mCustomerBase = oCharge.PriceFor(oCharge.CustomerChargeType);
                if (MarkupType == MarkupTypes.Margin)
                {
                    oCharge.TotalCustomerPrice = mMarkup < 1 ? mCustomerBase / (1 - mMarkup) : mCustomerBase;
                }
                else
                {
                    oCharge.TotalCustomerPrice = mCustomerBase * (1 + mMarkup);
                }
                if (RoundToCents)
                {
                    oCharge.TotalDealerPrice = decimal.Round(oCharge.TotalDealerPrice, 2);
                    oCharge.TotalCustomerPrice = decimal.Round(oCharge.TotalCustomerPrice, 2);
                }
                oCharge.DealerExtendedPrice = oCharge.TotalDealerPrice * (decimal)LineItem.Quantity;
                oCharge.CustomerExtendedPrice = oCharge.TotalCustomerPrice * (decimal)LineItem.Quantity;
                DealerTotal += oCharge.DealerExtendedPrice;
                CustomerTotal += oCharge.CustomerExtendedPrice;
            }
        }
    }
}
