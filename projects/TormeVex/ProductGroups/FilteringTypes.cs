namespace TormeVex.ProductGroups
{
    /// <summary>Whether product groups hide an object, and why.</summary>
    public enum FilteringTypes
    {
        NotFiltered = 0,
        FilteredBecauseOfProductGroupDates = 1,
        // The product group helper (TormeVex) returns only the two above; WeltaRia.Data reads "not filtered" under
        // these names too: the window sets pass on Display, the tree on NoFiltering_GroupNotExpiredYet,
        // the questions try their next key on None, the grilles on NoFiltering or FilterTypeNoFilter,
        // the mulls on Show.
        NoFiltering_GroupNotExpiredYet = NotFiltered,
        Display = NotFiltered,
        Hide = 4,
        Suppress,
        InvalidType,
        Product,
        None = NotFiltered,
        Include = 9,
        ShowAsAvailable,
        ShowAsHidden,
        InProductGroupExcluded,
        FilterTypeNoFilter = NotFiltered,
        FilterTypeAllow = 14,
        NoFiltering = NotFiltered,
        SuppressInternalData = 16,
        NormalDisplay,
        CaseSenstive,
        Visible,
        ReadOnlyValue,
        OnlyVendorApproved,
        Exclude,
        Show = NotFiltered
    }
}
