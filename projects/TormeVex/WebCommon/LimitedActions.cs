namespace WeltaRia.WebCommon
{
    public enum LimitedActions
    {
        GroupName,
        AssociatedSecurity,
        StatusName,
        StatusLevel,
        AcceptedActions,

    }
}
