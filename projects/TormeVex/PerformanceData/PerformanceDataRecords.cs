using System;
using System.Diagnostics;

namespace TormeVex.PerformanceData
{
    /// <summary>The timed operations the configurator records.</summary>
    public enum TimedInfoOperation
    {
        Invalid = 0,
        OnQuestionAnswered,
        OnConfiguratorCancelled,
        OnEditCompleted,
        Build_More,
        DevelopmentStyle,
        LineItemReturnedToProcess,
        PricingMullGroup,
        PricingTime,
        Pricing_BuildAndCalculateBasePrice,
        ProcessWarmStartTimer,
        TotalConfigurationTime,
        ConvertLIMToWG,
        DEC,
        AssessmentConfigurator,
        AlternateCreationGlobalChanges,
        AlternateCreation,
        QuoteFormDisplayRefresh,
        CopyAndSaveQuote,
        ProductSelectionFormEntrySelected,
    }

    /// <summary>The operations whose totals are counted.</summary>
    public enum OperationType
    {
        DidApplyCustomerLineDefaults,
        DidNotApplyCustomerLineDefaults,
        Configure,
        ChargeLine,
        WarmStartPerformed,
        CreateAlternate,
        WebCreateNewQuote,
        WebCopyQuote,
        DecInfoLink,
        GlobalChangesThread,
    }

    /// <summary>Where the program's performance records go; no recording is done while it is unset.</summary>
    public static class AddPerformanceDataStatic
    {
        public static AddPerformanceData AddPerformanceDataObject { get; set; }
    }

    /// <summary>Writes the performance records of a configurator session to the trace listeners.</summary>
    public partial class AddPerformanceData
    {
        public void InsertConfiguratorPerformanceRecordTimed(DateTime startTime, DateTime endTime, TimedInfoOperation operation,
            bool fromConfigurator, ConfiguratorTypes configuratorType, string identifier, Guid configuratorSessionID, bool recordBrand, int brandID)
        {
            Trace.WriteLine(string.Format("{0}\t{1}\t{2}\t{3} ms\t{4}\t{5}", configuratorSessionID, operation, configuratorType,
                (endTime - startTime).TotalMilliseconds, identifier, recordBrand ? brandID.ToString() : string.Empty), "Performance");
        }

        public void InsertPerformanceRecordOperationTotals(OperationType operation, bool fromConfigurator, ConfiguratorTypes configuratorType,
            int count, bool recordBrand, int brandID)
        {
            Trace.WriteLine(string.Format("{0}\t{1}\t{2}\t{3}", operation, configuratorType, count,
                recordBrand ? brandID.ToString() : string.Empty), "Performance");
        }

        /// <summary>The form ZALDETIA.UpdatePK calls for a configured line or a charge line: one operation, with its outcome and a note.</summary>
        public void InsertPerformanceRecordOperationTotals(OperationType operation, bool success, ConfiguratorTypes configuratorType,
            object details, bool webQuote, string note, int brandID)
        {
            Trace.WriteLine(string.Format("{0}\t{1}\t{2}\t{3}\t{4}", operation, configuratorType, success, note, brandID), "Performance");
        }
    }
}
