namespace WeltaRia.Data
{
    /// <summary>The kinds of product tree node.</summary>
    public enum TreeNodeType
    {
        Normal,
        RetailGroup,
        WindowSet,
        Category,
    }
}
