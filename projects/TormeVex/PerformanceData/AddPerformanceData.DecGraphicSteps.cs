namespace TormeVex.PerformanceData
{
    public partial class AddPerformanceData
    {
        /// <summary>A count of the brand's, as the DEC graphic steps (WeltaRia.DECGraphic.Steps) record it; records are written at once, so sending them asynchronously changes nothing.</summary>
        public void InsertPerformanceRecordOperationTotals(OperationType operation, bool fromConfigurator, ConfiguratorTypes configuratorType, int count,
            int brandID, bool doSendAsync)
        {
            InsertPerformanceRecordOperationTotals(operation, fromConfigurator, configuratorType, count, true, brandID);
        }
    }
}
