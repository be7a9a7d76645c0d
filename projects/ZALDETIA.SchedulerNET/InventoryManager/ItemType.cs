namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// Three item kinds, numbered 0 to 2 as the trailing comments show.
    /// </summary>
    public enum ItemType
    {
        Part,  //0
        Assembly,  //1
        WorkOrder  //2
    }
}
