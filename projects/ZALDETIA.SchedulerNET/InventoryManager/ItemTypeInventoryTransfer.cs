namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// Four transfer item kinds; the order differs from ItemType, so Assembly is 2 here.
    /// </summary>
    public enum ItemTypeInventoryTransfer
    {
        Part,  //0
        WorkOrder,  //1
        Assembly,  //2
        Container  //3
    }
}
