namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>
    /// A resource scheduling search view. No file of the tree names a view; the configuration
    /// gives it by name or number.
    /// </summary>
    public enum ResourceSchedulingSearchViews
    {
    }
}
