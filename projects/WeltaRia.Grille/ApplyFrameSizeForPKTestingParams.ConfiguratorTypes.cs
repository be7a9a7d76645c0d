using WeltaRia;

namespace TormeVex
{
    /// <summary>The frame size a PK test applies to a window, handed to the PK library.</summary>
    public class ApplyFrameSizeForPKTestingParams
    {
        public float FrameWidthToApply { get; set; }
        public float FrameHeightToApply { get; set; }
        public AWindowGroup SourceWindowgroup { get; set; }
        public AWindowset TargetWindowset { get; set; }
        public AWindow TargetWindow { get; set; }
    }
}

namespace WeltaRia
{
    /// <summary>The window set a series change maps, its series and the target the PK library may replace (-1 for none).</summary>
    public class OverrideSeriesChangeMappingParameters
    {
        public OverrideSeriesChangeMappingParameters(AWindowset windowset, string change, int targetWSID)
        {
            Windowset = windowset;
            Change = change;
            TargetWSID = targetWSID;
        }

        public AWindowset Windowset { get; private set; }
        public string Change { get; private set; }
        public int TargetWSID { get; set; }
    }
}
