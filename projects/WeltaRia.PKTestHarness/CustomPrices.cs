namespace WeltaRia.PKTestHarness
{
    /// <summary>
    /// The quote's customer totals the harness sums over its lines and setup charges
    /// (ComputeTotalSalesNFreightNLabor); HasDiscount tells that the lines were discounted, not
    /// marked up.
    /// </summary>
    internal struct CtrCustomPrice
    {
        public double TotalCost;
        public double TotalMarkup;
        public double TotalSalesTax;
        public double TotalLaborCharge;
        public double TotalFreightCharge;
        public double TotalDiscount;
        public bool HasDiscount;
    }

    /// <summary>
    /// The quote's dealer totals the harness sums over its lines and setup charges.
    /// </summary>
    internal struct DlrCustomPrice
    {
        public double TotalCost;
        public double TotalMiscCharge;
        public double TotalSalesTax1;
        public double TotalSalesTax2;
        public double TotalHandlingCharge;
        public double TotalFreightCharge;
    }
}
