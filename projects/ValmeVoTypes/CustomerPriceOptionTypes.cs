namespace ValmeVoTypes
{
    /// <summary>The price a customer price is worked out from.</summary>
    public enum CustomerPriceOptionTypes
    {
        ListPrice,
        DealerPrice
    }
}
