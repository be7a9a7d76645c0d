namespace WeltaRia.BusinessLogic
{
    /// <summary>What a window set is added to a window group as.</summary>
    public enum EUnitType
    {
        Custom,
        LeftHanded,
        WindowCall,
        WindowSet,
        eUT_HRU,
    }
}
