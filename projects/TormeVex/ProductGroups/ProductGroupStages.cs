namespace TormeVex.ProductGroups
{
    /// <summary>The stage whose dates an availability check uses.</summary>
    public enum ProductGroupStages
    {
        Quote,
        Order,
        Ship
    }
}
