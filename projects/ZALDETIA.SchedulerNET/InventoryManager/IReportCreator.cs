namespace ZALDETIA.InventoryManager
{
    public interface IReportCreator
    {
    }
}
