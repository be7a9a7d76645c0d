namespace WeltaRia
{
    /// <summary>The warranties a brand offers.</summary>
    public partial class WarrantyList
    {
    }
}
