using TormeVex;

namespace ZALDETIA.ActiveReports
{
    /// <summary>The paper size of a report (inches, as the scheduler's print reads it; Letter unless a layout or printer sets it).</summary>
    public class ActiveReportPageSettings
    {
        public ActiveReportPageSettings(ActiveReportLayoutType LayoutType)
        {
            this.LayoutType = LayoutType;
        }

        public ActiveReportLayoutType LayoutType { get; private set; }

        public float PaperWidth { get; set; } = 8.5f;

        public float PaperHeight { get; set; } = 11f;
        /// <summary>The margins, in inches.</summary>
        public float TopMargin { get; set; } = 1f;
        public float BottomMargin { get; set; } = 1f;
        public float LeftMargin { get; set; } = 1f;
        public float RightMargin { get; set; } = 1f;
        /// <summary>"Portrait" or "Landscape".</summary>
        public string Orientation { get; set; } = "Portrait";
        /// <summary>The printer tray and paper kind (System.Drawing.Printing's raw kinds).</summary>
        public string PaperSourceName { get; set; } = string.Empty;
        public int PaperSourceKind { get; set; }
        public int PaperKind { get; set; }
    }
}
