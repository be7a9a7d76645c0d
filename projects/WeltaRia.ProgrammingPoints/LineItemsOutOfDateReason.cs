namespace WeltaRia.ProgrammingPoints
{
    /// <summary>Why a quote's lines are out of date (the names its callers use).</summary>
    public enum LineItemsOutOfDateReason
    {
        ProductKnowledge,
        BasePrice,
        LastTouched,
        HierarchyPost2005,
    }
}
