namespace WeltaRia.BusinessLogic
{
    /// <summary>What the user may do to the units of a mulled window group.</summary>
    public enum MullingActions
    {
        AddUnit,
        AddCopyOfUnit,
        AddCopyOfPartialUnit,
        EditUnit,
        RemoveUnit,
        MullItAll,
        SyncAndMullWindowSetToThis,
        MullAndCopySingleUnit,
        MullAndCopyWindowSetWhole,
    }
}
