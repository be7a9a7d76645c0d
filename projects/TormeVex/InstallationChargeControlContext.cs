namespace TormeVex
{
    /// <summary>
    /// This is correspondant to the return type used to end user.
    /// Can return all available charges or default to property selection based for 
    /// where you are in the application so the correct property is selected by default.
    /// </summary>
    public enum InstallationChargeControlContext
    {
        /// <summary>
        /// The context decides which charge property is selected by default.
        /// </summary>
        Setup = 0,
        LineItem = 1,
        Copy = 2
    }

    /// <summary>
    /// Used by IActiveReport.ReportQuoteNumber; All is 0 and is therefore the default.
    /// </summary>
    public enum ReportQuoteNum
    {
        All = 0,
        Primary = 1,
        Secondary = 2,
        SingleQuote = 3
    }

    /// <summary>
    /// Implicit values: Executing is 0, so a default status reads as Executing.
    /// </summary>
    public enum WorkTaskStatus
    {
        Executing,
        Failed,
        Success
    }
}
