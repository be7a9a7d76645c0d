using System;
using System.Collections.Generic;
using TormeVex;

namespace WeltaRia
{
    public abstract partial class AWindowGroup
    {
        // Which tip-to-tip measurements the group offers (its PK library turns them on).
        public bool TipToTipCustom1Visible { get; set; }
        public bool TipToTipCustom2Visible { get; set; }
        public bool TipToTipMasonryVisible { get; set; }
        public bool TipToTipROVisible { get; set; }
        public bool TipToTipBrickMouldVisible { get; set; }
        public bool TipToTipSashOpeningVisible { get; set; }
        public bool TipToTipGlassVisible { get; set; }
        public bool TipToTipInsideJambVisible { get; set; }
        public bool TipToTipScreenVisible { get; set; }
        public bool TipToTipGrilleVisible { get; set; }
        public bool TipToTipUpperSashOnlyVisible { get; set; }
        public bool TipToTipLowerSashOnlyVisible { get; set; }
        public bool TipToTipCallSizeVisible { get; set; }

        /// <summary>
        /// The entered tip-to-tip measurement takes its new value; Track tells whether the frame
        /// is worked out from it again.
        /// </summary>
        public virtual void TrackTipToTipDimensionChange(DimensionList TipToTipDimensions, Dimension ChangedDimension, float NewValue, out bool Track)
        {
            ChangedDimension.Value = NewValue;
            Track = true;
        }

        /// <summary>The group's frame dimensions from its tip-to-tip ones, through its first mull group's common class.</summary>
        public virtual void GetFrameFromTipToTip(DimensionList TipToTipDimensions, DimensionList FrameDimensions, TipToTipTypes TipToTipType)
        {
            AVSACommon common = mullWindowGroups.Count > 0 ? mullWindowGroups[0].CommonDLL : null;
            if (common != null)
                common.GetFrameFromTipToTip(TipToTipDimensions, FrameDimensions, TipToTipType, null);
            else
                AVSACommon.CopyTipToTipToFrame(TipToTipDimensions, FrameDimensions);
        }

        /// <summary>The selected windows, grouped by the window set that holds them, in the group's order.</summary>
        public List<WindowAndWindowset> GetWindowSetGroup(List<Guid> windows)
        {
            List<WindowAndWindowset> groups = new List<WindowAndWindowset>();
            foreach (AWindowset windowset in WindowSets)
            {
                WindowList selected = new WindowList();
                foreach (AWindow window in windowset.Windows)
                    if (windows.Contains(window.ID))
                        selected.Add(window);
                if (selected.Count > 0)
                    groups.Add(new WindowAndWindowset(windowset, selected));
            }
            return groups;
        }

        /// <summary>Whether the line is ordered with screens (the configurator's caller tells it).</summary>
        public bool ScreensRequired { get; set; }
        /// <summary>The client's stock unit the group was configured from (the line's ClientSKUID).</summary>
        public int ClientStockUnitID { get; set; }
        /// <summary>The line item master the group is configured for.</summary>
        public Guid LineItemMasterID { get; set; }
    }
}
