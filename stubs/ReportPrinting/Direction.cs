// Stand-in for the ReportPrinting library (not served here).
namespace ReportPrinting
{
    public enum Direction
    {
        Horizontal,
        Vertical
    }
}
