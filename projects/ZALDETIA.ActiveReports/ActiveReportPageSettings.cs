using TormeVex;

namespace ZALDETIA.ActiveReports
{
    /// <summary>The paper size of a report (hundredths of an inch; Letter unless a layout or printer sets it).</summary>
    public class ActiveReportPageSettings
    {
        public ActiveReportPageSettings(ActiveReportLayoutType LayoutType)
        {
            this.LayoutType = LayoutType;
        }

        public ActiveReportLayoutType LayoutType { get; private set; }

        public int PaperWidth { get; set; } = 850;

        public int PaperHeight { get; set; } = 1100;
    }
}
