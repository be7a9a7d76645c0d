namespace TormeVex.NameValue
{
    public static partial class Pricing
    {
        /// <summary>Prices the quote with the parameters and sets its dealer and customer totals, taxes and charges (the PK test harness's touch quote assessments on finishing).</summary>
        public static void ProcessQuoteTotals(TormeVex.Quotation.clsQuotation Quote, TormeVex.Quotation.QuotePricingParams Params)
        {
            TormeVex.Quotation.QuotePricingTotals totals = GetQuoteTotals(Quote, Params);
            Quote.TotalDealerPrice = totals.DealerGrandTotal;
            Quote.TotalDealerPriceWithoutDiscount = totals.DealerGrandTotalWithoutDiscount;
            Quote.TotalCustomerPrice = totals.CustomerGrandTotal;
            Quote.TotalCustomerPriceWithoutDiscount = totals.CustomerGrandTotalWithoutDiscount;
            Quote.CalculateDiscountAmount();
            Quote.CalculateDiscountPercent();
            UpdateDealerTaxAndChargeTotalsOnQuote(Quote, totals);
        }
    }
}
