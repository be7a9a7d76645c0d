namespace TormeVex.ProductGroups
{
    /// <summary>Whether product groups hide an object, and why.</summary>
    public enum FilteringTypes
    {
        NotFiltered = 0,
        FilteredBecauseOfProductGroupDates = 1
    }
}
