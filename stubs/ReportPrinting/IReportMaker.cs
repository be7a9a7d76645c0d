// Stand-in for the ReportPrinting library (not served here): fills a report before it prints.
namespace ReportPrinting
{
    public interface IReportMaker
    {
        void MakeDocument(ReportDocument reportDocument);
    }
}
