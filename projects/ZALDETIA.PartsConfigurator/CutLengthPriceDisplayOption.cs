namespace ZALDETIA.PartsConfigurator
{
    /// <summary>How the price of a cut-length part is shown; read by name from the CutLengthPriceDisplay setting.</summary>
    public enum CutLengthPriceDisplayOption
    {
        Formula,
    }
}
