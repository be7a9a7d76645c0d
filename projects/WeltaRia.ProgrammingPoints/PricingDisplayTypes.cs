namespace WeltaRia.ProgrammingPoints
{
    /// <summary>Which price a PricingDisplayControl hook is asked to show.</summary>
    public enum PricingDisplayTypes
    {
        LineItemCustomerList,
        LineItemCustomerListExt,
        LineItemCustomerPrice,
        LineItemDealerList,
        LineItemDealerListExt,
        LineItemDealerPrice,
        LineItemManufacturerList,
        LineItemManufacturerListExt,
        LineItemManufacturerPrice
    }
}
