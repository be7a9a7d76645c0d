using System.Drawing;

namespace WeltaRia.PKLibrary
{
    public partial class NonCS_DrawingLogic
    {
        /// <summary>
        /// The settings a drawing's dimension lines follow: one detail per kind of line, and how
        /// distances are shown (fractions or rounded numbers, the user's units, a text suffix).
        /// </summary>
        public class DimensionDrawingSettings
        {
            public DimensionDrawingDetail TipToTipDetails { get; } = new DimensionDrawingDetail();
            public DimensionDrawingDetail OverallDetails { get; } = new DimensionDrawingDetail();
            public DimensionDrawingDetail IndividualDetails { get; } = new DimensionDrawingDetail();
            public DimensionDrawingDetail MiscDetails { get; } = new DimensionDrawingDetail { Draw = false };
            public DimensionDrawingDetail DimensionDetails { get; } = new DimensionDrawingDetail { Draw = false };

            public bool RespectUserMeasurementType { get; set; }
            public DimensionDisplayTypes DisplayType { get; set; } = DimensionDisplayTypes.FractionalDisplay;
            public float RoundingTolerance { get; set; } = 0.0625f;
            public string TextSuffix { get; set; } = string.Empty;

            /// <summary>
            /// The overall lines of a direction are drawn while a windowset shows that overall frame
            /// dimension to the user; the Q&amp;A hides those the unit's shape does not measure.
            /// </summary>
            public void UpdateSettingFromQA(AVSAWrapping SourceWrap)
            {
                foreach (AWindowset windowset in SourceWrap.WindowSets)
                {
                    Dimension width = windowset.Dimensions["Overall Frame Width"];
                    Dimension height = windowset.Dimensions["Overall Frame Height"];
                    if (width != null && !width.Visible) OverallDetails.ShowWidth = false;
                    if (height != null && !height.Visible) OverallDetails.ShowHeight = false;
                }
            }

            /// <summary>
            /// With no suffix of its own, a distance ends in the mark of the units it is shown in:
            /// the user's when they are respected, else the backend's (mm, or inches).
            /// </summary>
            public void DefaultTextSuffix(WeltaRia.Data.IDataAccess DataAccess)
            {
                if (!string.IsNullOrEmpty(TextSuffix))
                    return;
                TormeVex.ManufacturerMeasurementTypes units = RespectUserMeasurementType ? DataAccess.UserMeasurementType : DataAccess.BackendMeasurementType;
                TextSuffix = units == TormeVex.ManufacturerMeasurementTypes.Metric ? " mm" : "\"";
            }
        }
    }
}
