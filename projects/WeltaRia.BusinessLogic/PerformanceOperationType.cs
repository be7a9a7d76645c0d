namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// A kind of configurator operation whose clicks and processing time are counted.
    /// </summary>
    public enum PerformanceOperationType
    {
    }
}
