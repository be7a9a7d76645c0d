namespace ZALDETIA.InventoryManager
{
    /// <summary>Lookups an inventory transaction needs to describe its changes.</summary>
    public interface IChangedDataDataAccess
    {
        string GetSubLocationName(int? SubLocationID);
    }
}
