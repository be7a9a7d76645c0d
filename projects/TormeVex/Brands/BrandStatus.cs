namespace TormeVex.Brands
{
    /// <summary>A brand's state, stored as an int; Unknown also means no status filter.</summary>
    public enum BrandStatus
    {
        Unknown = 0,
        Active = 1,
        // The brands that opted in to this version's data (LineItemOptions' connection lookup).
        OptedIn = 2,
        AllBrands = Unknown,
    }
}
