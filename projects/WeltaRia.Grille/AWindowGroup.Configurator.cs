using System;
using System.Collections.Generic;
using System.Linq;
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
        /// <summary>The context the group is made or converted in.</summary>
        public WindowGroupContexts Context { get; set; }
        /// <summary>Whether a change of the line's quantity runs the configurator again (the line's setting).</summary>
        public bool CallConfiguratorOnQtyChange { get; set; }

        /// <summary>The group's mulled groups, regrouped first when asked.</summary>
        public MullWindowGroupList GetMullWindowGroups(bool RecalculateGrouping)
        {
            if (RecalculateGrouping)
                CalcMullWindowGroups(false);
            return new MullWindowGroupList(mullWindowGroups);
        }

        /// <summary>
        /// The group's stock unit hash code by the given method: a hash of its text as written for
        /// stock unit hashing (IDs, names and positions left out), with a check digit from a second hash.
        /// </summary>
        public TormeVex.StockUnits.StockUnitHashCode CalculateSKUHashCode(TormeVex.StockUnits.StockUnitHashMethods HashMethod)
        {
            var serParams = new WebServicesCommon.PKSerializationParams { ForHashCode = true, ForStockUnitHashing = true };
            byte[] text = System.Text.Encoding.UTF8.GetBytes(HashMethod + GetSerialization(false, false, DataAccess.PKVersion, serParams));
            using (var sha = System.Security.Cryptography.SHA256.Create())
            using (var md5 = System.Security.Cryptography.MD5.Create())
            {
                return new TormeVex.StockUnits.StockUnitHashCode
                {
                    HashMethod = HashMethod,
                    HashCode = Convert.ToBase64String(sha.ComputeHash(text)),
                    Checksum = BitConverter.ToInt32(md5.ComputeHash(text), 0)
                };
            }
        }

        /// <summary>The group takes a copy's text (GetSnapshotForClone's).</summary>
        public void ApplySnapshotForClone(WindowGroupCloneSnapshot Snapshot)
        {
            LoadSerialization(Snapshot.Serialization, false);
        }

        /// <summary>
        /// After units are swapped, each mull points at the group's units of the same IDs.
        /// </summary>
        public void ResetMullToWindowReferences()
        {
            var windows = new Dictionary<Guid, AWindow>();
            foreach (AWindow window in GetAllWindows())
                windows[window.ID] = window;
            var allMulls = new List<Mull>();
            allMulls.AddRange(mulls.Cast<Mull>());
            foreach (AWindowset windowset in WindowSets)
                allMulls.AddRange(windowset.mulls.Cast<Mull>());
            foreach (Mull mull in allMulls)
                foreach (WindowList side in new[] { mull.LeftWindows, mull.RightWindows, mull.TopWindows, mull.BottomWindows })
                    for (int i = 0; i < side.Count; i++)
                        if (windows.TryGetValue(side[i].ID, out AWindow current))
                            side[i] = current;
        }

        /// <summary>
        /// The regrouped mulled groups keep the IDs and line numbers of the existing group's, in
        /// order, so that the lines made from them stay the same lines.
        /// </summary>
        public void SyncWindowGroups(AWindowGroup ExistingWindowGroup)
        {
            for (int i = 0; i < mullWindowGroups.Count && i < ExistingWindowGroup.mullWindowGroups.Count; i++)
            {
                mullWindowGroups[i].ID = ExistingWindowGroup.mullWindowGroups[i].ID;
                mullWindowGroups[i].LineNumber = ExistingWindowGroup.mullWindowGroups[i].LineNumber;
            }
        }

        /// <summary>Whether the group matches a client stock unit: it does when it holds one's ID (the PK library's lookup sets it).</summary>
        public virtual bool DoStockUnitReverseLookup()
        {
            return ClientStockUnitID > 0;
        }

        /// <summary>The PK library's custom options hook: a brand's group applies the options' XML and tells what does not validate.</summary>
        public virtual void ApplyCustomOptions(string CustomOptionsXml, ref string ValidationErrorMessage)
        {
        }

        /// <summary>The PK library's custom reporting hook: a brand's group writes its reporting XML; the generic one has none.</summary>
        public virtual string CustomReportingXML()
        {
            return string.Empty;
        }

        /// <summary>The group lets go of its units, mulls and mulled groups.</summary>
        public virtual void Dispose()
        {
            mullWindowGroups.Clear();
            mulls.Clear();
            WindowSets.Clear();
        }

        /// <summary>
        /// The group's drawing for a drawing section (172 passes a DrawingSection, which stands in projects/WeltaRia,
        /// or its number): nothing in the model draws one section apart, so it is the group's drawing for any section.
        /// </summary>
        public System.Collections.ArrayList GetPrimeContainers(object drawingSection)
        {
            return GetPrimeContainers();
        }
    }
}
