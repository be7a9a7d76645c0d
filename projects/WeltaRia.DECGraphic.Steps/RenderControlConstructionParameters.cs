/*
 * Holds the settings a render control is built with and makes a new control from them. Each call
 * to CreateRenderControl returns a fresh control, so every container built from these parameters
 * gets its own control.
 */
using System.Drawing;

namespace ZALDETIA.Controls.RenderControl
{
    /// <summary>The settings a render control showing a configuration's drawing is made with.</summary>
    public class RenderControlConstructionParameters
    {
        public bool SkipDuplicateCustomBackgroundSettings { get; set; }
        public bool RemoveLeadingSpace { get; set; }
        public bool HideDimensions { get; set; }
        public bool HideTextPrimes { get; set; }
        public bool DisableHotSelect { get; set; }
        public bool AllowRotation { get; set; }
        public bool MultiSelect { get; set; }
        public Color HotColor { get; set; }
        public bool GrilleCopyMirrorOptionVisible { get; set; }

        /// <summary>A render control with these settings.</summary>
        public RenderControl CreateRenderControl()
        {
            // The object initializer copies seven of the settings above onto the new control;
            // whatever they are set to now is what the control starts with.
            return new RenderControl
            {
                RemoveLeadingSpace = RemoveLeadingSpace,
                HideDimensions = HideDimensions,
                HideTextPrimes = HideTextPrimes,
                DisableHotSelect = DisableHotSelect,
                AllowRotation = AllowRotation,
                MultiSelect = MultiSelect,
                HotColor = HotColor,
            };
        }
    }
}
