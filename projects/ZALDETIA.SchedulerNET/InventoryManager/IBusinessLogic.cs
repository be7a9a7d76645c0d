using ZALDETIA.SchedulerNET;

namespace ZALDETIA.InventoryManager
{
    /// <summary>The inventory business logic the inventory application object loads by its
    /// configured assembly and class (BaseBusinessLogic or a customer's).</summary>
    public interface IBusinessLogic
    {
        void Initialize(string SqlConnectionString, string SchedulerConnString, string SchedulerDatabase,
            string BraberenConnString, string BraberenDatabase, TransactionSources TransactionSource, SchedulerConfiguration oSchedulerConfig);
    }
}
