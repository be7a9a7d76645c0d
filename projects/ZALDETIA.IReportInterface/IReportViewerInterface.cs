namespace ZALDETIA.IReportInterface
{
    /// <summary>A window that shows a quote's report.</summary>
    public interface IReportViewerInterface
    {
    }
}
