/*
 * Transaction origins valued 0 to 10; the default, 0, is the first member, not None.
 */
namespace ZALDETIA.InventoryManager
{
    public enum TransactionSources
    {
        Calnovio,
        Container,
        Default,
        InventoryAdjustments,
        InventoryManager,
        MRP,
        MRPitemless,
        NA,
        None,
        Scheduler,
        WorkOrder
    }
}
