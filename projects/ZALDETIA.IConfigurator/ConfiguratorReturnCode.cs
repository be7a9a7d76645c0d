namespace WeltaRia
{
    /// <summary>How a configurator call ended, as the caller reads it from ReturnCode.</summary>
    public enum ConfiguratorReturnCode
    {
        Success,
        ReturnToCaller,
        ForceNomenclaturePKTest,
        Finished,
        Cancelled,
        Error,
    }
}
