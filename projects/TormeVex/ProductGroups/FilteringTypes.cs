namespace TormeVex.ProductGroups
{
    /// <summary>Whether product groups hide an object, and why.</summary>
    public enum FilteringTypes
    {
        NotFiltered = 0,
        FilteredBecauseOfProductGroupDates = 1,
        NoFiltering_GroupNotExpiredYet,
        Display,
        Hide,
        Suppress,
        InvalidType,
        Product,
        None,
        Include,
        ShowAsAvailable,
        ShowAsHidden,
        InProductGroupExcluded,
        FilterTypeNoFilter,
        FilterTypeAllow,
        NoFiltering,
        SuppressInternalData,
        NormalDisplay,
        CaseSenstive,
        Visible,
        ReadOnlyValue,
        OnlyVendorApproved,
        Exclude,
        Show
    }
}
