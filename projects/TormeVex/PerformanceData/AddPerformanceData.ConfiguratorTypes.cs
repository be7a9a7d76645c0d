using System;

namespace TormeVex.PerformanceData
{
    public partial class AddPerformanceData
    {
        /// <summary>A record of no brand (brand 0), as the configurator's warm start writes it.</summary>
        public void InsertConfiguratorPerformanceRecordTimed(DateTime startTime, DateTime endTime, TimedInfoOperation operation,
            bool fromConfigurator, ConfiguratorTypes configuratorType, string identifier, Guid configuratorSessionID, bool recordBrand)
        {
            InsertConfiguratorPerformanceRecordTimed(startTime, endTime, operation, fromConfigurator, configuratorType, identifier, configuratorSessionID, recordBrand, 0);
        }

        /// <summary>A record of no brand (brand 0), as the configurator's warm start writes it.</summary>
        public void InsertPerformanceRecordOperationTotals(OperationType operation, bool fromConfigurator, ConfiguratorTypes configuratorType,
            int count, bool recordBrand)
        {
            InsertPerformanceRecordOperationTotals(operation, fromConfigurator, configuratorType, count, recordBrand, 0);
        }
    }
}
