namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// How a change of unit selection applies to the units already selected.
    /// </summary>
    public enum SelectionChangeType
    {
        Add,
        Remove,
        Toggle,
        Replace,
        RemoveAll,
    }
}
