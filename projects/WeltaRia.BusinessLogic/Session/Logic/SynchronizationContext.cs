namespace WeltaRia.BusinessLogic
{
    /// <summary>Why a window set's data is synchronised with another's: a changed product selection, or a cloned unit.</summary>
    public enum SynchronizationContext
    {
        ChangeSelection,
        SyncCloned,
        Transformation,
        Service,
    }
}
