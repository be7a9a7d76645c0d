namespace TormeVex.NameValue
{
    /// <summary>Why a price mod's value differs from its original value.</summary>
    public enum PriceModOverrideType
    {
        None = 0,
        ManualOverride = 1
    }
}
