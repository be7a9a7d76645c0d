namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// Three count states, numbered 0 to 2 as the trailing comments show.
    /// </summary>
    public enum InventoryCountStatus
    {
        Inactive,  //0
        Active,    //1
        Closed     //2
    }
}
