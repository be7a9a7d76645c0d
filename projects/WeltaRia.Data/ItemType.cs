namespace WeltaRia.Data
{
    /// <summary>The kinds of item a series or series family lookup names.</summary>
    public enum ItemType
    {
        SERIES,
        SERIESFAMILY
    }
}
