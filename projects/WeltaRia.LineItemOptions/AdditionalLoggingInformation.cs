namespace WeltaRia.LineItemOptions
{
    /// <summary>Time totals that AddLineItemOptions adds to, for the caller's log.</summary>
    public class AdditionalLoggingInformation
    {
        public long TotalProcessingTimeInMilliseconds { get; set; }
        public long TotalSQLTimeInMilliseconds { get; set; }
    }
}
