namespace WeltaRia
{
    /// <summary>
    /// The context a window group is made or converted in (ConvertLIMToWGParams.Context, AWindowGroup.Context).
    /// It stands in the model, under the namespace its business logic callers see, because the model's
    /// window group holds it and the model cannot reference WeltaRia.BusinessLogic.
    /// </summary>
    public enum WindowGroupContexts
    {
        None,
        Default = None,
        Copy,
        ConfiguratorRun,
        CartAdd,
        GlobalChanges,
        Update,
        WrkEstAsmFrame,
        StandardCreate,
        StandardModify,
    }
}
