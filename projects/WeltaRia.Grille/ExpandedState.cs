namespace WeltaRia
{
    /// <summary>Whether a question group shows open.</summary>
    public enum ExpandedState
    {
        Collapsed,
        Expanded,
        DefaultOpen
    }
}
