namespace TormeVex.Scheduling
{
    /// <summary>The kind of a scheduling report; stored as an int.</summary>
    public enum ReportType
    {
    }
}
