namespace WeltaRia.WebCommon
{
    /// <summary>
    /// Declares an enum with no named members; only default 0 exists.
    /// </summary>
    public enum LimitedActionsAcceptedActions
    {
    }
}
