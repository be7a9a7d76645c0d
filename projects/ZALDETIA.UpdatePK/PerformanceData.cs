using System.Collections.Generic;

namespace TormeVex.PerformanceData
{
    public enum OperationType
    {
        Configure,
        ChargeLine
    }

    /// <summary>The performance data the client records when RecordPerformanceData is on: null until the client sets it.</summary>
    public static class AddPerformanceDataStatic
    {
        public static AddPerformanceData AddPerformanceDataObject { get; set; }
    }

    /// <summary>Counts the operations of a session, by operation, configurator type and brand.</summary>
    public class AddPerformanceData
    {
        public Dictionary<string, int> OperationTotals { get; } = new Dictionary<string, int>();

        public void InsertPerformanceRecordOperationTotals(OperationType operation, bool success, ConfiguratorTypes configuratorType, object details, bool webQuote, string note, int brandID)
        {
            string key = operation + "|" + configuratorType + "|" + brandID + "|" + success;
            int total;
            OperationTotals.TryGetValue(key, out total);
            OperationTotals[key] = total + 1;
        }
    }
}
