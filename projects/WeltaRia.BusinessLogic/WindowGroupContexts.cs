namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// The context a line item's window groups are converted in (ConvertLIMToWGParams.Context).
    /// </summary>
    public enum WindowGroupContexts
    {
        None,
    }
}
