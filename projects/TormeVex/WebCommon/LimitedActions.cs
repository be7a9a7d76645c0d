namespace WeltaRia.WebCommon
{
    public enum LimitedActions
    {
    }
}
