using System;
using TormeVex;
using TormeVex.PerformanceData;

namespace ZALDETIA.ApplicationObject
{
    /// <summary>The application object's members ParadigmPlus's copy and alternate call.</summary>
    public partial class clsApplicationObject
    {
        /// <summary>The client runs for a vendor's system, which opens the quotes it makes itself.</summary>
        public bool VendorMode { get; set; }

        /// <summary>Records how long the client's operation took (AddPerformanceDataStatic's recorder; none while it is unset).</summary>
        public void InsertPerformanceRecordTimed(DateTime startTime, DateTime endTime, TimedInfoOperation operation,
            bool fromConfigurator = false, ConfiguratorTypes configuratorType = unchecked((ConfiguratorTypes)(-1)))
        {
            if (AddPerformanceDataStatic.AddPerformanceDataObject != null)
                AddPerformanceDataStatic.AddPerformanceDataObject.InsertConfiguratorPerformanceRecordTimed(startTime, endTime, operation,
                    fromConfigurator, configuratorType, string.Empty, Guid.Empty, false, 0);
        }

        /// <summary>Counts one operation of the client.</summary>
        public void InsertPerformanceRecordOperationTotals(OperationType operation, bool success = true,
            ConfiguratorTypes configuratorType = unchecked((ConfiguratorTypes)(-1)), object details = null, bool webQuote = false, string note = "")
        {
            if (AddPerformanceDataStatic.AddPerformanceDataObject != null)
                AddPerformanceDataStatic.AddPerformanceDataObject.InsertPerformanceRecordOperationTotals(operation, success, configuratorType, details, webQuote, note, 0);
        }
    }
}
