namespace WeltaRia
{
    /// <summary>The warranties a brand offers.</summary>
    public class WarrantyList
    {
    }
}
