namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// Byte-backed triggers: None is 0, AutoKanBan 1 and MinMax 2.
    /// </summary>
    public enum InventoryRequestTrigger : byte
    {
        None,  //0
        AutoKanBan,  //1
        MinMax
    }
}
