namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// How a configurator session whose performance is measured began.
    /// </summary>
    public enum PerformanceSessionInitType
    {
        SessionInitFinishAndNew,
        SessionInitStartCopy,
    }
}
