namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// Starts at -1, so the default value 0 of this enum is MTS, not None.
    /// </summary>
    public enum ManufacturedType
    {
        None = -1, 
        MTS = 0, 
        MTO = 1,
        Manufactured,
        Neither,
        Unknown = 4,
        Internal = 5
    }
}
