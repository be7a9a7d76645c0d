namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// Defines what methods are used to order material against inventory
    /// </summary>
    public enum InventoryRequestMethods : byte
    {
        /// <summary>
        /// Stored as a byte. None, 0, means inventory is not ordered against.
        /// </summary>
        None,  //0
        Transfer,  //1
        InternalRequisition,  //2
        AsRequired
    }
}
