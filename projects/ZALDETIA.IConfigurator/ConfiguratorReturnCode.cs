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
        UserClosed,
        Switch,
        DoLineItemMaster,
        ReturnData,
        FailureOrCanceled,
        Accept = Finished,
        Accepted = Finished,
        Cancel = Cancelled,
        Fail = Error,
        SwitchConfigurators = Switch,
    }
}
