namespace WeltaRia
{
    /// <summary>How a configurator call ended, as the caller reads it from ReturnCode.</summary>
    public enum ConfiguratorReturnCode
    {
        Success,
        ReturnToCaller,
        ForceNomenclaturePKTest,
        Cancelled,
        Error,
        UserClosed,
        DoLineItemMaster = 7,
        FailureOrCanceled,
        // A configuration the user accepted: WeltaRia.Client sets Accepted or Success and reads ReturnData or Success for it.
        Finished = Success,
        ReturnData = Success,
        Accept = Finished,
        Accepted = Finished,
        Cancel = Cancelled,
        Fail = Error,
        // WeltaRia.Client asks its caller for another configurator with Switch (a new line) or SwitchConfigurators (an edit); ZALDETIA.CallOldParadigm reads that as ReturnToCaller.
        Switch = ReturnToCaller,
        SwitchConfigurators = Switch,
    }
}
